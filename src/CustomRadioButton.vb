' Adds to a radio button an Enter-key move to the next control, change tracking on the Checked
' state, and a component license that is validated on construction and released on disposal. The
' snapshot is a nullable Boolean rather than text, and OriginalValue exposes it as a string to
' satisfy the shared interface.
Imports System.ComponentModel
Imports Renbeto.BrireTro.CustomInterface

<ToolboxBitmapAttribute(GetType(CustomRadioButton), "Bitmap.CustomRadioButton.bmp")> _
<LicenseProvider(GetType(Renbeto.LicenseProviderForComponent.LicenseProvider))> _
Public Class CustomRadioButton : Implements IEnterToNextControl, IOriginalValueChanged

    Dim _license As License

    Public Sub New()
        ' InitializeComponent を呼び出して、デザイナでサポートされるようにする必要があります 
        InitializeComponent()

        ' InitializeComponent の後でコンポーネントを初期化します。 
        _license = LicenseManager.Validate(GetType(CustomRadioButton), Me)
    End Sub 'New

    Private Sub CustomRadioButton_Disposed(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Disposed
        If Not _license Is Nothing Then
            _license.Dispose()
            _license = Nothing
        End If
    End Sub

#Region "プロパティ"
    '　IsEnterToNextControl
    Dim _IsEnterToNextControl As Boolean = False
    <Category("カスタム")> _
    <Browsable(True)> _
    <Description("Enterキーで次のコントロールへ移動するかを示す値を取得または設定します。" & _
                 "True：移動する " & _
                 "False：移動しない　" & _
                 "初期値：False")> _
    <DefaultValue(False)> _
    Public Property IsEnterToNextControl() As Boolean Implements IEnterToNextControl.IsEnterToNextControl
        Set(ByVal Value As Boolean)
            _IsEnterToNextControl = Value
        End Set
        Get
            Return _IsEnterToNextControl
        End Get
    End Property

    ' IsOriginalValueChanged
    Dim _IsDisabledChangeColor As Boolean = False
    <Browsable(False)> _
    Public ReadOnly Property IsOriginalValueChanged() As Boolean Implements IOriginalValueChanged.IsOriginalValueChanged
        Get
            IsOriginalValueChanged = False
            ' Without a snapshot the result stays False. Equals receives the boxed snapshot, which
            ' boxes as a plain Boolean, so matching states compare equal.
            If _OriginalValue.HasValue Then
                If Not Me.Checked.Equals(_OriginalValue) Then
                    IsOriginalValueChanged = True
                End If
            End If
        End Get
    End Property

    ' OriginalValue
    Dim _OriginalValue As Nullable(Of Boolean) = Nothing
    <Browsable(False)> _
    Public ReadOnly Property OriginalValue() As String Implements IOriginalValueChanged.OriginalValue
        Get
            ' Returns True or False as text, or Nothing when no snapshot exists.
            Return _OriginalValue?.ToString
        End Get
    End Property
#End Region

#Region "メソッド"
    Public Sub SetOriginalValue() Implements CustomInterface.IOriginalValueChanged.SetOriginalValue
        _OriginalValue = Me.Checked
    End Sub
#End Region

#Region "イベント"
    Protected Overrides Sub OnKeyDown(ByVal e As System.Windows.Forms.KeyEventArgs)
        If e.KeyCode = Keys.Enter AndAlso _
            _IsEnterToNextControl Then

            ' Only Shift alone moves backward; focus wraps at the ends and enters containers.
            Dim forward As Boolean = Not (e.Modifiers = Keys.Shift)
            Me.FindForm().SelectNextControl(Me, forward, True, True, True)

            e.Handled = True
        End If
        ' The base still runs after Enter, so KeyDown handlers see the key.
        MyBase.OnKeyDown(e)
    End Sub

#End Region

End Class
