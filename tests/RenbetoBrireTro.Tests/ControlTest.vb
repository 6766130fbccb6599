<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Grants the licence stand-in's switch, as every test of the controls starts behind the licence
''' check, and drives a shown form with real keys through xdotool.
''' </summary>
Public MustInherit Class ControlTest
    Public Sub New()
        Renbeto.LicenseProviderForComponent.LicenseProvider.Granted = True
    End Sub

    ''' <summary>
    ''' Shows the form and gives its window the X input focus, so that the keys reach it.
    ''' </summary>
    Protected Shared Sub ShowForm(ByVal f As Form)
        f.Text = "RenbetoBrireTro" & Guid.NewGuid.ToString("N")
        f.Show()
        Application.DoEvents()
        Xdo("search --name " & f.Text & " windowfocus --sync")
    End Sub

    ''' <summary>
    ''' Runs xdotool with the arguments, e.g. "key shift+Return", then lets the form handle the
    ''' events.
    ''' </summary>
    Protected Shared Sub Xdo(ByVal args As String)
        Using p As Process = Process.Start(New ProcessStartInfo("xdotool", args) With {.UseShellExecute = False})
            p.WaitForExit(10000)
        End Using
        Dim until As Date = Date.Now.AddMilliseconds(300)
        Do While Date.Now < until
            Application.DoEvents()
            Threading.Thread.Sleep(10)
        Loop
    End Sub
End Class
