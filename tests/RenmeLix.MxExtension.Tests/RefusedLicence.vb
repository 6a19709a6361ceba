''' <summary>
''' A network licence at the licence server stand-in of this machine, which refuses every request; the
''' licence setting the machine had is put back when the scope ends.
''' </summary>
Friend NotInheritable Class RefusedLicence
    Implements IDisposable

    Private ReadOnly _server As New LicenseServer.RefusingLicenseServer
    Private ReadOnly _saved As RenmeLix.License.LicenseRegistrySettings = RenmeLix.License.LicenseRegistry.ReadLicenseSetting()

    Public Sub New()
        _server.StartLisen(0)
        RenmeLix.License.LicenseRegistry.SaveLicenseSetting(New RenmeLix.License.LicenseRegistrySettings With {
            .Type = RenmeLix.License.ecv_LicType.Network, .ServerName = "localhost", .ServerPort = _server.Port, .File = ""})
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        _server.Shutdown()
        If _saved Is Nothing Then
            Microsoft.Win32.Registry.LocalMachine.DeleteSubKeyTree(RenmeLix.License.LicenseRegistry.LicenseKey, False)
        Else
            RenmeLix.License.LicenseRegistry.SaveLicenseSetting(_saved)
        End If
    End Sub
End Class
