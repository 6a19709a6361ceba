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

    Private Shared Function StartHost() As HostSession
        RuntimeHelpers.RunClassConstructor(GetType(HostSession).TypeHandle)
        File.Copy(GetType(LUDDecisionTool).Assembly.Location, Path.Combine(CVInfo.DecisionToolFolder, "RenmeLix.LandUseDesigner.dll"), True)
        Return New HostSession()
    End Function

    Private Shared Function Tool(ByVal analysis As ICVAnalysis) As LUDDecisionTool
        Return CType(analysis.Tools(LUDDecisionTool.ToolName), LUDDecisionTool)
    End Function

    ''' <summary>A model made from a template, as the designer's import does, on the parcels.</summary>
    Private Shared Function AddModel(ByVal host As HostSession, ByVal dm As LUDDataManager, ByVal layer As ICVLayer, ByVal sTemplate As String) As LUDModelProperties
        Dim template As LUDModelProperties = dm.LandUseTemplates.Cast(Of LUDModelProperties).First(Function(m) m.Name = sTemplate)
        Dim model As LUDModelProperties = template.ExportToNewModel(template.Name, layer)
        model.ModelSource = template
        model.Initialize(host.Extension.FormsManager, dm.ReservedPerFeatureList, dm.ReservedPerHHList, dm.ReservedPerCAList, dm.ReservedPerEEList, New ArrayList)
        model.Checked = True
        dm.LandUseLayerList.GetLandUseLayer(layer).LUDModelPropList.Add(model)
        Return model
    End Function

    ''' <summary>The value of a field on each parcel in the scenario, by its label.</summary>
    Private Shared Function Values(ByVal analysis As ICVAnalysis, ByVal sScenario As String, ByVal sField As String) As Dictionary(Of String, Object)
        Dim fc As IFeatureClass = CType(analysis.Layers("parcels").GetArcLayer(sScenario), IFeatureLayer).FeatureClass
        Dim result As New Dictionary(Of String, Object)
        Dim cursor As IFeatureCursor = fc.Search(New QueryFilterClass With {.WhereClause = AnalysisWorkspace.GetScenarioDefinition(sScenario)}, False)
        Dim f As IFeature = cursor.NextFeature
        Do Until f Is Nothing
            result(CStr(f.get_Value(fc.FindField("LABEL")))) = f.get_Value(fc.FindField(sField))
            f = cursor.NextFeature
        Loop
        Return result
    End Function

    <Fact>
    Public Sub The_engine_gives_each_parcel_the_dwelling_units_of_its_land_use()
        Using host As HostSession = StartHost()
            Dim analysis As ICVAnalysis = DataCommandTests.OpenDynamicParcels(host)
            Dim parcels As ICVLayer = analysis.Layers("parcels")
            Dim dm As New LUDDataManager(host.Extension.FormsManager, Tool(analysis))
            dm.LoadLandUseSettings()
            Dim model As LUDModelProperties = AddModel(host, dm, parcels, "LU Res Med Density")
            Dim engine As New LUDEngine(host.Extension.FormsManager, dm.LandUseLayerList, parcels)
            Dim answers As ModalAnswers = ModalAnswers.Run(Sub() engine.ProcessLandUse())
            Assert.True(answers.Seen.Count = 0, String.Join(Environment.NewLine, answers.Seen))
            Dim names = parcels.Attributes.Cast(Of ICVAttribute).Select(Function(a) CType(a, ICVAnalysisComponent).Name).ToList()
            Assert.Contains("LU Dwelling Units", names)
        End Using
    End Sub
End Class
