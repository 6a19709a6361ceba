Imports System.Windows.Forms
Imports RenmeLix.Analysis
Imports RenmeLix.AnalysisUI
Imports RenmeLix.MxExtension

''' <summary>
''' The View commands' jobs on an open analysis with the scenarios Base and Plan: saved views and
''' the view cursor, the scenario chooser, display mode and Compare Scenarios, each from the
''' command as ArcMap creates it.
''' </summary>
Public Class ViewCommandTests

    Friend Shared Function OpenTwoScenarios(ByVal host As HostSession) As ICVAnalysis
        MapInput.AddLayers(host.Folder, host.App.HostDoc.FocusMap)
        Dim analysis As ICVAnalysis = host.Extension.NewAnalysis(ecv_NewAnalysisMethod.UseCurrentMap, Path.Combine(host.Folder, "Two"), "Two", "", "Base", "", True, Nothing, "", ecv_SaveAnalysis.NoAction)
        analysis.Document.Extent = New CVExtent(0, 0, 100, 100)
        analysis.Scenarios.NewScenario("Plan", False, analysis.Scenarios("Base"))
        Return analysis
    End Function

    ''' <summary>
    ''' Answers modal dialogs in turn, as the user would: each step "FormName.ControlName" waits
    ''' for that form to be open and modal, then clicks the control.
    ''' </summary>
    Friend Shared Function Answer(ByVal ParamArray steps As String()) As Timer
        Dim queue As New Queue(Of String)(steps)
        Dim t As New Timer With {.Interval = 100}
        AddHandler t.Tick,
            Sub()
                If queue.Count = 0 Then
                    t.Stop()
                    Return
                End If
                Dim parts As String() = queue.Peek().Split("."c)
                For Each f As Form In Application.OpenForms
                    If f.Name = parts(0) AndAlso f.Modal AndAlso f.Visible Then
                        Dim b As Button = TryCast(Find(f, parts(1)), Button)
                        If b IsNot Nothing Then
                            queue.Dequeue()
                            ' Clicked after this tick returns, so a dialog it opens still gets the next steps.
                            f.BeginInvoke(New Action(AddressOf b.PerformClick))
                            Return
                        End If
                    End If
                Next
            End Sub
        t.Start()
        Return t
    End Function

    Friend Shared Function Find(ByVal parent As Control, ByVal sName As String) As Control
        For Each c As Control In parent.Controls
            If c.Name = sName Then Return c
            Dim found As Control = Find(c, sName)
            If found IsNot Nothing Then Return found
        Next
        Return Nothing
    End Function

    Private Shared Function ToolbarVisible(ByVal host As HostSession, ByVal sProgId As String) As Boolean
        Return ArcHelper.IsToolbarVisible(host.App.Document, sProgId)
    End Function

    <Fact>
    Public Sub Saved_views_are_saved_from_the_dialog_and_paged_by_the_view_cursor()
        Using host As New HostSession()
            Dim analysis As ICVAnalysis = OpenTwoScenarios(host)
            ' One view with Base shown, one with Plan shown, each saved from the Saved Views dialog.
            For Each sMap As String In New String() {"Base", "Plan"}
                analysis.Document.ActivateMap(sMap)
                Using Answer("SavedViews.btnSaveCurrent", "NewSavedView.btnOK", "SavedViews.btnCancel")
                    host.Command(Of CVSavedViewsCmd)().OnClick()
                End Using
            Next
            Assert.Equal(2, analysis.ViewStates.Count)
            Dim first As String = analysis.ViewStates.Item(0).Name
            Dim second As String = analysis.ViewStates.Item(1).Name

            ' Reset loads the first view (Base comes back), Next the second, Previous the first.
            host.Command(Of ResetViewCursorCmd)().OnClick()
            Assert.Equal("Base", analysis.ActiveMapName)
            Dim current As CurrentViewCmd = host.Command(Of CurrentViewCmd)()
            Assert.Equal("Loaded view: " & first, current.Tooltip)
            Dim nextCmd As NextViewCmd = host.Command(Of NextViewCmd)()
            Assert.Equal("Next view: " & second, nextCmd.Tooltip)
            nextCmd.OnClick()
            Assert.Equal("Plan", analysis.ActiveMapName)
            Assert.Equal("Loaded view: " & second, current.Tooltip)
            Assert.Equal("At End of Views", nextCmd.Tooltip)
            host.Command(Of PreviousViewCmd)().OnClick()
            Assert.Equal("Base", analysis.ActiveMapName)

            ' Refresh loads the current view again after the user moved away from it.
            analysis.Document.ActivateMap("Plan")
            host.Command(Of RefreshViewCmd)().OnClick()
            Assert.Equal("Base", analysis.ActiveMapName)
        End Using
    End Sub

    <Fact>
    Public Sub View_cursor_follows_views_loaded_elsewhere_and_removed()
        Using host As New HostSession()
            Dim analysis As ICVAnalysis = OpenTwoScenarios(host)
            Dim browser As ICVViewBrowser = host.Extension.ViewBrowser
            Dim fm As ICVFormsManager = host.Extension.FormsManager
            For Each sName As String In New String() {"One", "Two", "Three"}
                Dim state As New System.Collections.Specialized.ListDictionary()
                fm.SaveCurrentView(state)
                analysis.ViewStates.NewViewState(sName, "", RenmeLix.Utility.ListDictionarySerializer.Serialize(state))
            Next
            ' Nothing loaded yet: no previous view, Refresh has nothing to reload.
            Assert.Equal("", browser.PreviousViewName)
            Assert.Equal("One", browser.NextViewName)
            Assert.False(browser.CanRefresh())

            ' A view loaded from the Saved Views dialog moves the cursor to it.
            fm.RaiseViewLoaded(Me, analysis.ViewStates.Item("Two"))
            Assert.Equal("Two", browser.CurrentViewName)
            Assert.Equal("One", browser.PreviousViewName)
            Assert.Equal("Three", browser.NextViewName)

            ' Removing the loaded view clears it; Next then loads the view that followed it.
            analysis.ViewStates.Remove(analysis.ViewStates.Item("Two"))
            Assert.Equal("", browser.CurrentViewName)
            browser.LoadNextView()
            Assert.Equal("Three", browser.CurrentViewName)
        End Using
    End Sub

    <Fact>
    Public Sub Scenario_chooser_toolbar_activates_the_chosen_scenario_and_follows_the_map()
        Using host As New HostSession()
            Dim analysis As ICVAnalysis = OpenTwoScenarios(host)
            Const Bar As String = "RenmeLix.MxExtension.ScenarioChooserToolbar"
            Dim toggle As CVShowScenarioChooserToolbarCmd = host.Command(Of CVShowScenarioChooserToolbarCmd)()
            Assert.False(ToolbarVisible(host, Bar))
            toggle.OnClick()
            Assert.True(ToolbarVisible(host, Bar))
            Assert.True(toggle.Checked)

            ' The toolbar holds the chooser's drop-down, listing the scenarios.
            Dim combo As ComboBox = Nothing
            For Each f As Form In Application.OpenForms
                Dim c As Control = Find(f, "cmbActiveScenario")
                If c IsNot Nothing AndAlso c.Visible Then combo = CType(c, ComboBox)
            Next
            Assert.NotNull(combo)
            Assert.Equal(New Object() {"Base", "Plan"}, combo.Items.Cast(Of Object).OrderBy(Function(o) o.ToString()).ToArray())
            combo.SelectedItem = "Base"
            Assert.Equal("Base", analysis.ActiveMapName)
            analysis.Document.ActivateMap("Plan")
            Assert.Equal("Plan", combo.Text)

            ' Saved As Copy, the chooser follows the copy: a pick activates its scenario.
            Dim saveAs As CVSaveAnalysisAsCmd = host.Command(Of CVSaveAnalysisAsCmd)()
            ModalAnswers.Run(AddressOf saveAs.OnClick, Function(f) AnalysisCopyTests.FillWizard(f, host.Folder, "Copy"))
            Dim copy As ICVAnalysis = host.Extension.ActiveAnalysis
            Assert.Equal("Copy", copy.Name)
            combo.SelectedItem = "Base"
            Assert.Equal("Base", copy.ActiveMapName)

            ' File > New closes the analysis: its scenarios leave the list; the next analysis opened fills it again.
            host.App.NewDocument(False, Nothing)
            Assert.Null(host.Extension.ActiveAnalysis)
            Assert.Empty(combo.Items)
            Assert.Equal("", combo.Text)
            host.Extension.OpenAnalysis(copy.Path)
            Assert.Equal(New Object() {"Base", "Plan"}, combo.Items.Cast(Of Object).OrderBy(Function(o) o.ToString()).ToArray())

            toggle.OnClick()
            Assert.False(ToolbarVisible(host, Bar))
        End Using
    End Sub

    <Fact>
    Public Sub Display_mode_swaps_the_windows_and_toolbars_and_puts_them_back()
        Using host As New HostSession()
            OpenTwoScenarios(host)
            Dim fm As ICVFormsManager = host.Extension.FormsManager
            host.Command(Of CVListIndicatorCmd)().OnClick()
            Assert.True(fm.IsFormVisible(ecv_Form.Indicators))
            Dim cmd As CVDisplayModeCmd = host.Command(Of CVDisplayModeCmd)()

            ' On: the lists give way to the charts window; the view cursor and scenario chooser
            ' toolbars are shown.
            cmd.OnClick()
            Assert.True(cmd.Checked)
            Assert.True(GUIHelper.DisplayMode)
            Assert.False(fm.IsFormVisible(ecv_Form.Indicators))
            Assert.True(fm.IsFormVisible(ecv_Form.Charts))
            Assert.True(ToolbarVisible(host, "RenmeLix.MxExtension.SavedViewsCursorToolbar"))
            Assert.True(ToolbarVisible(host, "RenmeLix.MxExtension.ScenarioChooserToolbar"))

            ' Off: what was there before comes back, what display mode added goes.
            cmd.OnClick()
            Assert.False(GUIHelper.DisplayMode)
            Assert.True(fm.IsFormVisible(ecv_Form.Indicators))
            Assert.False(fm.IsFormVisible(ecv_Form.Charts))
            Assert.False(ToolbarVisible(host, "RenmeLix.MxExtension.SavedViewsCursorToolbar"))
            Assert.False(ToolbarVisible(host, "RenmeLix.MxExtension.ScenarioChooserToolbar"))
        End Using
    End Sub
    <Fact>
    Public Sub Compare_scenarios_shows_the_scenarios_side_by_side_and_a_chart_or_image_in_a_pane()
        Using host As New HostSession()
            Dim analysis As ICVAnalysis = OpenTwoScenarios(host)
            analysis.Document.ActivateMap("Plan")
            Dim cmd As CVCompareScenariosCmd = host.Command(Of CVCompareScenariosCmd)()
            cmd.OnClick()
            Dim form As ScenarioComparison = CType(CVFormsManager.Instance.GetForm("ScenarioComparison"), ScenarioComparison)
            Assert.True(form.Visible)

            ' Two scenarios, two panes: the active map first, each a copy of its scenario's map.
            Assert.Equal("Plan", form.ScenarioViewCtl1.CurrentScenario)
            Assert.Equal("Base", form.ScenarioViewCtl2.CurrentScenario)
            Assert.Equal(ecv_ScenarioViewMode.Inactive, form.ScenarioViewCtl3.CurrentViewMode)
            Assert.Equal("Base", form.ScenarioViewCtl2.mpcScenario.Map.Name)
            Assert.Equal(2, form.ScenarioViewCtl2.mpcScenario.LayerCount)
            ' The pane shows the document's extent (widened to the pane's shape when drawn).
            Dim extent As ESRI.ArcGIS.Geometry.IEnvelope = form.ScenarioViewCtl2.CurrentExtent
            Assert.Equal(50.0, (extent.XMin + extent.XMax) / 2, 6)
            Assert.True(extent.Width >= 100 AndAlso extent.Height >= 100)
            ' The main map's contents change: the Base pane is copied again as Base, not as the active Plan.
            analysis.Document.MapContentsChanged("Plan", False)
            Assert.Equal("Base", form.ScenarioViewCtl2.mpcScenario.Map.Name)

            ' A chart of the analysis in one pane, an image from Compare Images in the other.
            Dim chart As ICVChart = analysis.Charts.NewChart("Homes", ecv_ChartType.Column)
            form.ScenarioViewCtl2.ViewScenario("Base", ecv_ScenarioViewMode.Chart, chart.Name)
            Assert.Equal("Homes", form.ScenarioViewCtl2.CurrentChart)
            Assert.IsType(Of CVChartControl)(form.ScenarioViewCtl2.pnlControl.Controls.OfType(Of CVChartControl)().Single())
            Dim sImage As String = Path.Combine(analysis.Path, RenmeLix.Utility.CVInfo.CVImagesFolder, "plan.png")
            Directory.CreateDirectory(Path.GetDirectoryName(sImage))
            Using bmp As New System.Drawing.Bitmap(8, 8)
                bmp.Save(sImage, System.Drawing.Imaging.ImageFormat.Png)
            End Using
            form.ScenarioViewCtl1.ViewScenario("Plan", ecv_ScenarioViewMode.Image, sImage)
            Assert.Equal(ecv_ScenarioViewMode.Image, form.ScenarioViewCtl1.CurrentViewMode)
            Assert.NotNull(form.ScenarioViewCtl1.pbxScenario.Image)
            Assert.False(form.ScenarioViewCtl1.mpcScenario.Visible)

            ' The same command hides the window again.
            cmd.OnClick()
            Assert.False(form.Visible)
            form.ScenarioViewCtl1.pbxScenario.Image.Dispose()
        End Using
    End Sub

    <Fact>
    Public Sub Compare_scenarios_layout_menu_shows_a_pane_for_each_view_of_the_layout()
        Using host As New HostSession()
            OpenTwoScenarios(host)
            Dim cmd As CVCompareScenariosCmd = host.Command(Of CVCompareScenariosCmd)()
            cmd.OnClick()
            Dim form As ScenarioComparison = CType(CVFormsManager.Instance.GetForm("ScenarioComparison"), ScenarioComparison)

            ' The user picks "one and two, side by side" from the layout menu.
            form.mnu12V.PerformClick()
            Assert.NotEqual(ecv_ScenarioViewMode.Inactive, form.ScenarioViewCtl3.CurrentViewMode)
            Assert.Equal(ecv_ScenarioViewMode.Inactive, form.ScenarioViewCtl4.CurrentViewMode)
            Assert.Equal(4, form.btnSelectLayout.ImageIndex)
            cmd.OnClick()
        End Using
    End Sub
End Class
