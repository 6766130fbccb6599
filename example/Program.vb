''' <summary>
''' Opens one form holding one of each custom control, each with Enter-to-next-control turned on
''' except the tab control, and stacks them down the left edge. The numeric box also shows thousands
''' separators and two decimal places, and the tab control gets three pages.
''' </summary>
Module Program
    Sub Main()
        Application.Run(New ExampleForm)
    End Sub
End Module

Public Class ExampleForm
    Inherits Form

    Public Sub New()
        Text = "Renbeto.BrireTro example"
        ClientSize = New Size(320, 330)
        Dim masked As New CustomMaskedTextBox With {.IsEnterToNextControl = True}
        Dim numeric As New CustomNumericTextBox With {.IsEnterToNextControl = True, .IsThousandsSeparator = True, .DecimalPlaces = 2}
        Dim upDown As New CustomNumericUpDown With {.IsEnterToNextControl = True}
        Dim radio1 As New CustomRadioButton With {.IsEnterToNextControl = True, .Text = "One", .Checked = True}
        Dim radio2 As New CustomRadioButton With {.IsEnterToNextControl = True, .Text = "Two"}
        Dim tab As New CustomTabControl With {.Size = New Size(300, 120)}
        For i As Integer = 1 To 3
            tab.TabPages.Add(New TabPage("Page " & i))
        Next
        Dim y As Integer = 10
        ' Each control is placed 10 pixels below the one before it. The first sits at y = 10, and
        ' the second at 10 + the first control's height + 10.
        For Each c As Control In New Control() {masked, numeric, upDown, radio1, radio2, tab}
            c.Location = New Point(10, y)
            Controls.Add(c)
            y += c.Height + 10
        Next
    End Sub
End Class
