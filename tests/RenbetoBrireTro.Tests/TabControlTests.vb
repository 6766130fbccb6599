''' <summary>
''' Tests CustomTabControl's page hiding through its default indexer, which takes a page, and tests
''' how its BackColor shows through pages.
''' </summary>
Public Class TabControlTests
    Inherits ControlTest

    <Theory>
    <InlineData("CBD", "DBC", "AD")>
    <InlineData("CBD", "BCD", "AB")>
    Public Sub HiddenPagesComeBackInTheirOwnPlace(ByVal hideOrder As String, ByVal showOrder As String, ByVal afterFirstShown As String)
        Using tab As New CustomTabControl
            Dim pages As New Dictionary(Of Char, TabPage)
            For Each name As Char In "ABCD"
                pages(name) = New TabPage(name)
                tab.TabPages.Add(pages(name))
            Next
            For Each name As Char In hideOrder
                tab(pages(name)) = False
            Next
            Assert.False(tab(pages(hideOrder(0))))
            ' The control's hidePages collection holds one entry per hidden page and is empty once
            ' every page is shown again.
            Assert.Equal(hideOrder.Length, tab.hidePages.Count)

            For Each name As Char In showOrder
                tab(pages(name)) = True
                If name = showOrder(0) Then
                    Assert.Equal(afterFirstShown, String.Concat(tab.TabPages.Cast(Of TabPage).Select(Function(p) p.Text)))
                End If
            Next
            Assert.Equal("ABCD", String.Concat(tab.TabPages.Cast(Of TabPage).Select(Function(p) p.Text)))
            Assert.Empty(tab.hidePages)
        End Using
    End Sub

    <Fact>
    Public Sub BackColorFillsTransparentPagesOnly()
        Using tab As New CustomTabControl With {.BackColor = Color.Lime, .Size = New Size(200, 120)}
            Dim transparent As New TabPage With {.BackColor = Color.Transparent}
            Dim ownColour As New TabPage With {.BackColor = Color.Red}
            tab.TabPages.Add(transparent)
            tab.TabPages.Add(ownColour)
            ' Each page's centre pixel is compared with the expected colour. A transparent page
            ' shows the control's lime BackColor, while a page with its own red colour keeps red.
            For Each pair In {Tuple.Create(transparent, Color.Lime), Tuple.Create(ownColour, Color.Red)}
                Using bmp As New Bitmap(pair.Item1.Width, pair.Item1.Height)
                    pair.Item1.DrawToBitmap(bmp, New Rectangle(Point.Empty, bmp.Size))
                    Assert.Equal(pair.Item2.ToArgb, bmp.GetPixel(bmp.Width \ 2, bmp.Height \ 2).ToArgb)
                End Using
            Next
        End Using
    End Sub
End Class
