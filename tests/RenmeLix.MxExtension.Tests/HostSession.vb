Imports System.Windows.Forms
Imports ESRI.ArcGIS.esriSystem
Imports RenmeLix.MxExtension

''' <summary>
''' ArcMap started in-process the way ArcMap.exe's Main starts it (settings, the part's COM
''' registration, the window and its start), with 015's extension as the host loads it, and a
''' fresh temp folder for the test's input and output.
''' </summary>
Friend NotInheritable Class HostSession
    Implements IDisposable

    Public ReadOnly Folder As String = Path.Combine(Path.GetTempPath(), "mxext_" & Guid.NewGuid().ToString("N"))
    Public ReadOnly App As ArcMap.HostApplication
    Public ReadOnly Extension As MxExtension

    Public Sub New()
        Directory.CreateDirectory(Folder)
        ArcMap.HostSettings.Install()
        ArcMap.PartRegistration.Register(GetType(MxExtension).Assembly)
        App = ArcMap.HostApplication.Create(False)
        App.Show()
        App.StartUp(Nothing, New List(Of String), False)
        Dim uid As New UIDClass
        uid.Value = MxExtension.ProgId
        Extension = CType(App.FindExtensionByCLSID(uid), MxExtension)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Try
            Extension.Shutdown()
        Catch
        End Try
        App.Dispose()
        Try
            Directory.Delete(Folder, True)
        Catch
        End Try
    End Sub
End Class
