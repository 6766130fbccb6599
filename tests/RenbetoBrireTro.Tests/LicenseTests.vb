''' <summary>
''' Sets the provider's Granted flag to check that each control validates a licence for its own type
''' when it is built. The test also checks that the control releases that licence on Dispose.
''' </summary>
Public Class LicenseTests
    Inherits ControlTest

    Shared ReadOnly Controls As New Dictionary(Of Type, Func(Of Control)) From {
        {GetType(CustomMaskedTextBox), Function() New CustomMaskedTextBox},
        {GetType(CustomNumericTextBox), Function() New CustomNumericTextBox},
        {GetType(CustomNumericUpDown), Function() New CustomNumericUpDown},
        {GetType(CustomRadioButton), Function() New CustomRadioButton},
        {GetType(CustomTabControl), Function() New CustomTabControl}}

    <Fact>
    Public Sub EachControlValidatesItsOwnLicenceAndDisposesOfIt()
        ' With Granted false, the provider returns no licence, so each constructor throws a
        ' LicenseException. That exception names the control's own type.
        Renbeto.LicenseProviderForComponent.LicenseProvider.Granted = False
        Try
            For Each pair In Controls
                Dim ex = Assert.Throws(Of ComponentModel.LicenseException)(Function() pair.Value.Invoke())
                Assert.Equal(pair.Key, ex.LicensedType)
            Next
        Finally
            ' Granted is shared state, and other tests rely on it being true, so it is restored
            ' even when an assertion fails.
            Renbeto.LicenseProviderForComponent.LicenseProvider.Granted = True
        End Try

        For Each pair In Controls
            Dim c As Control = pair.Value.Invoke()
            ' The private _license field is read by reflection. It must be set after construction
            ' and Nothing after Dispose.
            Dim license As Reflection.FieldInfo = pair.Key.GetField("_license", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic)
            Assert.NotNull(license.GetValue(c))
            c.Dispose()
            Assert.Null(license.GetValue(c))
        Next
    End Sub
End Class
