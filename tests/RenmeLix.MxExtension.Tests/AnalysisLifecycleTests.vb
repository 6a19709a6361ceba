Imports System.Linq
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
            Assert.False(reopened.Dirty)
            Assert.True(reopened.Scenarios.Contains("Today"))
            Assert.Equal("Today", reopened.Document.GetMap(0).Name)
        End Using
    End Sub

    <Fact>
    Public Sub Save_as_with_the_charts_window_open_lets_go_of_the_first_analysis()
        Using host As New HostSession()
            Dim first As ICVAnalysis = host.Extension.NewAnalysis(ecv_NewAnalysisMethod.NewBlank, Path.Combine(host.Folder, "First"), "First", "", "Base", "", True, Nothing, "", ecv_SaveAnalysis.NoAction)
            first.Charts.NewChart("Homes", ecv_ChartType.Column)
            host.Extension.FormsManager.ShowForm(ecv_Form.Charts)

            ' Save Analysis As: the windows let go of the analysis whose session ends (its charts were shown again on a disposed analysis).
            Dim saved As ICVAnalysis = Nothing
            Dim answers As ModalAnswers = ModalAnswers.Run(Sub() saved = host.Extension.NewAnalysis(ecv_NewAnalysisMethod.UseCurrentMap, Path.Combine(host.Folder, "Saved"), "Saved", "", "Base", "", True, Nothing, "", ecv_SaveAnalysis.Saved))
            Assert.True(saved IsNot Nothing, String.Join(Environment.NewLine, answers.Seen))
            Assert.Empty(answers.Seen)
            Assert.Same(saved, host.Extension.ActiveAnalysis)
        End Using
    End Sub

    ''' <summary>Answers a question by its button.</summary>
    Private Shared Function Press(ByVal sButton As String) As Func(Of System.Windows.Forms.Form, Boolean)
        Return Function(f)
                   CType(DataViewPresentTests.FindControl(f, sButton), System.Windows.Forms.Button).PerformClick()
                   Return True
               End Function
    End Function

    <Fact>
    Public Sub File_save_saves_the_analysis_and_closing_it_with_changes_asks_first()
        Using host As New HostSession()
            Dim sPath As String = Path.Combine(host.Folder, "Plan")
            Dim plan As ICVAnalysis = host.Extension.NewAnalysis(ecv_NewAnalysisMethod.NewBlank, sPath, "Plan", "", "Base", "", True, Nothing, "", ecv_SaveAnalysis.NoAction)
            Dim fileMenu As System.Windows.Forms.ToolStripMenuItem = host.App.MainMenuStrip.Items.OfType(Of System.Windows.Forms.ToolStripMenuItem).First(Function(m) m.Text = "&File")
            Dim fileNew As System.Windows.Forms.ToolStripItem = fileMenu.DropDownItems.OfType(Of System.Windows.Forms.ToolStripItem).First(Function(i) i.Text = "&New")
            ' A change, File > Save, then File > New (nothing left to ask) and reopen: the change is kept.
            plan.Assumptions.NewAssumption("Rate", ecv_RangeType.Continuous, False)
            fileMenu.DropDownItems.OfType(Of System.Windows.Forms.ToolStripItem).First(Function(i) i.Text = "&Save").PerformClick()
            Dim answers As ModalAnswers = ModalAnswers.Run(AddressOf fileNew.PerformClick)
            Assert.Empty(answers.Seen)
            plan = host.Extension.OpenAnalysis(sPath)
            Assert.True(plan.Assumptions.Contains("Rate"))

            ' A change, then File > New: the question comes; Cancel keeps the analysis open, Yes saves it.
            plan.Assumptions.NewAssumption("Growth", ecv_RangeType.Continuous, False)
            answers = ModalAnswers.Run(AddressOf fileNew.PerformClick, Press("Cancel"))
            Assert.True(answers.Has("MessageBox", "Save the changes to the analysis Plan?"), String.Join(Environment.NewLine, answers.Seen))
            Assert.Same(plan, host.Extension.ActiveAnalysis)
            answers = ModalAnswers.Run(AddressOf fileNew.PerformClick, Press("Yes"))
            Assert.Equal(1, answers.Seen.Count)
            Assert.Null(host.Extension.ActiveAnalysis)
            Assert.True(host.Extension.OpenAnalysis(sPath).Assumptions.Contains("Growth"))
        End Using
    End Sub

    <Fact>
    Public Sub New_analysis_from_the_current_map_keeps_its_layers_in_the_base_scenario()
        Using host As New HostSession()
            MapInput.AddLayers(host.Folder, host.App.HostDoc.FocusMap)
            Dim sPath As String = Path.Combine(host.Folder, "Town")
            host.Extension.NewAnalysis(ecv_NewAnalysisMethod.UseCurrentMap, sPath, "Town", "", "Base", "", True, Nothing, "", ecv_SaveAnalysis.NoAction)

            Dim reopened As ICVAnalysis = host.Extension.OpenAnalysis(sPath)
            Dim map As ESRI.ArcGIS.Carto.IMap = CType(reopened.Scenarios("Base").Map, ESRI.ArcGIS.Carto.IMap)
            Assert.Equal(2, map.LayerCount)
            ' ArcMap lists the layers top first: wells was added last, above parcels.
            Dim parcels As ESRI.ArcGIS.Carto.IFeatureLayer = CType(map.get_Layer(1), ESRI.ArcGIS.Carto.IFeatureLayer)
            Assert.Equal("parcels", parcels.Name)
            Assert.Equal(2, parcels.FeatureClass.FeatureCount(Nothing))
        End Using
    End Sub
End Class

