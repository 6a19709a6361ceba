Imports ESRI.ArcGIS.esriSystem
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.Carto
Imports RenmeLix.Analysis
Imports RenmeLix.Utility

''' <summary>
''' Convert to File Geodatabase: copies the feature classes and tables of an analysis's personal
''' geodatabase (CVAnalysis.mdb) into a new CVAnalysis.gdb beside it, points the analysis layers
''' of every scenario at the copies, and saves the analysis as a file geodatabase analysis. A
''' failure raises FGDBConversionException; the analysis then keeps its personal geodatabase.
''' </summary>
Public Class FileGDBConverter

    Private _Owner As IWin32Window

    Public Sub New(ByVal owner As IWin32Window)
        _Owner = owner
    End Sub

    Public Sub ConvertToFileGDB(ByVal analysis As ICVAnalysis)
        If Not analysis.UsesAccessGDB Then Exit Sub
        Dim source As IWorkspace
        Dim target As IFeatureWorkspace
        Try
            source = CType(CType(AnalysisWorkspace.GetWorkspaceName(analysis), IName).Open(), IWorkspace)
            AnalysisWorkspace.CreateFileGeodatabase(analysis.Path, CVInfo.CVBaseName)
            Dim targetName As IWorkspaceName = AnalysisWorkspace.GetAOWorkspaceName(analysis.Path, True)
            target = CType(CType(targetName, IName).Open(), IFeatureWorkspace)
            Dim converter As IFeatureDataConverter = New FeatureDataConverterClass
            For Each dsType As esriDatasetType In New esriDatasetType() {esriDatasetType.esriDTFeatureClass, esriDatasetType.esriDTTable}
                Dim datasets As IEnumDataset = source.get_Datasets(dsType)
                datasets.Reset()
                Dim ds As IDataset = datasets.Next()
                While ds IsNot Nothing
                    Dim inName As IDatasetName = CType(ds.FullName, IDatasetName)
                    If dsType = esriDatasetType.esriDTFeatureClass Then
                        Dim outName As New FeatureClassNameClass With {.Name = ds.Name, .WorkspaceName = targetName}
                        converter.ConvertFeatureClass(CType(inName, IFeatureClassName), Nothing, Nothing, outName, Nothing, Nothing, "", 1000, 0)
                    Else
                        Dim outName As New TableNameClass With {.Name = ds.Name, .WorkspaceName = targetName}
                        converter.ConvertTable(inName, Nothing, outName, Nothing, "", 1000, 0)
                    End If
                    ds = datasets.Next()
                End While
            Next
        Catch ex As Exception
            Throw New FGDBConversionException("The analysis geodatabase could not be converted to a file geodatabase.", True, ex)
        End Try

        ' The layers of every scenario now read the copies in the file geodatabase.
        For Each layer As ICVLayer In analysis.Layers
            For Each scenario As ICVScenario In analysis.Scenarios
                Dim fl As IFeatureLayer = TryCast(layer.GetArcLayer(scenario.Name), IFeatureLayer)
                If fl IsNot Nothing AndAlso fl.FeatureClass IsNot Nothing AndAlso CType(fl.FeatureClass, IDataset).Workspace Is source Then
                    fl.FeatureClass = target.OpenFeatureClass(CType(fl.FeatureClass, IDataset).Name)
                End If
            Next
        Next
        analysis.UsesAccessGDB = False
        analysis.Save(True)
        RenmeLix.BasicUI.MessageBox.Show(_Owner, "The analysis now uses a file geodatabase.", "Convert Analysis", System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Information)
    End Sub
End Class
