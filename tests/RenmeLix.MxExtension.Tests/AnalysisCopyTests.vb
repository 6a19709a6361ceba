Imports System.Linq
Imports System.Windows.Forms
Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.Geodatabase
Imports RenmeLix.Analysis
Imports RenmeLix.MxExtension

''' <summary>
''' The copies of an analysis the program makes, through the New Analysis wizard's
''' buttons: Save Analysis As and New Analysis copied from another analysis. The analysis copied,
''' Town, has the scenarios Base and Plan, a dynamic parcels layer whose HOMES the program writes
''' from the Rate assumption (Base 4, Plan 10), the Doubled indicator (7, 13), an alert, a chart
''' and a saved view. The copy carries all of it, reads its own geodatabase, and an edit in it
''' leaves Town's data as it was.
''' </summary>
Public Class AnalysisCopyTests

    Friend Shared Function Town(ByVal host As HostSession) As ICVAnalysis
        Dim analysis As ICVAnalysis = DataCommandTests.OpenDynamicParcels(host)
        Dim indicator As ICVIndicator = DataViewPresentTests.Doubled(analysis)
        analysis.Alerts.NewAlert("Too high", ecv_RangeType.Continuous, indicator)
        analysis.Charts.NewChart("Homes", ecv_ChartType.Column)
        Dim state As New System.Collections.Specialized.ListDictionary()
        host.Extension.FormsManager.SaveCurrentView(state)
        analysis.ViewStates.NewViewState("Whole town", "", RenmeLix.Utility.ListDictionarySerializer.Serialize(state))
        analysis.ComputationsSuspended = False
        analysis.CurrentExecutionConditions = ecv_FormulaExecutionCondition.Forced
        Dim homesAttr As ICVAttribute = analysis.Layers("parcels").Dataset.Attributes.NewAttribute("HOMES", ecv_FieldType.Double)
        Dim answers As ModalAnswers = ModalAnswers.Run(Sub() homesAttr.FormulaString = "[Assumption:Rate] * 2")
        Assert.True(answers.Seen.Count = 0, String.Join(Environment.NewLine, answers.Seen))
        analysis.CurrentExecutionConditions = ecv_FormulaExecutionCondition.None
        analysis.Save(True)
        Return analysis
    End Function

    ''' <summary>The New Analysis wizard answered: the analysis to copy picked (New Analysis), its folder and name typed in, Next past the summary.</summary>
    Friend Shared Function FillWizard(ByVal f As Form, ByVal sFolder As String, ByVal sName As String, Optional ByVal sCopyFrom As String = Nothing) As Boolean
        If f.GetType() IsNot GetType(RenmeLix.AnalysisUI.NewAnalysisWizard) Then Return False
        Dim wzd As Control = DataViewPresentTests.FindControl(f, "wzdNewAnalysis")
        Dim btnNext As Button = CType(DataViewPresentTests.FindControl(wzd, "Next >"), Button)
        If sCopyFrom IsNot Nothing Then
            CType(DataViewPresentTests.FindControl(f, "rdoCreateFromTemplate"), RadioButton).PerformClick()
            CType(DataViewPresentTests.FindControl(f, "rdoW2CopyAnalysis"), RadioButton).PerformClick()
            DataViewPresentTests.FindControl(f, "txtW2AnalysisPath").Text = sCopyFrom
            btnNext.PerformClick()
        End If
        DataViewPresentTests.FindControl(f, "txtW3Folder").Text = sFolder
        DataViewPresentTests.FindControl(f, "txtW3AnalysisName").Text = sName
        btnNext.PerformClick()
        ' The summary page's Next finishes (it shows no Finish button).
        btnNext.PerformClick()
        Return True
    End Function

    Friend Shared Function Homes(ByVal analysis As ICVAnalysis, ByVal sScenario As String) As Object()
        Return DynamicLayerTests.Values(CType(analysis.Layers("parcels").GetArcLayer(sScenario), ITable), "HOMES")
    End Function

    ''' <summary>
    ''' The copy is the active analysis in its folder with Town's scenarios, components and
    ''' values, and its layers read its own geodatabase; a new Rate in its Plan rewrites its
    ''' parcels only: Town opened again has its own.
    ''' </summary>
    Private Shared Sub AssertCopied(ByVal host As HostSession, ByVal sTown As String, ByVal sCopy As String, ByVal answers As ModalAnswers)
        Dim copy As ICVAnalysis = host.Extension.ActiveAnalysis
        Assert.True(copy IsNot Nothing AndAlso copy.Path = sCopy, If(copy Is Nothing, "none", copy.Path & " " & copy.Name) & String.Join(Environment.NewLine, answers.Seen))
        Assert.Equal(Path.GetFileName(sCopy), copy.Name)
        Assert.Equal({"Base", "Plan"}, copy.Scenarios.Cast(Of ICVScenario)().Select(Function(s) s.Name).ToArray())
        Dim rate As ICVAssumption = copy.Assumptions("Rate")
        Assert.Equal(5.0, rate.GetValue(copy.Scenarios("Plan")).AsNumber())
        Assert.Equal(13.0, copy.Indicators("Doubled").GetValue(copy.Scenarios("Plan")).AsNumber())
        Assert.True(copy.Alerts.Contains("Too high"))
        Assert.Equal("Homes", copy.Charts.Cast(Of ICVChart)().Single().Title)
        Assert.Equal("Whole town", copy.ViewStates.Item(0).Name)
        For Each s As String In New String() {"Base", "Plan"}
            Dim fc As IFeatureClass = CType(copy.Layers("parcels").GetArcLayer(s), IFeatureLayer).FeatureClass
            Assert.Equal(Path.Combine(sCopy, RenmeLix.Utility.CVInfo.CVFGDBName), CType(fc, IDataset).Workspace.PathName)
        Next
        Assert.Equal({4.0, 4.0}, Homes(copy, "Base"))
        Assert.Equal({10.0, 10.0}, Homes(copy, "Plan"))

        rate.SetValue(copy.Scenarios("Plan"), New CVValue(8.0))
        copy.CurrentExecutionConditions = ecv_FormulaExecutionCondition.Forced
        CType(copy, CVAnalysis).AssumptionChanged(rate, copy.Scenarios("Plan"))
        Assert.Equal({16.0, 16.0}, Homes(copy, "Plan"))
        copy.Save(True)

        Dim town As ICVAnalysis = host.Extension.OpenAnalysis(sTown)
        Assert.Equal("Town", town.Name)
        Assert.Equal({10.0, 10.0}, Homes(town, "Plan"))
        Assert.Equal(Path.GetFileName(sCopy), host.Extension.OpenAnalysis(sCopy).Name)
    End Sub

    <Fact>
    Public Sub Save_analysis_as_carries_the_open_analysis_into_the_new_folder()
        Using host As New HostSession()
            Dim sTown As String = Town(host).Path
            ' Saved two levels inside Town's own folder: the copy leaves itself out.
            Dim sSaved As String = Path.Combine(sTown, "Reports", "Saved")
            Dim cmd As CVSaveAnalysisAsCmd = host.Command(Of CVSaveAnalysisAsCmd)()
            Dim answers As ModalAnswers = ModalAnswers.Run(AddressOf cmd.OnClick,
                Function(f) FillWizard(f, Path.GetDirectoryName(sSaved), "Saved"))
            Assert.False(Directory.Exists(Path.Combine(sSaved, "Reports", "Saved")), String.Join(Environment.NewLine, answers.Seen))
            Dim switched As ModalAnswers = ModalAnswers.Run(Sub() host.Extension.ActiveAnalysis.Document.ActivateMap("Base"))
            Assert.Empty(switched.Seen)
            AssertCopied(host, sTown, sSaved, answers)
        End Using
    End Sub

    <Fact>
    Public Sub New_analysis_copied_from_another_analysis_reads_its_own_data()
        Using host As New HostSession()
            Dim sTown As String = Town(host).Path
            Dim sCopy As String = Path.Combine(host.Folder, "Copy")
            Dim cmd As CVNewAnalysisCmd = host.Command(Of CVNewAnalysisCmd)()
            Dim answers As ModalAnswers = ModalAnswers.Run(AddressOf cmd.OnClick,
                Function(f) FillWizard(f, host.Folder, "Copy", sTown))
            AssertCopied(host, sTown, sCopy, answers)
        End Using
    End Sub
End Class
