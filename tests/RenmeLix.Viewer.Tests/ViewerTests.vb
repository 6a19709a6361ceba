' Drives the analysis viewer window end to end against TestAnalysis data. Each test builds fresh
' data, loads it through the viewer's own LoadAnalysis, clicks toolbar buttons and menus, and
' inspects the forms found in Application.OpenForms. Non-public members (LoadAnalysis, the
' Analysis property, mouse handlers, the temp-folder field) are reached by reflection through
' Invoke and Analysis. Modal dialogs are answered by AnswerDialog, whose timer must be armed
' before the click that shows the dialog, because that click doesn't return until the dialog
' closes. Each test closes the viewer inside its Using blocks, before the data folder is deleted.
Imports System.Drawing
Imports System.Reflection
Imports ESRI.ArcGIS.PublisherControls
Imports RenmeLix.Viewer

''' <summary>
''' The viewer's jobs, each through the viewer's own window, toolbar and classes: open a
''' published analysis or map, switch scenario, the map tools, the analysis windows with their
''' Organize dialogs, the chart menu and close.
''' </summary>
Public Class ViewerTests

    ''' <summary>
    ''' Looks only among non-public instance methods, so a public or Shared name makes GetMethod
    ''' return Nothing and the call throw; overloads sharing the name raise AmbiguousMatchException.
    ''' </summary>
    Private Shared Sub Invoke(ByVal target As Object, ByVal method As String, ParamArray args() As Object)
        target.GetType().GetMethod(method, BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(target, args)
    End Sub

    ''' <summary>
    ''' Reads the viewer's non-public Analysis property; Nothing means no analysis is loaded, which
    ''' the failed-open and close tests assert.
    ''' </summary>
    Private Shared Function Analysis(ByVal viewer As AnalysisViewer) As ICVAnalysis
        Return CType(GetType(AnalysisViewer).GetProperty("Analysis", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(viewer), ICVAnalysis)
    End Function

    ''' <summary>
    ''' Opens the file the way the File > Open dialog and the command line both end, in
    ''' LoadAnalysis.
    ''' </summary>
    Private Shared Function OpenViewer(ByVal file As String) As AnalysisViewer
        ' The saved window size would carry over from one test to the next.
        Microsoft.Win32.Registry.CurrentUser.DeleteSubKeyTree("Software\RenmeLix\Analysis Viewer", False)
        ' Messages are pumped after Show and again after the load, so queued window messages have
        ' run before the caller inspects the viewer.
        Dim viewer As New AnalysisViewer
        viewer.Show()
        Application.DoEvents()
        Invoke(viewer, "LoadAnalysis", file)
        Application.DoEvents()
        Return viewer
    End Function

    ''' <summary>
    ''' Answers the first modal window that matches, with its OK button or the given result, and
    ''' hands it back.
    ''' </summary>
    Private Shared Function AnswerDialog(ByVal match As Func(Of Form, Boolean), ByVal result As DialogResult) As List(Of Form)
        ' Returned at once and filled later by the timer, so the caller should read it only after
        ' the action that shows the dialog has returned.
        Dim seen As New List(Of Form)
        ' A WinForms timer ticks on the UI thread, including inside a modal dialog's own message
        ' loop; that is how a blocked click gets its dialog answered.
        Dim timer As New Timer With {.Interval = 100}
        AddHandler timer.Tick, Sub()
                                   ' Hidden forms are skipped, and only the first visible match is
                                   ' handled on a tick.
                                   For Each f As Form In Application.OpenForms
                                       If f.Visible AndAlso match(f) Then
                                           ' Stopped before answering and never restarted, so one
                                           ' AnswerDialog call answers at most one dialog.
                                           timer.Stop()
                                           seen.Add(f)
                                           Dim ok As Control() = f.Controls.Find("btnOK", True)
                                           ' For OK the dialog's own btnOK is clicked, so its
                                           ' handler runs; for any other result, or a form without
                                           ' btnOK, DialogResult is set directly, which closes a
                                           ' modal form with that result.
                                           If result = DialogResult.OK AndAlso ok.Length > 0 Then
                                               CType(ok(0), Button).PerformClick()
                                           Else
                                               f.DialogResult = result
                                           End If
                                           Exit For
                                       End If
                                   Next
                               End Sub
        timer.Start()
        Return seen
    End Function

    ''' <summary>
    ''' Returns the focus map's extent as xMin, yMin, xMax, yMax, so index 2 minus index 0 is the
    ''' width.
    ''' </summary>
    Private Shared Function Extent(ByVal viewer As AnalysisViewer) As Double()
        Dim xMin, yMin, xMax, yMax As Double
        viewer.Reader.ARPageLayout.FocusARMap.GetExtent(xMin, yMin, xMax, yMax)
        Return New Double() {xMin, yMin, xMax, yMax}
    End Function

    ''' <summary>
    ''' The reader's first child control is the surface that receives the simulated mouse events.
    ''' </summary>
    Private Shared Function Canvas(ByVal viewer As AnalysisViewer) As Control
        Return viewer.Reader.Controls(0)
    End Function

    ''' <summary>
    ''' Calls the canvas's protected mouse handler named by method, with a single left-button click
    ''' at p in client pixels and no wheel delta.
    ''' </summary>
    Private Shared Sub Mouse(ByVal viewer As AnalysisViewer, ByVal method As String, ByVal p As Point)
        Invoke(Canvas(viewer), method, New MouseEventArgs(MouseButtons.Left, 1, p.X, p.Y, 0))
    End Sub

    <Fact>
    Public Sub OpenPublishedAnalysis_ShowsMapsAndAnalysis()
        Using data As New TestAnalysis
            Using viewer As AnalysisViewer = OpenViewer(data.PscFile)
                Assert.NotNull(Analysis(viewer))
                ' The title is the analysis Name from the XML followed by the viewer's own name.
                Assert.Equal("Demo Analysis - RenmeLix Analysis Viewer", viewer.Text)
                Assert.Equal(2, viewer.Reader.ARPageLayout.ARMapCount)
                Assert.Equal(New String() {"Baseline", "Growth"}, viewer.cboActiveScenario.Items.Cast(Of String)().ToArray())
                ' Baseline is active because the map document's FocusMap defaults to Baseline.
                Assert.Equal("Baseline", viewer.cboActiveScenario.Text)
                Assert.True(viewer.btnAssumptions.Enabled)
                viewer.Close()
            End Using
        End Using
    End Sub

    <Fact>
    Public Sub OpenMapDocument_LoadsMapWithItsAnalysis()
        Using data As New TestAnalysis
            Using viewer As AnalysisViewer = OpenViewer(data.PmfFile)
                Assert.Equal(2, viewer.Reader.ARPageLayout.ARMapCount)
                Assert.Equal(2, Analysis(viewer).Scenarios.Count)
                ' Opening the .pmf skips extraction; the CVAnalysisInfo.xml beside it still
                ' supplies the two scenarios.
                Assert.Equal(esriARViewType.esriARViewTypeMap, viewer.Reader.CurrentViewType)
                viewer.Close()
            End Using
        End Using
    End Sub

    <Fact>
    Public Sub OpenMapDocumentWithoutAnalysis_ShowsMapOnly()
        Using data As New TestAnalysis
            ' With the analysis XML gone, only the map document loads, so the analysis controls
            ' stay disabled.
            File.Delete(Path.Combine(Path.GetDirectoryName(data.PmfFile), "CVAnalysisInfo.xml"))
            Using viewer As AnalysisViewer = OpenViewer(data.PmfFile)
                Assert.Equal(2, viewer.Reader.ARPageLayout.ARMapCount)
                Assert.Null(Analysis(viewer))
                Assert.False(viewer.btnAssumptions.Enabled)
                Assert.False(viewer.cboActiveScenario.Enabled)
                viewer.Close()
            End Using
        End Using
    End Sub

    <Fact>
    Public Sub OpenFileThatIsNotAPublishedAnalysis_ShowsTheViewersMessage()
        Using data As New TestAnalysis
            ' Has the .psc extension but none of the published layout.
            Dim bad As String = Path.Combine(data.Folder, "NotAnalysis.psc")
            Dim zip As New ICSharpCode.SharpZipLib.Zip.FastZip
            File.WriteAllText(Path.Combine(data.Folder, "readme.txt"), "not an analysis")
            ' Not recursive, and the filter is a regex on file names, so the zip holds readme.txt
            ' alone.
            zip.CreateZip(bad, data.Folder, False, "readme\.txt$")
            ' Armed before the open, so the error box is answered while the load waits on it.
            Dim messages As List(Of Form) = AnswerDialog(Function(f) f.Text = "Error Loading Analysis", DialogResult.OK)
            Using viewer As AnalysisViewer = OpenViewer(bad)
                Assert.Single(messages)
                Assert.Null(Analysis(viewer))
                ' A failed load leaves the reader with no page layout.
                Assert.Null(viewer.Reader.ARPageLayout)
                Assert.False(viewer.btnAssumptions.Enabled)
                viewer.Close()
            End Using
        End Using
    End Sub

    <Fact>
    Public Sub OpenAnalysisNewerThanTheViewer_IsRefused()
        Using data As New TestAnalysis("9.0.0.0")
            Dim messages As List(Of Form) = AnswerDialog(Function(f) f.Text = "Error Loading Analysis", DialogResult.OK)
            Using viewer As AnalysisViewer = OpenViewer(data.PscFile)
                Assert.Single(messages)
                Assert.Null(Analysis(viewer))
                Assert.Null(viewer.Reader.ARPageLayout)
                viewer.Close()
            End Using
        End Using
    End Sub

    <Fact>
    Public Sub SwitchScenario_ChangesFocusMapAndActiveScenario()
        Using data As New TestAnalysis
            Using viewer As AnalysisViewer = OpenViewer(data.PscFile)
                ' Changing the selection drives the switch; DoEvents lets any queued work finish
                ' before the map and scenario are compared.
                viewer.cboActiveScenario.SelectedItem = "Growth"
                Application.DoEvents()
                Assert.Equal("Growth", viewer.Reader.ARPageLayout.FocusARMap.Name)
                Assert.Equal("Growth", Analysis(viewer).ActiveMapName)
                viewer.Close()
            End Using
        End Using
    End Sub

    <Fact>
    Public Sub OpenPackageShowingGrowth_IndicatorsWindowShowsGrowth()
        ' FocusMap Growth makes the package open on Growth without any use of the combo.
        Using data As New TestAnalysis(focusMap:="Growth")
            Using viewer As AnalysisViewer = OpenViewer(data.PscFile)
                viewer.btnIndicators.PerformClick()
                Dim frm As ViewIndicators = Application.OpenForms.OfType(Of ViewIndicators)().Single()
                Assert.Equal("Active Scenario (Growth)", frm.cboScenario.Text)
                ' 260 is Growth's Population in the test XML; Baseline's would be 200.
                Assert.Equal("260", frm.lstData.Items(0).SubItems(1).Text)
                viewer.Close()
            End Using
        End Using
    End Sub

    <Fact>
    Public Sub MapTools_ZoomPanFullExtentAndIdentify()
        Using data As New TestAnalysis
            Using viewer As AnalysisViewer = OpenViewer(data.PscFile)
                Dim full As Double() = Extent(viewer)
                viewer.btnFixedZoomIn.PerformClick()
                Application.DoEvents()
                Dim zoomed As Double() = Extent(viewer)
                ' A fixed zoom-in divides the width by 1.5, for example a full width of 30 map
                ' units becomes 20; compared to six decimals.
                Assert.Equal((full(2) - full(0)) / 1.5, zoomed(2) - zoomed(0), 6)
                Assert.True(viewer.btnPrevExtent.Enabled)

                ' Pan is the tool a freshly opened analysis starts with.
                Assert.Equal(esriARTool.esriARToolMapPan, viewer.Reader.CurrentARTool)
                Assert.True(viewer.btnPan.Checked)
                ' Dragging 50 pixels to the right moves the map content right, so the view moves
                ' west: xMin falls and yMin stays the same.
                Mouse(viewer, "OnMouseDown", New Point(200, 150))
                Mouse(viewer, "OnMouseMove", New Point(250, 150))
                Mouse(viewer, "OnMouseUp", New Point(250, 150))
                Dim panned As Double() = Extent(viewer)
                Assert.True(panned(0) < zoomed(0))
                Assert.Equal(zoomed(1), panned(1), 6)

                viewer.btnZoomFull.PerformClick()
                ' Full extent gives back exactly the extent measured right after opening.
                Assert.Equal(full, Extent(viewer))

                viewer.btnIdentify.PerformClick()
                Assert.Equal(esriARTool.esriARToolMapIdentify, viewer.Reader.CurrentARTool)
                ' The parcels lie side by side from x 0 to 20; the left quarter of the map is North.
                Dim c As Control = Canvas(viewer)
                ' A point a quarter of the height left of centre. For example, if the 10-unit-tall
                ' parcels fill a 400-pixel-high canvas, 100 pixels is 2.5 units, so the point
                ' lands at x 7.5, inside North.
                Dim p As New Point(CInt(c.Width / 2 - c.Height * 0.25), CInt(c.Height / 2))
                Mouse(viewer, "OnMouseDown", p)
                Mouse(viewer, "OnMouseUp", p)
                Dim results As Form = Application.OpenForms.Cast(Of Form)().First(Function(f) f.Text = "Identify Results")
                ' The third column of the results list holds the attribute values.
                Dim values As List(Of String) = CType(results.Controls(0), ListView).Items.Cast(Of ListViewItem)().Select(Function(i) i.SubItems(2).Text).ToList()
                Assert.Contains("North", values)
                Assert.DoesNotContain("South", values)
                viewer.Close()
            End Using
        End Using
    End Sub

    <Fact>
    Public Sub AssumptionsWindow_ListsValuesAndOrganizes()
        Using data As New TestAnalysis
            Using viewer As AnalysisViewer = OpenViewer(data.PscFile)
                viewer.btnAssumptions.PerformClick()
                Dim frm As ViewAssumptions = Application.OpenForms.OfType(Of ViewAssumptions)().Single()
                ' The button is checked while its window is open; a second click closes the window
                ' and clears the check.
                Assert.True(viewer.btnAssumptions.Checked)
                Assert.Equal("Growth Rate", frm.lstData.Items(0).Text)
                Assert.Contains("1.5", frm.lstData.Items(0).SubItems.Cast(Of ListViewItem.ListViewSubItem)().Select(Function(s) s.Text))
                ' Armed before the Organize click, which doesn't return while the modal dialog is
                ' open.
                Dim dialogs As List(Of Form) = AnswerDialog(Function(f) TypeOf f Is OrganizeAssumptions, DialogResult.OK)
                frm.btnOrganize.PerformClick()
                Assert.Single(dialogs)
                ' Answering OK with no changes leaves the list order as it was.
                Assert.Equal("Growth Rate", frm.lstData.Items(0).Text)
                viewer.btnAssumptions.PerformClick()
                Assert.False(viewer.btnAssumptions.Checked)
                viewer.Close()
            End Using
        End Using
    End Sub

    <Fact>
    Public Sub IndicatorsWindow_ListsValuesAndOrganizes()
        Using data As New TestAnalysis
            Using viewer As AnalysisViewer = OpenViewer(data.PscFile)
                ' Switched before the window opens, so the window reads the active scenario's
                ' values.
                viewer.cboActiveScenario.SelectedItem = "Growth"
                viewer.btnIndicators.PerformClick()
                Dim frm As ViewIndicators = Application.OpenForms.OfType(Of ViewIndicators)().Single()
                Assert.Equal("Population", frm.lstData.Items(0).Text)
                Assert.Equal("260", frm.lstData.Items(0).SubItems(1).Text)
                Dim dialogs As List(Of Form) = AnswerDialog(Function(f) TypeOf f Is OrganizeIndicators, DialogResult.OK)
                frm.btnOrganize.PerformClick()
                Assert.Single(dialogs)
                Assert.Equal("Population", frm.lstData.Items(0).Text)
                viewer.Close()
            End Using
        End Using
    End Sub

    <Fact>
    Public Sub ChartsWindow_ShowsChartAndOrganizes()
        Using data As New TestAnalysis
            Using viewer As AnalysisViewer = OpenViewer(data.PscFile)
                viewer.btnCharts.PerformClick()
                Dim frm As ViewCharts = Application.OpenForms.OfType(Of ViewCharts)().Single()
                Dim row As CVChartRow = frm.pnlCharts.Controls.OfType(Of CVChartRow)().Single()
                Assert.Equal("Population Chart", row.Chart.Name)
                Dim dialogs As List(Of Form) = AnswerDialog(Function(f) TypeOf f Is OrganizeCharts, DialogResult.OK)
                frm.btnOrganize.PerformClick()
                Assert.Single(dialogs)
                Assert.Single(frm.pnlCharts.Controls.OfType(Of CVChartRow)())
                viewer.Close()
            End Using
        End Using
    End Sub

    <Fact>
    Public Sub ChartsWindow_ChartItemWithElementBeforeLinkType_IsShown()
        Using data As New TestAnalysis
            Dim info As String = Path.Combine(Path.GetDirectoryName(data.PmfFile), "CVAnalysisInfo.xml")
            ' Swaps the two child elements so Element comes before LinkType; the chart item must
            ' still find its element.
            File.WriteAllText(info, File.ReadAllText(info).Replace(
                "<LinkType>Indicator</LinkType><Element>33333333-0000-0000-0000-000000000001</Element>",
                "<Element>33333333-0000-0000-0000-000000000001</Element><LinkType>Indicator</LinkType>"))
            Using viewer As AnalysisViewer = OpenViewer(data.PmfFile)
                viewer.btnCharts.PerformClick()
                Dim frm As ViewCharts = Application.OpenForms.OfType(Of ViewCharts)().Single()
                Dim row As CVChartRow = frm.pnlCharts.Controls.OfType(Of CVChartRow)().Single()
                Assert.Equal("Population", row.Chart.Items.Cast(Of ICVChartItem)().Single().Element.Name)
                viewer.Close()
            End Using
        End Using
    End Sub

    <Fact>
    Public Sub ChartMenu_SaveImagePropertiesAndValues()
        Using data As New TestAnalysis
            Using viewer As AnalysisViewer = OpenViewer(data.PscFile)
                viewer.btnCharts.PerformClick()
                Dim frm As ViewCharts = Application.OpenForms.OfType(Of ViewCharts)().Single()
                Dim row As CVChartRow = frm.pnlCharts.Controls.OfType(Of CVChartRow)().Single()
                Dim chart As CVChartControl = row.Controls.OfType(Of CVChartControl)().Single()

                Dim png As String = Path.Combine(data.Folder, "chart.gif")
                ' Loading the file back with Image.FromFile shows that a readable image was
                ' written.
                chart.SaveImage(png, Imaging.ImageFormat.Gif)
                Using img As Image = Image.FromFile(png)
                    Assert.True(img.Width > 0)
                End Using

                ' Cancel closes the properties box without applying anything.
                Dim dialogs As List(Of Form) = AnswerDialog(Function(f) TypeOf f Is ChartInfo, DialogResult.Cancel)
                chart.mnuProperties.PerformClick()
                Assert.Single(dialogs)

                Assert.True(row.Chart.ShowValues)
                ' ShowValues was true from the XML; the menu item flips it.
                chart.mnuShowValues.PerformClick()
                Assert.False(row.Chart.ShowValues)

                ' Drawn again grouped by scenario, Population has a bar, and a stored value, for each scenario.
                chart.ChartMode = ecv_ChartMode.AllByScenario
                ' The first item's stored values run by scenario: 200 for Baseline, then 260 for
                ' Growth, as in the test XML.
                Assert.Equal(New Object() {200.0, 260.0}, CType(chart.PreviousValues(0), ArrayList).ToArray())
                viewer.Close()
            End Using
        End Using
    End Sub

    <Fact>
    Public Sub ChartMenu_RightClickOnTheSecondItemsBar_OffersThatItemsProperties()
        Using data As New TestAnalysis
            ' The chart shows the assumption Growth Rate first and the indicator Population second.
            Dim info As String = Path.Combine(Path.GetDirectoryName(data.PmfFile), "CVAnalysisInfo.xml")
            File.WriteAllText(info, File.ReadAllText(info).Replace("<ChartItems>",
                "<ChartItems><ChartItem><LinkType>Assumption</LinkType><Element>33333333-0000-0000-0000-000000000002</Element><Color>-65536</Color><Label>Growth Rate</Label></ChartItem>"))
            Using viewer As AnalysisViewer = OpenViewer(data.PmfFile)
                viewer.btnCharts.PerformClick()
                Dim frm As ViewCharts = Application.OpenForms.OfType(Of ViewCharts)().Single()
                ' All Scenarios (Group By Scenario): a series of bars for each chart item
                frm.cboScenario.SelectedIndex = 2
                Dim row As CVChartRow = frm.pnlCharts.Controls.OfType(Of CVChartRow)().Single()
                Dim chart As CVChartControl = row.Controls.OfType(Of CVChartControl)().Single()
                Dim bars As DataVisualization.Charting.Chart = chart.ChartControl
                ' a point on one of Population's bars
                Dim at As Point = Point.Empty
                ' Scans from mid-height downward, rows 10 pixels apart and columns 3 apart. It
                ' looks for a hit on a data point of the second series, which is Population
                ' because Growth Rate comes first.
                For y As Integer = bars.Height \ 2 To bars.Height - 1 Step 10
                    For x As Integer = 0 To bars.Width - 1 Step 3
                        Dim hit As DataVisualization.Charting.HitTestResult = bars.HitTest(x, y)
                        If hit.ChartElementType = DataVisualization.Charting.ChartElementType.DataPoint AndAlso hit.Series Is bars.Series(1) Then at = New Point(x, y)
                        ' Both loops stop at the first hit, so at holds the first point found in
                        ' scan order.
                        If Not at.IsEmpty Then Exit For
                    Next
                    If Not at.IsEmpty Then Exit For
                Next
                Assert.False(at.IsEmpty)
                Dim offered As String = Nothing
                ' Showing a ContextMenu blocks until the menu closes, so this thread waits 300 ms.
                ' Through BeginInvoke on the UI thread, it then records which properties entry is
                ' visible and hides the menu, which lets OnMouseDown return.
                Dim chooser As New Threading.Thread(Sub()
                                                        Threading.Thread.Sleep(300)
                                                        chart.BeginInvoke(New MethodInvoker(Sub()
                                                                                                offered = If(chart.mnuIndicatorProperties.Visible, "Indicator", "") & If(chart.mnuAssumptionProperties.Visible, "Assumption", "")
                                                                                                ' ContextMenu has no public Hide, so the non-public
                                                                                                ' one is called by reflection.
                                                                                                GetType(ContextMenu).GetMethod("Hide", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(chart.PointMenu, Nothing)
                                                                                            End Sub))
                                                    End Sub)
                chooser.Start()
                Invoke(bars, "OnMouseDown", New MouseEventArgs(MouseButtons.Right, 1, at.X, at.Y, 0))
                ' Exactly one entry must be visible: the indicator's, for a Population bar.
                Assert.Equal("Indicator", offered)
                viewer.Close()
            End Using
        End Using
    End Sub

    <Fact>
    Public Sub ReportsWindow_ListsPublishedReports()
        Using data As New TestAnalysis
            Using viewer As AnalysisViewer = OpenViewer(data.PscFile)
                viewer.btnReports.PerformClick()
                Dim frm As ReportsGrid = Application.OpenForms.OfType(Of ReportsGrid)().Single()
                ' Lets the reports window finish filling its recent list before it is searched.
                Application.DoEvents()
                ' the report as the program writes it (Report.htm) is found and its link opens that file
                Dim link As LinkLabel = frm.pnlRecent.Controls.OfType(Of LinkLabel)().Single(Function(l) l.Text = "Summary")
                ' The link's Tag carries the report info, whose Path must lead to the extracted
                ' Report.htm.
                Assert.True(File.Exists(CType(link.Tag, CVReportInfo).Path))
                viewer.Close()
            End Using
        End Using
    End Sub

    <Fact>
    Public Sub Close_ClearsAnalysisWindowsAndExtractedFiles()
        Using data As New TestAnalysis
            Using viewer As AnalysisViewer = OpenViewer(data.PscFile)
                viewer.btnAssumptions.PerformClick()
                ' The folder the package was extracted to; it exists while the analysis is open.
                Dim temp As String = CStr(GetType(AnalysisViewer).GetField("_TempFolder", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(viewer))
                Assert.True(Directory.Exists(temp))
                ' Closing the analysis leaves the viewer window open but empty, and the checks
                ' below read that state.
                viewer.mnuClose.PerformClick()
                Assert.Null(Analysis(viewer))
                Assert.Null(viewer.Reader.ARPageLayout)
                Assert.False(Directory.Exists(temp))
                Assert.Empty(Application.OpenForms.OfType(Of ViewAssumptions)())
                Assert.Equal(0, viewer.cboActiveScenario.Items.Count)
                Assert.False(viewer.btnAssumptions.Checked)
                viewer.Close()
            End Using
        End Using
    End Sub

    <Fact>
    Public Sub OpenPublishedAnalysisWithUpperCaseExtension_IsExtracted()
        Using data As New TestAnalysis
            ' Only the extension's case differs; the file must still be treated as a package and
            ' extracted.
            Dim upper As String = Path.Combine(data.Folder, "Upper.PSC")
            File.Copy(data.PscFile, upper)
            Using viewer As AnalysisViewer = OpenViewer(upper)
                Assert.NotNull(Analysis(viewer))
                Assert.Equal(2, viewer.Reader.ARPageLayout.ARMapCount)
                viewer.Close()
            End Using
        End Using
    End Sub

    <Fact>
    Public Sub ZoomOutButton_PicksTheMapZoomOutTool()
        Using data As New TestAnalysis
            Using viewer As AnalysisViewer = OpenViewer(data.PscFile)
                viewer.btnZoomOut.PerformClick()
                Assert.Equal(esriARTool.esriARToolMapZoomOut, viewer.Reader.CurrentARTool)
                viewer.Close()
            End Using
        End Using
    End Sub

    <Fact>
    Public Sub MessageBoxClosedWithoutAButton_AnswersCancel()
        ' Armed before Show, because the message box doesn't return until answered. Setting
        ' DialogResult to Cancel closes it with no button clicked, the way the window's close box
        ' would.
        Dim seen As List(Of Form) = AnswerDialog(Function(f) f.Text = "Close Me", DialogResult.Cancel)
        Dim result As DialogResult = CVMessageBox.Show(Nothing, "Continue?", "Close Me", MessageBoxButtons.OKCancel, MessageBoxIcon.Question)
        Assert.Single(seen)
        Assert.Equal(DialogResult.Cancel, result)
    End Sub

    <Fact>
    Public Sub SavedViewState_RoundTripsLongAndNothingValues()
        Dim state As New Specialized.ListDictionary
        ' 5000000000 is outside Integer's range. Assert.Equal on boxed objects also compares
        ' types, so it must come back as a Long and not as an Integer or Double.
        state("Zoom") = 5000000000L
        ' A key holding Nothing must come back as a present key, not vanish.
        state("Category") = Nothing
        Dim back As Specialized.ListDictionary = ListDictionarySerializer.UnSerialize(ListDictionarySerializer.Serialize(state))
        Assert.Equal(CObj(5000000000L), back("Zoom"))
        Assert.True(back.Contains("Category"))
        Assert.Null(back("Category"))
    End Sub

    <Fact>
    Public Sub ColorSchemeCombo_RemovingAnEarlierScheme_KeepsTheSelectedScheme()
        Using combo As New ColorSchemeCombo
            combo.Initialize()
            ' Removing an earlier scheme shifts the selected one's position; the combo must still
            ' hold the very same scheme object.
            combo.SelectedIndex = 2
            Dim selected As CVColorScheme = combo.SelectedScheme
            combo.RemoveScheme(CType(CVColorSchemes.GetSchemes()(0), CVColorScheme))
            Assert.Same(selected, combo.SelectedScheme)
        End Using
    End Sub

    <Fact>
    Public Sub ChartMenu_ShowAssumptionsForAllScenarios_ListsEveryScenario()
        Using data As New TestAnalysis
            Using viewer As AnalysisViewer = OpenViewer(data.PscFile)
                viewer.btnCharts.PerformClick()
                Dim frm As ViewCharts = Application.OpenForms.OfType(Of ViewCharts)().Single()
                ' All Scenarios (by item)
                frm.cboScenario.SelectedIndex = 1
                Dim row As CVChartRow = frm.pnlCharts.Controls.OfType(Of CVChartRow)().Single()
                Dim chart As CVChartControl = row.Controls.OfType(Of CVChartControl)().Single()
                chart.mnuShowAssumptions.PerformClick()
                Dim assumptions As ViewAssumptions = Application.OpenForms.OfType(Of ViewAssumptions)().Single()
                Dim columns As String() = assumptions.lstData.Columns.Cast(Of ColumnHeader)().Select(Function(c) c.Text).ToArray()
                ' With all scenarios by item, the assumptions window has one value column per
                ' scenario, in scenario order, after Assumption and Units.
                Assert.Equal(New String() {"Assumption", "Units", "Baseline", "Growth"}, columns)
                viewer.Close()
            End Using
        End Using
    End Sub
End Class
