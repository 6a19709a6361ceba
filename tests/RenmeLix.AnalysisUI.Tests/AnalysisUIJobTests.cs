using System;
using System.Drawing;
using System.IO;
using System.Linq;
using System.Windows.Forms;
using RenmeLix.Analysis;
using Xunit;
using Wizard = ActiproSoftware.Wizard.Wizard;

namespace RenmeLix.AnalysisUI.Tests
{
	/// <summary>
	/// The jobs of 005's windows that run without the host: the new-analysis wizard and the
	/// chart control. The grids' New/Edit/Delete, the formula editor and the creation of the
	/// analysis folder (ICVApplication.NewAnalysis) go through the host's forms manager and
	/// extension (015).
	/// </summary>
	[Collection("Install")]
	public class AnalysisUIJobTests : IDisposable
	{
		private readonly string _folder;

		public AnalysisUIJobTests()
		{
			_folder = Path.Combine(Path.GetTempPath(), "cvui-" + Guid.NewGuid().ToString("N"));
			Directory.CreateDirectory(_folder);
		}

		public void Dispose()
		{
			try { Directory.Delete(_folder, true); } catch (IOException) { }
		}

		private static T Find<T>(Control parent) where T : Control
		{
			foreach (Control c in parent.Controls)
			{
				if (c is T) return (T)c;
				T inner = Find<T>(c);
				if (inner != null) return inner;
			}
			return null;
		}

		private static Control FindByName(Control parent, string name)
		{
			return parent.Controls.Find(name, true).FirstOrDefault();
		}

		[Fact]
		public void NewAnalysisWizardHandsBackAUniqueNameAndTheBaseScenario()
		{
			// an analysis of that name is already in the folder
			Directory.CreateDirectory(Path.Combine(_folder, "Town"));
			NewAnalysisWizard wizard = new NewAnalysisWizard();
			wizard.Method = ecv_NewAnalysisMethod.NewBlank;
			wizard.Folder = _folder;
			wizard.AnalysisName = "Town";
			wizard.BaseName = "Base";
			string[] pages = new string[4];
			Exception thrown = null;
			string sStayedOn = null, sFolderError = null;
			wizard.Shown += delegate
			{
				// driven by the wizard's own buttons, and by Return on the last page
				Wizard steps = Find<Wizard>(wizard);
				Button next = steps.Controls.OfType<Button>().Single(b => b.Text == steps.NextButtonText);
				pages[0] = steps.SelectedPage.Name;
				next.PerformClick();			// method -> properties
				pages[1] = steps.SelectedPage.Name;
				// a folder that cannot be made, under a file: Yes to make it keeps the page, with an error
				File.WriteAllText(Path.Combine(_folder, "plans.txt"), "");
				Control folder = FindByName(wizard, "txtW3Folder");
				folder.Text = Path.Combine(_folder, "plans.txt", "Town");
				Timer yes = new Timer { Interval = 50 };
				yes.Tick += delegate
				{
					BasicUI.MessageBox box = Application.OpenForms.OfType<BasicUI.MessageBox>().FirstOrDefault(f => f.Visible);
					if (box == null) return;
					yes.Stop();
					HostedSession.Answer(box, DialogResult.Yes);
				};
				yes.Start();
				try { next.PerformClick(); }
				catch (Exception ex) { thrown = ex; }
				yes.Dispose();
				sStayedOn = steps.SelectedPage.Name;
				sFolderError = HostedSession.Field<ErrorProvider>(wizard, "ErrorProvider1").GetError(folder);
				folder.Text = _folder;
				FindByName(wizard, "txtW3AnalysisDescript").Text = "A test analysis";
				next.PerformClick();			// properties -> base scenario
				pages[2] = steps.SelectedPage.Name;
				FindByName(wizard, "txtW4BaseDescript").Text = "Today";
				next.PerformClick();			// -> finish
				pages[3] = steps.SelectedPage.Name;
				wizard.AcceptButton.PerformClick();	// Return (Finish is hidden here)
				if (wizard.DialogResult != DialogResult.OK) wizard.Close();
			};
			try
			{
				wizard.ShowDialog();
				Assert.Null(thrown);
				Assert.Equal("wzdProps", sStayedOn);
				Assert.NotEqual("", sFolderError);
				Assert.Equal(DialogResult.OK, wizard.DialogResult);
				Assert.NotEqual("Town", wizard.AnalysisName);
				Assert.StartsWith("Town", wizard.AnalysisName);
				Assert.Equal(_folder, wizard.Folder);
				Assert.Equal(ecv_NewAnalysisMethod.NewBlank, wizard.Method);
				Assert.Equal("Base", wizard.BaseName);
				Assert.Equal("Today", wizard.BaseDescript);
				Assert.Equal("A test analysis", wizard.Description);
				// a new blank analysis goes through the base scenario page
				Assert.Equal(new[] { "wzdMethod", "wzdProps", "wzdBaseScenario", "wzdFinish" }, pages);
			}
			finally
			{
				wizard.Dispose();
			}
		}

		/// <summary>Back to the source page finds Next on for the new empty analysis chosen there.</summary>
		[Fact]
		public void NewAnalysisWizardKeepsNextOnGoingBack()
		{
			NewAnalysisWizard wizard = new NewAnalysisWizard();
			wizard.Method = ecv_NewAnalysisMethod.NewBlank;
			wizard.Folder = _folder;
			wizard.AnalysisName = "Town";
			wizard.BaseName = "Base";
			bool bEnabled = false;
			wizard.Shown += delegate
			{
				Wizard steps = Find<Wizard>(wizard);
				Button next = steps.Controls.OfType<Button>().Single(b => b.Text == steps.NextButtonText);
				Button back = steps.Controls.OfType<Button>().Single(b => b.Text == steps.BackButtonText);
				next.PerformClick();			// method -> properties
				back.PerformClick();			// -> method
				bEnabled = next.Enabled;
				wizard.Close();
			};
			try
			{
				wizard.ShowDialog();
				Assert.True(bEnabled);
			}
			finally
			{
				wizard.Dispose();
			}
		}

		/// <summary>The wizard shown without an owner hands back how it was closed.</summary>
		[Fact]
		public void NewAnalysisWizardShownWithoutAnOwnerHandsBackCancel()
		{
			NewAnalysisWizard wizard = new NewAnalysisWizard();
			wizard.Method = ecv_NewAnalysisMethod.NewBlank;
			wizard.Folder = _folder;
			wizard.AnalysisName = "Town";
			wizard.BaseName = "Base";
			wizard.Shown += delegate { wizard.CancelButton.PerformClick(); };	// Escape
			try
			{
				Assert.Equal(DialogResult.Cancel, wizard.ShowDialog());
			}
			finally
			{
				wizard.Dispose();
			}
		}

		[Fact]
		public void ChartControlDrawsEachModeAsTheReportDoes()
		{
			AnalysisWorkspace.CreateFileGeodatabase(_folder, "CVAnalysis");
			CVAnalysis analysis = new CVAnalysis(null, null);
			try
			{
				analysis.LoadAnalysis(null, _folder, "Town", "Planner", "A test analysis");
				analysis.ComputationsSuspended = true;
				ICVScenario[] scenarios = { analysis.Scenarios.NewScenarioWrapper("Base", "Today"),
					analysis.Scenarios.NewScenarioWrapper("Growth", "More homes"), analysis.Scenarios.NewScenarioWrapper("Infill", "Denser") };
				scenarios[2].DisplayData = false;	// not ticked in the scenario list
				ICVChart chart = analysis.Charts.NewChart("Land use", ecv_ChartType.Bar);
				for (int i = 0; i < 2; i++)
				{
					ICVAssumption a = analysis.Assumptions.NewAssumption(i == 0 ? "Homes" : "Shops", ecv_RangeType.Continuous);
					for (int s = 0; s < 3; s++)
						a.SetValue(scenarios[s], new CVValue((i == 0 ? 10 : 1) * (s + 1.0)));
					chart.NewItem(a, i == 0 ? Color.Red : Color.Blue, a.Name);
				}
				// an alert on more than 15 homes colours those points (no icon)
				ICVAlert alert = analysis.Alerts.NewAlert("Too many homes", ecv_RangeType.Continuous, analysis.Assumptions["Homes"]);
				((ICVContinuousRange)alert.Range).SetRange(0, 15, 1, true, true, true, true);
				alert.AlertInRange = false;
				alert.ColorOn = true;
				alert.IconOn = false;
				alert.Color = Color.Green;
				// the chart's colour scheme is its items' colours, then the default scheme's
				Func<Color, string> name = c => c.ToArgb() == Color.Red.ToArgb() ? "red" : c.ToArgb() == Color.Blue.ToArgb() ? "blue"
					: c.ToArgb() == Color.Green.ToArgb() ? "alert"
					: c.ToArgb() == RenmeLix.BasicUI.CVColorSchemes.GetScheme("Default").GetColor(2).ToArgb() ? "third" : c.Name;
				// each series: its area, its points (x label, value, colour); then the legend
				using (CVChartControl control = new CVChartControl(chart, null))
				{
					Func<ecv_ChartMode, ecv_ChartType, string> draw = (mode, type) =>
					{
						chart.Type = type;
						control.ChartMode = mode;
						control.Scenario = scenarios[1];
						return string.Join(" ", control.ChartControl.Series.Select(s => s.ChartArea + ":" + string.Join(",",
							s.Points.Select(p => p.AxisLabel + "=" + p.YValues[0] + " " + name(p.Color)))))
							+ " | " + string.Join(",", control.ChartControl.Legends[0].CustomItems.Select(l => l.Name + " " + name(l.Color)));
					};
					// by Item: grouped by item, a series in each scenario's colour, every scenario
					Assert.Equal("Land use:Homes=10 red,Shops=1 red Land use:Homes=20 alert,Shops=2 blue Land use:Homes=30 alert,Shops=3 third"
						+ " | Base red,Growth blue,Infill third", draw(ecv_ChartMode.AllByItem, ecv_ChartType.Bar));
					// by Scenario: grouped by scenario, a series in each item's colour, every scenario
					Assert.Equal("Land use:Base=10 red,Growth=20 alert,Infill=30 alert Land use:Base=1 blue,Growth=2 blue,Infill=3 blue"
						+ " | Homes red,Shops blue", draw(ecv_ChartMode.AllByScenario, ecv_ChartType.Bar));
					// by Selected Scenario leaves out the scenario that isn't ticked
					Assert.Equal("Land use:Base=10 red,Growth=20 alert Land use:Base=1 blue,Growth=2 blue"
						+ " | Homes red,Shops blue", draw(ecv_ChartMode.AllBySelectedScenario, ecv_ChartType.Bar));
					// pies: by Scenario each scenario's pie of the items, by Item each item's pie of the scenarios
					Assert.Equal("Base:Homes=10 red,Shops=1 blue Growth:Homes=20 alert,Shops=2 blue Infill:Homes=30 alert,Shops=3 blue"
						+ " | Homes red,Shops blue", draw(ecv_ChartMode.AllByScenario, ecv_ChartType.Pie));
					Assert.Equal("Homes:Base=10 red,Growth=20 alert,Infill=30 alert Shops:Base=1 red,Growth=2 blue,Infill=3 third"
						+ " | Base red,Growth blue,Infill third", draw(ecv_ChartMode.AllByItem, ecv_ChartType.Pie));
					// Stacked in one scenario: a series for each item, stacked in one column
					Assert.Equal("Land use:Growth=20 alert Land use:Growth=2 blue | Homes red,Shops blue", draw(ecv_ChartMode.Scenario, ecv_ChartType.Stacked));
					// by Scenario, a Line chart's lines are in the items' colours, a Point chart's series each have a marker shape
					draw(ecv_ChartMode.AllByScenario, ecv_ChartType.Line);
					Assert.Equal("red blue", string.Join(" ", control.ChartControl.Series.Select(s => name(s.Color))));
					draw(ecv_ChartMode.AllByScenario, ecv_ChartType.Point);
					Assert.Equal(2, control.ChartControl.Series.Select(s => s.MarkerStyle).Distinct().Count());
				}
			}
			finally
			{
				analysis.Dispose();
			}
		}

		/// <summary>
		/// An indicator that divides by zero in one scenario is drawn there as 0, as its point is:
		/// the window's control by Scenario and the report's capturer keep a finite Y axis and the
		/// other items' points.
		/// </summary>
		[Fact]
		public void ChartWithAnInfiniteValueIsDrawnByTheControlAndTheCapturer()
		{
			AnalysisWorkspace.CreateFileGeodatabase(_folder, "CVAnalysis");
			CVAnalysis analysis = new CVAnalysis(null, null);
			try
			{
				analysis.LoadAnalysis(null, _folder, "Town", "Planner", "A test analysis");
				analysis.ComputationsSuspended = true;
				ICVScenario[] scenarios = { analysis.Scenarios.NewScenarioWrapper("Base", "Today"), analysis.Scenarios.NewScenarioWrapper("Growth", "More homes") };
				ICVAssumption trees = analysis.Assumptions.NewAssumption("Trees", ecv_RangeType.Continuous);
				ICVAssumption shops = analysis.Assumptions.NewAssumption("Spare shops", ecv_RangeType.Continuous);
				for (int s = 0; s < 2; s++)
				{
					trees.SetValue(scenarios[s], new CVValue(40.0 + 20 * s));
					shops.SetValue(scenarios[s], new CVValue(4.0 - 4 * s));
				}
				ICVIndicator perShop = analysis.Indicators.NewIndicator("Trees per Spare Shop", "", "", "", "[Assumption:Trees] / [Assumption:Spare shops]");
				analysis.CurrentExecutionConditions = ecv_FormulaExecutionCondition.Forced;
				foreach (ICVScenario s in scenarios)
					perShop.Update(s);
				Assert.True(double.IsInfinity(perShop.GetValue(scenarios[1]).AsNumber()));
				ICVChart chart = analysis.Charts.NewChart("Greenery", ecv_ChartType.Bar);
				chart.NewItem(trees, Color.Red, "Trees");
				chart.NewItem(shops, Color.Blue, "Spare shops");
				chart.NewItem(perShop, Color.Green, "Trees per Spare Shop");
				// the Y axis's range, then each series' values: Growth's infinite value drawn as 0
				Func<System.Windows.Forms.DataVisualization.Charting.Chart, string> drawn = c => c.ChartAreas[0].AxisY.Minimum + ".." + c.ChartAreas[0].AxisY.Maximum
					+ " " + string.Join(" ", c.Series.Select(s => string.Join(",", s.Points.Select(p => p.YValues[0]))));
				using (CVChartControl control = new CVChartControl(chart, null))
				{
					control.ChartMode = ecv_ChartMode.AllByScenario;
					Assert.Equal("0..64 40,60 4,0 10,0", drawn(control.ChartControl));
				}
				CVChartCapturer capturer = new CVChartCapturer(chart);
				capturer.GetBitmap(ecv_ChartMode.AllByScenario, scenarios, 375, 375).Dispose();
				Assert.Equal("0..64 40,60 4,0 10,0", drawn(HostedSession.Field<System.Windows.Forms.DataVisualization.Charting.Chart>(capturer, "_ChartCtrl")));
				capturer.Dispose();
				// a reference line bound to the same indicator is drawn at 0 in Growth, and the axis takes it so
				chart.NewLine(perShop, "Per shop", Color.Black);
				using (CVChartControl control = new CVChartControl(chart, null))
				{
					control.ChartMode = ecv_ChartMode.Scenario;
					control.Scenario = scenarios[1];
					Assert.Equal("0..64 60,0,0", drawn(control.ChartControl));
				}
				capturer = new CVChartCapturer(chart);
				capturer.GetBitmap(ecv_ChartMode.Scenario, new[] { scenarios[1] }, 375, 375).Dispose();
				Assert.Equal("0..64 60,0,0", drawn(HostedSession.Field<System.Windows.Forms.DataVisualization.Charting.Chart>(capturer, "_ChartCtrl")));
				capturer.Dispose();
			}
			finally
			{
				analysis.Dispose();
			}
		}

		/// <summary>
		/// The formula wizard keeps a page's calculation as the panel's text and sets it back: a
		/// negative decimal constant, an assumption and a constant after it come back the same,
		/// also where the decimal mark is a comma.
		/// </summary>
		[Fact]
		public void CalculationPanelGivesBackTheCalculationItWasSet()
		{
			AnalysisWorkspace.CreateFileGeodatabase(_folder, "CVAnalysis");
			CVAnalysis analysis = new CVAnalysis(null, null);
			System.Globalization.CultureInfo culture = System.Threading.Thread.CurrentThread.CurrentCulture;
			try
			{
				analysis.LoadAnalysis(null, _folder, "Town", "Planner", "A test analysis");
				analysis.ComputationsSuspended = true;
				analysis.Assumptions.NewAssumption("Rate", ecv_RangeType.Continuous);
				System.Threading.Thread.CurrentThread.CurrentCulture = new System.Globalization.CultureInfo("de-DE");
				using (Form form = new Form())
				{
					CalculationPanel panel = new CalculationPanel(analysis);
					form.Controls.Add(panel);
					form.Show();
					panel.Calculation = "-2.5 * [ Assumption:Rate ] + 4";
					Assert.Equal("-2.5 * [ Assumption:Rate ] + 4", panel.Calculation.Trim());
					panel.Calculation = panel.Calculation;
					Assert.Equal("-2.5 * [ Assumption:Rate ] + 4", panel.Calculation.Trim());
				}
			}
			finally
			{
				System.Threading.Thread.CurrentThread.CurrentCulture = culture;
				analysis.Dispose();
			}
		}

		[Fact]
		public void ChartControlDrawsTheValuesOfTheShownScenario()
		{
			AnalysisWorkspace.CreateFileGeodatabase(_folder, "CVAnalysis");
			CVAnalysis analysis = new CVAnalysis(null, null);
			try
			{
				analysis.LoadAnalysis(null, _folder, "Town", "Planner", "A test analysis");
				analysis.ComputationsSuspended = true;
				ICVScenario today = analysis.Scenarios.NewScenarioWrapper("Base", "Today");
				ICVScenario growth = analysis.Scenarios.NewScenarioWrapper("Growth", "More homes");
				ICVAssumption rate = analysis.Assumptions.NewAssumption("Rate", ecv_RangeType.Continuous);
				rate.SetValue(today, new CVValue(5.0));
				rate.SetValue(growth, new CVValue(15.0));
				ICVChart chart = analysis.Charts.NewChart("Homes", ecv_ChartType.Column);
				chart.NewItem(rate, Color.Red, "Rate");

				using (CVChartControl control = new CVChartControl(chart, null))
				{
					control.ChartMode = ecv_ChartMode.Scenario;
					control.Scenario = today;
					Assert.Equal(5.0, control.ChartControl.Series.SelectMany(s => s.Points).Single().YValues[0]);
					control.Scenario = growth;
					Assert.Equal(15.0, control.ChartControl.Series.SelectMany(s => s.Points).Single().YValues[0]);
					// all scenarios side by side, by item: a series for each
					control.ChartMode = ecv_ChartMode.AllByItem;
					Assert.Equal(new[] { "Base:5", "Growth:15" }, control.ChartControl.Series.SelectMany(s => s.Points.Select(p => s.Name + ":" + p.YValues[0])));
					using (Bitmap image = control.CreateBitmap())
						Assert.True(image.Width > 0);
				}
			}
			finally
			{
				analysis.Dispose();
			}
		}

		/// <summary>
		/// Data dragged over the chart is taken as its view (the chart's parent) takes it.
		/// </summary>
		[Fact]
		public void ChartControlTakesTheDragAsItsViewDoes()
		{
			AnalysisWorkspace.CreateFileGeodatabase(_folder, "CVAnalysis");
			CVAnalysis analysis = new CVAnalysis(null, null);
			try
			{
				analysis.LoadAnalysis(null, _folder, "Town", "Planner", "A test analysis");
				analysis.ComputationsSuspended = true;
				analysis.Scenarios.NewScenarioWrapper("Base", "Today");
				ICVChart chart = analysis.Charts.NewChart("Homes", ecv_ChartType.Column);
				using (CVChartControl control = new CVChartControl(chart, null))
				{
					control.DragEnter += (s, e) => e.Effect = DragDropEffects.Copy;
					control.DragOver += (s, e) => e.Effect = DragDropEffects.Copy;
					// the events the chart gets as the data comes over it
					foreach (string sEvent in new[] { "OnDragEnter", "OnDragOver" })
					{
						DragEventArgs args = new DragEventArgs(new DataObject("Plan"), 0, 10, 10, DragDropEffects.Copy | DragDropEffects.Move, DragDropEffects.None);
						typeof(Control).GetMethod(sEvent, System.Reflection.BindingFlags.NonPublic | System.Reflection.BindingFlags.Instance).Invoke(control.ChartControl, new object[] { args });
						Assert.Equal(DragDropEffects.Copy, args.Effect);
					}
				}
			}
			finally
			{
				analysis.Dispose();
			}
		}

		/// <summary>
		/// The template's graph gives the dependents and the precedents of a component of the type asked.
		/// </summary>
		[Fact]
		public void TemplateGraphGivesTheDependentsAndPrecedentsOfTheTypeAsked()
		{
			AnalysisWorkspace.CreateFileGeodatabase(_folder, "CVAnalysis");
			CVAnalysis analysis = new CVAnalysis(null, null);
			try
			{
				analysis.LoadAnalysis(null, _folder, "Town", "Planner", "A test analysis");
				analysis.ComputationsSuspended = true;
				analysis.Scenarios.NewScenarioWrapper("Base", "Today");
				ICVAssumption rate = analysis.Assumptions.NewAssumption("Rate", ecv_RangeType.Continuous);
				ICVIndicator doubled = analysis.Indicators.NewIndicator("Doubled", "", "", "", "[Assumption:Rate] * 2");
				analysis.Alerts.NewAlert("High rate", ecv_RangeType.Continuous, rate);
				analysis.Alerts.NewAlert("High doubled", ecv_RangeType.Continuous, doubled);
				TemplateAnalysisGraph graph = new TemplateAnalysisGraph(analysis, true, analysis);
				Func<System.Collections.ArrayList, string[]> names = nodes => nodes.Cast<TemplateGraphNode>().Select(n => n.Component.Name).OrderBy(n => n).ToArray();
				Assert.Equal(new[] { "Doubled" }, names(graph.GetDependents(rate, null, ecv_ComponentType.Indicator)));
				Assert.Equal(new[] { "High doubled", "High rate" }, names(graph.GetDependents(rate, null, ecv_ComponentType.Alert)));
				Assert.Equal(new[] { "Rate" }, names(graph.GetPrecedents(analysis.Alerts["High doubled"], null, ecv_ComponentType.Assumption)));
			}
			finally
			{
				analysis.Dispose();
			}
		}
	}
}
