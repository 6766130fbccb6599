' Lets tab pages be hidden and later shown again at their former position, and paints a chosen
' background behind pages whose BackColor is Transparent. Hiding removes a page from TabPages and
' records it in _hidePages with its index among all pages, hidden ones included. Showing removes
' that record and converts the index back into a position among the pages still visible. The
' default indexer is the public entry point for both directions, and pages stay with this control
' while hidden, so disposal releases them.
Imports System.ComponentModel

<LicenseProvider(GetType(Renbeto.LicenseProviderForComponent.LicenseProvider)), _
 ToolboxBitmapAttribute(GetType(CustomTabControl), "Bitmap.CustomTabControl.bmp")> _
Public Class CustomTabControl
    Dim _license As License = Nothing
    ''' <summary>
    ''' Hidden pages, each with its index among all pages; hidePages exposes this list directly, so
    ''' changes made through it affect PageShow and PageHide.
    ''' </summary>
    Dim _hidePages As New List(Of HideTabPage)
    Dim _BackColor As Color = System.Drawing.SystemColors.Control

    Public Sub New()
        ' コンポーネントデザイナの場合、これが必要です。
        InitializeComponent()

        ' 初期化処理を InitializeComponent() の後に追加します。
        _license = LicenseManager.Validate(GetType(CustomTabControl), Me)
    End Sub 'New

    Private Sub CustomTabControl_Disposed(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Disposed
        If Not _license Is Nothing Then
            _license.Dispose()
            _license = Nothing
        End If
        ' Hidden pages are out of TabPages, so the base does not dispose of them.
        For Each hp As HideTabPage In _hidePages
            hp.Page.Dispose()
        Next
    End Sub

#Region "プロパティ"
    ' hidePages
    Public ReadOnly Property hidePages() As List(Of HideTabPage)
        Get
            Return _hidePages
        End Get
    End Property

    ' VisibleTabPage
    Default Public Property VisibleTabPage(ByVal page As TabPage) As Boolean
        Set(ByVal value As Boolean)
            ' Assigning True or False through the default indexer shows or hides the page;
            ' repeating an assignment has no effect.
            If value Then
                PageShow(page)
            Else
                PageHide(page)
            End If
        End Set
        Get
            ' True for any page not in the hidden list, including a page that belongs to no tab
            ' control.
            For i As Integer = 0 To _hidePages.Count - 1
                If page.Equals(_hidePages(i).Page) Then
                    Return False
                End If
            Next
            Return True
        End Get
    End Property

    ' BackColor
    <Category("カスタム")> _
    <Description("コントロールの背景色を取得および設定します。各TabPageのBackColorがTransparentの場合のみ、このプロパティで設定されたカラーが各TabPageの背景色に設定されます。既定値はSystem.Drawing.SystemColors.Controlです。")> _
    <DefaultValue(GetType(Color), "Control")> _
    <Browsable(True)> _
    Public Overloads Property BackColor() As Color
        Set(ByVal value As Color)
            ' Only stored; this shadows the base BackColor and triggers no repaint, so it takes
            ' effect the next time a transparent page paints.
            _BackColor = value
        End Set
        Get
            Return _BackColor
        End Get
    End Property
#End Region

#Region "メソッド"
    ' OnControlAdded
    Protected Overrides Sub OnControlAdded(ByVal e As System.Windows.Forms.ControlEventArgs)
        ' Every added control gets the handler once, also when a hidden page is shown again.
        ' TabPage_Paint casts sender to TabPage.
        RemoveHandler e.Control.Paint, AddressOf TabPage_Paint
        AddHandler e.Control.Paint, AddressOf TabPage_Paint
        MyBase.OnControlAdded(e)
    End Sub
#End Region

#Region "非公開"
    Private Sub PageShow(ByVal page As TabPage)
        Dim HPage As HideTabPage = Nothing
        For i As Integer = 0 To _hidePages.Count - 1
            If page.Equals(_hidePages(i).Page) Then
                HPage = _hidePages(i)
                Exit For
            End If
        Next

        ' Pages that are not hidden are ignored.
        If HPage Is Nothing Then
            Exit Sub
        End If

        Me._hidePages.Remove(HPage)

        ' Each page still hidden at or before the stored index shifts the position left by one.
        ' Example: with A B C D and both B and C hidden, showing C (index 2) subtracts 1 for B and
        ' inserts at 1, giving A C D.
        Dim resultIndex As Integer = HPage.Index
        For i As Integer = 0 To _hidePages.Count - 1
            If _hidePages(i).Index <= HPage.Index Then
                resultIndex -= 1
            End If
        Next
        If resultIndex < 0 Then
            resultIndex = 0
        End If

        Me.TabPages.Insert(resultIndex, page)
    End Sub

    Private Sub PageHide(ByVal page As TabPage)

        For i As Integer = 0 To _hidePages.Count - 1
            If page.Equals(_hidePages(i).Page) Then
                ' A page that is already hidden keeps its existing record.
                Exit Sub
            End If
        Next

        ' Stays 0 if the page is not found in TabPages.
        Dim index As Integer

        For i As Integer = 0 To TabPages.Count - 1
            If Me.TabPages(i).Equals(page) Then
                index = i
                Exit For
            End If
        Next

        TabPages.Remove(page)

        ' Turns the visible position into a full index, walking the hidden pages in ascending
        ' Index order. Example: with B (1) hidden, hiding C at visible position 1 in A C D stores 2.
        _hidePages.Sort(Function(a, b) a.Index.CompareTo(b.Index))
        For i As Integer = 0 To _hidePages.Count - 1
            If _hidePages(i).Index <= index Then
                index += 1
            End If
        Next
        Me._hidePages.Add(New HideTabPage(index, page))

    End Sub

    Private Sub TabPage_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs)
        If CType(sender, TabPage).BackColor = System.Drawing.Color.Transparent Then
            Using br As New SolidBrush(Me._BackColor)
                ' Fills only the area being repainted.
                e.Graphics.FillRectangle(br, e.ClipRectangle)
            End Using
        End If
    End Sub

#End Region

    Public Class HideTabPage
        ''' <summary>
        ''' Position among all pages, counting hidden ones, at the time the page was hidden.
        ''' </summary>
        Public Index As Integer
        Public Page As TabPage
        Public Sub New(ByVal index As Integer, ByVal page As TabPage)
            Me.Index = index
            Me.Page = page
        End Sub
    End Class
End Class
