' Turns a text box into a decimal entry field: keystrokes and pastes are filtered, the value is
' held between MinimumValue and MaximumValue, and the text is reformatted with fixed decimals,
' optional thousands separators and a separate color for negatives. FormatText is the single
' reformatting step; property setters call it, the Text override calls it after its range check,
' and OnLeave calls it when focus goes. Typed input bypasses the Text setter, so OnValidating
' catches out-of-range values and restores the text saved in OnEnter. When AllowNull is set, a
' null state leaves the box empty and makes FormatText do nothing.
Imports System.ComponentModel
Imports Renbeto.BrireTro.CustomInterface
Imports System.Windows.Forms

<LicenseProvider(GetType(Renbeto.LicenseProviderForComponent.LicenseProvider)), _
 ToolboxBitmapAttribute(GetType(CustomNumericTextBox), "Bitmap.CustomNumericTextBox.bmp")> _
Public Class CustomNumericTextBox : Implements IEnterToNextControl, IOriginalValueChanged


#Region "変数"
    Dim _license As License = Nothing
    ''' <summary>
    ''' Window message for paste; WndProc reroutes it so pasted text passes the same filters as
    ''' keystrokes.
    ''' </summary>
    Const WM_PASTE As Integer = &H302
#End Region

#Region "初期化"
    Public Sub New()
        ' コンポーネントデザイナーで必要
        InitializeComponent()

        ' 初期化処理を ここに追加します
        _license = LicenseManager.Validate(GetType(CustomNumericTextBox), Me)
        ' OnKeyPress tests one character at a time against these alternatives (minus, period or
        ' digit), so the pattern does not check that the whole text is a valid number.
        RegexText = "-|\.|[0-9]"
        Me.ImeMode = ImeMode.Disable
        Me.TextAlign = HorizontalAlignment.Right
        ' Goes through the Text override, so the initial zero is range-checked and formatted with
        ' the current settings.
        Me.Text = "0"
    End Sub

    Private Sub CustomNumericTextBox_Disposed(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Disposed
        If Not _license Is Nothing Then
            _license.Dispose()
            _license = Nothing
        End If
    End Sub
#End Region

#Region "プロパティ"
    '　IsEnterToNextControl
    Dim _IsEnterToNextControl As Boolean = False
    <DefaultValue(False)> _
    <Description("Enterキーで次のコントロールへ移動するかを示す値を取得または設定します。" & _
                "True：移動する " & _
                "False：移動しない　" & _
                "既定値：移動しない")> _
    <Category("カスタム")> _
    <Browsable(True)> _
    Public Property IsEnterToNextControl() As Boolean Implements IEnterToNextControl.IsEnterToNextControl
        Set(ByVal Value As Boolean)
            _IsEnterToNextControl = Value
        End Set
        Get
            Return _IsEnterToNextControl
        End Get
    End Property
    
    ' IsOriginalValueChanged
    <Browsable(False)> _
    Public ReadOnly Property IsOriginalValueChanged() As Boolean Implements IOriginalValueChanged.IsOriginalValueChanged
        Get
            IsOriginalValueChanged = False
            If Not _OriginalValue Is Nothing Then
                If Not Me.Text.Equals(_OriginalValue) Then
                    IsOriginalValueChanged = True
                End If
            End If
        End Get
    End Property

    ' OriginalValue
    Dim _OriginalValue As String = Nothing
    <Browsable(False)> _
    Public ReadOnly Property OriginalValue() As String Implements IOriginalValueChanged.OriginalValue
        Get
            Return _OriginalValue
        End Get
    End Property

    ' MaxByteLength
    Dim _MaxByteLength As Integer = 0
    Private Property MaxByteLength() As Integer
        Set(ByVal Value As Integer)
            ' Negative limits are clamped to 0, which OnKeyPress and OnPaste treat as no byte
            ' limit.
            If Value < 0 Then
                Value = 0
            End If
            _MaxByteLength = Value
        End Set
        Get
            Return _MaxByteLength
        End Get
    End Property

    ' RegexText
    Dim _RegexText As String = String.Empty
    Private Property RegexText() As String
        Set(ByVal Value As String)
            _RegexText = Value
        End Set
        Get
            Return _RegexText
        End Get
    End Property

    ' DecimalPlaces
    Dim _DecimalPlaces As Integer = 0
    <Description("表示する小数点以下の桁数を取得または設定します。既定値は0です。0 未満の値は、既定値の 0 にリセットされます。")> _
    <DefaultValue(0)> _
    <Category("カスタム")> _
    <Browsable(True)> _
    Public Property DecimalPlaces() As Integer
        Set(ByVal Value As Integer)
            If Value < 0 Then
                Value = 0
            End If
            _DecimalPlaces = Value
            ' Reformats at once; for example, 2 turns a displayed 12 into 12.00.
            FormatText()
        End Set
        Get
            Return _DecimalPlaces
        End Get
    End Property

    ' MaximumValue
    Dim _MaximumValue As Decimal = 999999999999
    <Description("入力できる最大値を示す値を取得または設定します。既定値は999,999,999,999です。" & _
                "MinimumValueより小さい値を指定した場合、、ArgumentExceptionをスローします。")> _
    <DefaultValue(GetType(Decimal), "999999999999")> _
    <Category("カスタム")> _
    <Browsable(True)> _
    Public Property MaximumValue() As Decimal
        Set(ByVal Value As Decimal)
            ' Equal limits are allowed. Because each limit is checked against the other, moving
            ' the range to 2,000,000,000,000..3,000,000,000,000 needs MaximumValue set first;
            ' setting MinimumValue first would exceed the old maximum and throw. The current text
            ' is not rechecked.
            If Value < _MinimumValue Then
                Throw New ArgumentException("MinimumValueプロパティ以下の値には設定できません。")
            End If
            _MaximumValue = Value
        End Set
        Get
            Return _MaximumValue
        End Get
    End Property

    ' MinimumValue
    Dim _MinimumValue As Decimal = -999999999999
    <Description("入力できる最小値を示す値を取得または設定します。既定値はありません。" & _
                 "MaximumValueより大きい値を指定した場合、ArgumentExceptionをスローします。")> _
    <DefaultValue(GetType(Decimal), "-999999999999")> _
    <Category("カスタム")> _
    <Browsable(True)> _
    Public Property MinimumValue() As Decimal
        Set(ByVal Value As Decimal)
            If Value > _MaximumValue Then
                Throw New ArgumentException("MaximumValueプロパティ以上の値には設定できません。")
            End If
            _MinimumValue = Value
        End Set
        Get
            Return _MinimumValue
        End Get
    End Property

    ' IsThousandsSeparator
    Dim _IsThousandsSeparator As Boolean = False
    <DefaultValue(False)> _
    <Category("カスタム")> _
    <Browsable(True)> _
    <Description("3桁ごとに区切りを挿入するかどうかを取得または設定します。" & _
                 "True:挿入する　" & _
                 "False:挿入しない　" & _
                 "既定値:False" & _
                 "Formatプロパティが設定されている場合はIsThousandsSeparatorプロパティの値は無視されます。")> _
    Public Property IsThousandsSeparator() As Boolean
        Set(ByVal Value As Boolean)
            _IsThousandsSeparator = Value
            FormatText()
        End Set
        Get
            Return _IsThousandsSeparator
        End Get
    End Property

    ' MinusForeColor
    Dim _MinusForeColor As Color = System.Drawing.SystemColors.ControlText
    <Browsable(True)> _
    <DefaultValue(GetType(Color), "ControlText")> _
    <Description("マイナス値の前景色を示す値を取得または設定します。既定値：SystemColors.ControlText")> _
    <Category("カスタム")> _
    Public Property MinusForeColor() As Color
        Set(ByVal Value As Color)
            _MinusForeColor = Value
            ' Reformatting reapplies the color choice for the current sign.
            FormatText()
        End Set
        Get
            Return _MinusForeColor
        End Get
    End Property

    ' Text
    Dim _BeforeEditValue As String = Nothing
    ''' <summary>
    ''' Starts as the base color and is kept current by the ForeColor override.
    ''' </summary>
    Dim _BeforeForeColor As Color = MyBase.ForeColor
    <Description("コントロールに関連付けられたテキストです。既定値：SystemColors.ControlText")> _
    <DefaultValue("")> _
    <Category("表示")> _
    <Browsable(False)> _
    Public Overrides Property Text() As String
        Set(ByVal Value As String)
            ' In the null state the assigned value is discarded and the box is cleared.
            If _AllowNull AndAlso _ValueIsNull Then
                MyBase.Text = String.Empty
            Else
                Dim parsed As Decimal
                ' Unparseable input, including Nothing and an empty string, becomes zero before
                ' the range check, so with a range that excludes zero such input throws.
                If Not Decimal.TryParse(Value, parsed) Then
                    Value = "0"
                End If

                If CDec(Value) < _MinimumValue OrElse _
                   CDec(Value) > _MaximumValue Then
                    Throw New ArgumentOutOfRangeException("'MinimumValue' と 'MaximumValue' の間でなければなりません。")
                End If

                ' MyBase.Text is set first so that FormatText reads the new raw value and rewrites
                ' it in display form.
                MyBase.Text = Value
                FormatText()
            End If
        End Set
        Get
            Return MyBase.Text
        End Get
    End Property

    ' Value
    <Description("このコントロールの値です。")> _
    <Browsable(True)> _
    <DefaultValue(0)> _
    <Category("動作")> _
    Public Property Value() As Decimal
        Set(ByVal Val As Decimal)
            ' Clearing the null flag first keeps the Text setter from blanking the new value;
            ' Val.ToString and the parse in Text both use the current culture, so the value
            ' round-trips.
            ValueIsNull = False
            Text = Val.ToString
        End Set
        Get
            If String.IsNullOrEmpty(Text) Then
                Return Decimal.Zero
            End If
            ' Partly typed text such as "-" alone reads as 0, as FormatText would show it.
            Dim val As Decimal
            ' Default number styles accept the group separators FormatText inserts, so 1,234.50
            ' reads as 1234.50 where comma is the group separator; a failed parse leaves val at
            ' zero.
            Decimal.TryParse(Text, val)
            Return val
        End Get
    End Property

    ' ForeColor
    <Description("テキストを表示するのに使用される、このコンポーネントの前景色です。既定値：SystemColors.ControlText")> _
    <Category("表示")> _
    <Browsable(False)> _
    <DefaultValue(GetType(Color), "ControlText")> _
    Public Overrides Property ForeColor() As Color
        Set(ByVal Val As Color)
            MyBase.ForeColor = Val
            ' Remembered so that FormatText can return to this color when a negative value becomes
            ' positive; MinusForeColor is only ever applied to MyBase.ForeColor.
            _BeforeForeColor = Val
        End Set
        Get
            Return MyBase.ForeColor
        End Get
    End Property

    ' AllowNull
    Dim _AllowNull As Boolean = False
    <Description("Null入力を許可するかどうかを取得または設定します。" & _
                 "True：許可する " & _
                 "False：許可しない　" & _
                 "既定値：False")> _
    <Category("カスタム")> _
    <Browsable(True)> _
    <DefaultValue(False)> _
    Public Property AllowNull() As Boolean
        Set(ByVal Val As Boolean)
            ' Stored before Text is reassigned, so when AllowNull is turned off the Text setter
            ' takes the parsing branch and a null value shows as 0, since Value reads empty text
            ' as zero.
            _AllowNull = Val
            Text = Value.ToString
            ' Cleared after that reassignment; a flag left set would blank the box again if
            ' AllowNull were turned back on.
            If Not _AllowNull AndAlso _ValueIsNull = True Then
                _ValueIsNull = False
            End If
        End Set
        Get
            Return _AllowNull
        End Get
    End Property

    ' ValueIsNull
    Dim _ValueIsNull As Boolean = False
    <Description("値がNullかどうかを取得または設定します。" & _
                 "True：値はNullである " & _
                 "False：値はNullではない　" & _
                 "既定値：False")> _
    <DefaultValue(False)> _
    <Browsable(True)> _
    <Category("カスタム")> _
    Public Property ValueIsNull() As Boolean
        Set(ByVal Val As Boolean)
            ' Ignored while AllowNull is False. Reassigning Text applies the new state: True
            ' clears the box, and False shows the current value, which is zero if the box was
            ' empty.
            If _AllowNull Then
                _ValueIsNull = Val
                Text = Value.ToString
            End If
        End Set
        Get
            Return _ValueIsNull
        End Get
    End Property
#End Region


#Region "メソッド"
    Public Sub SetOriginalValue() Implements IOriginalValueChanged.SetOriginalValue
        _OriginalValue = Me.Text
    End Sub
#End Region

#Region "イベント"
    Protected Overrides Sub WndProc(ByRef m As System.Windows.Forms.Message)
        Select Case m.Msg
            Case WM_PASTE
                ' The base never sees the message, so the default paste does not happen and
                ' OnPaste inserts the filtered text instead.
                Me.OnPaste(New EventArgs)
            Case Else
                MyBase.WndProc(m)
        End Select

    End Sub

    Protected Overrides Sub OnKeyDown(ByVal e As System.Windows.Forms.KeyEventArgs)
        If e.KeyCode = Keys.Enter AndAlso _
            Me._IsEnterToNextControl Then

            If Me.Multiline Then
                ' Returning here also skips MyBase.OnKeyDown for this press.
                Exit Sub
            End If


            ' Only Shift alone reverses direction; focus wraps at the ends.
            Dim forward As Boolean = Not (e.Modifiers = Keys.Shift)
            Me.FindForm().SelectNextControl(Me, forward, True, True, True)

            e.Handled = True
        End If
        MyBase.OnKeyDown(e)
    End Sub

    Protected Overrides Sub OnKeyPress(ByVal e As System.Windows.Forms.KeyPressEventArgs)
        ' EnterキーでDing音抑制
        If _IsEnterToNextControl AndAlso e.KeyChar = ControlChars.Cr Then
            ' KeyDown's Handled does not suppress KeyPress, so the carriage return is swallowed
            ' here too.
            e.Handled = True
        End If

        ' 入力桁数チェック
        If _MaxByteLength > 0 AndAlso Not Char.IsControl(e.KeyChar) Then

            ' Builds the text as it would be after this key replaces the selection: with 123 and
            ' the 2 selected, typing 9 gives 193, which is then measured against the byte limit.
            ' Control characters such as Backspace skip the check.
            Dim newText As String = Me.Text
            newText = newText.Remove(Me.SelectionStart, Me.SelectionLength)
            newText = newText.Insert(Me.SelectionStart, e.KeyChar)

            If Not Tool.IsBelowMaxByteLength(newText, _MaxByteLength) Then
                ' Ding音を鳴らす
                System.Media.SystemSounds.Beep.Play()
                e.Handled = True
            End If
        End If

        ' 入力制御
        If Me._RegexText.Length > 0 AndAlso _
            Not Char.IsControl(e.KeyChar) AndAlso _
            Not Tool.IsMatchRegexPattern(e.KeyChar, Me._RegexText) Then

            ' Each check can only set Handled, never clear it, so a key rejected by any check
            ' stays rejected.
            e.Handled = True
        End If

        MyBase.OnKeyPress(e)

    End Sub

    Protected Overrides Sub OnEnter(ByVal e As System.EventArgs)
        ' 値変更チェック保持
        Me._BeforeEditValue = Me.Text
        MyBase.OnEnter(e)
    End Sub

    Protected Overrides Sub OnValidating(ByVal e As System.ComponentModel.CancelEventArgs)
        ' Typed text never passes the Text setter's range check, so an out-of-range entry is
        ' caught here: the text from entry is restored, and Cancel keeps focus in the control.
        Dim val As Decimal = Me.Value
        If val > _MaximumValue OrElse val < _MinimumValue Then
            Me.Text = _BeforeEditValue
            e.Cancel = True
        End If
        MyBase.OnValidating(e)
    End Sub

    Protected Overrides Sub OnLeave(ByVal e As System.EventArgs)
        If _AllowNull Then
            ' With AllowNull on, an empty box on leaving enters the null state and stays empty;
            ' without it, the empty text is formatted as 0.
            _ValueIsNull = String.IsNullOrEmpty(Me.Text)
        End If
        FormatText()
        MyBase.OnLeave(e)
    End Sub

    Private Sub OnPaste(ByVal e As EventArgs)
        Dim cb As IDataObject = Clipboard.GetDataObject
        ' An empty clipboard, or content without text, is ignored.
        If cb Is Nothing OrElse Not cb.GetDataPresent(DataFormats.Text) Then
            Exit Sub
        End If
        Dim str As String = cb.GetData(DataFormats.Text).ToString
        If str Is Nothing Then
            Exit Sub
        End If
        If Me._RegexText.Length > 0 Then
            ' Pasted text goes through the same character pattern used for keystrokes.
            str = Tool.GetMatchRegexString(str, Me._RegexText)
        End If
        If Me._MaxByteLength > 0 Then
            Dim sjis As System.Text.Encoding = System.Text.Encoding.GetEncoding("Shift_JIS")
            ' Room left once the selection is replaced, counted in Shift_JIS bytes: a limit of 10,
            ' text of 6 bytes and a selection of 2 bytes leave 6.
            Dim maxLength As Integer = Me._MaxByteLength - _
                (sjis.GetByteCount(Me.Text) - sjis.GetByteCount(Me.SelectedText))
            str = Tool.GetMaxByteString(str, maxLength)
        End If
        ' Replaces the selection, or inserts at the caret if nothing is selected.
        Me.SelectedText = str
    End Sub

    Private Sub FormatText()
        ' In the null state the box stays empty, because formatting would turn it into 0.
        If _AllowNull AndAlso _ValueIsNull Then
            Exit Sub
        End If

        Dim val As Decimal
        ' Strips separators from an earlier pass so that already formatted text parses again.
        Dim str As String = MyBase.Text.Replace(",", "")

        If String.IsNullOrEmpty(MyBase.Text) Then
            str = "0"
        End If

        If Not Decimal.TryParse(str, val) Then
            str = "0"
        End If


        Dim fmtStr As String = "###0"
        If _IsThousandsSeparator Then
            fmtStr = "#,##0"
        End If

        Dim decimalFormat As String = String.Empty
        If _DecimalPlaces > 0 Then
            ' Padding an empty string gives one zero per place: 2 places makes .00.
            decimalFormat = "." & decimalFormat.PadLeft(_DecimalPlaces, "0"c)
        End If

        fmtStr = fmtStr & decimalFormat

        ' Example: 1234.5 with 2 places and separators on uses #,##0.00 and shows 1,234.50; extra
        ' decimal places are rounded by the format.
        MyBase.Text = String.Format("{0:" & fmtStr & "}", Convert.ToDecimal(str))

        ' Value parses the text just formatted, so the color follows the displayed sign.
        If Me.Value < Decimal.Zero Then
            MyBase.ForeColor = MinusForeColor
        Else
            MyBase.ForeColor = _BeforeForeColor
        End If

    End Sub


#End Region

End Class
