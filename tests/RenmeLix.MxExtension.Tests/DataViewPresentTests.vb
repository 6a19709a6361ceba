Imports ESRI.ArcGIS.esriSystem
Imports RenmeLix.Analysis
Imports RenmeLix.MxExtension

''' <summary>
''' The Data, View, Alerts and Reports commands' jobs (editing, dynamic updates, alerts, the
''' view and report windows) on an open analysis with two
''' scenarios, each through the command or window as ArcMap joins it to the extension.
''' </summary>
Public Class DataViewPresentTests

    ''' <summary>An analysis with a dynamic polygon layer and the scenarios Base and Plan.</summary>
    Friend Shared Function OpenTwoScenarios(ByVal host As HostSession) As ICVAnalysis
        MapInput.AddLayers(host.Folder, host.App.HostDoc.FocusMap)
        Dim analysis As ICVAnalysis = host.Extension.NewAnalysis(ecv_NewAnalysisMethod.UseCurrentMap, Path.Combine(host.Folder, "Two"), "Two", "", "Base", "", True, Nothing, "", ecv_SaveAnalysis.NoAction)
        ' The map's parcels, joined to the analysis with the map, are made dynamic.
        analysis.Layers.SetLayerDynamic(analysis.Layers("parcels"))
        ' ArcMap reports the extent it drew the map at; the scenarios share it.
        analysis.Document.Extent = New CVExtent(0, 0, 100, 100)
        analysis.Scenarios.NewScenario("Plan", False, analysis.Scenarios("Base"))
        Return analysis
    End Function

    ''' <summary>Answers the next modal dialog holding a button of that text (or name) by clicking the named button, as the user would.</summary>
    Friend Shared Function Answer(ByVal sButton As String, Optional ByVal prepare As Action(Of System.Windows.Forms.Form) = Nothing) As System.Windows.Forms.Timer
        Dim t As New System.Windows.Forms.Timer With {.Interval = 100}
        AddHandler t.Tick,
            Sub()
                For Each f As System.Windows.Forms.Form In System.Windows.Forms.Application.OpenForms
                    Dim b As System.Windows.Forms.Button = FindButton(f, sButton)
                    If b IsNot Nothing AndAlso f.Modal Then
                        t.Stop()
                        If prepare IsNot Nothing Then prepare(f)
                        b.PerformClick()
                        Return
                    End If
                Next
            End Sub
        t.Start()
        Return t
    End Function

    Private Shared Function FindButton(ByVal parent As System.Windows.Forms.Control, ByVal sText As String) As System.Windows.Forms.Button
        Return TryCast(FindControl(parent, sText), System.Windows.Forms.Button)
    End Function

    Friend Shared Function FindControl(ByVal parent As System.Windows.Forms.Control, ByVal sText As String) As System.Windows.Forms.Control
        For Each c As System.Windows.Forms.Control In parent.Controls
            If c.Name = sText OrElse c.Text.Replace("&", "") = sText Then Return c
            Dim found As System.Windows.Forms.Control = FindControl(c, sText)
            If found IsNot Nothing Then Return found
        Next
        Return Nothing
    End Function

    <Fact>
    Public Sub Editing_starts_an_edit_session_on_the_chosen_scenario_and_stops_it()
        Using host As New HostSession()
            Dim analysis As ICVAnalysis = OpenTwoScenarios(host)
            Dim cmd As CVEditingCmd = host.Command(Of CVEditingCmd)()

            ' With two scenarios the user picks the one to edit (the focus map, Plan, is offered).
            Using Answer("Edit")
                cmd.OnClick()
            End Using
            Assert.True(host.Extension.EditorEvents.IsEditingCVWksp)
            Assert.Equal("Plan", host.Extension.EditorEvents.EditMapName)

            ' Starting again stops the open session first (saving its edits); cancelling the
            ' choice that follows leaves no session open.
            Dim cancelChoice As System.Windows.Forms.Timer = Nothing
            Using saveEdits = Answer("Yes", Sub(f) cancelChoice = Answer("Cancel"))
                cmd.OnClick()
            End Using
            cancelChoice.Dispose()
            Assert.False(host.Extension.EditorEvents.IsEditing)
        End Using
    End Sub
    ''' <summary>An indicator, twice the Rate assumption plus 3, worked out in both scenarios (Base 7, Plan 13).</summary>
    Friend Shared Function Doubled(ByVal analysis As ICVAnalysis) As ICVIndicator
        analysis.ComputationsSuspended = True
        Dim rate As ICVAssumption = analysis.Assumptions.NewAssumption("Rate", ecv_RangeType.Continuous)
        rate.SetValue(analysis.Scenarios("Base"), New CVValue(2.0))
        rate.SetValue(analysis.Scenarios("Plan"), New CVValue(5.0))
        Dim indicator As ICVIndicator = analysis.Indicators.NewIndicator("Doubled", "", "", "", "[Assumption:Rate] * 2 + Sum(1, 2)")
        analysis.CurrentExecutionConditions = ecv_FormulaExecutionCondition.Forced
        For Each scenario As ICVScenario In analysis.Scenarios
            indicator.Update(scenario)
        Next
        analysis.CurrentExecutionConditions = ecv_FormulaExecutionCondition.None
        Return indicator
    End Function

    <Fact>
    Public Sub Alerts_suspend_run_all_and_clear_all_from_the_alerts_menu()
        Using host As New HostSession()
            Dim analysis As ICVAnalysis = OpenTwoScenarios(host)
            Dim alert As ICVAlert = analysis.Alerts.NewAlert("Too high", ecv_RangeType.Continuous, Doubled(analysis))
            CType(alert.Range, ICVContinuousRange).SetRange(0, 10, 1, True, True, True, True)
            alert.AlertInRange = False

            host.Command(Of CVSuspendAlertsCmd)().OnClick()
            Assert.True(analysis.AlertsSuspended)
            host.Command(Of CVSuspendAlertsCmd)().OnClick()
            Assert.False(analysis.AlertsSuspended)

            host.Command(Of CVRunAllAlertsCmd)().OnClick()
            Assert.False(alert.GetIsActive(analysis.Scenarios("Base")))
            Assert.True(alert.GetIsActive(analysis.Scenarios("Plan")))
            Assert.True(alert.AlertOn)

            host.Command(Of CVClearAllAlertsCmd)().OnClick()
            Assert.False(alert.AlertOn)
        End Using
    End Sub
    <Fact>
    Public Sub View_and_report_commands_show_their_windows_and_hide_them_on_the_next_click()
        Using host As New HostSession()
            OpenTwoScenarios(host)
            Dim fm As ICVFormsManager = host.Extension.FormsManager
            Dim listAssumptions As CVListAssumptionsCmd = host.Command(Of CVListAssumptionsCmd)()
            listAssumptions.OnClick()
            Assert.True(fm.IsFormVisible(ecv_Form.AssumptionControl))
            listAssumptions.OnClick()
            Assert.False(fm.IsFormVisible(ecv_Form.AssumptionControl))

            Dim openReport As CVOpenReportCmd = host.Command(Of CVOpenReportCmd)()
            openReport.OnClick()
            Assert.True(fm.IsFormVisible(ecv_Form.Reports))
            openReport.OnClick()
            Assert.False(fm.IsFormVisible(ecv_Form.Reports))

            Dim listAlerts As CVListAlertsCmd = host.Command(Of CVListAlertsCmd)()
            listAlerts.OnClick()
            Assert.True(fm.IsFormVisible(ecv_Form.Alerts))
            listAlerts.OnClick()
        End Using
    End Sub
    <Fact>
    Public Sub The_docked_assumptions_window_made_at_start_lists_the_assumptions_of_the_analysis_opened()
        Using host As New HostSession()
            Dim sPath As String = Path.Combine(host.Folder, "Town")
            Dim analysis As ICVAnalysis = host.Extension.NewAnalysis(ecv_NewAnalysisMethod.NewBlank, sPath, "Town", "", "Base", "", True, Nothing, "", ecv_SaveAnalysis.NoAction)
            analysis.Assumptions.NewAssumption("Growth Rate", ecv_RangeType.Continuous, False, "Economy", "Yearly growth", "%")
            analysis.Save(False)
            Dim reopened As ICVAnalysis = host.Extension.OpenAnalysis(sPath)

            host.Command(Of CVListAssumptionsCmd)().OnClick()
            Dim window As System.Windows.Forms.Control = CType(host.Extension.FormsManager.GetDockableForm(ecv_Form.AssumptionControl).UserData, System.Windows.Forms.Control)
            Assert.NotNull(FindControl(window, "Growth Rate"))
            Assert.Same(reopened.Assumptions("Growth Rate"), CType(window, RenmeLix.AnalysisUI.AssumptionControlWindow).DisplayedAssumptions.Cast(Of Object).Single())
            ' A choice assumption made while the window shows gets its row too.
            reopened.Assumptions.NewAssumption("Density Level", ecv_RangeType.ChoiceNumber)
            Assert.NotNull(FindControl(window, "Density Level"))
            ' A scenario made after the window showed can be chosen in it.
            reopened.Scenarios.NewScenario("Plan", False, reopened.Scenarios("Base"))
            Dim scenarios As System.Windows.Forms.ComboBox = CType(FindControl(window, "cboScenario"), System.Windows.Forms.ComboBox)
            Assert.Equal(New Object() {"Base", "Plan"}, scenarios.Items.Cast(Of Object).ToArray())
            Assert.Equal("Base", scenarios.Text)
        End Using
    End Sub
    <Fact>
    Public Sub Dynamic_updates_turns_formula_updates_off()
        Using host As New HostSession()
            Dim analysis As ICVAnalysis = OpenTwoScenarios(host)
            Assert.False(analysis.ComputationsSuspended)

            ' The user unticks the formula updates and keeps the alerts.
            Using ok = Answer("OK", Sub(f) CType(FindControl(f, "Update indicators and attributes as the data changes"), System.Windows.Forms.CheckBox).Checked = False)
                host.Command(Of CVDynamicUpdatesCmd)().OnClick()
            End Using
            Assert.True(analysis.ComputationsSuspended)
            Assert.False(analysis.AlertsSuspended)
        End Using
    End Sub
End Class
