' Stand-in for the maker's licensing library, which can't be had here. It always refuses:
' GetLicense returns Nothing, so LicenseManager.Validate throws LicenseException. Only a test's
' own call may set Granted, which the test project alone sees through InternalsVisibleTo.
Public Class LicenseProvider
    Inherits System.ComponentModel.LicenseProvider

    Friend Shared Granted As Boolean = False

    Public Overrides Function GetLicense(ByVal context As LicenseContext, ByVal type As Type, ByVal instance As Object, ByVal allowExceptions As Boolean) As License
        If Not Granted Then
            Return Nothing
        End If
        Return New ComponentLicense()
    End Function

    Private Class ComponentLicense
        Inherits License

        Public Overrides ReadOnly Property LicenseKey() As String
            Get
                Return String.Empty
            End Get
        End Property

        ' The stand-in's licence holds nothing to release.
        Public Overrides Sub Dispose()
        End Sub
    End Class
End Class
