' Each test gets a fresh host and a blank analysis named Town with a 60 by 60 extent. A
' two-polygon parcels shapefile is added to it through Layers.AddLayer. AddGrowth adds a Growth
' scenario copied from Base, plus a Rate assumption of 2 in Base and 5 in Growth. Tests call it
' before or after making parcels dynamic, depending on which path they check. Values reads one
' field from a table or layer in cursor order, and the assertions compare those arrays. Dispose
' ends the host once each test finishes.
Imports System.Linq
Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.Geometry
Imports RenmeLix.Analysis

''' <summary>
''' Dynamic layers in the analysis the extension makes: a map layer (parcels, added through the
''' analysis as Add Data does, with an attribute for each field) made dynamic keeps each scenario's
''' features in the analysis geodatabase, each scenario's map shows its own, scenarios made,
''' renamed and deleted afterwards take their features along, and an attribute formula writes the
''' field of every scenario's features. Scenarios: Base and Growth (Rate 2 and 5).
''' </summary>
Public Class DynamicLayerTests
    Implements IDisposable

    ''' <summary>
    ''' Every test method runs on its own instance, so each one has its own HostSession and folder.
    ''' </summary>
    Private ReadOnly _host As New HostSession()
    Private ReadOnly _analysis As CVAnalysis
    Private ReadOnly _base As ICVScenario
    ''' <summary>
    ''' This field is not ReadOnly because AddGrowth assigns it. It stays Nothing in tests that
    ''' never call AddGrowth.
    ''' </summary>
    Private _growth As ICVScenario

    Public Sub New()
        ' The cast throws if NewAnalysis returns an ICVAnalysis that is not a CVAnalysis.
        _analysis = CType(_host.Extension.NewAnalysis(ecv_NewAnalysisMethod.NewBlank, Path.Combine(_host.Folder, "Town"), "Town", "", "Base", "", True, Nothing, "", ecv_SaveAnalysis.NoAction), CVAnalysis)
        _base = _analysis.Scenarios("Base")
        ' The extent is set before the parcels layer is added.
        _analysis.Document.Extent = New CVExtent(0, 0, 60, 60)
        AddParcels()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        _host.Dispose()
    End Sub

    Private Sub AddGrowth()
        ' Creating the scenario must raise no modal dialog. Any dialog seen is listed in the
        ' failure message.
        Dim answers As ModalAnswers = ModalAnswers.Run(Sub() _growth = _analysis.Scenarios.NewScenario("Growth", False, _base))
        Assert.True(answers.Seen.Count = 0, String.Join(Environment.NewLine, answers.Seen))
        ' With the formula Rate * 2 used later, these values give 4 in Base and 10 in Growth.
        Dim rate As ICVAssumption = _analysis.Assumptions.NewAssumption("Rate", ecv_RangeType.Continuous)
        rate.SetValue(_base, New CVValue(2.0))
        rate.SetValue(_growth, New CVValue(5.0))
    End Sub

    <Fact>
    Public Sub A_layer_made_dynamic_shows_each_scenario_its_own_features()
        AddGrowth()
        Dim parcels As ICVLayer = _analysis.Layers("parcels")
        ' the map layer joined the analysis with an attribute for each of its fields
        Assert.NotNull(parcels.Attributes("HOMES"))
        ' The assertion runs inside ModalAnswers.Run, so a dialog raised by MakeLayerDynamic fails
        ' the next check, not the call itself.
        Dim answers As ModalAnswers = ModalAnswers.Run(Sub() Assert.True(_analysis.MakeLayerDynamic(parcels, True)))
        Assert.True(answers.Seen.Count = 0, String.Join(Environment.NewLine, answers.Seen))
        Assert.True(parcels.IsDynamic)
        ' one feature class in the analysis geodatabase holds both scenarios' parcels; each map's layer shows its own
        Dim fc As IFeatureClass = CType(parcels.GetArcLayer(_base.Name), IFeatureLayer).FeatureClass
        ' The dynamic feature class's workspace lies under the analysis folder, not in the source
        ' shapefile's folder.
        Assert.StartsWith(_analysis.Path, CType(fc, IDataset).Workspace.PathName)
        ' There are four rows: two parcels times two scenarios.
        Assert.Equal(4, CType(fc, ITable).RowCount(Nothing))
        For Each s As ICVScenario In New ICVScenario() {_base, _growth}
            Dim layer As IFeatureLayer = CType(parcels.GetArcLayer(s.Name), IFeatureLayer)
            ' Both scenario layers share one feature class. Read as a table, each layer returns
            ' only the two rows whose SCENARIO value is its own name.
            Assert.Same(fc, layer.FeatureClass)
            Assert.Equal({s.Name, s.Name}, Values(CType(layer, ITable), "SCENARIO"))
        Next
    End Sub

    <Fact>
    Public Sub A_new_scenario_gets_its_own_copy_of_the_dynamic_layers_features()
        Dim parcels As ICVLayer = _analysis.Layers("parcels")
        ' With only Base present, the class holds just the two copied parcels.
        _analysis.MakeLayerDynamic(parcels, True)
        Dim fc As IFeatureClass = CType(parcels.GetArcLayer(_base.Name), IFeatureLayer).FeatureClass
        Assert.Equal(2, CType(fc, ITable).RowCount(Nothing))

        ' A scenario created after the layer became dynamic copies Base's rows, which doubles the
        ' count to 4. The labels keep their order, P4 then P6.
        AddGrowth()
        Assert.Equal(4, CType(fc, ITable).RowCount(Nothing))
        Dim growthLayer As ITable = CType(parcels.GetArcLayer(_growth.Name), ITable)
        Assert.Equal({"Growth", "Growth"}, Values(growthLayer, "SCENARIO"))
        Assert.Equal({"P4", "P6"}, Values(growthLayer, "LABEL"))
    End Sub

    <Fact>
    Public Sub Renaming_and_deleting_a_scenario_rename_and_delete_its_features()
        AddGrowth()
        Dim parcels As ICVLayer = _analysis.Layers("parcels")
        _analysis.MakeLayerDynamic(parcels, True)
        Dim fc As ITable = CType(CType(parcels.GetArcLayer(_base.Name), IFeatureLayer).FeatureClass, ITable)

        ' RenameScenario returns the new name and rewrites the SCENARIO value of its rows. The row
        ' count stays at 4.
        Assert.Equal("Infill", _analysis.Scenarios.RenameScenario("Growth", "Infill", True))
        Assert.Equal({"Infill", "Infill"}, Values(CType(parcels.GetArcLayer("Infill"), ITable), "SCENARIO"))
        Assert.Equal(4, fc.RowCount(Nothing))

        ' Deleting a scenario asks for confirmation once. The handler clicks Yes and returns True,
        ' and exactly one dialog must have been seen.
        Dim answers As ModalAnswers = ModalAnswers.Run(Sub() Assert.True(_analysis.Scenarios.DeleteScenario("Infill", True)),
            Function(f As System.Windows.Forms.Form)
                f.Controls.OfType(Of System.Windows.Forms.Button).First(Function(b) b.Text = "Yes").PerformClick()
                Return True
            End Function)
        Assert.True(answers.Seen.Count = 1, String.Join(Environment.NewLine, answers.Seen))
        ' Only Base's two rows are left in the shared table.
        Assert.Equal({"Base", "Base"}, Values(fc, "SCENARIO"))
    End Sub

    <Fact>
    Public Sub An_attribute_formula_writes_the_field_of_every_scenarios_features()
        AddGrowth()
        Dim parcels As ICVLayer = _analysis.Layers("parcels")
        _analysis.MakeLayerDynamic(parcels, True)
        ' Execution is set to Forced before the formula is assigned, as Doubled does before Update
        ' in the Data/View tests.
        _analysis.CurrentExecutionConditions = ecv_FormulaExecutionCondition.Forced
        Dim homes As ICVAttribute = parcels.Attributes("HOMES")
        ' Assigning the formula writes HOMES in every scenario's features: Base gets 2 × 2 = 4,
        ' and Growth gets 5 × 2 = 10.
        Dim answers As ModalAnswers = ModalAnswers.Run(Sub() homes.FormulaString = "[Assumption:Rate] * 2")
        Assert.True(answers.Seen.Count = 0, String.Join(Environment.NewLine, answers.Seen))
        Assert.Equal({4.0, 4.0}, Values(CType(parcels.GetArcLayer(_base.Name), ITable), "HOMES"))
        Assert.Equal({10.0, 10.0}, Values(CType(parcels.GetArcLayer(_growth.Name), ITable), "HOMES"))

        ' a new value of the assumption in one scenario (as its control sets it) rewrites that scenario's features only
        Dim rate As ICVAssumption = _analysis.Assumptions("Rate")
        ' SetValue alone does not rewrite features here. The AssumptionChanged call that follows
        ' recomputes Growth only, giving 3 × 2 = 6, while Base keeps 4.
        rate.SetValue(_growth, New CVValue(3.0))
        answers = ModalAnswers.Run(Sub() _analysis.AssumptionChanged(rate, _growth))
        Assert.True(answers.Seen.Count = 0, String.Join(Environment.NewLine, answers.Seen))
        Assert.Equal({4.0, 4.0}, Values(CType(parcels.GetArcLayer(_base.Name), ITable), "HOMES"))
        Assert.Equal({6.0, 6.0}, Values(CType(parcels.GetArcLayer(_growth.Name), ITable), "HOMES"))
    End Sub

    ''' <summary>
    ''' The field index is looked up once and reused for every row. Values come back boxed, in
    ''' cursor order, so callers compare them against ordered arrays.
    ''' </summary>
    Friend Shared Function Values(ByVal table As ITable, ByVal sField As String) As Object()
        Dim list As New List(Of Object)
        Dim i As Integer = table.FindField(sField)
        Dim c As ICursor = table.Search(Nothing, False)
        Dim r As IRow = c.NextRow()
        While r IsNot Nothing
            list.Add(r.get_Value(i))
            r = c.NextRow()
        End While
        Return list.ToArray()
    End Function

    Private Sub AddParcels()
        _analysis.Layers.AddLayer("parcels", CType(ParcelsShapefile(_host.Folder), IDataset))
    End Sub

    ' --- parcels P1 (0,0)-(10,10) with 4 homes, P2 (20,0)-(30,10) with 6, in a shapefile
    Friend Shared Function ParcelsShapefile(ByVal sFolder As String) As IFeatureClass
        ' The shapefile is created in the given folder, and other code reopens it there by the
        ' name parcels.
        Dim ws As IFeatureWorkspace = CType(New ESRI.ArcGIS.DataSourcesFile.ShapefileWorkspaceFactoryClass().OpenFromFile(sFolder, 0), IFeatureWorkspace)
        Dim fields As IFieldsEdit = New FieldsClass
        Dim geomDef As IGeometryDefEdit = New GeometryDefClass
        geomDef.GeometryType = esriGeometryType.esriGeometryPolygon
        geomDef.SpatialReference = New SpatialReferenceEnvironmentClass().CreateProjectedCoordinateSystem(26918)
        fields.AddField(New FieldClass With {.Name = "FID", .Type = esriFieldType.esriFieldTypeOID})
        fields.AddField(New FieldClass With {.Name = "Shape", .Type = esriFieldType.esriFieldTypeGeometry, .GeometryDef = geomDef})
        fields.AddField(New FieldClass With {.Name = "LABEL", .Type = esriFieldType.esriFieldTypeString})
        fields.AddField(New FieldClass With {.Name = "HOMES", .Type = esriFieldType.esriFieldTypeDouble})
        Dim fc As IFeatureClass = ws.CreateFeatureClass("parcels", fields, Nothing, Nothing, esriFeatureType.esriFTSimple, "Shape", "")
        ' Each pair is an x offset and a home count. The label is built from the count, so the
        ' parcels are labelled P4 and P6.
        For Each p As Double() In New Double()() {New Double() {0, 4}, New Double() {20, 6}}
            Dim poly As New PolygonClass
            ' Five points close the ring back on its start. For offset 20 they are (20,0),
            ' (20,10), (30,10), (30,0) and (20,0).
            For Each xy As Double() In New Double()() {New Double() {p(0), 0}, New Double() {p(0), 10}, New Double() {p(0) + 10, 10}, New Double() {p(0) + 10, 0}, New Double() {p(0), 0}}
                Dim pt As New PointClass
                pt.PutCoords(xy(0), xy(1))
                CType(poly, IPointCollection).AddPoint(pt, Type.Missing, Type.Missing)
            Next
            Dim f As IFeature = fc.CreateFeature()
            f.Shape = poly
            f.set_Value(fc.FindField("LABEL"), "P" & p(1))
            f.set_Value(fc.FindField("HOMES"), p(1))
            f.Store()
        Next
        Return fc
    End Function
End Class
