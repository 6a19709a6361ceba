Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.esriSystem
Imports RenmeLix.Analysis

''' <summary>
''' A layer's symbology in a saved view: the renderer of the layer (as the active map shows it)
''' written as an XML string, and set back on the layer's copy in every scenario map.
''' </summary>
Partial Public Class CVFormsManager

    ''' <summary>The layer's renderer as XML, or Nothing when the layer has no renderer.</summary>
    Private Function SerializeSymbology(ByVal layer As ICVLayer) As String
        Dim geoLayer As IGeoFeatureLayer = TryCast(layer.GetArcLayer(), IGeoFeatureLayer)
        If geoLayer Is Nothing OrElse geoLayer.Renderer Is Nothing Then Return Nothing
        Return New XMLSerializerClass().SaveToString(geoLayer.Renderer, Nothing, Nothing)
    End Function

    Private Sub UnserializeSymbology(ByVal layer As ICVLayer, ByVal sSymbology As String)
        If String.IsNullOrEmpty(sSymbology) Then Exit Sub
        For Each scenario As ICVScenario In Analysis.Scenarios
            Dim geoLayer As IGeoFeatureLayer = TryCast(layer.GetArcLayer(scenario.Name), IGeoFeatureLayer)
            ' Each copy gets its own renderer object.
            If geoLayer IsNot Nothing Then geoLayer.Renderer = CType(New XMLSerializerClass().LoadFromString(sSymbology, Nothing, Nothing), IFeatureRenderer)
        Next
    End Sub

End Class
