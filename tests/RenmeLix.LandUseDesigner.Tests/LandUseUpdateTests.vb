Imports RenmeLix.Analysis
Imports RenmeLix.MxExtension.Tests

''' <summary>
''' Dynamic updates on: the designer's Run starts editing the active scenario (Plan), and a land use
''' painted there with its style brings the summary totals along, without Force Update.
''' </summary>
Public Class LandUseUpdateTests

    <Fact>
    Public Sub A_land_use_applied_after_the_designers_run_updates_its_summary_total()
        Using host As HostSession = LandUseDesignerTests.StartHost()
            Dim analysis As ICVAnalysis = DataCommandTests.OpenDynamicParcels(host)
            Dim parcels As ICVLayer = analysis.Layers("parcels")
            DesignerRunTests.RunImportedModel(host)
            Dim total As ICVIndicator = analysis.Indicators("LU Com Floor Area Total")
            Dim plan As ICVScenario = analysis.Scenarios("Plan")
            Assert.Equal("Plan", host.Extension.EditorEvents.EditMapName)
            Assert.Equal(0.0, total.GetValue(plan).AsNumber())

            ' The user picks the land use's style and applies it to the selected parcel A.
            Dim answers As ModalAnswers = DesignerRunTests.ApplyCommercialToA(host, parcels)
            Assert.False(answers.Has("MessageBox"), String.Join(Environment.NewLine, answers.Seen))

            ' A quarter of A's 25 square meters, in the template's square feet.
            Assert.True(Math.Abs(total.GetValue(plan).AsNumber() - 6.25 / 0.09290304) < 0.01, total.GetValue(plan).AsString())
        End Using
    End Sub
End Class
