Imports System.Windows.Forms
Imports Microsoft.Win32
Imports ESRI.ArcGIS.esriSystem
Imports RenmeLix.MxExtension

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' ArcMap started in-process the way ArcMap.exe's Main starts it (settings, the part's COM
''' registration, the window and its start), with 015's extension as the host loads it, and a
''' fresh temp folder for the test's input and output. The product's install, data and template
''' folders (what the setup program writes in the registry, read once a process) are one temp
''' folder of the test process, removed when it ends.
''' </summary>
Friend NotInheritable Class HostSession
    Implements IDisposable

    Public ReadOnly Folder As String = Path.Combine(Path.GetTempPath(), "mxext_" & Guid.NewGuid().ToString("N"))
    Public ReadOnly App As ArcMap.HostApplication
    Public ReadOnly Extension As MxExtension

    Private Shared ReadOnly InstallFolder As String = MakeInstallFolder()

    Private Shared Function MakeInstallFolder() As String
        Dim sFolder As String = Path.Combine(Path.GetTempPath(), "mxext-install-" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(Path.Combine(sFolder, "DecisionTools"))
        Dim oldData, oldInstall, oldTemplate As Object
        Using data As RegistryKey = Registry.LocalMachine.CreateSubKey(RenmeLix.Utility.CVInfo.CVRegProductKey)
            oldData = data.GetValue("dataDir")
            data.SetValue("dataDir", sFolder)
        End Using
        Using product As RegistryKey = Registry.LocalMachine.CreateSubKey(RenmeLix.Utility.CVInfo.S360RegProductKey)
            oldInstall = product.GetValue("installDir")
            oldTemplate = product.GetValue("TemplateDir")
            product.SetValue("installDir", sFolder)
            product.SetValue("TemplateDir", sFolder)
        End Using
        ' at the end of the process, or of the domain a next session ran in (ToolConfiguration.InNextSession)
        Dim cleanUp As EventHandler =
            Sub()
                Using data As RegistryKey = Registry.LocalMachine.CreateSubKey(RenmeLix.Utility.CVInfo.CVRegProductKey)
                    Restore(data, "dataDir", oldData)
                End Using
                Using product As RegistryKey = Registry.LocalMachine.CreateSubKey(RenmeLix.Utility.CVInfo.S360RegProductKey)
                    Restore(product, "installDir", oldInstall)
                    Restore(product, "TemplateDir", oldTemplate)
                End Using
                Try
                    Directory.Delete(sFolder, True)
                Catch
                End Try
            End Sub
        AddHandler AppDomain.CurrentDomain.ProcessExit, cleanUp
        AddHandler AppDomain.CurrentDomain.DomainUnload, cleanUp
        Return sFolder
    End Function

    Private Shared Sub Restore(ByVal key As RegistryKey, ByVal name As String, ByVal value As Object)
        If value Is Nothing Then key.DeleteValue(name, False) Else key.SetValue(name, value)
    End Sub

    ''' <param name="scene">Start the host as ArcScene (ArcMap.exe --scene); it then has no MxExtension.</param>
    Public Sub New(Optional ByVal scene As Boolean = False)
        Directory.CreateDirectory(Folder)
        Directory.CreateDirectory(InstallFolder)
        ArcMap.HostSettings.Install()
        ArcMap.PartRegistration.Register(GetType(MxExtension).Assembly)
        ' 004's classes too (its configuration settings), as ArcMap.exe registers every part it loads
        ArcMap.PartRegistration.Register(GetType(RenmeLix.Analysis.CVConfigurationManager).Assembly)
        ESRI.ArcGIS.Framework.AppROTClass.Launcher = AddressOf ArcMap.HostApplication.Launch
        App = ArcMap.HostApplication.Create(scene)
        App.Show()
        App.StartUp(Nothing, New List(Of String), False)
        Dim uid As New UIDClass
        uid.Value = MxExtension.ProgId
        Extension = CType(App.FindExtensionByCLSID(uid), MxExtension)
    End Sub

    ''' <summary>A window the host started itself (ArcScene started by View in ArcScene); it has no MxExtension.</summary>
    Public Sub New(ByVal started As ArcMap.HostApplication)
        App = started
    End Sub

    ''' <summary>A command of the parts, created as ArcMap creates it (OnCreate with the application).</summary>
    Public Function Command(Of T As {ESRI.ArcGIS.SystemUI.ICommand, New})() As T
        Dim cmd As New T
        cmd.OnCreate(App)
        Return cmd
    End Function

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
