Imports System.Linq
Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.Geodatabase
Imports RenmeLix.Analysis

''' <summary>
''' 004's spatial and aggregate operators over the feature classes of map layers: attribute
''' formulas of one layer over the features of another, and indicators over a layer in each
''' scenario. The map is FormulaJobTests': zones Z1 (0,0)-(10,10) with 4 homes, Z2 (20,0)-(30,10)
''' with 6; flood F (8,0)-(28,5) of depth 1; wells W1 (5,5) 10 m, W2 (7,3) 20 m, W3 (25,5) 30 m,
''' W4 (50,50) 40 m deep. The layers join the analysis as map layers with an attribute per field;
''' scenarios Base and Growth (Rate 2 and 5). Not here: the grid operators (they cut rasters,
''' which the stand-in doesn't hold) and the network operators (Network Analyst).
''' </summary>
Public Class SpatialFormulaTests
    Implements IDisposable

    Private ReadOnly _host As New HostSession()
    Private ReadOnly _analysis As CVAnalysis
    Private ReadOnly _base As ICVScenario
    Private _growth As ICVScenario
    Private ReadOnly _seen As New List(Of String)

    Public Sub New()
        _analysis = CType(_host.Extension.NewAnalysis(ecv_NewAnalysisMethod.NewBlank, Path.Combine(_host.Folder, "Town"), "Town", "", "Base", "", True, Nothing, "", ecv_SaveAnalysis.NoAction), CVAnalysis)
        _base = _analysis.Scenarios("Base")
        _analysis.Document.Extent = New CVExtent(0, 0, 60, 60)
        FormulaJobTests.AddLayers(_host.Folder, _analysis)
        _seen.AddRange(FormulaJobTests.Answering(Sub() _growth = _analysis.Scenarios.NewScenario("Growth", False, _base)))
        Dim rate As ICVAssumption = _analysis.Assumptions.NewAssumption("Rate", ecv_RangeType.Continuous)
        rate.SetValue(_base, New CVValue(2.0))
        rate.SetValue(_growth, New CVValue(5.0))
        _analysis.CurrentExecutionConditions = ecv_FormulaExecutionCondition.Forced
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        _host.Dispose()
    End Sub

    ''' <summary>
    ''' Adds a number attribute with each formula to the layer, updates it in the base scenario
    ''' and gives its values in the features' order, rounded to 2 decimals; the texts of any
    ''' window the jobs opened are kept in _seen.
    ''' </summary>
    Private Function Compute(ByVal sLayer As String, ByVal ParamArray formulas As String()) As Dictionary(Of String, Double())
        Dim layer As ICVLayer = _analysis.Layers(sLayer)
        Dim fc As IFeatureClass = CType(layer.GetArcLayer(), IFeatureLayer).FeatureClass
        Dim result As New Dictionary(Of String, Double())
        For i As Integer = 0 To formulas.Length - 1
            Dim attr As ICVAttribute = Nothing
            Dim sFormula As String = formulas(i)
            _seen.AddRange(FormulaJobTests.Answering(
                Sub()
                    attr = layer.Dataset.Attributes.NewAttribute("Result" & i, ecv_FieldType.Double, Nothing, 0, False)
                    attr.FormulaString = sFormula
                    attr.Update(_base)
                End Sub))
            Dim values As New List(Of Double)
            Dim cur As IFeatureCursor = fc.Search(Nothing, False)
            Dim f As IFeature = cur.NextFeature()
            While f IsNot Nothing
                Dim v As Object = f.get_Value(fc.FindField(attr.FieldName))
                values.Add(If(Convert.IsDBNull(v), Double.NaN, Math.Round(Convert.ToDouble(v), 2)))
                f = cur.NextFeature()
            End While
            result(sFormula) = values.ToArray()
        Next
        Assert.True(_seen.Count = 0, String.Join(Environment.NewLine, _seen))
        Return result
    End Function

    ''' <summary>The formulas with their values, one line each, for a whole-group comparison.</summary>
    Private Shared Function Lines(ByVal results As Dictionary(Of String, Double())) As String
        Return String.Join(Environment.NewLine, results.Select(Function(kv) kv.Key & " = " & String.Join(" ", kv.Value.Select(Function(v) v.ToString(Globalization.CultureInfo.InvariantCulture)))))
    End Function

    <Fact>
    Public Sub Spatial_relations_of_each_feature_to_the_features_of_another_layer()
        Dim zones As Dictionary(Of String, Double()) = Compute("zones",
            "Contains([Layer:wells])",
            "Contains([Layer:wells], Where([Attribute:wells:DEPTH] > 25))",
            "Intersects([Layer:flood])",
            "CenterContains([Layer:wells], Where([Attribute:wells:DEPTH] < 15))",
            "CenterContains([Layer:flood])")
        Dim wells As Dictionary(Of String, Double()) = Compute("wells",
            "IsContainedIn([Layer:zones])",
            "IsCenterContainedIn([Layer:zones], Where([Attribute:zones:HOMES] > 5))")
        Assert.Equal(String.Join(Environment.NewLine,
            "Contains([Layer:wells]) = 1 1",
            "Contains([Layer:wells], Where([Attribute:wells:DEPTH] > 25)) = 0 1",
            "Intersects([Layer:flood]) = 1 1",
            "CenterContains([Layer:wells], Where([Attribute:wells:DEPTH] < 15)) = 1 0",
            "CenterContains([Layer:flood]) = 0 0",
            "IsContainedIn([Layer:zones]) = 1 1 1 0",
            "IsCenterContainedIn([Layer:zones], Where([Attribute:zones:HOMES] > 5)) = 0 0 1 0"),
            Lines(zones) & Environment.NewLine & Lines(wells))
    End Sub

    <Fact>
    Public Sub Overlaps_with_the_features_of_another_layer()
        ' Z1 overlaps the flood on 2 x 5, Z2 on 8 x 5; the flood's depth is shared out by the part
        ' of its area (Sum) or weighted by the part of the zone's area (WeightedAvg)
        Dim zones As Dictionary(Of String, Double()) = Compute("zones",
            "OverlapArea([Layer:flood])",
            "OverlapLength([Layer:flood])",
            "OverlapSum([Attribute:flood:DEPTH])",
            "OverlapWeightedAvg([Attribute:flood:DEPTH])",
            "OverlapMost([Attribute:flood:DEPTH])",
            "Area([Attribute:Shape]) - OverlapArea([Layer:flood], Where([Attribute:flood:DEPTH] > 1))")
        Assert.Equal(String.Join(Environment.NewLine,
            "OverlapArea([Layer:flood]) = 10 40",
            "OverlapLength([Layer:flood]) = 14 26",
            "OverlapSum([Attribute:flood:DEPTH]) = 0.1 0.4",
            "OverlapWeightedAvg([Attribute:flood:DEPTH]) = 0.1 0.4",
            "OverlapMost([Attribute:flood:DEPTH]) = 1 1",
            "Area([Attribute:Shape]) - OverlapArea([Layer:flood], Where([Attribute:flood:DEPTH] > 1)) = 100 100"),
            Lines(zones))
    End Sub

    <Fact>
    Public Sub Distances_and_proximity_to_the_features_of_another_layer()
        Dim zones As Dictionary(Of String, Double()) = Compute("zones",
            "MinDistance([Layer:wells], Where([Attribute:wells:DEPTH] > 35))",
            "MaxDistance([Layer:wells])",
            "AvgDistance([Layer:wells])",
            "GetFromClosest([Attribute:wells:DEPTH])",
            "AngleTo([Layer:wells])",
            "ProximitySum([Attribute:wells:DEPTH], 10)",
            "ProximityAvg([Attribute:wells:DEPTH], 10)",
            "ProximityCount([Layer:wells], 10)")
        ' from the flood, W1 is 3 away, W2 1, W3 inside: values weigh 1/4, 1/2 and 1, and the
        ' weighted average divides by the count of wells
        Dim flood As Dictionary(Of String, Double()) = Compute("flood",
            "ProximityWeightedSum([Attribute:wells:DEPTH], 10)",
            "ProximityWeightedAvg([Attribute:wells:DEPTH], 10)")
        Assert.Equal(String.Join(Environment.NewLine,
            "MinDistance([Layer:wells], Where([Attribute:wells:DEPTH] > 35)) = 56.57 44.72",
            "MaxDistance([Layer:wells]) = 56.57 44.72",
            "AvgDistance([Layer:wells]) = 17.89 18.18",
            "GetFromClosest([Attribute:wells:DEPTH]) = 10 30",
            "AngleTo([Layer:wells]) = 0 0",
            "ProximitySum([Attribute:wells:DEPTH], 10) = 30 30",
            "ProximityAvg([Attribute:wells:DEPTH], 10) = 15 30",
            "ProximityCount([Layer:wells], 10) = 2 1",
            "ProximityWeightedSum([Attribute:wells:DEPTH], 10) = 42.5",
            "ProximityWeightedAvg([Attribute:wells:DEPTH], 10) = 14.17"),
            Lines(zones) & Environment.NewLine & Lines(flood))
    End Sub

    <Fact>
    Public Sub Aggregates_over_a_layer_give_one_value_per_scenario()
        ' the Where clause takes the scenario's Rate: deeper than 10 m in Base, than 25 m in Growth
        Dim formulas As String() = {
            "Sum([Attribute:wells:DEPTH])",
            "Sum([Attribute:wells:DEPTH], Where([Attribute:wells:DEPTH] > [Assumption:Rate] * 5))",
            "Count([Layer:wells], Where([Attribute:wells:DEPTH] > [Assumption:Rate] * 5))",
            "Mean([Attribute:wells:DEPTH], Where([Attribute:wells:DEPTH] > [Assumption:Rate] * 5))",
            "Median([Attribute:wells:DEPTH])",
            "Min([Attribute:wells:DEPTH], Where([Attribute:wells:LABEL] <> ""W1""))",
            "Max([Attribute:zones:HOMES])",
            "StdDev([Attribute:wells:DEPTH])"}
        Dim results As New List(Of String)
        For Each sFormula As String In formulas
            Dim ind As ICVIndicator = Nothing
            Dim f As String = sFormula
            _seen.AddRange(FormulaJobTests.Answering(
                Sub()
                    ind = _analysis.Indicators.NewIndicator("I" & results.Count, "", "", "", f)
                    ind.Update(_base)
                    ind.Update(_growth)
                End Sub))
            results.Add(f & " = " & Math.Round(ind.GetValue(_base).AsNumber(), 2) & " " & Math.Round(ind.GetValue(_growth).AsNumber(), 2))
        Next
        Assert.True(_seen.Count = 0, String.Join(Environment.NewLine, _seen))
        Assert.Equal(String.Join(Environment.NewLine,
            "Sum([Attribute:wells:DEPTH]) = 100 100",
            "Sum([Attribute:wells:DEPTH], Where([Attribute:wells:DEPTH] > [Assumption:Rate] * 5)) = 90 70",
            "Count([Layer:wells], Where([Attribute:wells:DEPTH] > [Assumption:Rate] * 5)) = 3 2",
            "Mean([Attribute:wells:DEPTH], Where([Attribute:wells:DEPTH] > [Assumption:Rate] * 5)) = 30 35",
            "Median([Attribute:wells:DEPTH]) = 25 25",
            "Min([Attribute:wells:DEPTH], Where([Attribute:wells:LABEL] <> ""W1"")) = 20 20",
            "Max([Attribute:zones:HOMES]) = 6 6",
            "StdDev([Attribute:wells:DEPTH]) = 11.18 11.18"),
            String.Join(Environment.NewLine, results))
    End Sub

    <Fact>
    Public Sub Attribute_functions_read_the_features_own_values()
        ' Get reads the host feature's field, Norm stretches the layer's values over 0..10,
        ' IsSelected reads the selection in the scenario's map (Z2 selected)
        Dim filter As IQueryFilter = New QueryFilterClass With {.WhereClause = "LABEL = 'Z2'"}
        CType(_analysis.Layers("zones").GetArcLayer(_base.Name), IFeatureSelection).SelectFeatures(filter, esriSelectionResultEnum.esriSelectionResultNew, False)
        Dim zones As Dictionary(Of String, Double()) = Compute("zones",
            "Get([Attribute:HOMES]) * [Assumption:Rate]",
            "Norm([Attribute:HOMES], 0, 10)",
            "Length([Attribute:Shape])",
            "IsSelected()")
        Assert.Equal(String.Join(Environment.NewLine,
            "Get([Attribute:HOMES]) * [Assumption:Rate] = 8 12",
            "Norm([Attribute:HOMES], 0, 10) = 0 10",
            "Length([Attribute:Shape]) = 40 40",
            "IsSelected() = 0 1"),
            Lines(zones))

        ' a definition query that hides every well in the scenario's map: the layer counts no rows,
        ' the feature class still gives all four, and each takes its value
        CType(_analysis.Layers("wells").GetArcLayer(_base.Name), ITableDefinition).DefinitionExpression = "DEPTH > 1000"
        Assert.Equal("Get([Attribute:DEPTH]) * 2 = 20 40 60 80", Lines(Compute("wells", "Get([Attribute:DEPTH]) * 2")))
    End Sub
    <Fact>
    Public Sub Spatial_formulas_are_verified_against_their_host_layer()
        ' as the formula editor verifies an attribute's formula: with its layer as the host; the
        ' map layers know their geometry, so a well-formed overlap formula passes
        Dim errors As New List(Of String)
        For Each sFormula As String In New String() {
                "Contains([Layer:wells])",
                "OverlapSum([Attribute:flood:DEPTH])",
                "OverlapSum([Attribute:flood:LABEL])",
                "Contains(2)",
                "Contains([Layer:roads])"}
            Dim parser As ICVFormulaParser = _analysis.CreateFormulaParser()
            Dim formula As ICVFormula = parser.Parse(sFormula)
            formula.SetLocalVariable("__layer", _analysis.Layers("zones"))
            Dim collector As ICVFormulaErrorCollector = _analysis.CreateErrorCollector()
            formula.Verify(collector)
            errors.Add(sFormula & ": " & String.Join(", ", collector.Errors.Cast(Of Exception).Select(Function(e) e.GetType().Name)))
        Next
        Assert.Equal(String.Join(Environment.NewLine,
            "Contains([Layer:wells]): ",
            "OverlapSum([Attribute:flood:DEPTH]): ",
            "OverlapSum([Attribute:flood:LABEL]): CVFormulaAttributeNotNumericException",
            "Contains(2): CVFormulaInvalidLookupException",
            "Contains([Layer:roads]): CVFormulaLayerNotFoundException"),
            String.Join(Environment.NewLine, errors))
    End Sub
End Class
