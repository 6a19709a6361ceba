using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Windows.Forms;
using RenmeLix.Analysis;
using RenmeLix.Utility;
using Xunit;
using Wizard = ActiproSoftware.Wizard.Wizard;
using MessageBox = RenmeLix.BasicUI.MessageBox;

namespace RenmeLix.AnalysisUI.Tests
{
	/// <summary>
	/// The report wizard's pages, the dockable contents (indicator list, event log, sticky
	/// notes), the info pop-ups and the analysis summary, opened by the forms manager as the
	/// host opens them, with a real analysis.
	/// </summary>
	[Collection("Install")]
	public class ReportAndContentJobTests
	{
		[Fact]
		public void ReportWizardWritesANewReportThatTheReportsGridLists()
		{
			using (HostedSession host = new HostedSession())
			{
				ICVAnalysis analysis = host.NewAnalysis(false);
				ICVScenario today = analysis.Scenarios["Today"];
				ICVScenario growth = analysis.Scenarios.NewScenario("Growth", false, today);
				ICVAssumption rate = analysis.Assumptions.NewAssumption("Rate", ecv_RangeType.Continuous);
				rate.SetValue(today, new CVValue(5.0));
				rate.SetValue(growth, new CVValue(8.0));
				analysis.Indicators.NewIndicator("Doubled", "", "", "", "[Assumption:Rate] * 2");
				analysis.ComputationsSuspended = false;
				analysis.ForceFullUpdate();
				host.FormsManager.ShowForm(ecv_Form.Reports);
				ReportsGrid grid = (ReportsGrid)host.FormsManager.GetForm(ecv_Form.Reports);
				List<string> pages = new List<string>();
				host.When<NewReportWizard>(w =>
				{
					Wizard steps = HostedSession.Field<Wizard>(w, "wzdReport");
					HostedSession.Field<WzdPg_ReportFormat>(w, "pgFormat").ReportName = "Town report";
					// format -> descriptions -> alerts, by the wizard's buttons
					Button[] buttons = steps.Controls.OfType<Button>().ToArray();
					pages.Add(steps.SelectedPage.Name);
					buttons.Single(b => b.Text == steps.NextButtonText).PerformClick();
					HostedSession.Field<WzdPg_ReportAnalysisDesc>(w, "pgDescriptions").AnalysisDescription = "Homes for all";
					pages.Add(steps.SelectedPage.Name);
					buttons.Single(b => b.Text == steps.NextButtonText).PerformClick();
					pages.Add(steps.SelectedPage.Name);
					buttons.Single(b => b.Text == steps.FinishButtonText).PerformClick();
				});
				HostedSession.Click(grid, "btnNew");

				Assert.Empty(host.Unexpected);
				Assert.Equal(3, pages.Distinct().Count());
				ICVReport report = analysis.Reports["Town report"];
				Assert.Equal("Homes for all", report.GetField("AnalysisDescription"));
				string sFolder = Path.Combine(analysis.Path, "Reports", "Town report");
				string html = File.ReadAllText(Path.Combine(sFolder, "Report.htm"));
				Assert.Contains("Homes for all", html);
				// the components with their values in each scenario (Rate 5 and 8, Doubled 10 and 16)
				foreach (string value in new[] { "Rate", "Doubled", "Growth", "5", "8", "10", "16" })
					Assert.Contains(">" + value + "<", html.Replace(".00<", "<"));
				// each contents link has its section, and Print opens the report's own print page
				foreach (System.Text.RegularExpressions.Match m in System.Text.RegularExpressions.Regex.Matches(html, "href=\"#(\\w+)\""))
					Assert.Contains("name=\"" + m.Groups[1].Value + "\"", html);
				Assert.Contains("printReport(\"PrintReport.htm\")", html);
				Assert.Contains("Town report", HostedSession.Field<Panel>(grid, "pnlRecent").Controls.OfType<LinkLabel>().Select(l => l.Text));
				grid.Close();
			}
		}

		/// <summary>
		/// The indicator list shows each indicator's value in the scenario and follows a change of
		/// the indicator's new value.
		/// </summary>
		[Fact]
		public void IndicatorListShowsTheValuesAndFollowsAChange()
		{
			using (HostedSession host = new HostedSession())
			{
				ICVAnalysis analysis = host.NewAnalysis(false);
				ICVScenario today = analysis.Scenarios["Today"];
				ICVAssumption rate = analysis.Assumptions.NewAssumption("Rate", ecv_RangeType.Continuous);
				rate.SetValue(today, new CVValue(5.0));
				analysis.Indicators.NewIndicator("Doubled", "", "", "", "[Assumption:Rate] * 2");
				analysis.ComputationsSuspended = false;
				analysis.ForceFullUpdate();

				host.FormsManager.ShowForm(ecv_Form.Indicators);
				Assert.True(host.FormsManager.IsFormVisible(ecv_Form.Indicators));
				IndicatorListView content = (IndicatorListView)host.FormsManager.GetDockableForm(ecv_Form.Indicators).UserData;
				ListView list = HostedSession.Field<ListView>(content, "lstIndicators");
				Func<string[]> row = () => list.Items.Cast<ListViewItem>().Single(i => i.Text == "Doubled").SubItems.Cast<ListViewItem.ListViewSubItem>().Select(s => s.Text).ToArray();
				Assert.Equal(new[] { "Doubled", "", "10.00" }, row());

				rate.SetValue(today, new CVValue(7.0));
				analysis.ForceFullUpdate();
				Assert.Equal(new[] { "Doubled", "", "14.00" }, row());
				Assert.Empty(host.Unexpected);
			}
		}

		/// <summary>
		/// The pointer passing over the docked indicator list and on out of it before the list
		/// takes the move: mono hands the list the move at the pointer's place by then, left of
		/// the list, and the list takes it.
		/// </summary>
		[Fact]
		public void IndicatorListTakesThePointerPassingOutOfIt()
		{
			using (HostedSession host = new HostedSession())
			{
				host.NewAnalysis(false).Indicators.NewIndicator("Doubled", "", "", "", "2 * 2");
				host.FormsManager.ShowForm(ecv_Form.Indicators);
				IndicatorListView content = (IndicatorListView)host.FormsManager.GetDockableForm(ecv_Form.Indicators).UserData;
				ListView list = HostedSession.Field<ListView>(content, "lstIndicators");
				Application.DoEvents();
				System.Drawing.Rectangle item = list.RectangleToScreen(list.Items[0].Bounds);
				List<Exception> raised = new List<Exception>();
				System.Threading.ThreadExceptionEventHandler record = (s, e) => raised.Add(e.Exception);
				Application.ThreadException += record;
				try
				{
					Cursor.Position = new System.Drawing.Point(item.Left + 20, item.Top + item.Height / 2);
					Cursor.Position = new System.Drawing.Point(list.RectangleToScreen(list.ClientRectangle).Left - 20, item.Top);
					Application.DoEvents();
				}
				finally
				{
					Application.ThreadException -= record;
				}
				Assert.Empty(raised);
			}
		}

		/// <summary>
		/// A new sticky note is written into the analysis's notes file when the analysis is
		/// saved (the extension saves with the document), and the notes window of the analysis reads it back as written.
		/// </summary>
		[Fact]
		public void StickyNoteIsWrittenWithTheAnalysisAndReadBack()
		{
			using (HostedSession host = new HostedSession())
			{
				ICVAnalysis analysis = host.NewAnalysis(false);
				host.FormsManager.ShowForm(ecv_Form.StickyNotes);
				StickyNotes notes = (StickyNotes)host.FormsManager.GetDockableForm(ecv_Form.StickyNotes).UserData;
				HostedSession.Click(notes, "btnNewNote");
				StickyNoteControl note = HostedSession.Field<Panel>(notes, "pnlNotes").Controls.OfType<StickyNoteControl>().Single();
				note.SetNoteText("Call the planner & Sons");
				analysis.Save(true);

				Assert.Contains("Call the planner", File.ReadAllText(Path.Combine(analysis.Path, "Sticky Notes", "all_notes.xml")));
				using (StickyNotes again = new StickyNotes(host.FormsManager))
				{
					again.LoadAnalysisStickyNotes();
					Assert.Equal(new[] { "Call the planner & Sons" }, HostedSession.Field<Panel>(again, "pnlNotes").Controls.OfType<StickyNoteControl>().Select(n => n.ControlText));
				}
				Assert.Empty(host.Unexpected);
			}
		}

		/// <summary>
		/// With logging switched on in the event log window, the analysis's events appear in its
		/// list as they happen, and a search keeps only the matching ones.
		/// </summary>
		[Fact]
		public void EventLogListsTheAnalysisEventsAndSearchesThem()
		{
			using (HostedSession host = new HostedSession())
			{
				ICVAnalysis analysis = host.NewAnalysis(false);
				host.FormsManager.ShowForm(ecv_Form.AnalysisLog);
				AnalysisLogGrid log = (AnalysisLogGrid)host.FormsManager.GetDockableForm(ecv_Form.AnalysisLog).UserData;
				HostedSession.Field<CheckBox>(log, "chkLogEvents").Checked = true;
				analysis.LogEvent("Rate raised for the growth plan");
				analysis.LogEvent("Homes counted");

				DataGridView grid = HostedSession.Field<DataGridView>(log, "dgvLog");
				Func<string[]> messages = () => ((IEnumerable<AnalysisEvent>)grid.DataSource).Select(e => e.Message).ToArray();
				Assert.Contains("Rate raised for the growth plan", messages());
				Assert.Contains("Homes counted", messages());
				HostedSession.Field<TextBox>(log, "txtSearch").Text = "growth";
				HostedSession.Click(log, "btnSearch");
				Assert.Equal(new[] { "Rate raised for the growth plan" }, messages());
				Assert.Empty(host.Unexpected);
			}
		}

		/// <summary>
		/// The chart's info pop-up lists its items, opens an indicator's info with its formula and
		/// an assumption's info with its range, and its OK writes the settings changed back into
		/// the chart.
		/// </summary>
		[Fact]
		public void ChartInfoListsTheItemsShowsTheirInfoAndChangesTheChart()
		{
			using (HostedSession host = new HostedSession())
			{
				ICVAnalysis analysis = host.NewAnalysis(false);
				ICVAssumption rate = analysis.Assumptions.NewAssumption("Rate", ecv_RangeType.Continuous);
				((ICVContinuousRange)rate.Range).Maximum = 50;
				ICVIndicator doubled = analysis.Indicators.NewIndicator("Doubled", "", "", "", "[Assumption:Rate] * 2");
				ICVChart chart = analysis.Charts.NewChart("Homes", ecv_ChartType.Column);
				chart.NewItem(rate, System.Drawing.Color.Red, "Rate");
				chart.NewItem(doubled, System.Drawing.Color.Blue, "Doubled");
				bool bLegend = chart.ShowLegend;
				string[] items = null;
				string sName = null, sFormula = null, sAssumption = null, sMaximum = null;
				host.When<ChartInfo>(ci =>
				{
					ListView list = HostedSession.Field<ListView>(ci, "lstItems");
					items = list.Items.Cast<ListViewItem>().Select(i => i.Text).ToArray();
					list.Items.Cast<ListViewItem>().Single(i => i.Text == "Doubled").Selected = true;
					host.When<IndicatorInfo>(ii =>
					{
						sName = HostedSession.Field<Label>(ii, "lblIndicatorName").Text;
						sFormula = HostedSession.Field<Control>(ii, "txtFormula").Text;
						HostedSession.Click(ii, "btnOK");
					});
					HostedSession.Click(ci, "btnViewItem");
					list.Items.Cast<ListViewItem>().Single(i => i.Text == "Rate").Selected = true;
					host.When<AssumptionInfo>(ai =>
					{
						sAssumption = HostedSession.Field<Label>(ai, "lblName").Text;
						sMaximum = HostedSession.Field<Label>(ai, "lblMax").Text;
						HostedSession.Click(ai, "btnOK");
					});
					HostedSession.Click(ci, "btnViewItem");
					HostedSession.Field<CheckBox>(ci, "chkLegend").Checked = !bLegend;
					HostedSession.Click(ci, "btnOK");
				});
				using (CVChartControl control = new CVChartControl(chart, host.FormsManager))
					control.ShowChartInfo();

				Assert.Empty(host.Unexpected);
				Assert.Equal(new[] { "Rate", "Doubled" }, items);
				Assert.Equal("Doubled", sName);
				Assert.Contains("Rate", sFormula);
				Assert.Equal("Rate", sAssumption);
				Assert.Equal("50", sMaximum);
				Assert.Equal(!bLegend, chart.ShowLegend);
			}
		}

		/// <summary>
		/// The indicator info given another indicator shows that one's name, description and
		/// formula, and given none shows nothing more.
		/// </summary>
		[Fact]
		public void IndicatorInfoShowsTheIndicatorItIsGivenAfterwards()
		{
			using (HostedSession host = new HostedSession())
			{
				ICVAnalysis analysis = host.NewAnalysis(false);
				analysis.Assumptions.NewAssumption("Rate", ecv_RangeType.Continuous);
				ICVIndicator doubled = analysis.Indicators.NewIndicator("Doubled", "", "", "", "[Assumption:Rate] * 2");
				ICVIndicator tripled = analysis.Indicators.NewIndicator("Tripled", "", "Three times the rate", "", "[Assumption:Rate] * 3");
				using (IndicatorInfo info = new IndicatorInfo(doubled, host.FormsManager))
				{
					info.Indicator = tripled;
					Assert.Equal("Tripled", HostedSession.Field<Label>(info, "lblIndicatorName").Text);
					Assert.Equal("Three times the rate", HostedSession.Field<Control>(info, "lblDescription").Text);
					Assert.Contains("3", HostedSession.Field<Control>(info, "txtFormula").Text);
					info.Indicator = null;
				}
			}
		}

		/// <summary>
		/// A Range chart in the charts window: with values shown each point is labelled with its low
		/// and high values, an item's line is drawn at its target, and the chart's options menus
		/// offer Range Markers, whose tick draws the markers; a Bar chart's menus hide the item.
		/// </summary>
		[Fact]
		public void ChartsWindowDrawsARangeChartsValuesItemLineAndRangeMarkers()
		{
			using (HostedSession host = new HostedSession())
			{
				ICVAnalysis analysis = host.NewAnalysis(false);
				ICVAssumption homes = analysis.Assumptions.NewAssumption("Homes", ecv_RangeType.Continuous);
				homes.SetValue(analysis.Scenarios["Today"], new CVValue(260.0));
				ICVAssumption shops = analysis.Assumptions.NewAssumption("Shops", ecv_RangeType.Continuous);
				shops.SetValue(analysis.Scenarios["Today"], new CVValue(20.0));
				host.FormsManager.ShowForm(ecv_Form.Charts);
				ChartsWindow charts = (ChartsWindow)host.FormsManager.GetDockableForm(ecv_Form.Charts).UserData;
				ICVChart range = analysis.Charts.NewChart("Spread", ecv_ChartType.Range);
				range.NewItem(homes, System.Drawing.Color.Red, "Homes").SetRangePosition(100);
				ICVChartItem shopsItem = range.NewItem(shops, System.Drawing.Color.Blue, "Shops");
				shopsItem.SetRangePosition(10);
				shopsItem.SetTargetPosition(15, ecv_ChartItemTarget.ItemLine);
				analysis.Charts.NewChart("Count", ecv_ChartType.Bar).NewItem(homes, System.Drawing.Color.Red, "Homes");
				CVChartRow[] rows = HostedSession.Field<System.Collections.ArrayList>(charts, "_Rows").Cast<CVChartRow>().ToArray();
				CVChartRow spread = rows.Single(r => r.Chart == range), count = rows.Single(r => r.Chart != range);
				// a chart's two options menus, opened as the user opens them: the row's Options button, a right-click on the chart
				Func<CVChartRow, CVChartOptionsMenu> rowMenu = row =>
				{
					CVChartOptionsButton button = HostedSession.Field<CVChartOptionsButton>(row, "btnMenu");
					button.PerformClick();
					return button.ChartOptionsMenu;
				};
				Func<CVChartRow, CVChartOptionsMenu> chartMenu = row =>
				{
					CVChartControl control = HostedSession.Field<CVChartControl>(row, "_ChartCtrl");
					System.Drawing.Size size = control.ChartControl.ClientSize;
					typeof(Control).GetMethod("OnMouseDown", System.Reflection.BindingFlags.NonPublic | System.Reflection.BindingFlags.Instance)
						.Invoke(control.ChartControl, new object[] { new MouseEventArgs(MouseButtons.Right, 1, size.Width / 2, size.Height / 2, 0) });
					return HostedSession.Field<CVChartOptionsMenu>(control, "mnuOptions");
				};
				Func<CVChartOptionsMenu, string, ToolStripMenuItem> item = (m, sName) => HostedSession.Field<ToolStripMenuItem>(m, sName);

				CVChartOptionsMenu menu = rowMenu(spread);
				Assert.True(item(menu, "_mnuRangeMarkers").Available);
				item(menu, "_mnuShowValues").PerformClick();
				menu = chartMenu(spread);
				Assert.True(item(menu, "_mnuRangeMarkers").Available);
				item(menu, "_mnuRangeMarkers").PerformClick();
				System.Windows.Forms.DataVisualization.Charting.Chart drawn = HostedSession.Field<CVChartControl>(spread, "_ChartCtrl").ChartControl;
				// Homes 100 to 260, Shops 10 to 20: each point labelled low - high
				Assert.Equal(new[] { "100 260", "10 20" }, drawn.Series[0].Points.Select(p => p.YValues[0] + " " + p.YValues[1]));
				Assert.All(drawn.Series[0].Points, p => Assert.Equal("#VALY{N2} - \n#VALY2{N2}", p.Label));
				Assert.Contains(drawn.Annotations, a => a.Name.StartsWith("targetitem: ") && a.AnchorY == 15);
				Assert.Contains(drawn.Annotations, a => a.Name.StartsWith("range1:"));
				// the window's own Options menu offers it too, and unticking it there takes the markers off
				CVChartOptionsButton windowButton = HostedSession.Field<CVChartOptionsButton>(charts, "btnChartOptions");
				windowButton.PerformClick();
				item(windowButton.ChartOptionsMenu, "_mnuRangeMarkers").PerformClick();
				Assert.False(range.RangeMarkers);
				Assert.DoesNotContain(drawn.Annotations, a => a.Name.StartsWith("range1:"));
				// the chart's Properties window ticks it again on OK
				host.When<ChartInfo>(d =>
				{
					HostedSession.Field<CheckBox>(d, "chkRangeMarkers").Checked = true;
					HostedSession.Click(d, "btnOK");
				});
				item(chartMenu(spread), "_mnuProperties").PerformClick();
				Assert.True(range.RangeMarkers);
				// a Bar chart's menus hide the item; Escape closes them
				foreach (CVChartOptionsMenu barMenu in new[] { rowMenu, chartMenu }.Select(open => open(count)))
				{
					Assert.False(item(barMenu, "_mnuRangeMarkers").Available);
					typeof(ToolStrip).GetMethod("ProcessDialogKey", System.Reflection.BindingFlags.NonPublic | System.Reflection.BindingFlags.Instance).Invoke(barMenu, new object[] { Keys.Escape });
				}
				Assert.Empty(host.Unexpected);
			}
		}

		/// <summary>
		/// A Bar and a Line chart in the charts window's All Scenarios modes take each point's
		/// scenario and item as the window drew them: by Scenario and by Item, after an assumption is
		/// edited twice the previous point holds the first edit's value, and a right-click on each of
		/// the second item's points opens that item's properties; by Selected Scenario with the
		/// middle scenario unticked, the last point's item line is at its own scenario's target.
		/// </summary>
		[Fact]
		public void ChartsWindowTakesEachPointsScenarioAndItemInTheAllScenariosModes()
		{
			using (HostedSession host = new HostedSession())
			{
				ICVAnalysis analysis = host.NewAnalysis(false);
				ICVScenario today = analysis.Scenarios["Today"];
				ICVScenario[] scenarios = { today, analysis.Scenarios.NewScenario("Growth", false, today), analysis.Scenarios.NewScenario("South", false, today) };
				Func<string, double[], ICVAssumption> assumption = (sName, values) =>
				{
					ICVAssumption a = analysis.Assumptions.NewAssumption(sName, ecv_RangeType.Continuous);
					for (int s = 0; s < 3; s++)
						a.SetValue(scenarios[s], new CVValue(values[s]));
					return a;
				};
				ICVAssumption homes = assumption("Homes", new[] { 100.0, 200, 300 }), shops = assumption("Shops", new[] { 10.0, 20, 30 });
				ICVAssumption goal = assumption("Goal", new[] { 5.0, 10, 35 });
				host.FormsManager.ShowForm(ecv_Form.Charts);
				ChartsWindow charts = (ChartsWindow)host.FormsManager.GetDockableForm(ecv_Form.Charts).UserData;
				ICVChart[] shown = { analysis.Charts.NewChart("Count", ecv_ChartType.Bar), analysis.Charts.NewChart("Trend", ecv_ChartType.Line) };
				foreach (ICVChart c in shown)
				{
					c.NewItem(homes, System.Drawing.Color.Red, "Homes");
					c.NewItem(shops, System.Drawing.Color.Blue, "Shops").SetTargetPosition(goal, ecv_ChartItemTarget.ItemLine);
				}
				ComboBox modes = HostedSession.Field<ComboBox>(charts, "cboScenario");
				Action<ecv_ChartMode> show = mode => modes.SelectedItem = modes.Items.Cast<RenmeLix.BasicUI.ComboItem>().Single(i => (ecv_ChartMode)i.Value == mode);
				// the window makes its rows anew for each mode
				Func<ICVChart, CVChartControl> control = c => HostedSession.Field<CVChartControl>(HostedSession.Field<System.Collections.ArrayList>(charts, "_Rows")
					.Cast<CVChartRow>().Single(r => r.Chart == c), "_ChartCtrl");
				List<string> opened = new List<string>();
				double dHomes = 200;
				foreach (ecv_ChartMode mode in new[] { ecv_ChartMode.AllByScenario, ecv_ChartMode.AllByItem })
				{
					show(mode);
					// Homes in Growth edited twice, as the assumption's control does
					for (int k = 0; k < 2; k++)
					{
						homes.SetValue(scenarios[1], new CVValue(dHomes += 10));
						analysis.AssumptionChanged(homes, scenarios[1]);
					}
					foreach (ICVChart c in shown)
					{
						System.Windows.Forms.DataVisualization.Charting.Chart drawn = control(c).ChartControl;
						Assert.Equal(new[] { dHomes - 10 }, drawn.Series.SelectMany(s => s.Points).Where(p => p["PreVal"] == "1").Select(p => p.YValues[0]));
						// Shops' points, found from the bottom up by the chart's hit test: a right-click, then Assumption Properties
						List<object> shopsPoints = drawn.Series.SelectMany(s => s.Points).Where(p => p["PreVal"] != "1" && p.YValues[0] < 100).ToList<object>();
						for (int y = drawn.ClientSize.Height - 1; y >= 0 && shopsPoints.Count > 0; y -= 3)
							for (int x = 0; x < drawn.ClientSize.Width; x += 3)
								if (shopsPoints.Remove(drawn.HitTest(x, y).Object))
								{
									typeof(Control).GetMethod("OnMouseDown", System.Reflection.BindingFlags.NonPublic | System.Reflection.BindingFlags.Instance)
										.Invoke(drawn, new object[] { new MouseEventArgs(MouseButtons.Right, 1, x, y, 0) });
									host.When<AssumptionInfo>(ai => { opened.Add(HostedSession.Field<Label>(ai, "lblName").Text); HostedSession.Click(ai, "btnOK"); });
									HostedSession.Field<ToolStripMenuItem>(HostedSession.Field<CVChartOptionsMenu>(control(c), "mnuOptions"), "_mnuAssumptionProperties").PerformClick();
								}
					}
				}
				Assert.Equal(Enumerable.Repeat("Shops", 12), opened);
				// by Selected Scenario with Growth unticked: Shops in South (30) has its line at South's goal
				scenarios[1].DisplayData = false;
				show(ecv_ChartMode.AllBySelectedScenario);
				foreach (ICVChart c in shown)
				{
					System.Windows.Forms.DataVisualization.Charting.Chart drawn = control(c).ChartControl;
					Assert.Equal(new[] { "10 at 5", "30 at 35" }, drawn.Annotations.Where(a => a.Name.StartsWith("targetitem: ") && drawn.Series.Any(s => s.Points.Contains(a.AnchorDataPoint)))
						.Select(a => a.AnchorDataPoint.YValues[0] + " at " + a.AnchorY).OrderBy(t => t));
				}
				Assert.Empty(host.Unexpected);
			}
		}

		/// <summary>
		/// The charts window takes a new chart of the analysis as a row, and its options menu
		/// saves every chart as an image into the folder chosen.
		/// </summary>
		[Fact]
		public void ChartsWindowShowsANewChartAndSavesItAsAnImage()
		{
			using (HostedSession host = new HostedSession())
			{
				ICVAnalysis analysis = host.NewAnalysis(false);
				ICVAssumption rate = analysis.Assumptions.NewAssumption("Rate", ecv_RangeType.Continuous);
				rate.SetValue(analysis.Scenarios["Today"], new CVValue(5.0));
				host.FormsManager.ShowForm(ecv_Form.Charts);
				ChartsWindow charts = (ChartsWindow)host.FormsManager.GetDockableForm(ecv_Form.Charts).UserData;
				ICVChart chart = analysis.Charts.NewChart("Homes", ecv_ChartType.Column);
				chart.NewItem(rate, System.Drawing.Color.Red, "Rate");
				Assert.Equal(new[] { chart }, HostedSession.Field<System.Collections.ArrayList>(charts, "_Rows").Cast<CVChartRow>().Select(r => r.Chart));
				// a scenario renamed while it is listed is still drawn when its entry is chosen
				ICVScenario growth = analysis.Scenarios.NewScenario("Growth", false, analysis.Scenarios["Today"]);
				rate.SetValue(growth, new CVValue(8.0));
				analysis.Scenarios.RenameScenario(growth, "Growth 2030", true);
				ComboBox modes = HostedSession.Field<ComboBox>(charts, "cboScenario");
				modes.SelectedIndex = modes.FindStringExact("Growth 2030");
				Assert.Equal(new[] { 8.0 }, HostedSession.Field<CVChartControl>(HostedSession.Field<System.Collections.ArrayList>(charts, "_Rows").Cast<CVChartRow>().Single(), "_ChartCtrl")
					.ChartControl.Series.SelectMany(s => s.Points).Select(p => p.YValues[0]));

				string sImages = Path.Combine(host.Folder, "images");
				Directory.CreateDirectory(sImages);
				host.When<SaveChartsDialog>(d =>
				{
					HostedSession.Field<TextBox>(d, "txtTargetPath").Text = sImages;
					HostedSession.Field<ComboBox>(d, "cboImageType").SelectedItem = System.Drawing.Imaging.ImageFormat.Png;
					HostedSession.Click(d, "btnOK");
				});
				CVChartOptionsMenu menu = HostedSession.Field<CVChartOptionsButton>(charts, "btnChartOptions").ChartOptionsMenu;
				HostedSession.Field<ToolStripMenuItem>(menu, "_mnuSaveImage").PerformClick();

				Assert.Empty(host.Unexpected);
				// The window names the file as Windows does (folder + "\\" + name), and under mono the
				// image library writes that name as it is: the file is looked for in both places.
				Assert.Single(Directory.GetFileSystemEntries(host.Folder, "*Homes.png", SearchOption.AllDirectories));
			}
		}
	}
}
