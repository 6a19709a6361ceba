Imports System.Windows.Forms
Imports ESRI.ArcGIS.Framework
Imports RenmeLix.Analysis
Imports RenmeLix.MxExtension

''' <summary>
''' The Present commands' jobs (chart elements on the map, their property page, Select Chart) on
''' an open analysis with the scenarios Base and Plan, each from the
''' command as ArcMap creates it.
''' </summary>
Public Class PresentTests

    <Fact>
    Public Sub Chart_element_placed_on_the_map_is_saved_with_the_document_and_comes_back_when_it_opens()
        Using host As New HostSession()
            Dim analysis As ICVAnalysis = ViewCommandTests.OpenTwoScenarios(host)
            analysis.Charts.NewChart("Homes", ecv_ChartType.Column)
            Dim sMap As String = analysis.ActiveMapName

            Dim placed As ChartElement = PlaceChart(host, analysis)
            Assert.Equal("Homes", placed.Chart.Name)
            Assert.Equal(ecv_ChartMode.AllByScenario, placed.ChartMode)
            Assert.Equal(2, placed.Scenarios.Count)
            Assert.True(placed.Geometry.Envelope.Width > 0)

            ' Saved in the map document; when the analysis opens again ArcMap makes the element
            ' from its class and it finds its chart in the loaded analysis.
            analysis.Save(True)
            Dim reopened As ICVAnalysis = host.Extension.OpenAnalysis(analysis.Path)
            Dim map As ESRI.ArcGIS.Carto.IMap = reopened.Scenarios(sMap).Map
            Dim back As ChartElement = Elements(map).OfType(Of ChartElement)().Single()
            Assert.NotSame(placed, back)
            Assert.Equal("Homes", back.Chart.Name)
            Assert.Equal(ecv_ChartMode.AllByScenario, back.ChartMode)
            Assert.Equal(2, back.Scenarios.Count)
            Assert.Equal(placed.Geometry.Envelope.XMin, back.Geometry.Envelope.XMin, 6)
        End Using
    End Sub

    <Fact>
    Public Sub Chart_element_property_page_shows_the_element_and_applies_the_changes()
        Using host As New HostSession()
            Dim analysis As ICVAnalysis = ViewCommandTests.OpenTwoScenarios(host)
            analysis.Charts.NewChart("Homes", ecv_ChartType.Column)
            Dim placed As ChartElement = PlaceChart(host, analysis)

            ' ArcMap offers the page for the selected elements it applies to, then shows it.
            Dim page As New ChartElementPropertyPage()
            Dim selected As New ESRI.ArcGIS.esriSystem.SetClass()
            selected.Add(New ESRI.ArcGIS.Carto.PolygonElementClass())
            Assert.False(page.Applies(selected))
            selected.Add(placed)
            Assert.True(page.Applies(selected))
            Dim site As New Site()
            page.PageSite = site
            page.SetObjects(selected)
            Dim ctl As ChartElementPropertyPageControl = CType(Control.FromHandle(New IntPtr(page.Activate())), ChartElementPropertyPageControl)
            Assert.Equal("Homes", ctl.cboChart.Text)
            Assert.True(ctl.rdoByScenario.Checked)
            Assert.False(page.IsPageDirty)

            ' The user groups by item and leaves out Plan; the sheet learns of the change.
            ctl.rdoByItem.Checked = True
            ctl.lstScenarios.Items.Cast(Of ListViewItem)().Single(Function(i) i.Text = "Plan").Checked = False
            Assert.True(page.IsPageDirty)
            Assert.True(site.Changed)
            page.Apply()
            Assert.Equal(ecv_ChartMode.AllByItem, placed.ChartMode)
            Assert.Equal(New String() {"Base"}, placed.Scenarios.Cast(Of ICVScenario)().Select(Function(x) x.Name).ToArray())
        End Using
    End Sub

    <Fact>
    Public Sub Select_chart_on_a_selected_chart_element_opens_its_properties_at_the_chart_page()
        Using host As New HostSession()
            Dim analysis As ICVAnalysis = ViewCommandTests.OpenTwoScenarios(host)
            analysis.Charts.NewChart("Homes", ecv_ChartType.Column)
            Dim placed As ChartElement = PlaceChart(host, analysis)
            CType(analysis.Document.ActiveMap, ESRI.ArcGIS.Carto.IGraphicsContainerSelect).SelectElement(placed)

            ' as ArcMap.exe --run RenmeLix.MxExtension.SelectChartCmd clicks it
            Dim shown As New List(Of String)
            Dim answers As ModalAnswers = ModalAnswers.Run(
                Sub() Assert.True(host.App.Bars.FindCommand(CVSelectChartCmd.ProgId, True).Click()),
                Function(f)
                    Dim tabs As TabControl = f.Controls.OfType(Of TabControl)().Single()
                    Dim page As ChartElementPropertyPageControl = tabs.SelectedTab.Controls.OfType(Of ChartElementPropertyPageControl)().Single()
                    shown.Add(page.cboChart.Text)
                    Return False
                End Function)
            Assert.Equal({"Homes"}, shown.ToArray())
            Assert.Equal(1, answers.Seen.Count)
        End Using
    End Sub

    <Fact>
    Public Sub An_analysis_with_a_chart_element_opened_in_a_new_session_closes_without_asking()
        Dim sTown As String = Path.Combine(Path.GetTempPath(), "town_" & Guid.NewGuid().ToString("N"))
        Try
            ' Town, made in one session with a chart placed on its map, and saved.
            Using maker As New HostSession()
                Dim town As ICVAnalysis = maker.Extension.NewAnalysis(ecv_NewAnalysisMethod.NewBlank, sTown, "Town", "", "Base", "", True, Nothing, "", ecv_SaveAnalysis.NoAction)
                town.Charts.NewChart("Homes", ecv_ChartType.Column)
                PlaceChart(maker, town)
                town.Save(True)
            End Using
            ' Opened in the next session from the welcome window's recent analyses: the log window
            ' takes its log and the chart element its settings, and File > New has nothing to ask.
            Using host As New HostSession()
                Dim open As CVOpenAnalysisCmd = host.Command(Of CVOpenAnalysisCmd)()
                ModalAnswers.Run(AddressOf open.OnClick,
                    Function(f)
                        Dim link As Control = DataViewPresentTests.FindControl(f, "lnkHistory1")
                        GetType(Control).GetMethod("OnKeyPress", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(link, {New KeyPressEventArgs(" "c)})
                        Return True
                    End Function)
                Assert.Equal("Town", host.Extension.ActiveAnalysis.Name)
                Dim fileMenu As ToolStripMenuItem = host.App.MainMenuStrip.Items.OfType(Of ToolStripMenuItem).First(Function(m) m.Text = "&File")
                Dim fileNew As ToolStripItem = fileMenu.DropDownItems.OfType(Of ToolStripItem).First(Function(i) i.Text = "&New")
                Dim answers As ModalAnswers = ModalAnswers.Run(AddressOf fileNew.PerformClick)
                Assert.Empty(answers.Seen)
            End Using
        Finally
            Directory.Delete(sTown, True)
        End Try
    End Sub

    <Fact>
    Public Sub Chart_element_saved_again_before_it_is_drawn_keeps_its_chart_and_settings()
        Using host As New HostSession()
            Dim analysis As ICVAnalysis = ViewCommandTests.OpenTwoScenarios(host)
            analysis.Charts.NewChart("Homes", ecv_ChartType.Column)
            Dim placed As ChartElement = PlaceChart(host, analysis)

            ' Read into a new element, as a document opens, and saved again before it is drawn.
            Dim copy As New ChartElement()
            CType(copy, ESRI.ArcGIS.esriSystem.IPersistStream).Load(Saved(placed))
            Dim again As New ChartElement()
            CType(again, ESRI.ArcGIS.esriSystem.IPersistStream).Load(Saved(copy))

            again.ActivateElement()
            Assert.Equal("Homes", again.Chart.Name)
            Assert.Equal(ecv_ChartMode.AllByScenario, again.ChartMode)
            Assert.Equal(2, again.Scenarios.Count)
        End Using
    End Sub

    ''' <summary>What the element writes when the document is saved, ready to be read back.</summary>
    Private Shared Function Saved(ByVal elem As ChartElement) As ESRI.ArcGIS.esriSystem.MemoryBlobStreamClass
        Dim s As New ESRI.ArcGIS.esriSystem.MemoryBlobStreamClass()
        CType(elem, ESRI.ArcGIS.esriSystem.IPersistStream).Save(s, 0)
        Dim bytes As Object = Nothing
        s.ExportToVariant(bytes)
        Dim back As New ESRI.ArcGIS.esriSystem.MemoryBlobStreamClass()
        back.ImportFromVariant(bytes)
        Return back
    End Function

    ''' <summary>The properties sheet the page sits on in ArcMap.</summary>
    Private NotInheritable Class Site
        Implements ESRI.ArcGIS.Framework.IComPropertyPageSite
        Public Changed As Boolean
        Public Sub PageChanged() Implements ESRI.ArcGIS.Framework.IComPropertyPageSite.PageChanged
            Changed = True
        End Sub
    End Class

    ''' <summary>The user drags a rectangle on the map with the chart element tool.</summary>
    Friend Shared Function PlaceChart(ByVal host As HostSession, ByVal analysis As ICVAnalysis) As ChartElement
        Dim tool As CVChartElementTool = host.Command(Of CVChartElementTool)()
        tool.OnMouseDown(1, 0, 100, 100)
        tool.OnMouseMove(1, 0, 300, 250)
        tool.OnMouseUp(1, 0, 300, 250)
        Return Elements(analysis.Document.ActiveMap).OfType(Of ChartElement)().Single()
    End Function

    Friend Shared Function Elements(ByVal map As ESRI.ArcGIS.Carto.IMap) As List(Of ESRI.ArcGIS.Carto.IElement)
        Dim list As New List(Of ESRI.ArcGIS.Carto.IElement)
        Dim gc As ESRI.ArcGIS.Carto.IGraphicsContainer = CType(map, ESRI.ArcGIS.Carto.IGraphicsContainer)
        gc.Reset()
        Dim e As ESRI.ArcGIS.Carto.IElement = gc.Next()
        While e IsNot Nothing
            list.Add(e)
            e = gc.Next()
        End While
        Return list
    End Function
End Class
