' Starts an ArcMap host with the designer and sketch assemblies copied into the decision-tool
' folder and registered, then drives LUDDataManager, LUDEngine and the designer's forms against
' parcels A and B. Shared helpers build a checked model from a template on a layer (AddModel) and
' read a field back per parcel label (Values); DesignerRunTests reuses them through Friend access.
' The order matters: StartHost comes first, an analysis is opened, and LoadLandUseSettings must
' fill the data manager before AddModel reads its templates and reserved lists. Results are read
' with Values after each ProcessLandUse run, and each run's dialogs are gathered into one
' ModalAnswers so a failing assertion prints all of them.
Imports System.Linq
Imports System.Runtime.CompilerServices
Imports System.Windows.Forms
Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.Geodatabase
Imports RenmeLix.Analysis
Imports RenmeLix.LandUseDesigner
Imports RenmeLix.MxExtension.Tests
Imports RenmeLix.Utility

''' <summary>
''' The Land-Use Designer as ArcMap joins it: the tool installed in the DecisionTools folder, its models
''' on the parcels (A, B: 5 x 5 squares, area 25) made dynamic in the scenarios Base and Plan.
''' </summary>
Public Class LandUseDesignerTests

    Friend Shared Function StartHost() As HostSession
        ' Forces HostSession's shared constructor to run here, before the assemblies are copied,
        ' rather than later at the New HostSession below.
        RuntimeHelpers.RunClassConstructor(GetType(HostSession).TypeHandle)
        ' Overwrite is True so a DLL left in the folder by an earlier test does not make File.Copy
        ' throw.
        File.Copy(GetType(LUDDecisionTool).Assembly.Location, Path.Combine(CVInfo.DecisionToolFolder, "RenmeLix.LandUseDesigner.dll"), True)
        File.Copy(GetType(RenmeLix.Sketch.SketchDecisionTool).Assembly.Location, Path.Combine(CVInfo.DecisionToolFolder, "RenmeLix.Sketch.dll"), True)
        ArcMap.PartRegistration.Register(GetType(RenmeLix.Sketch.SketchDecisionTool).Assembly)
        ArcMap.PartRegistration.Register(GetType(LUDDecisionTool).Assembly)
        Return New HostSession()
    End Function

    ''' <summary>
    ''' The cast fails if the tool stored under LUDDecisionTool.ToolName is of another type.
    ''' </summary>
    Friend Shared Function Tool(ByVal analysis As ICVAnalysis) As LUDDecisionTool
        Return CType(analysis.Tools(LUDDecisionTool.ToolName), LUDDecisionTool)
    End Function

    ''' <summary>A model made from a template, as the designer's import does, on the parcels.</summary>
    Friend Shared Function AddModel(ByVal host As HostSession, ByVal dm As LUDDataManager, ByVal layer As ICVLayer, ByVal sTemplate As String) As LUDModelProperties
        ' First throws if no loaded template has this name, so a misspelt template fails the test
        ' here; LoadLandUseSettings must already have run or the list is empty.
        Dim template As LUDModelProperties = dm.LandUseTemplates.Cast(Of LUDModelProperties).First(Function(m) m.Name = sTemplate)
        ' The model takes the template's own name and is bound to the given layer, with
        ' ModelSource pointing back at the template it came from.
        Dim model As LUDModelProperties = template.ExportToNewModel(template.Name, layer)
        model.ModelSource = template
        ' Gets the data manager's four reserved lists and an empty ArrayList for the last
        ' argument.
        model.Initialize(host.Extension.FormsManager, dm.ReservedPerFeatureList, dm.ReservedPerHHList, dm.ReservedPerCAList, dm.ReservedPerEEList, New ArrayList)
        model.Checked = True
        ' Appends to the layer's model list, so two calls on one layer leave two models there, as
        ' the unique-name test needs.
        dm.LandUseLayerList.GetLandUseLayer(layer).LUDModelPropList.Add(model)
        Return model
    End Function

    ''' <summary>The value of a field on each parcel in the scenario, by its label.</summary>
    Friend Shared Function Values(ByVal analysis As ICVAnalysis, ByVal sScenario As String, ByVal sField As String) As Dictionary(Of String, Object)
        Dim fc As IFeatureClass = CType(analysis.Layers("parcels").GetArcLayer(sScenario), IFeatureLayer).FeatureClass
        Dim result As New Dictionary(Of String, Object)
        ' The where clause from GetScenarioDefinition limits the search to the rows of that
        ' scenario.
        Dim cursor As IFeatureCursor = fc.Search(New QueryFilterClass With {.WhereClause = AnalysisWorkspace.GetScenarioDefinition(sScenario)}, False)
        Dim f As IFeature = cursor.NextFeature
        Do Until f Is Nothing
            ' Keyed by LABEL, so a repeated label keeps the last row's value; values can be
            ' DBNull, which is why callers guard with IsDBNull.
            result(CStr(f.get_Value(fc.FindField("LABEL")))) = f.get_Value(fc.FindField(sField))
            f = cursor.NextFeature
        Loop
        ' Empty when the scenario has no rows, and callers indexing "A" or "B" would then throw.
        Return result
    End Function

    <Fact>
    Public Sub The_engine_gives_each_parcel_the_dwelling_units_of_its_land_use()
        Using host As HostSession = StartHost()
            ' Two layers are opened because the lots get a model of their own further down.
            Dim analysis As ICVAnalysis = DesignerJobTests.OpenTwoLayers(host)
            Dim parcels As ICVLayer = analysis.Layers("parcels")
            Dim dm As New LUDDataManager(host.Extension.FormsManager, Tool(analysis))
            dm.LoadLandUseSettings()
            AddModel(host, dm, parcels, "LU Res Med Density")
            ' The first run comes before any parcel has a land use; the attribute lookups below
            ' use the LU fields after this run.
            Dim answers As ModalAnswers = ModalAnswers.Run(Sub() Call New LUDEngine(host.Extension.FormsManager, dm.LandUseLayerList, parcels).ProcessLandUse())

            ' Parcel A is given the land use; B keeps none.
            Dim fc As IFeatureClass = CType(parcels.GetArcLayer("Base"), IFeatureLayer).FeatureClass
            ' Attributes maps the display name to the stored field name, which is what FindField
            ' needs.
            Dim iName As Integer = fc.FindField(parcels.Attributes("LU Land Use Name").FieldName)
            Dim cursor As ICursor = CType(fc, ITable).Update(New QueryFilterClass With {.WhereClause = "LABEL = 'A'"}, False)
            Dim row As IRow = cursor.NextRow
            Do Until row Is Nothing
                row.set_Value(iName, "LU Res Med Density")
                cursor.UpdateRow(row)
                row = cursor.NextRow
            Loop
            ' Second run, now that A carries the land-use name; its dialogs are added to the first
            ' run's so the failure message shows both.
            answers.Seen.AddRange(ModalAnswers.Run(Sub() Call New LUDEngine(host.Extension.FormsManager, dm.LandUseLayerList, parcels).ProcessLandUse()).Seen)

            ' 4 dwelling units an acre on 25 square meters: 4 * 25 / 4046.86 = 0.0247; B none.
            Dim du As Dictionary(Of String, Object) = Values(analysis, "Base", parcels.Attributes("LU Dwelling Units").FieldName)
            ' The expected value is about 0.02471, checked to within 0.0001.
            Assert.True(Math.Abs(Convert.ToDouble(du("A")) - 4 * 25 / 4046.8564224) < 0.0001, String.Join(Environment.NewLine, answers.Seen) & Environment.NewLine & "A=" & Convert.ToString(du("A")))
            Assert.Equal(0.0, Convert.ToDouble(If(IsDBNull(du("B")), 0, du("B"))))

            ' B is given the land use too, and the parcels and the lots (a model of its own) run in one call.
            cursor = CType(fc, ITable).Update(New QueryFilterClass With {.WhereClause = "LABEL = 'B'"}, False)
            row = cursor.NextRow
            row.set_Value(iName, "LU Res Med Density")
            cursor.UpdateRow(row)
            ' The lots get LU Office as a separate model in the same layer list the engine is
            ' given.
            AddModel(host, dm, analysis.Layers("lots"), "LU Office")
            ' This overload takes the layers to process, parcels then lots, in one call.
            answers.Seen.AddRange(ModalAnswers.Run(Sub() Call New LUDEngine(host.Extension.FormsManager, dm.LandUseLayerList, parcels).ProcessLandUse(New List(Of ICVLayer) From {parcels, analysis.Layers("lots")})).Seen)
            du = Values(analysis, "Base", parcels.Attributes("LU Dwelling Units").FieldName)
            ' B is checked the same way as A, with DBNull read as 0 so a missing value fails on
            ' the number rather than on the conversion.
            Assert.True(Math.Abs(Convert.ToDouble(If(IsDBNull(du("B")), 0, du("B"))) - 4 * 25 / 4046.8564224) < 0.0001, String.Join(Environment.NewLine, answers.Seen) & Environment.NewLine & "B=" & Convert.ToString(du("B")))
        End Using
    End Sub
    <Fact>
    Public Sub The_engine_gives_the_employees_of_a_space_per_employee_in_other_area_units()
        Using host As HostSession = StartHost()
            Dim analysis As ICVAnalysis = DataCommandTests.OpenDynamicParcels(host)
            Dim parcels As ICVLayer = analysis.Layers("parcels")
            Dim dm As New LUDDataManager(host.Extension.FormsManager, Tool(analysis))
            dm.LoadLandUseSettings()
            Dim model As LUDModelProperties = AddModel(host, dm, parcels, "LU Office")
            ' SpacePerEE is held as a string; setting it and its units replaces the template's
            ' values for this model only.
            model.SpacePerEE = "35"
            model.SpacePerEE_Units = CVUnits.Instance("sq meters")
            Dim answers As ModalAnswers = ModalAnswers.Run(Sub() Call New LUDEngine(host.Extension.FormsManager, dm.LandUseLayerList, parcels).ProcessLandUse())

            ' Parcel A is given the land use.
            Dim fc As IFeatureClass = CType(parcels.GetArcLayer("Base"), IFeatureLayer).FeatureClass
            Dim iName As Integer = fc.FindField(parcels.Attributes("LU Land Use Name").FieldName)
            Dim cursor As ICursor = CType(fc, ITable).Update(New QueryFilterClass With {.WhereClause = "LABEL = 'A'"}, False)
            Dim row As IRow = cursor.NextRow
            Do Until row Is Nothing
                row.set_Value(iName, "LU Office")
                cursor.UpdateRow(row)
                row = cursor.NextRow
            Loop
            answers.Seen.AddRange(ModalAnswers.Run(Sub() Call New LUDEngine(host.Extension.FormsManager, dm.LandUseLayerList, parcels).ProcessLandUse()).Seen)

            ' A FAR of 0.3 on 25 square meters is 7.5 square meters of floor; at 35 square meters an employee, 0.214.
            Dim ee As Object = Values(analysis, "Base", parcels.Attributes("LU Employees").FieldName)("A")
            ' 7.5 / 35 is about 0.2143, checked to within 0.001.
            Assert.True(Math.Abs(Convert.ToDouble(ee) - 7.5 / 35) < 0.001, String.Join(Environment.NewLine, answers.Seen) & Environment.NewLine & "A=" & Convert.ToString(ee))

            ' Floor area counted in the map's own square meters: 7.5, and the employees as before.
            model.PerCommArea_Units = CVUnits.Instance("sq meters")
            ' Rerun with the floor area now counted in square meters: the floor area must read 7.5
            ' itself, and the employees must still be about 0.2143.
            answers.Seen.AddRange(ModalAnswers.Run(Sub() Call New LUDEngine(host.Extension.FormsManager, dm.LandUseLayerList, parcels).ProcessLandUse()).Seen)
            Dim area As Object = Values(analysis, "Base", parcels.Attributes("LU Com Floor Area").FieldName)("A")
            ee = Values(analysis, "Base", parcels.Attributes("LU Employees").FieldName)("A")
            Assert.True(Math.Abs(Convert.ToDouble(area) - 7.5) < 0.001 AndAlso Math.Abs(Convert.ToDouble(ee) - 7.5 / 35) < 0.001, String.Join(Environment.NewLine, answers.Seen) & Environment.NewLine & "A=" & Convert.ToString(area) & "|" & Convert.ToString(ee))
        End Using
    End Sub
    <Fact>
    Public Sub Models_are_saved_with_the_analysis_and_shown_by_the_designer_from_its_command()
        ' Declared outside the Using block so the defaults can be checked after the host is
        ' disposed.
        Dim defaults As Dictionary(Of String, String)
        Using host As HostSession = StartHost()
            Dim analysis As ICVAnalysis = DataCommandTests.OpenDynamicParcels(host)
            Dim parcels As ICVLayer = analysis.Layers("parcels")
            Dim dm As New LUDDataManager(host.Extension.FormsManager, Tool(analysis))
            dm.LoadLandUseSettings()
            AddModel(host, dm, parcels, "LU Office")
            ' The models are written into the tool here, which is what Save below puts into the
            ' Hashtable.
            dm.SaveAnalysisSettings(parcels)

            ' Saved with the analysis and loaded into the tool of the next session.
            Dim settings As New Hashtable
            Tool(analysis).Save(settings)
            ' A fresh tool started on the same analysis and loaded from that Hashtable stands in
            ' for the next session's tool.
            Dim loaded As New LUDDecisionTool
            loaded.Start(analysis, True)
            loaded.Load(settings)
            Dim dm2 As New LUDDataManager(host.Extension.FormsManager, loaded)
            dm2.LoadLandUseSettings()
            ' Single fails if the reload gives no model or more than one for the parcels.
            Dim model As LUDModelProperties = dm2.LandUseLayerList.GetLandUseLayer(parcels).LUDModelPropList.Cast(Of LUDModelProperties).Single()
            Assert.Equal("LU Office", model.Name)
            Assert.Equal(dm.LandUseLayerList.GetLandUseLayer(parcels).LUDModelPropList.Cast(Of LUDModelProperties).Single().FAR, model.FAR)

            ' The designer, opened by its command, lists the parcels' model.
            Dim listed As New List(Of String)
            ' The callback handles only the LandUseDesigner form: it records the listed model
            ' names and then cancels, so the designer runs nothing.
            Dim answers As ModalAnswers = ModalAnswers.Run(AddressOf host.Command(Of LandUseDesignerCmd)().OnClick,
                Function(f As Form)
                    Dim d As LandUseDesigner = TryCast(f, LandUseDesigner)
                    If d Is Nothing Then Return False
                    listed.AddRange(d.lstvwLUModels.Items.Cast(Of ListViewItem).Select(Function(i) i.Text))
                    d.btnCancel.PerformClick()
                    Return True
                End Function)
            Assert.True(answers.Has("LandUseDesigner"), String.Join(Environment.NewLine, answers.Seen))
            Assert.Contains("LU Office", listed)

            ' The models table, opened by its command, shows them without an error.
            answers = ModalAnswers.Run(AddressOf host.Command(Of LandUseModelTableCmd)().OnClick,
                Function(f As Form)
                    If Not TypeOf f Is LUDModelTable Then Return False
                    CType(f, LUDModelTable).btnCancel.PerformClick()
                    Return True
                End Function)
            ' The table must have opened and no message box of any kind may have appeared.
            Assert.True(answers.Has("LUDModelTable") AndAlso Not answers.Has("MessageBox"), String.Join(Environment.NewLine, answers.Seen))

            ' Default Settings… (setup registered the tool's classes): the models' default units; a changed one is kept
            ArcMap.PartRegistration.Register(GetType(LUModelConfigurationSettings).Assembly)
            ' The triple changes "Dwelling units per area units" to hectares; the returned section
            ' holds the values shown before that change.
            defaults = ToolConfiguration.Open(host, {"Land-Use Model Properties", "Dwelling units per area units", "hectares"})("Land-Use Model Properties")
        End Using
        ' Read after the host is gone, so it checks that the changed value reaches the next
        ' session.
        Assert.Equal("hectares", ToolConfiguration.InNextSession()("Land-Use Model Properties")("Dwelling units per area units"))
        ' The defaults seen before the change must be acres and sq feet.
        Assert.True(defaults("Dwelling units per area units") = "acres" AndAlso defaults("Space per employee units") = "sq feet", String.Join("|", defaults.Select(Function(kv) kv.Key & "=" & kv.Value)))
    End Sub
    <Fact>
    Public Sub A_models_template_keeps_the_reserved_per_feature_items_and_its_dwelling_units()
        Using host As HostSession = StartHost()
            Dim analysis As ICVAnalysis = DataCommandTests.OpenDynamicParcels(host)
            Dim dm As New LUDDataManager(host.Extension.FormsManager, Tool(analysis))
            dm.LoadLandUseSettings()
            Dim model As LUDModelProperties = AddModel(host, dm, analysis.Layers("parcels"), "LU Office")
            ' DUPerFeature is a string on the model, and the exported template must carry the same
            ' string.
            model.DUPerFeature = "3"

            Dim template As LUDModelProperties = model.ExportToTemplate()
            ' Every reserved per-feature item must reach the exported template, by name.
            For Each p As AttributeParams In dm.ReservedPerFeatureList
                Assert.True(template.ModelPerFeatureCollection.ContainsItem(p.Name), p.Name)
            Next
            Assert.Equal("3", template.DUPerFeature)
        End Using
    End Sub

    <Fact>
    Public Sub A_unique_model_name_counts_on_past_a_long_trailing_number()
        Using host As HostSession = StartHost()
            Dim analysis As ICVAnalysis = DataCommandTests.OpenDynamicParcels(host)
            Dim parcels As ICVLayer = analysis.Layers("parcels")
            Dim dm As New LUDDataManager(host.Extension.FormsManager, Tool(analysis))
            dm.LoadLandUseSettings()
            ' The first model's name ends in a 14-digit number, far beyond the Integer range.
            AddModel(host, dm, parcels, "LU Office").Name = "Plan 20261217120000"
            Dim other As LUDModelProperties = AddModel(host, dm, parcels, "LU Res Med Density")

            ' The other model is passed along with the clashing name; the expected result is the
            ' trailing number plus one, 20261217120000 + 1 = 20261217120001, with the prefix kept.
            Assert.Equal("Plan 20261217120001", dm.LandUseLayerList.GetLandUseLayer(parcels).LUDModelPropList.GetUniqueModelName("Plan 20261217120000", other))
        End Using
    End Sub
End Class
