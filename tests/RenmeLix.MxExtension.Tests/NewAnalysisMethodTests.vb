Imports RenmeLix.Analysis
Imports RenmeLix.Utility

''' <summary>New Analysis copied from a map document the user picks (the wizard's "copy from map" method).</summary>
Public Class NewAnalysisMethodTests

    <Fact>
    Public Sub New_analysis_from_a_map_document_takes_its_layers_into_the_base_scenario()
        Using host As New HostSession()
            ' A map document with the parcels layer and the wells layer in a group layer, saved from ArcMap.
            Dim focus As ESRI.ArcGIS.Carto.IMap = host.App.HostDoc.FocusMap
            MapInput.AddLayers(host.Folder, focus)
            Dim group As New ESRI.ArcGIS.Carto.GroupLayerClass With {.Name = "Sites"}
            group.Add(focus.get_Layer(0))
            focus.DeleteLayer(group.get_Layer(0))
            focus.AddLayer(group)
            Dim sMxd As String = Path.Combine(host.Folder, "town.mxd")
            host.App.SaveAsDocument(sMxd, False)
            host.App.NewDocument(False, Nothing)

            Dim sPath As String = Path.Combine(host.Folder, "Town")
            Dim analysis As ICVAnalysis = host.Extension.NewAnalysis(ecv_NewAnalysisMethod.CopyFromMapDoc, sPath, "Town", "", "Base", "", True, Nothing, sMxd, ecv_SaveAnalysis.NoAction)
            Assert.Same(analysis, host.Extension.ActiveAnalysis)
            Assert.True(File.Exists(Path.Combine(sPath, CVInfo.CVMxdName)))
            ' The data layers join the analysis, the group layer holding one does not.
            Assert.Equal({"parcels", "wells"}, analysis.Layers.Cast(Of ICVLayer)().Select(Function(l) l.Name).OrderBy(Function(n) n).ToArray())

            Dim reopened As ICVAnalysis = host.Extension.OpenAnalysis(sPath)
            Dim map As ESRI.ArcGIS.Carto.IMap = CType(reopened.Scenarios("Base").Map, ESRI.ArcGIS.Carto.IMap)
            Assert.Equal({"Sites", "parcels"}, {map.get_Layer(0).Name, map.get_Layer(1).Name})
        End Using
    End Sub
End Class
