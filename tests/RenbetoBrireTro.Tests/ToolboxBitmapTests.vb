''' <summary>
''' Checks that each control's ToolboxBitmap attribute yields a 16×16 image. It also checks that the
''' control's assembly embeds a matching bitmap resource. No control is built here, so no licence is
''' needed.
''' </summary>
Public Class ToolboxBitmapTests
    <Theory>
    <InlineData(GetType(CustomMaskedTextBox))>
    <InlineData(GetType(CustomNumericTextBox))>
    <InlineData(GetType(CustomNumericUpDown))>
    <InlineData(GetType(CustomRadioButton))>
    <InlineData(GetType(CustomTabControl))>
    Public Sub EachControlFindsItsEmbeddedBitmap(ByVal control As Type)
        Dim bitmap = CType(System.Attribute.GetCustomAttribute(control, GetType(ToolboxBitmapAttribute)), ToolboxBitmapAttribute)
        Using image As Image = bitmap.GetImage(control)
            Assert.Equal(New Size(16, 16), image.Size)
        End Using
        ' The resource name uses the type's short name, for example
        ' "Renbeto.BrireTro.Bitmap.CustomTabControl.bmp".
        Assert.Contains("Renbeto.BrireTro.Bitmap." & control.Name & ".bmp", control.Assembly.GetManifestResourceNames)
    End Sub
End Class
