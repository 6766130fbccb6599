' Extends a masked text box with optional Enter-key navigation and two kinds of change tracking,
' and validates a component license on construction that the Disposed handler releases. Enter
' handling is split: key-down moves focus, and key-press swallows the carriage return the key
' still produces. Change tracking compares Text against two snapshots, one taken explicitly
' through SetOriginalValue and one taken each time the control is entered.
Imports System.ComponentModel
Imports Renbeto.BrireTro.CustomInterface

<ToolboxBitmapAttribute(GetType(CustomMaskedTextBox), "Bitmap.CustomMaskedTextBox.bmp")> _
<LicenseProvider(GetType(Renbeto.LicenseProviderForComponent.LicenseProvider))> _
Public Class CustomMaskedTextBox : Implements IEnterToNextControl, IOriginalValueChanged

    Dim _license As License = Nothing

    Public Sub New()
        ' コンポーネントデザイナの場合、これが必要です。
        InitializeComponent()

        ' 初期化処理を InitializeComponent() の後に追加します。
        _license = LicenseManager.Validate(GetType(CustomMaskedTextBox), Me)
    End Sub 'New

    Private Sub CustomMaskedTextBox_Disposed(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Disposed
        If Not _license Is Nothing Then
            _license.Dispose()
            _license = Nothing
        End If
    End Sub


#Region "プロパティ"
    ' IsEnterToNextControl
    Dim _IsEnterToNextControl As Boolean = False
    <DefaultValue(False)> _
    <Description("Enterキーで次のコントロールへ移動するかを示す値を取得または設定します。" & _
                "True：移動する " & _
                "False：移動しない　" & _
                "初期値：移動しない")> _
    <Browsable(True)> _
    <Category("カスタム")> _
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
            ' False until SetOriginalValue has stored a snapshot; after that, an ordinal,
            ' case-sensitive comparison of the current Text with it.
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

    ' IsValueChanged
    Dim _BeforeEditValue As String = Nothing
    <Browsable(False)> _
    Public ReadOnly Property IsValueChanged() As Boolean
        Get
            ' Compares against the snapshot taken in OnEnter, so it reports only edits made since
            ' the control was last entered, and is False before the first entry.
            IsValueChanged = False
            If Not _BeforeEditValue Is Nothing Then
                If Not _BeforeEditValue.Equals(Me.Text) Then
                    IsValueChanged = True
                End If
            End If
        End Get
    End Property

#End Region

#Region "メソッド"
    Public Sub SetOriginalValue() Implements IOriginalValueChanged.SetOriginalValue
        _OriginalValue = Me.Text
    End Sub
#End Region

#Region "イベント"
    Protected Overrides Sub OnKeyDown(ByVal e As System.Windows.Forms.KeyEventArgs)
        If e.KeyCode = Keys.Enter AndAlso _
            Me._IsEnterToNextControl Then

            ' Multiline boxes keep Enter for new lines; returning here also skips
            ' MyBase.OnKeyDown, so KeyDown handlers do not see this press.
            If Me.Multiline Then
                Exit Sub
            End If

            ' Only Shift alone goes backward; Ctrl+Shift+Enter counts as forward because Modifiers
            ' must equal Shift exactly.
            Dim forward As Boolean = Not (e.Modifiers = Keys.Shift)
            Me.FindForm().SelectNextControl(Me, forward, True, True, True)

            e.Handled = True
        End If
        MyBase.OnKeyDown(e)
    End Sub

    Protected Overrides Sub OnKeyPress(ByVal e As System.Windows.Forms.KeyPressEventArgs)
        ' EnterキーでDing音抑制
        If _IsEnterToNextControl AndAlso e.KeyChar = ControlChars.Cr Then
            ' Marking KeyDown handled does not stop the following KeyPress, so the carriage return
            ' has to be swallowed here as well.
            e.Handled = True
        End If
        MyBase.OnKeyPress(e)
    End Sub

    Protected Overrides Sub OnEnter(ByVal e As System.EventArgs)
        ' 値変更チェック保持
        Me._BeforeEditValue = Me.Text
        MyBase.OnEnter(e)
    End Sub

#End Region

End Class
