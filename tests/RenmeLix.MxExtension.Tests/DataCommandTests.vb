Imports System.Linq
Imports System.Windows.Forms
Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.Geodatabase
Imports RenmeLix.Analysis
Imports RenmeLix.MxExtension

''' <summary>
''' The Data menu's jobs (Attribute, Update Analysis, Update IsSelected, External Tables, Load Data) on an
''' open analysis with the scenarios Base and Plan, each through its command as ArcMap joins it.
''' </summary>
Public Class DataCommandTests

    ''' <summary>
    ''' An analysis with the scenarios Base and Plan and the parcels (A and B) added as Add Data
    ''' adds them, then made dynamic: one copy of each parcel per scenario in the analysis
    ''' geodatabase, told apart by the scenario field.
    ''' </summary>
    Friend Shared Function OpenDynamicParcels(ByVal host As HostSession) As ICVAnalysis
        Dim analysis As ICVAnalysis = host.Extension.NewAnalysis(ecv_NewAnalysisMethod.NewBlank, Path.Combine(host.Folder, "Town"), "Town", "", "Base", "", True, Nothing, "", ecv_SaveAnalysis.NoAction)
        analysis.Document.Extent = New CVExtent(0, 0, 100, 100)
        MapInput.AddLayers(host.Folder, New MapClass)
        Dim ws As IFeatureWorkspace = CType(New ESRI.ArcGIS.DataSourcesFile.ShapefileWorkspaceFactoryClass().OpenFromFile(host.Folder, 0), IFeatureWorkspace)
        Dim parcels As ICVLayer = analysis.Layers.AddLayer("parcels", CType(ws.OpenFeatureClass("parcels"), IDataset))
        Assert.True(analysis.MakeLayerDynamic(parcels, True))
        analysis.Scenarios.NewScenario("Plan", False, analysis.Scenarios("Base"))
        Return analysis
    End Function

    ''' <summary>Editing the Plan scenario (the focus map) through the Data menu, the parcels' template picked.</summary>
    Friend Shared Function EditPlan(ByVal host As HostSession, ByVal analysis As ICVAnalysis) As ArcMap.HostEditor
        Using edit = DataViewPresentTests.Answer("Edit")
            host.Command(Of CVEditingCmd)().OnClick()
        End Using
        Assert.Equal("Plan", host.Extension.EditorEvents.EditMapName)
        host.App.Editor.ChooseTemplate(CType(analysis.Layers("parcels").GetArcLayer("Plan"), IFeatureLayer))
        Return host.App.Editor
    End Function

    ''' <summary>The features of the analysis layer in the scenario (its scenario field).</summary>
    Friend Shared Function CountIn(ByVal analysis As ICVAnalysis, ByVal sLayer As String, ByVal sScenario As String) As Integer
        Dim fc As IFeatureClass = CType(analysis.Layers(sLayer).GetArcLayer(sScenario), IFeatureLayer).FeatureClass
        Dim filter As IQueryFilter = New QueryFilterClass
        filter.WhereClause = AnalysisWorkspace.GetScenarioDefinition(sScenario)
        Return fc.FeatureCount(filter)
    End Function

    Private Shared Function Lists(ByVal c As Control) As IEnumerable(Of ListView)
        Return c.Controls.Cast(Of Control)().SelectMany(Function(x) If(TypeOf x Is ListView, New ListView() {CType(x, ListView)}, Lists(x)))
    End Function

    <Fact>
    Public Sub Attribute_shows_the_selected_feature_in_the_object_inspector_of_the_analysis_class()
        Using host As New HostSession()
            Dim analysis As ICVAnalysis = OpenDynamicParcels(host)
            EditPlan(host, analysis)
            Dim planLayer As IFeatureLayer = CType(analysis.Layers("parcels").GetArcLayer("Plan"), IFeatureLayer)
            CType(planLayer, IFeatureSelection).SelectFeatures(New QueryFilterClass With {.WhereClause = "LABEL = 'B'"}, esriSelectionResultEnum.esriSelectionResultNew, False)

            host.Command(Of CVAttributeCmd)().OnClick()

            ' The analysis geodatabase's class names the extension's inspector, which lists the feature's values.
            Dim window As Form = host.App.Editor.AttributesWindow
            Dim inspector As ViewAttributes = Assert.IsType(Of ViewAttributes)(window.Controls(0))
            Dim label As ListViewItem = Lists(inspector).SelectMany(Function(l) l.Items.Cast(Of ListViewItem)()).First(Function(i) i.Text.Trim() = "LABEL")
            Assert.Equal("B", label.SubItems(1).Text)
            window.Dispose()

            ' With the first field's attribute removed from the analysis, the others still show their own fields.
            analysis.Attributes.Remove(analysis.Layers("parcels").Attributes.GetByFieldName("FID"))
            host.Command(Of CVAttributeCmd)().OnClick()
            window = host.App.Editor.AttributesWindow
            label = Lists(window.Controls(0)).SelectMany(Function(l) l.Items.Cast(Of ListViewItem)()).First(Function(i) i.Text.Trim() = "LABEL")
            Assert.Equal("B", label.SubItems(1).Text)
            window.Dispose()
        End Using
    End Sub

    <Fact>
    Public Sub Editing_with_the_stopped_notification_off_still_sets_up_the_scenario_session()
        Using host As New HostSession()
            Dim analysis As ICVAnalysis = OpenDynamicParcels(host)
            ' Every editor notification but EditingStopped: editing Plan is a scenario session on the analysis data.
            analysis.ActiveEditEvents = ecv_EditEvents.All And Not ecv_EditEvents.EditingStopped
            EditPlan(host, analysis)
            Assert.True(host.Extension.EditorEvents.IsEditingCVWksp)
        End Using
    End Sub

    <Fact>
    Public Sub Update_analysis_forces_the_formulas_again_in_every_scenario()
        Using host As New HostSession()
            Dim analysis As ICVAnalysis = OpenDynamicParcels(host)
            Dim indicator As ICVIndicator = DataViewPresentTests.Doubled(analysis)
            ' With updates suspended a new rate leaves the indicator at its old value.
            CType(analysis.Assumptions("Rate"), ICVAssumption).SetValue(analysis.Scenarios("Base"), New CVValue(10.0))
            Assert.Equal(7.0, indicator.GetValue(analysis.Scenarios("Base")).AsNumber())

            Using force = DataViewPresentTests.Answer("btnForceUpdate"), sure = DataViewPresentTests.Answer("Yes")
                host.Command(Of CVUpdateAnalysisCmd)().OnClick()
            End Using
            Assert.Equal(23.0, indicator.GetValue(analysis.Scenarios("Base")).AsNumber())
            Assert.Equal(13.0, indicator.GetValue(analysis.Scenarios("Plan")).AsNumber())
        End Using
    End Sub

    <Fact>
    Public Sub Update_IsSelected_recomputes_the_formulas_that_read_the_map_selection()
        Using host As New HostSession()
            Dim analysis As ICVAnalysis = OpenDynamicParcels(host)
            Dim parcels As ICVLayer = analysis.Layers("parcels")
            Dim chosen As ICVAttribute = parcels.Dataset.Attributes.NewAttribute("Chosen", ecv_FieldType.Integer)
            chosen.FormulaString = "IsSelected()"
            ' The user selects parcel A on the Plan map.
            Dim planLayer As IFeatureLayer = CType(parcels.GetArcLayer("Plan"), IFeatureLayer)
            Dim filter As IQueryFilter = New QueryFilterClass With {.WhereClause = "LABEL = 'A'"}
            CType(planLayer, IFeatureSelection).SelectFeatures(filter, esriSelectionResultEnum.esriSelectionResultNew, False)

            host.Command(Of CVUpdateIsSelectedCmd)().OnClick()

            Dim values As New Dictionary(Of String, Integer)
            Dim cursor As IFeatureCursor = planLayer.FeatureClass.Search(New QueryFilterClass With {.WhereClause = AnalysisWorkspace.GetScenarioDefinition("Plan")}, False)
            Dim feat As IFeature = cursor.NextFeature()
            While feat IsNot Nothing
                values(CStr(feat.get_Value(feat.Fields.FindField("LABEL")))) = CInt(feat.get_Value(feat.Fields.FindField(chosen.FieldName)))
                feat = cursor.NextFeature()
            End While
            Assert.Equal(1, values("A"))
            Assert.Equal(0, values("B"))
        End Using
    End Sub

    <Fact>
    Public Sub Conforming_the_selection_copies_it_to_every_scenario_and_keeps_the_callers_events()
        Using host As New HostSession()
            Dim analysis As ICVAnalysis = host.Extension.NewAnalysis(ecv_NewAnalysisMethod.NewBlank, Path.Combine(host.Folder, "Town"), "Town", "", "Base", "", True, Nothing, "", ecv_SaveAnalysis.NoAction)
            MapInput.AddLayers(host.Folder, New MapClass)
            Dim ws As IFeatureWorkspace = CType(New ESRI.ArcGIS.DataSourcesFile.ShapefileWorkspaceFactoryClass().OpenFromFile(host.Folder, 0), IFeatureWorkspace)
            Dim parcels As ICVLayer = analysis.Layers.AddLayer("parcels", CType(ws.OpenFeatureClass("parcels"), IDataset))
            analysis.Scenarios.NewScenario("Plan", False, analysis.Scenarios("Base"))
            ' Parcel B selected on the Base map; the caller has the contents-changed events off.
            CType(parcels.GetArcLayer("Base"), IFeatureSelection).SelectFeatures(New QueryFilterClass With {.WhereClause = "LABEL = 'B'"}, esriSelectionResultEnum.esriSelectionResultNew, False)
            Dim events As ecv_DocumentEvents = ecv_DocumentEvents.All And Not ecv_DocumentEvents.ContentsChanged
            analysis.ActiveDocumentEvents = events

            analysis.Document.ConformSelectionSets("Base")
            Assert.Equal(1, CType(parcels.GetArcLayer("Plan"), IFeatureSelection).SelectionSet.Count)
            Assert.Equal(events, analysis.ActiveDocumentEvents)
        End Using
    End Sub

    ''' <summary>External Tables as the user runs it: zones.csv linked as the new table "zones", its data imported now.</summary>
    Private Shared Sub LinkZones(ByVal host As HostSession)
            Dim sFile As String = Path.Combine(host.Folder, "zones.csv")
            File.WriteAllText(sFile, "ZONE,HOMES" & vbCrLf & "North,12" & vbCrLf & "South,30" & vbCrLf)

            ' The user names the file and the new table, goes on to the last page and asks for the data now.
            Using finish = DataViewPresentTests.Answer("Finish",
                    Sub(f)
                        DataViewPresentTests.FindControl(f, "txtFile").Text = sFile
                        DataViewPresentTests.FindControl(f, "txtNewTable").Text = "zones"
                        Dim wzd As ActiproSoftware.Wizard.Wizard = CType(DataViewPresentTests.FindControl(f, "wzdTable"), ActiproSoftware.Wizard.Wizard)
                        Dim btnNext As Button = CType(DataViewPresentTests.FindControl(wzd, "Next >"), Button)
                        btnNext.PerformClick()
                        CType(DataViewPresentTests.FindControl(f, "chkFirstRowFieldNames"), CheckBox).Checked = True
                        While wzd.SelectedPage.Name <> "wpgFinish"
                            btnNext.PerformClick()
                        End While
                        CType(DataViewPresentTests.FindControl(f, "chkAutoUpdate"), CheckBox).Checked = True
                        CType(DataViewPresentTests.FindControl(f, "chkImportNow"), CheckBox).Checked = True
                    End Sub)
                host.Command(Of CVExternalTablesCmd)().OnClick()
            End Using
    End Sub

    <Fact>
    Public Sub External_tables_links_a_csv_file_as_a_new_table_and_imports_it()
        Using host As New HostSession()
            Dim analysis As ICVAnalysis = OpenDynamicParcels(host)
            LinkZones(host)

            Assert.Equal(1, analysis.ExternalTables.Count)
            Dim table As ITable = CType(analysis.Layers("zones").GetArcLayer(""), IStandaloneTable).Table
            Assert.Equal(2, table.RowCount(Nothing))
        End Using
    End Sub

    <Fact>
    Public Sub Switching_the_active_scenario_keeps_one_linked_table_in_each_map()
        Using host As New HostSession()
            Dim analysis As ICVAnalysis = OpenDynamicParcels(host)
            LinkZones(host)

            ' The user makes Base the active scenario, then Plan again (the scenario chooser).
            Assert.True(analysis.Document.ActivateMap("Base"))
            Assert.True(analysis.Document.ActivateMap("Plan"))
            For Each scenario As ICVScenario In analysis.Scenarios
                Assert.Equal(1, CType(scenario.Map, IStandaloneTableCollection).StandaloneTableCount)
            Next
        End Using
    End Sub

    <Fact>
    Public Sub Load_data_copies_a_shapefiles_features_into_the_active_scenario()
        Using host As New HostSession()
            Dim analysis As ICVAnalysis = OpenDynamicParcels(host)
            Assert.Equal(2, CountIn(analysis, "parcels", "Plan"))

            Using load = DataViewPresentTests.Answer("Load", Sub(f) f.Controls.OfType(Of TextBox)().First().Text = Path.Combine(host.Folder, "parcels.shp")),
                  done = DataViewPresentTests.Answer("OK")
                host.Command(Of CVLoadDataCmd)().OnClick()
            End Using
            Assert.Equal(4, CountIn(analysis, "parcels", "Plan"))
            Assert.Equal(2, CountIn(analysis, "parcels", "Base"))
        End Using
    End Sub
End Class
