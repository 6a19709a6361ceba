Imports ESRI.ArcGIS.esriSystem
Imports RenmeLix.Analysis
Imports RenmeLix.MxExtension
Imports RenmeLix.Utility

''' <summary>The extension as ArcMap loads it: the licence check on enabling, New and Open Analysis.</summary>
Public Class AnalysisLifecycleTests

    <Fact>
    Public Sub Enabling_without_a_licence_is_refused_and_the_commands_stay_off()
        Using host As New HostSession()
            Assert.NotNull(host.Extension)
            Assert.Throws(Of ExtensionStateException)(Sub() host.Extension.State = esriExtensionState.esriESEnabled)
            Assert.Equal(esriExtensionState.esriESDisabled, host.Extension.State)
        End Using
    End Sub

    <Fact>
    Public Sub New_analysis_writes_the_analysis_folder_which_opens_again()
        Using host As New HostSession()
            Dim sPath As String = Path.Combine(host.Folder, "Plan")
            Dim analysis As ICVAnalysis = host.Extension.NewAnalysis(ecv_NewAnalysisMethod.NewBlank, sPath & "\", "Plan", "A test plan", "Today", "As it is", True, Nothing, "", ecv_SaveAnalysis.NoAction)

            Assert.Same(analysis, host.Extension.ActiveAnalysis)
            Assert.True(File.Exists(Path.Combine(sPath, CVInfo.CVMxdName)))
            Assert.True(Directory.Exists(Path.Combine(sPath, CVInfo.CVFGDBName)))
            Assert.True(File.Exists(Path.Combine(sPath, CVInfo.CVXmlName)))

            Dim reopened As ICVAnalysis = host.Extension.OpenAnalysis(sPath)
            Assert.Equal("Plan", reopened.Name)
            Assert.True(reopened.Scenarios.Contains("Today"))
            Assert.Equal("Today", reopened.Document.GetMap(0).Name)
        End Using
    End Sub
End Class
