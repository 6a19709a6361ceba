Imports System.Linq
Imports System.Runtime.CompilerServices
Imports System.Windows.Forms
Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.Geodatabase
Imports RenmeLix.Analysis
Imports RenmeLix.MxExtension.Tests
Imports RenmeLix.TimeScope
Imports RenmeLix.Utility

''' <summary>
''' TimeScope as ArcMap joins it: the tool installed in the DecisionTools folder, its commands on the
''' Tools menu, the settings window and the layer wizard driven by their buttons, on the parcels (A, B)
''' made dynamic in the scenarios Base and Plan.
''' </summary>
Public Class TimeScopeTests

    Private Shared Function StartHost() As HostSession
        RuntimeHelpers.RunClassConstructor(GetType(HostSession).TypeHandle)
        File.Copy(GetType(TimeScopeDecisionTool).Assembly.Location, Path.Combine(CVInfo.DecisionToolFolder, "RenmeLix.TimeScope.dll"), True)
        Return New HostSession()
    End Function

    ''' <summary>The build date (or another TimeScope field) each parcel has in the scenario, by its label.</summary>
    Private Shared Function BuildDates(ByVal analysis As ICVAnalysis, ByVal sScenario As String, Optional ByVal sField As String = "TS_BUILD_DATE") As Dictionary(Of String, Double)
        Dim fc As IFeatureClass = CType(analysis.Layers("parcels").GetArcLayer(sScenario), IFeatureLayer).FeatureClass
        Dim dates As New Dictionary(Of String, Double)
        Dim cursor As IFeatureCursor = fc.Search(New QueryFilterClass With {.WhereClause = AnalysisWorkspace.GetScenarioDefinition(sScenario)}, False)
        Dim f As IFeature = cursor.NextFeature
        Do Until f Is Nothing
            dates(CStr(f.get_Value(fc.FindField("LABEL")))) = Convert.ToDouble(f.get_Value(fc.FindField(sField)))
            f = cursor.NextFeature
        Loop
        Return dates
    End Function

    ''' <summary>Fills the layer wizard as a user would: years, a linear rate of one feature a year, the LABEL order, run now (symbolized by built and not yet built unless told).</summary>
    Friend Shared Sub FillWizard(ByVal w As TSLayerWizard, ByVal bAnimation As Boolean, Optional ByVal iStart As Integer = 2020, Optional ByVal bSymbology As Boolean = True)
        w.txtStart.Text = CStr(iStart)
        w.txtEnd.Text = CStr(iStart + 2)
        w.cboRateType.SelectedIndex = 1
        w.txtRate.Text = "1"
        w.cboOrderType.SelectedIndex = 1
        w.cboOrderField.SelectedItem = w.cboOrderField.Items.Cast(Of ObjectComboItem).First(Function(i) i.ToString = "LABEL")
        w.chkAnimation.Checked = bAnimation
        w.chkSymbology.Checked = bSymbology
        w.chkRunNow.Checked = True
        w.btnOK.PerformClick()
    End Sub

    ''' <summary>Opens the settings window from its command, edits the parcels in the layer wizard, and closes it.</summary>
    Friend Shared Function EditParcels(ByVal host As HostSession, ByVal fill As Action(Of TSLayerWizard)) As ModalAnswers
        Return ModalAnswers.Run(AddressOf host.Command(Of TimeScopeSettingsCmd)().OnClick,
            Function(f As Form)
                If TypeOf f Is SettingsWindow Then
                    Dim sw As SettingsWindow = CType(f, SettingsWindow)
                    sw.lstLayers.Items.Cast(Of ListViewItem).First(Function(i) i.Text = "parcels").Selected = True
                    ' Clicked once the answer returns, so that the wizard it opens is answered in turn.
                    sw.BeginInvoke(New MethodInvoker(Sub()
                                                         sw.btnEditLayer.PerformClick()
                                                         sw.btnClose.PerformClick()
                                                     End Sub))
                    Return True
                ElseIf TypeOf f Is TSLayerWizard Then
                    fill(CType(f, TSLayerWizard))
                    Return True
                End If
                Return False
            End Function)
    End Function

    <Fact>
    Public Sub A_layer_set_up_in_the_wizard_gets_build_dates_in_every_scenario_kept_with_the_analysis()
        Using host As HostSession = StartHost()
            Dim analysis As ICVAnalysis = DataCommandTests.OpenDynamicParcels(host)
            ' The user draws the parcels by three fields of their own: the wizard offers no symbology and theirs stays.
            analysis.Layers("parcels").Attributes.NewAttribute("ZONE", ecv_FieldType.String)
            analysis.Layers("parcels").Attributes.NewAttribute("USE", ecv_FieldType.String)
            Dim uv As New UniqueValueRendererClass With {.FieldCount = 3}
            uv.set_Field(0, "LABEL")
            uv.set_Field(1, "ZONE")
            uv.set_Field(2, "USE")
            CType(analysis.Layers("parcels").GetArcLayer(), IGeoFeatureLayer).Renderer = uv
            Dim bSymbology As Boolean = True
            Dim answers As ModalAnswers = EditParcels(host, Sub(w)
                                                                bSymbology = w.chkSymbology.Enabled
                                                                FillWizard(w, False)
                                                            End Sub)
            Assert.True(answers.Has("SettingsWindow") AndAlso answers.Has("TSLayerWizard"), String.Join(Environment.NewLine, answers.Seen))
            Assert.False(bSymbology)
            Assert.Equal(3, uv.FieldCount)

            ' One feature a year from 2020 in LABEL order: A is built in 2021, B in 2022.
            For Each sScenario As String In {"Base", "Plan"}
                Dim dates As Dictionary(Of String, Double) = BuildDates(analysis, sScenario)
                Assert.Equal(2021.0, dates("A"))
                Assert.Equal(2022.0, dates("B"))
            Next
            Dim tool As TimeScopeDecisionTool = CType(analysis.Tools(TimeScopeDecisionTool.ToolName), TimeScopeDecisionTool)
            Assert.NotNull(tool.Settings.Assumption)
            Assert.Contains("TS_BUILD_DATE", analysis.Layers("parcels").Attributes.GetByFieldName("TS_BUILT").FormulaString)

            ' Saved with the analysis and loaded into the tool of the next session.
            Dim settings As New Hashtable
            tool.Save(settings)
            Dim loaded As New TimeScopeDecisionTool
            loaded.Start(analysis, True)
            loaded.Load(settings)
            Dim layer As TimeScopeLayer = loaded.Settings.Layers.Cast(Of TimeScopeLayer).Single()
            Assert.Equal("parcels", layer.LayerName)
            Assert.Equal(ecv_TSRateType.Linear, layer.RateType)
            Assert.Equal(ecv_TSOrderType.PhasingAttr, layer.OrderType)
            Assert.Equal("LABEL", layer.OrderFieldName)
            Assert.Equal(2022.0, layer.EndDate)
        End Using
    End Sub

    <Fact>
    Public Sub Setting_the_TimeScope_Time_in_the_Assumptions_window_updates_TS_BUILT_at_once()
        Using host As HostSession = StartHost()
            Dim analysis As ICVAnalysis = DataCommandTests.OpenDynamicParcels(host)
            ' Built from this year on, A next year and B the year after; the TimeScope Time starts at this year.
            EditParcels(host, Sub(w) FillWizard(w, False, Date.Now.Year))
            Assert.Equal({0.0, 0.0}, BuildDates(analysis, "Base", "TS_BUILT").Values.ToArray())

            ' The Assumptions window (the Assumptions command) is on Base, the scenario shown when the analysis opened; its up button moves the time a year on.
            host.Command(Of RenmeLix.MxExtension.CVListAssumptionsCmd)().OnClick()
            Dim window As Control = CType(host.Extension.FormsManager.GetDockableForm(ecv_Form.AssumptionControl).UserData, Control)
            CType(DataViewPresentTests.FindControl(DataViewPresentTests.FindControl(window, "TimeScope Time").Parent, "btnUp"), Button).PerformClick()

            Dim base As Dictionary(Of String, Double) = BuildDates(analysis, "Base", "TS_BUILT")
            Assert.Equal(1.0, base("A"))
            Assert.Equal(0.0, base("B"))
            Assert.Equal({0.0, 0.0}, BuildDates(analysis, "Plan", "TS_BUILT").Values.ToArray())
        End Using
    End Sub

    <Fact>
    Public Sub Each_scenario_builds_at_its_own_rate_and_a_rate_past_the_end_leaves_features_unbuilt()
        Using host As HostSession = StartHost()
            Dim analysis As ICVAnalysis = DataCommandTests.OpenDynamicParcels(host)
            Dim tool As TimeScopeDecisionTool = CType(analysis.Tools(TimeScopeDecisionTool.ToolName), TimeScopeDecisionTool)
            Dim layer As New TimeScopeLayer(tool.Settings) With {.ArcLayerID = analysis.Layers("parcels").ArcLayerID, .StartDate = 2020, .EndDate = 2022,
                .RateType = ecv_TSRateType.Exponential, .OrderType = ecv_TSOrderType.PhasingAttr, .OrderFieldName = "LABEL", .RatePerScenario = True}
            tool.Settings.Layers.Add(layer)
            ' Base: ten existing buildings growing 10% a year give one more in 2021 and one in 2022.
            layer.SetRate(analysis.Scenarios("Base"), New TimeScopeRate With {.ExpRate = 10, .ExistingFeatures = 10})
            ' Plan: 5% a year on ten is half a building a year: none built by 2022, both dated after the end.
            layer.SetRate(analysis.Scenarios("Plan"), New TimeScopeRate With {.ExpRate = 5, .ExistingFeatures = 10})
            Assert.True(tool.Settings.RunLayer(layer), tool.Settings.ErrorMessage)

            Dim base As Dictionary(Of String, Double) = BuildDates(analysis, "Base")
            Assert.Equal(2021.0, base("A"))
            Assert.Equal(2022.0, base("B"))
            Dim plan As Dictionary(Of String, Double) = BuildDates(analysis, "Plan")
            Assert.Equal({2023.0, 2023.0}, plan.Values.ToArray())

            ' A phasing field that isn't there stops the run with its message.
            layer.OrderFieldName = "PHASE"
            Assert.False(tool.Settings.RunLayer(layer))
            Assert.Contains("PHASE", tool.Settings.ErrorMessage)

            ' A phasing field the user fills for B alone in Base: A, with no phase, is built after B.
            analysis.Layers("parcels").Attributes.NewAttribute("PHASE", ecv_FieldType.Double)
            Dim fc As IFeatureClass = CType(analysis.Layers("parcels").GetArcLayer("Base"), IFeatureLayer).FeatureClass
            Dim f As IFeature = fc.Search(New QueryFilterClass With {.WhereClause = AnalysisWorkspace.GetScenarioDefinition("Base") & " AND LABEL = 'B'"}, False).NextFeature
            f.set_Value(fc.FindField("PHASE"), 1.0)
            f.Store()
            Assert.True(tool.Settings.RunLayer(layer), tool.Settings.ErrorMessage)
            base = BuildDates(analysis, "Base")
            Assert.Equal(2021.0, base("B"))
            Assert.Equal(2022.0, base("A"))
        End Using
    End Sub

    <Fact>
    Public Sub A_custom_order_formula_builds_in_the_order_of_its_values()
        Using host As HostSession = StartHost()
            Dim analysis As ICVAnalysis = DataCommandTests.OpenDynamicParcels(host)
            Dim tool As TimeScopeDecisionTool = CType(analysis.Tools(TimeScopeDecisionTool.ToolName), TimeScopeDecisionTool)
            ' One feature a year from 2020; B's order value is the lower, so B is built first.
            Dim layer As New TimeScopeLayer(tool.Settings) With {.ArcLayerID = analysis.Layers("parcels").ArcLayerID, .StartDate = 2020, .EndDate = 2022,
                .RateType = ecv_TSRateType.Linear, .Rate = 1, .OrderType = ecv_TSOrderType.Custom, .OrderFormula = "IfThenElse ( [ Attribute:parcels:LABEL ] = ""A"", 0.75, 0.6 )"}
            tool.Settings.Layers.Add(layer)
            Assert.True(tool.Settings.RunLayer(layer), tool.Settings.ErrorMessage)

            Dim base As Dictionary(Of String, Double) = BuildDates(analysis, "Base")
            Assert.Equal(2021.0, base("B"))
            Assert.Equal(2022.0, base("A"))
        End Using
    End Sub

    <Fact>
    Public Sub The_animation_player_plays_the_tracks_of_a_layer_run_with_animation()
        Using host As HostSession = StartHost()
            Dim analysis As ICVAnalysis = DataCommandTests.OpenDynamicParcels(host)
            ' Both commands of the tool are placed on the Tools menu.
            Dim strip As New ToolStrip
            host.App.Bars.AddItems(CType(host.App.Bars.Find(RenmeLix.MxExtension.CVToolsMenu.ProgId, False, False), ArcMap.BarItem).Definition, strip.Items, False, 0)
            Dim captions As List(Of String) = strip.Items.Cast(Of ToolStripItem).Select(Function(i) i.Text).ToList()
            Assert.Contains(New TimeScopeSettingsCmd().Caption, captions)
            Assert.Contains(New TimeScopeAnimationPlayerCmd().Caption, captions)

            Dim player As TimeScopeAnimationPlayerCmd = host.Command(Of TimeScopeAnimationPlayerCmd)()
            Assert.False(player.Enabled)
            EditParcels(host, Sub(w) FillWizard(w, True))
            Assert.True(player.Enabled, player.Message)

            Dim queries As New List(Of String)
            Dim planLayer As IFeatureLayerDefinition2 = CType(analysis.Layers("parcels").GetArcLayer(analysis.ActiveMapName), IFeatureLayerDefinition2)
            Dim sOwnQuery As String = planLayer.DefinitionExpression
            Dim answers As ModalAnswers = ModalAnswers.Run(AddressOf player.OnClick,
                Function(f As Form)
                    Dim form As AnimationPlayerForm = TryCast(f, AnimationPlayerForm)
                    If form Is Nothing Then Return False
                    form.btnPlay.PerformClick()
                    Dim until As DateTime = DateTime.Now.AddSeconds(10)
                    Do While form.lblCurrentDate.Text <> form.lblEndDate.Text AndAlso DateTime.Now < until
                        Application.DoEvents()
                        If Not queries.Contains(planLayer.DefinitionExpression) Then queries.Add(planLayer.DefinitionExpression)
                    Loop
                    form.btnStop.PerformClick()
                    form.Close()
                    Return True
                End Function)
            Assert.True(answers.Has("AnimationPlayerForm"), String.Join(Environment.NewLine, answers.Seen))
            ' Each frame shows the features built by its year; stopping puts the layer's own query back.
            Assert.Contains(queries, Function(q) q.Contains("TS_BUILD_DATE <= 2021"))
            Assert.Equal(sOwnQuery, planLayer.DefinitionExpression)
        End Using
    End Sub

    <Fact>
    Public Sub A_play_ends_by_itself_at_the_last_year_and_puts_the_layers_own_query_back()
        Using host As HostSession = StartHost()
            Dim analysis As ICVAnalysis = DataCommandTests.OpenDynamicParcels(host)
            EditParcels(host, Sub(w) FillWizard(w, True))
            Dim planLayer As IFeatureLayerDefinition2 = CType(analysis.Layers("parcels").GetArcLayer(analysis.ActiveMapName), IFeatureLayerDefinition2)
            Dim sOwnQuery As String = planLayer.DefinitionExpression
            Dim sShown As String = Nothing, sYear As String = Nothing, sEnd As String = Nothing
            ModalAnswers.Run(AddressOf host.Command(Of TimeScopeAnimationPlayerCmd)().OnClick,
                Function(f As Form)
                    Dim form As AnimationPlayerForm = TryCast(f, AnimationPlayerForm)
                    If form Is Nothing Then Return False
                    form.btnPlay.PerformClick()
                    ' Stop is not pressed: the play ends after its last frame and Play is offered again.
                    Dim until As DateTime = DateTime.Now.AddSeconds(10)
                    Do While Not form.btnPlay.Enabled AndAlso DateTime.Now < until
                        Application.DoEvents()
                    Loop
                    sShown = planLayer.DefinitionExpression
                    sYear = form.lblCurrentDate.Text
                    sEnd = form.lblEndDate.Text
                    form.Close()
                    Return True
                End Function)
            Assert.Equal(sEnd, sYear)
            Assert.Equal(sOwnQuery, sShown)
        End Using
    End Sub
End Class
