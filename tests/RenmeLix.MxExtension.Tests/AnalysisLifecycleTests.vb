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

    ''' <summary>Town's Plan Rate set from 5 to 8 as the assumptions window sets it: the parcels' HOMES are written at once.</summary>
    Private Shared Sub ChangeRate(ByVal town As ICVAnalysis)
        Dim rate As ICVAssumption = town.Assumptions("Rate")
        rate.SetValue(town.Scenarios("Plan"), New CVValue(8.0))
        town.CurrentExecutionConditions = ecv_FormulaExecutionCondition.Forced
        CType(town, CVAnalysis).AssumptionChanged(rate, town.Scenarios("Plan"))
        Assert.Equal({16.0, 16.0}, AnalysisCopyTests.Homes(town, "Plan"))
    End Sub

    ''' <summary>The welcome window's recent analysis of that name clicked; the question answered by its button.</summary>
    Private Shared Function OpenRecent(ByVal sName As String, ByVal sButton As String) As Func(Of System.Windows.Forms.Form, Boolean)
        Return Function(f)
                   If TypeOf f IsNot RenmeLix.AnalysisUI.WelcomeToCV Then Return Press(sButton)(f)
                   Dim link As System.Windows.Forms.LinkLabel = CType(DataViewPresentTests.FindControl(f, sName), System.Windows.Forms.LinkLabel)
                   GetType(System.Windows.Forms.LinkLabel).GetMethod("OnLinkClicked", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(link, New Object() {New System.Windows.Forms.LinkLabelLinkClickedEventArgs(link.Links(0))})
                   Return True
               End Function
    End Function

    <Fact>
    Public Sub Open_analysis_asks_first_about_the_changed_analysis()
        Using host As New HostSession()
            host.Extension.NewAnalysis(ecv_NewAnalysisMethod.NewBlank, Path.Combine(host.Folder, "Other"), "Other", "", "Base", "", True, Nothing, "", ecv_SaveAnalysis.NoAction)
            Dim town As ICVAnalysis = AnalysisCopyTests.Town(host)
            Dim sTown As String = town.Path
            ChangeRate(town)
            Dim cmd As CVOpenAnalysisCmd = host.Command(Of CVOpenAnalysisCmd)()
            ' Open Analysis, the recent Other picked after its files were moved away: it is no analysis, nothing is asked, and Town stays open as it stands.
            Dim sOther As String = Path.Combine(host.Folder, "Other")
            Directory.Move(sOther, sOther & " away")
            Directory.CreateDirectory(sOther)
            Dim answers As ModalAnswers = ModalAnswers.Run(AddressOf cmd.OnClick, Function(f) TypeOf f Is RenmeLix.AnalysisUI.WelcomeToCV AndAlso OpenRecent("Other", "")(f))
            Assert.True(answers.Has("MessageBox", "Not a valid Scenario 360 analysis path.") AndAlso answers.Seen.Count = 2, String.Join(Environment.NewLine, answers.Seen))
            Assert.Same(town, host.Extension.ActiveAnalysis)
            Assert.Equal({16.0, 16.0}, AnalysisCopyTests.Homes(town, "Plan"))
            Directory.Delete(sOther)
            Directory.Move(sOther & " away", sOther)
            ' Back in place, Other picked: Cancel keeps Town open as it stands and opens nothing.
            answers = ModalAnswers.Run(AddressOf cmd.OnClick, OpenRecent("Other", "Cancel"))
            Assert.True(answers.Has("MessageBox", "Save the changes to the analysis Town?"), String.Join(Environment.NewLine, answers.Seen))
            Assert.Same(town, host.Extension.ActiveAnalysis)
            Assert.Equal({16.0, 16.0}, AnalysisCopyTests.Homes(town, "Plan"))
            ' Again, Yes: asked once, Town is saved and Other opens.
            answers = ModalAnswers.Run(AddressOf cmd.OnClick, OpenRecent("Other", "Yes"))
            Assert.True(answers.Seen.Count = 2, String.Join(Environment.NewLine, answers.Seen))
            Assert.Equal("Other", host.Extension.ActiveAnalysis.Name)
            town = host.Extension.OpenAnalysis(sTown)
            Assert.Equal(8.0, town.Assumptions("Rate").GetValue(town.Scenarios("Plan")).AsNumber())
        End Using
    End Sub

    ''' <summary>
    ''' The welcome window's browse button; in the browser, the folder sFolder beside the start folder (which is
    ''' selected) is opened, the node sPick in it (or the folder itself) picked, sTyped typed into the box if given and
    ''' OK clicked. OK's state on the start folder and on the pick is noted; a browser still open is then closed, so is
    ''' the welcome window again and any message.
    ''' </summary>
    Private Shared Function BrowseTo(ByVal sFolder As String, ByVal sPick As String, ByVal okOn As List(Of Boolean), Optional ByVal sTyped As String = Nothing) As Func(Of System.Windows.Forms.Form, Boolean)
        Dim welcomed As Boolean = False
        Return Function(f)
                   Dim tree As System.Windows.Forms.TreeView = TryCast(DataViewPresentTests.FindControl(f, "treeFolders"), System.Windows.Forms.TreeView)
                   Dim ok As System.Windows.Forms.Button = CType(DataViewPresentTests.FindControl(f, If(tree Is Nothing, "btnBrowse", "btnOK")), System.Windows.Forms.Button)
                   If tree Is Nothing Then
                       If welcomed Then Return False
                       welcomed = True
                   Else
                       okOn.Add(ok.Enabled)
                       Dim folder As System.Windows.Forms.TreeNode = tree.SelectedNode.Parent.Nodes.Cast(Of System.Windows.Forms.TreeNode).First(Function(n) n.Text = Path.GetFileName(sFolder))
                       folder.Expand()
                       tree.SelectedNode = If(sPick Is Nothing, folder, folder.Nodes.Cast(Of System.Windows.Forms.TreeNode).First(Function(n) n.Text = sPick))
                       okOn.Add(ok.Enabled)
                       If sTyped IsNot Nothing Then DataViewPresentTests.FindControl(f, "txtFolder").Text = sTyped
                   End If
                   ok.PerformClick()
                   Return ok.Enabled
               End Function
    End Function

    <Fact>
    Public Sub Open_analysis_by_browsing_opens_the_analysis_picked_and_refuses_a_folder_without_one()
        Using host As New HostSession()
            host.Extension.NewAnalysis(ecv_NewAnalysisMethod.NewBlank, Path.Combine(host.Folder, "Other"), "Other", "", "Base", "", True, Nothing, "", ecv_SaveAnalysis.NoAction)
            Dim plan As ICVAnalysis = host.Extension.NewAnalysis(ecv_NewAnalysisMethod.NewBlank, Path.Combine(host.Folder, "Plan"), "Plan", "", "Base", "", True, Nothing, "", ecv_SaveAnalysis.NoAction)
            Dim cmd As CVOpenAnalysisCmd = host.Command(Of CVOpenAnalysisCmd)()
            ' The start folder (the analyses folder) and the folder holding Plan and Other are no analyses: OK stays off, Plan stays open.
            Dim okOn As New List(Of Boolean)
            Dim answers As ModalAnswers = ModalAnswers.Run(AddressOf cmd.OnClick, BrowseTo(host.Folder, Nothing, okOn))
            Assert.True(okOn.SequenceEqual({False, False}) AndAlso answers.Seen.Count = 3, String.Join(Environment.NewLine, answers.Seen))
            Assert.Same(plan, host.Extension.ActiveAnalysis)
            ' Other picked, then the folder holding it typed into the box: OK says it is no analysis, asks nothing, and Plan stays open.
            answers = ModalAnswers.Run(AddressOf cmd.OnClick, BrowseTo(host.Folder, "Other", okOn, host.Folder))
            Assert.True(answers.Has("MessageBox", "Not a valid Scenario 360 analysis path.") AndAlso answers.Seen.Count = 3, String.Join(Environment.NewLine, answers.Seen))
            Assert.Same(plan, host.Extension.ActiveAnalysis)
            ' Other picked: OK takes it and Other opens.
            okOn.Clear()
            answers = ModalAnswers.Run(AddressOf cmd.OnClick, BrowseTo(host.Folder, "Other", okOn))
            Assert.True(okOn.SequenceEqual({False, True}) AndAlso answers.Seen.Count = 2, String.Join(Environment.NewLine, answers.Seen))
            Assert.Equal("Other", host.Extension.ActiveAnalysis.Name)
        End Using
    End Sub

    <Fact>
    Public Sub New_analysis_asks_once_about_the_changed_analysis_and_its_document()
        Using host As New HostSession()
            ChangeRate(AnalysisCopyTests.Town(host))
            ' A layer hidden in the table of contents changes the document too.
            host.App.Toc.Nodes(0).Nodes(0).Checked = False
            Assert.True(host.App.HostDoc.IsDirty())
            ' New Analysis, No: the wizard comes next, and nothing asks about the document after it.
            Dim cmd As CVNewAnalysisCmd = host.Command(Of CVNewAnalysisCmd)()
            Dim answers As ModalAnswers = ModalAnswers.Run(AddressOf cmd.OnClick,
                Function(f)
                    If Not AnalysisCopyTests.FillWizard(f, host.Folder, "Next") Then Return Press("No")(f)
                    ' On past the base scenario page; the summary's Next finishes.
                    Dim btnNext As System.Windows.Forms.Button = CType(DataViewPresentTests.FindControl(f, "Next >"), System.Windows.Forms.Button)
                    btnNext.PerformClick()
                    btnNext.PerformClick()
                    Return True
                End Function)
            Assert.True(answers.Seen.Count = 2, String.Join(Environment.NewLine, answers.Seen))
            Assert.True(host.Extension.ActiveAnalysis.Name = "Next", String.Join(Environment.NewLine, answers.Seen))
        End Using
    End Sub

    <Fact>
    Public Sub Opening_an_analysis_conforms_every_other_scenario_to_the_active_one()
        Using host As New HostSession()
            Dim analysis As ICVAnalysis = DataCommandTests.OpenDynamicParcels(host)
            ModalAnswers.Run(Sub() analysis.Scenarios.NewScenario("Later", False, analysis.Scenarios("Base")))
            ' The wells layer is added to Base's frame alone, with the document's events off, and the analysis saved so.
            analysis.Document.ActivateMap("Base")
            Dim events As ecv_DocumentEvents = analysis.ActiveDocumentEvents
            analysis.ActiveDocumentEvents = ecv_DocumentEvents.None
            Dim ws As ESRI.ArcGIS.Geodatabase.IFeatureWorkspace = CType(New ESRI.ArcGIS.DataSourcesFile.ShapefileWorkspaceFactoryClass().OpenFromFile(host.Folder, 0), ESRI.ArcGIS.Geodatabase.IFeatureWorkspace)
            CType(analysis.Scenarios("Base").Map, ESRI.ArcGIS.Carto.IMap).AddLayer(New ESRI.ArcGIS.Carto.FeatureLayerClass With {.FeatureClass = ws.OpenFeatureClass("wells"), .Name = "wells"})
            analysis.ActiveDocumentEvents = events
            analysis.Save(True)

            ' Opened again from Base, every other scenario's frame takes Base's layers.
            Dim reopened As ICVAnalysis = host.Extension.OpenAnalysis(analysis.Path)
            Dim counts = {"Base", "Plan", "Later"}.Select(Function(s) CType(reopened.Scenarios(s).Map, ESRI.ArcGIS.Carto.IMap).LayerCount).ToArray()
            Assert.Equal({2, 2, 2}, counts)

            ' Plan is made the active scenario before the map was moved; a document extent set afterwards still moves the map.
            Dim switched As ModalAnswers = ModalAnswers.Run(Sub() reopened.Document.ActivateMap("Plan"))
            Assert.Empty(switched.Seen)
            reopened.Document.Extent = New CVExtent(0, 0, 60, 60)
            Assert.Equal(60.0, CType(reopened.Scenarios("Plan").Map, ESRI.ArcGIS.Carto.IActiveView).Extent.XMax)
            ' The user zooms the Plan map in: the document's extent follows.
            CType(reopened.Scenarios("Plan").Map, ESRI.ArcGIS.Carto.IActiveView).Extent = New ESRI.ArcGIS.Geometry.EnvelopeClass With {.XMin = 10, .YMin = 10, .XMax = 50, .YMax = 50}
            Assert.Equal(50.0, reopened.Document.Extent.XMax)
        End Using
    End Sub

    <Fact>
    Public Sub No_leaves_the_analysis_folder_as_last_saved()
        Using host As New HostSession()
            Dim town As ICVAnalysis = AnalysisCopyTests.Town(host)
            Dim sTown As String = town.Path
            ChangeRate(town)
            ' File > New, No: the change is dropped with the values the analysis wrote for it.
            Dim fileMenu As System.Windows.Forms.ToolStripMenuItem = host.App.MainMenuStrip.Items.OfType(Of System.Windows.Forms.ToolStripMenuItem).First(Function(m) m.Text = "&File")
            Dim answers As ModalAnswers = ModalAnswers.Run(AddressOf fileMenu.DropDownItems.OfType(Of System.Windows.Forms.ToolStripItem).First(Function(i) i.Text = "&New").PerformClick, Press("No"))
            Assert.True(answers.Seen.Count = 1, String.Join(Environment.NewLine, answers.Seen))
            Assert.Null(host.Extension.ActiveAnalysis)
            town = host.Extension.OpenAnalysis(sTown)
            Assert.Equal(5.0, town.Assumptions("Rate").GetValue(town.Scenarios("Plan")).AsNumber())
            Assert.Equal({10.0, 10.0}, AnalysisCopyTests.Homes(town, "Plan"))
            Assert.Equal({"~Backup"}, Directory.GetDirectories(sTown, "~*").Select(AddressOf Path.GetFileName).ToArray())
        End Using
    End Sub

    <Fact>
    Public Sub Undoing_the_last_operation_undoes_it_once()
        Using host As New HostSession()
            Dim analysis As ICVAnalysis = host.Extension.NewAnalysis(ecv_NewAnalysisMethod.NewBlank, Path.Combine(host.Folder, "Plan"), "Plan", "", "Base", "", True, Nothing, "", ecv_SaveAnalysis.NoAction)
            Dim op As New CountedOperation()
            host.App.HostDoc.Operations.Do(op)
            Assert.True(analysis.Document.UndoLastOperation("Counted"))
            Assert.Equal(1, op.Undone)
        End Using
    End Sub

    ''' <summary>An operation that counts its undos.</summary>
    Private NotInheritable Class CountedOperation
        Implements ESRI.ArcGIS.SystemUI.IOperation
        Public Undone As Integer
        Public ReadOnly Property MenuString As String = "Counted" Implements ESRI.ArcGIS.SystemUI.IOperation.MenuString
        Public ReadOnly Property CanUndo As Boolean = True Implements ESRI.ArcGIS.SystemUI.IOperation.CanUndo
        Public ReadOnly Property CanRedo As Boolean = True Implements ESRI.ArcGIS.SystemUI.IOperation.CanRedo
        Public Sub [Do]() Implements ESRI.ArcGIS.SystemUI.IOperation.Do
        End Sub
        Public Sub Undo() Implements ESRI.ArcGIS.SystemUI.IOperation.Undo
            Undone += 1
        End Sub
        Public Sub Redo() Implements ESRI.ArcGIS.SystemUI.IOperation.Redo
        End Sub
    End Class
End Class
