' Adds to a numeric up-down control an Enter-key move to the next control, a change check against
' a stored snapshot of Text, and a component license that is validated on construction and
' released on disposal. Enter is handled in two places: OnKeyDown moves focus, and the embedded
' text box's key-press hook swallows the carriage return. The snapshot exists only after
' SetOriginalValue has been called.
Imports System.ComponentModel
Imports Renbeto.BrireTro.CustomInterface

<LicenseProvider(GetType(Renbeto.LicenseProviderForComponent.LicenseProvider)), _
 ToolboxBitmapAttribute(GetType(CustomNumericUpDown), "Bitmap.CustomNumericUpDown.bmp")> _
Public Class CustomNumericUpDown : Implements IEnterToNextControl, IOriginalValueChanged


    Dim _license As License = Nothing

    Public Sub New()
        ' コンポーネントデザイナの場合、これが必要です。
        InitializeComponent()

        ' 初期化処理を InitializeComponent() の後に追加します。
        _license = LicenseManager.Validate(GetType(CustomNumericUpDown), Me)
    End Sub 'New

    Private Sub CustomNumericUpDown_Disposed(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Disposed
        If Not _license Is Nothing Then
            _license.Dispose()
            _license = Nothing
        End If
    End Sub

#Region "プロパティ"
    ' IsEnterToNextControl
    Dim _IsEnterToNextControl As Boolean = False
    <DefaultValue(False)> _
    <Browsable(True)> _
    <Description("Enterキーで次のコントロールへ移動するかを示す値を取得または設定します。" & _
                 "True：移動する " & _
                 "False：移動しない　" & _
                 "初期値：移動しない")> _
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
            IsOriginalValueChanged = False
            If Not _OriginalValue Is Nothing Then
                ' Compares the displayed text ordinally, not the numeric Value, and stays False
                ' until a snapshot exists.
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

            ' Only Shift alone moves backward; focus wraps at the ends and enters containers.
            Dim forward As Boolean = Not (e.Modifiers = Keys.Shift)
            Me.FindForm().SelectNextControl(Me, forward, True, True, True)

            ' In this branch MyBase.OnKeyDown is not called, so KeyDown handlers do not see Enter;
            ' every other key goes through the base.
            e.Handled = True
        Else
            MyBase.OnKeyDown(e)
        End If
    End Sub


    Protected Overrides Sub OnTextBoxKeyPress(ByVal source As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs)
        ' EnterキーでDing音抑制
        If _IsEnterToNextControl AndAlso e.KeyChar = ControlChars.Cr Then
            ' While navigation is on, the carriage return never reaches the base handling; every
            ' other character still does.
            e.Handled = True
        Else
            MyBase.OnTextBoxKeyPress(source, e)
        End If
    End Sub


#End Region

End Class
