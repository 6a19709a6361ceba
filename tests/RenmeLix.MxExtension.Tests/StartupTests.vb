Imports Microsoft.Win32
Imports ESRI.ArcGIS.esriSystem
Imports RenmeLix.MxExtension
Imports System.Linq

''' <summary>
''' The start-up as the launcher (030) sets it up: ArcMap shows the WelcomeToCV startup dialog,
''' whose initial command (StartCmd2) enables the extension; without a licence that is refused
''' quietly and the launcher is told the start is over (StartingUp = 0).
''' </summary>
Public Class StartupTests

    <Fact>
    Public Sub Startup_dialog_runs_the_start_command_behind_the_licence_check()
        Using host As New HostSession()
            Using product As RegistryKey = Registry.CurrentUser.CreateSubKey(RenmeLix.Utility.CVInfo.S360RegProductKey)
                product.SetValue("StartingUp", 1)
            End Using
            Using settings As RegistryKey = Registry.LocalMachine.CreateSubKey(ArcMap.HostSettings.SettingsKey)
                settings.SetValue("StartupProgID", CVStartup.ProgID)
                settings.SetValue("ShowStartup", 1)
            End Using
            Try
                Dim app As ArcMap.HostApplication = ArcMap.HostApplication.Create(False)
                Try
                    app.Show()
                    app.StartUp(Nothing, New List(Of String), True)
                    Dim uid As New UIDClass
                    uid.Value = MxExtension.ProgId
                    Dim ext As MxExtension = CType(app.FindExtensionByCLSID(uid), MxExtension)
                    Assert.Equal(esriExtensionState.esriESDisabled, ext.State)
                    Assert.Null(ext.ActiveAnalysis)
                    Using product As RegistryKey = Registry.CurrentUser.OpenSubKey(RenmeLix.Utility.CVInfo.S360RegProductKey)
                        Assert.Equal(0, Convert.ToInt32(product.GetValue("StartingUp")))
                    End Using
                    ext.Shutdown()
                Finally
                    app.Dispose()
                End Try
            Finally
                Using settings As RegistryKey = Registry.LocalMachine.CreateSubKey(ArcMap.HostSettings.SettingsKey)
                    settings.SetValue("ShowStartup", 0)
                End Using
                Using product As RegistryKey = Registry.CurrentUser.CreateSubKey(RenmeLix.Utility.CVInfo.S360RegProductKey)
                    product.DeleteValue("StartingUp", False)
                End Using
            End Try
        End Using
    End Sub
End Class

''' <summary>The main dockable window as ArcMap creates it at start.</summary>
Public Class DockableWindowTests

    <Fact>
    Public Sub The_main_dockable_window_hosts_the_management_and_view_panels()
        Using host As New HostSession()
            Dim uid As New UIDClass
            uid.Value = CVDockableWindow.ProgID
            Dim win As ESRI.ArcGIS.Framework.IDockableWindow = CType(host.App, ESRI.ArcGIS.Framework.IDockableWindowManager).GetDockableWindow(uid)
            Dim tabs As System.Windows.Forms.TabControl = CType(win.UserData, System.Windows.Forms.TabControl)
            Assert.Equal(2, tabs.TabPages.Count)
            Assert.IsType(Of CVAnalysisManagementPanel)(tabs.TabPages(0).Controls(0))
            Assert.IsType(Of CVAnalysisViewPanel)(tabs.TabPages(1).Controls(0))
        End Using
    End Sub
End Class

''' <summary>005's windows opened through the extension's forms manager on an open analysis.</summary>
Public Class FormsManagerTests

    <Fact>
    Public Sub The_forms_manager_opens_the_assumptions_grid_of_the_active_analysis()
        Using host As New HostSession()
            host.Extension.NewAnalysis(RenmeLix.Analysis.ecv_NewAnalysisMethod.NewBlank, Path.Combine(host.Folder, "Grid"), "Grid", "", "Base", "", True, Nothing, "", RenmeLix.Analysis.ecv_SaveAnalysis.NoAction)
            Dim fm As RenmeLix.Analysis.ICVFormsManager = host.Extension.FormsManager
            fm.ShowForm(RenmeLix.Analysis.ecv_Form.AssumptionsGrid)
            Try
                Assert.True(fm.IsFormVisible(RenmeLix.Analysis.ecv_Form.AssumptionsGrid))
                Assert.IsType(Of RenmeLix.AnalysisUI.AssumptionsGrid)(fm.GetForm(RenmeLix.Analysis.ecv_Form.AssumptionsGrid))
            Finally
                fm.HideForm(RenmeLix.Analysis.ecv_Form.AssumptionsGrid)
            End Try
        End Using
    End Sub
End Class

''' <summary>Convert to File Geodatabase on an analysis kept in a personal geodatabase.</summary>
Public Class ConvertToFGDBTests

    <Fact>
    Public Sub Converting_moves_the_analysis_to_a_file_geodatabase_that_opens_again()
        Using host As New HostSession()
            Dim sPath As String = Path.Combine(host.Folder, "Old")
            Dim analysis As RenmeLix.Analysis.ICVAnalysis = host.Extension.NewAnalysis(RenmeLix.Analysis.ecv_NewAnalysisMethod.NewBlank, sPath, "Old", "", "Base", "", False, Nothing, "", RenmeLix.Analysis.ecv_SaveAnalysis.NoAction)
            Assert.True(analysis.UsesAccessGDB)

            ' The closing message is answered as a user would.
            Using closer As New System.Windows.Forms.Timer With {.Interval = 200}
                AddHandler closer.Tick, Sub()
                                            For Each f As System.Windows.Forms.Form In New List(Of System.Windows.Forms.Form)(System.Windows.Forms.Application.OpenForms.Cast(Of System.Windows.Forms.Form))
                                                If f.Modal Then f.Close()
                                            Next
                                        End Sub
                closer.Start()
                Call New FileGDBConverter(Nothing).ConvertToFileGDB(analysis)
            End Using

            Assert.False(analysis.UsesAccessGDB)
            Assert.True(Directory.Exists(Path.Combine(sPath, RenmeLix.Utility.CVInfo.CVFGDBName)))
            Assert.False(host.Extension.OpenAnalysis(sPath).UsesAccessGDB)
        End Using
    End Sub
End Class

''' <summary>
''' ArcMap.exe started as the README starts it, on a machine where the product's setup has not run
''' (a machine registry and a home of its own): the product finds its folders and every command bar
''' builds, so the start gets as far as the --run command, with no registry error on the way.
''' </summary>
Public Class CleanStartTests

    <Fact>
    Public Sub ArcMap_starts_on_a_machine_where_setup_has_not_run()
        Dim machine As String = Path.Combine(Path.GetTempPath(), "clean-machine-" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(Path.Combine(machine, "home"))
        Dim exe As String = Path.Combine(Path.GetDirectoryName(GetType(ArcMap.HostSettings).Assembly.Location), "ArcMap.exe")
        Dim info As New ProcessStartInfo(Process.GetCurrentProcess().MainModule.FileName, """" & exe & """ --run " & CVSelectChartCmd.ProgId) With {
            .UseShellExecute = False, .RedirectStandardError = True, .RedirectStandardOutput = True}
        info.EnvironmentVariables("MONO_REGISTRY_PATH") = Path.Combine(machine, "registry")
        info.EnvironmentVariables("HOME") = Path.Combine(machine, "home")
        Dim lines As New List(Of String)
        Using arcmap As Process = Process.Start(info)
            AddHandler arcmap.ErrorDataReceived, Sub(s, e)
                                                     SyncLock lines
                                                         lines.Add(e.Data)
                                                     End SyncLock
                                                 End Sub
            arcmap.BeginErrorReadLine()
            Dim started As Boolean = False
            For i As Integer = 1 To 120
                Threading.Thread.Sleep(500)
                SyncLock lines
                    started = lines.Any(Function(l) l IsNot Nothing AndAlso l.Contains("--run"))
                End SyncLock
                If started Then Exit For
            Next
            If Not arcmap.HasExited Then arcmap.Kill()
            arcmap.WaitForExit()
            SyncLock lines
                ' the command needs a selected chart element, so the host reports it not enabled
                Assert.True(started, "the start did not get to --run: " & String.Join(Environment.NewLine, lines))
                Assert.DoesNotContain(lines, Function(l) l IsNot Nothing AndAlso (l.Contains("cannot create") OrElse l.Contains("failed")))
            End SyncLock
        End Using
        Directory.Delete(machine, True)
    End Sub
End Class

''' <summary>Help contents: the help viewer is a Windows DLL (hhctrl.ocx); without it the command fails.</summary>
Public Class HelpTests

    <Fact>
    Public Sub Help_contents_fails_without_the_help_viewer()
        Using host As New HostSession()
            Dim cmd As New CVHelpContentsCmd()
            cmd.OnCreate(host.App)
            Assert.Throws(Of DllNotFoundException)(Sub() cmd.OnClick())
        End Using
    End Sub
End Class
