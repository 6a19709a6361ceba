/*
 * Drives the alert, scenario, category, chart, attribute-filter, alert-list and layer windows
 * inside a HostedSession, answering every dialog they open by handlers registered with host.When
 * before the call. Each test builds a fresh analysis, then registers a handler that fills the
 * dialog's controls (looked up by field name through HostedSession.Field and SetText) and presses
 * OK or answers a MessageBox. It then calls the grid's static method and checks the model the call
 * changed. Each test also asserts that host.Unexpected stays empty. The class is in the "Install"
 * collection, so xUnit runs it one test at a time with the other classes of that collection.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Windows.Forms;
using RenmeLix.Analysis;
using RenmeLix.Utility;
using Xunit;
using MessageBox = RenmeLix.BasicUI.MessageBox;

namespace RenmeLix.AnalysisUI.Tests
{
	/// <summary>
	/// The grids' static New/Edit/Duplicate/Delete calls that 015's commands make, for alerts,
	/// scenarios, charts and categories, with their dialogs driven through their own controls.
	/// </summary>
	[Collection("Install")]
	public class ComponentGridJobTests
	{
		/// <summary>
		/// One alert on "Rate" is created with Greater than 8, edited to 12 with a message,
		/// duplicated, and deleted while the copy stays. The activity checks trace the value: 5
		/// &gt; 8 is false, 10 &gt; 8 is true, and after the edit 10 &gt; 12 is false again.
		/// </summary>
		[Fact]
		public void AlertIsCreatedEditedDuplicatedAndDeletedThroughTheGrid()
		{
			using (HostedSession host = new HostedSession())
			{
				ICVAnalysis analysis = host.NewAnalysis(false);
				// Alert activity is read per scenario, so the value and every GetIsActive check go
				// through this one scenario.
				ICVScenario today = analysis.Scenarios["Today"];
				ICVAssumption rate = analysis.Assumptions.NewAssumption("Rate", ecv_RangeType.Continuous);
				rate.SetValue(today, new CVValue(5.0));
				// The handler is registered before NewAlert opens the dialog, so the dialog is
				// filled and confirmed as soon as it appears.
				host.When<EditAlert>(d =>
				{
					HostedSession.SetText(d, "txtName", "High rate");
					// The operator combo takes the AlertOperator value itself as its item, while
					// the threshold is typed as text into cboValue.
					HostedSession.Field<ComboBox>(d, "cboOperator").SelectedItem = AlertOperator.Greater;
					HostedSession.SetText(d, "cboValue", "8");
					HostedSession.Click(d, "btnOK");
				});
				// The dialog never names the linked component; the link to "Rate" comes from the
				// type and name passed here, which Assert.Same then checks.
				AlertsGrid.NewAlert(host.FormsManager, ecv_ComponentType.Assumption, "Rate");
				ICVAlert alert = analysis.Alerts["High rate"];
				Assert.Same(rate, alert.LinkElement);
				Assert.False(alert.GetIsActive(today));
				// Only the assumption's value changes here, yet the alert turns active, so
				// activity is worked out from the current value each time it is read.
				rate.SetValue(today, new CVValue(10.0));
				Assert.True(alert.GetIsActive(today));

				// Only the threshold and message are set; the name and operator keep what the
				// dialog loads from the existing alert.
				host.When<EditAlert>(d =>
				{
					HostedSession.SetText(d, "cboValue", "12");
					HostedSession.SetText(d, "txtMessage", "Rate is high");
					HostedSession.Click(d, "btnOK");
				});
				AlertsGrid.EditAlert(host.FormsManager, "High rate");
				alert = analysis.Alerts["High rate"];
				Assert.Equal("Rate is high", alert.UserMessage);
				// With the threshold raised to 12, the value 10 no longer passes Greater, so the
				// alert reads inactive again.
				Assert.False(alert.GetIsActive(today));

				// The duplicate's name is whatever the dialog proposes; the handler copies it from
				// txtName before OK so the later checks can find the copy, and it must differ from
				// the original.
				string sCopy = null;
				host.When<EditAlert>(d =>
				{
					sCopy = HostedSession.Field<Control>(d, "txtName").Text;
					HostedSession.Click(d, "btnOK");
				});
				AlertsGrid.DuplicateAlert(host.FormsManager, "High rate");
				Assert.NotEqual("High rate", sCopy);
				Assert.Same(rate, analysis.Alerts[sCopy].LinkElement);
				Assert.Equal("Rate is high", analysis.Alerts[sCopy].UserMessage);

				// Answering Yes to the confirmation lets DeleteAlert go ahead; removing the
				// original must leave the copy untouched.
				host.When<MessageBox>(m => HostedSession.Answer(m, DialogResult.Yes));
				AlertsGrid.DeleteAlert(analysis, "High rate");
				Assert.False(analysis.Alerts.Contains("High rate"));
				Assert.True(analysis.Alerts.Contains(sCopy));
				Assert.Empty(host.Unexpected);
			}
		}

		/// <summary>
		/// A new scenario made from an existing one starts with its values (a duplicate), gets a
		/// map of its own, and is renamed and moved through the grid's calls.
		/// </summary>
		[Fact]
		public void ScenarioIsDuplicatedRenamedMovedAndDeletedThroughTheGrid()
		{
			using (HostedSession host = new HostedSession())
			{
				ICVAnalysis analysis = host.NewAnalysis(true);
				ICVAssumption rate = analysis.Assumptions.NewAssumption("Rate", ecv_RangeType.Continuous);
				rate.SetValue(analysis.Scenarios["Today"], new CVValue(5.0));
				// Picking "Today" in cboSelectScenarioOrMapFrame makes the new scenario start from
				// Today's values, which is why Rate reads 5 in Growth without being set there.
				host.When<BasicUI.NewScenario>(d =>
				{
					HostedSession.SetText(d, "txtScenarioName", "Growth");
					HostedSession.Field<ComboBox>(d, "cboSelectScenarioOrMapFrame").SelectedItem = "Today";
					HostedSession.Click(d, "btnOK");
				});
				ScenariosGrid.NewScenario(analysis);
				ICVScenario growth = analysis.Scenarios["Growth"];
				Assert.NotNull(growth);
				Assert.Equal(5.0, rate.GetValue(growth).AsNumber());
				// Making the scenario also adds a data frame of the same name to the map, read
				// back through ArcHelper.GetDataFrames.
				Assert.Contains("Growth", ArcHelper.GetDataFrames(analysis).Cast<string>());

				host.When<EditScenario>(d =>
				{
					HostedSession.SetText(d, "txtName", "Growth 2030");
					HostedSession.SetText(d, "txtDescription", "More homes");
					HostedSession.Click(d, "btnOK");
				});
				// Assert.Same checks that the rename keeps the same scenario object under its new
				// name, and the data frame is renamed along with it.
				ScenariosGrid.EditScenario(host.FormsManager, "Growth");
				Assert.Same(growth, analysis.Scenarios["Growth 2030"]);
				Assert.Equal("More homes", growth.Description);
				Assert.Contains("Growth 2030", ArcHelper.GetDataFrames(analysis).Cast<string>());

				// One move up must bring the scenario to index 0, so exactly one scenario stands
				// ahead of it in this analysis.
				ScenariosGrid.MoveScenarioUp(analysis, "Growth 2030");
				Assert.Equal(0, analysis.Scenarios.IndexOf("Growth 2030"));

				// After Yes, both the scenario and its data frame are gone.
				host.When<MessageBox>(m => HostedSession.Answer(m, DialogResult.Yes));
				ScenariosGrid.DeleteScenario(analysis, "Growth 2030");
				Assert.False(analysis.Scenarios.Contains("Growth 2030"));
				Assert.DoesNotContain("Growth 2030", ArcHelper.GetDataFrames(analysis).Cast<string>());
				Assert.Empty(host.Unexpected);
			}
		}

		/// <summary>
		/// A category is made, renamed with its components following, and deleted with its
		/// components moved into another category.
		/// </summary>
		[Fact]
		public void CategoryIsCreatedRenamedAndDeletedMovingItsComponents()
		{
			using (HostedSession host = new HostedSession())
			{
				ICVAnalysis analysis = host.NewAnalysis(false);
				// "Housing" is made through the dialog, while "Transport" is made straight in the
				// model only as the target for the later delete.
				host.When<NewCategory>(d =>
				{
					HostedSession.SetText(d, "txtName", "Housing");
					HostedSession.Click(d, "btnOK");
				});
				GUIHelper.NewCategory(host.FormsManager);
				Assert.True(analysis.Categories.Contains("Housing"));
				analysis.Categories.NewCategory("Transport");
				ICVAssumption rate = analysis.Assumptions.NewAssumption("Rate", ecv_RangeType.Continuous);
				rate.Category = "Housing";

				host.When<EditCategory>(d =>
				{
					HostedSession.SetText(d, "txtName", "Homes");
					HostedSession.Click(d, "btnOK");
				});
				// The rename carries the components along: Rate's Category string reads "Homes"
				// afterwards, and "Housing" no longer exists.
				GUIHelper.RenameCategory(host.FormsManager, "Housing");
				Assert.False(analysis.Categories.Contains("Housing"));
				Assert.Equal("Homes", rate.Category);

				// The delete confirmation asks which category receives the components; choosing
				// "Transport" moves Rate there, so the delete removes the category but keeps the
				// assumption.
				host.When<DeleteCategoryConfirmation>(d =>
				{
					HostedSession.Field<ComboBox>(d, "cboCategory").SelectedItem = "Transport";
					HostedSession.Click(d, "btnOK");
				});
				GUIHelper.DeleteCategory(analysis, "Homes");
				Assert.False(analysis.Categories.Contains("Homes"));
				Assert.Equal("Transport", rate.Category);
				Assert.True(analysis.Assumptions.Contains("Rate"));
				Assert.Empty(host.Unexpected);
			}
		}

		/// <summary>
		/// A one-item chart is created, duplicated and its copy deleted; then per-item settings are
		/// saved for three chart types, and a type switch in the open dialog must keep the item
		/// colours.
		/// </summary>
		[Fact]
		public void ChartIsCreatedDuplicatedAndDeletedThroughTheGrid()
		{
			using (HostedSession host = new HostedSession())
			{
				ICVAnalysis analysis = host.NewAnalysis(false);
				ICVAssumption rate = analysis.Assumptions.NewAssumption("Rate", ecv_RangeType.Continuous);
				host.When<EditChart>(d =>
				{
					HostedSession.SetText(d, "txtChartName", "Homes");
					// btnAddAssumption opens SelectAssumption from inside the chart dialog, so its
					// handler is registered within the EditChart handler, before that button is
					// clicked.
					host.When<SelectAssumption>(s =>
					{
						HostedSession.Field<ListBox>(s, "lstItems").SelectedItem = "Rate";
						HostedSession.Click(s, "btnOK");
					});
					HostedSession.Field<TabControl>(d, "Tabs").SelectedTab = HostedSession.Field<TabPage>(d, "tabData");
					HostedSession.Click(d, "btnAddAssumption");
					HostedSession.Click(d, "btnOK");
				});
				ChartsGrid.NewChart(host.FormsManager);
				// The analysis starts with no charts, so Single finds the new one and fails if the
				// call made none or more than one.
				ICVChart chart = analysis.Charts.Cast<ICVChart>().Single();
				Assert.Equal("Homes", chart.Title);
				Assert.Same(rate, chart.Items.Cast<ICVChartItem>().Single().Element);

				// DuplicateChart opens the editor on the copy; pressing OK unchanged keeps what it
				// proposes, including the item linked to Rate.
				host.When<EditChart>(d => HostedSession.Click(d, "btnOK"));
				ChartsGrid.DuplicateChart(analysis, chart.Name, host.FormsManager);
				Assert.Equal(2, analysis.Charts.Count);
				ICVChart copy = analysis.Charts.Cast<ICVChart>().Single(c => c != chart);
				Assert.Same(rate, copy.Items.Cast<ICVChartItem>().Single().Element);

				host.When<MessageBox>(m => HostedSession.Answer(m, DialogResult.Yes));
				ChartsGrid.DeleteChart(copy);
				// Deleting the copy must leave exactly the original chart, compared by reference.
				Assert.Equal(new[] { chart }, analysis.Charts.Cast<ICVChart>());

				// A Bar, a Column and a Stacked chart with two items: a colour scheme, then the second item's label,
				// colour and pattern, OK; the saved items carry them, and the Bar chart opens again.
				analysis.Assumptions.NewAssumption("Growth", ecv_RangeType.Continuous);
				// Reads the chart with the given title: item 0's colour, then item 1's label,
				// colour, pattern and gradient flag. Colours go through ToArgb because Color
				// equality also compares the named state, and Color.DarkGreen does not equal a
				// colour rebuilt from the same ARGB value.
				Func<string, object[]> saved = title =>
				{
					ICVChartItem[] items = analysis.Charts.Cast<ICVChart>().Single(c => c.Title == title).Items.Cast<ICVChartItem>().ToArray();
					return new object[] { items[0].Color.ToArgb(), items[1].Label, items[1].Color.ToArgb(), items[1].ItemPattern, items[1].IsGradientFill };
				};
				foreach (ecv_ChartType type in new[] { ecv_ChartType.Bar, ecv_ChartType.Column, ecv_ChartType.Stacked })
				{
					// Set inside the handler to the first colour of the newly picked scheme, which
					// item 0 is expected to keep when saved.
					int first = 0;
					host.When<EditChart>(d =>
					{
						HostedSession.SetText(d, "txtChartName", type.ToString());
						HostedSession.Field<ComboBox>(d, "cboType").SelectedItem = type;
						host.When<SelectAssumption>(s =>
						{
							// The chart must end with two items, since the saved reader indexes
							// items[0] and items[1].
							HostedSession.Field<ListBox>(s, "lstItems").SetSelected(1, true);
							HostedSession.Click(s, "btnOK");
						});
						HostedSession.Field<TabControl>(d, "Tabs").SelectedTab = HostedSession.Field<TabPage>(d, "tabData");
						HostedSession.Click(d, "btnAddAssumption");
						BasicUI.ColorSchemeCombo schemes = HostedSession.Field<BasicUI.ColorSchemeCombo>(d, "cboColorScheme");
						// Steps the scheme on by one and wraps with the modulo: with 5 schemes and
						// index 4 selected, (4 + 1) % 5 gives 0.
						schemes.SelectedIndex = (schemes.SelectedIndex + 1) % schemes.Items.Count;
						first = schemes.SelectedScheme.GetColor(0).ToArgb();
						// Selecting the second row makes the label, colour and pattern controls
						// below act on that item only.
						HostedSession.Field<ListView>(d, "lstElements").Items[1].Selected = true;
						HostedSession.SetText(d, "txtElementLabel", "Growth rate");
						HostedSession.Field<BasicUI.ColorCombo>(d, "cboElementColor").SelectedColor = System.Drawing.Color.DarkGreen;
						HostedSession.Field<BasicUI.PatternCombo>(d, "cboPattern").SelectedHatchPattern = System.Windows.Forms.DataVisualization.Charting.ChartHatchStyle.Cross;
						HostedSession.Click(d, "btnOK");
					});
					ChartsGrid.NewChart(host.FormsManager);
					Assert.Empty(host.Unexpected);
					// Expected: item 0 keeps the scheme's first colour, and item 1 carries "Growth
					// rate", DarkGreen, Cross saved as its int value, and no gradient fill.
					Assert.Equal(new object[] { first, "Growth rate", System.Drawing.Color.DarkGreen.ToArgb(), (int)System.Windows.Forms.DataVisualization.Charting.ChartHatchStyle.Cross, false }, saved(type.ToString()));
				}
				// The Bar chart is snapshotted, then reopened and confirmed unchanged; the saved
				// values must match, so opening the editor neither resets nor drifts them.
				object[] bar = saved("Bar");
				host.When<EditChart>(d => HostedSession.Click(d, "btnOK"));
				ChartsGrid.EditChart(analysis.Charts.Cast<ICVChart>().Single(c => c.Title == "Bar"), host.FormsManager);
				Assert.Equal(bar, saved("Bar"));
				Assert.Empty(host.Unexpected);

				// A Bar chart of three items switched to Stacked, whose preview's Y axis holds the stack of 300, a scheme,
				// back to Bar, the second item's colour, OK: the items keep them.
				analysis.Assumptions.NewAssumption("Jobs", ecv_RangeType.Continuous);
				// Every assumption (Rate, Growth, Jobs) gets 100 in Today, so a stacked chart of
				// the three items reaches 100 + 100 + 100 = 300.
				foreach (ICVAssumption a in analysis.Assumptions)
					a.SetValue(analysis.Scenarios["Today"], new CVValue(100.0));
				double stackTop = 0;
				int[] colors = null;
				host.When<EditChart>(d =>
				{
					HostedSession.SetText(d, "txtChartName", "Switched");
					ComboBox types = HostedSession.Field<ComboBox>(d, "cboType");
					types.SelectedItem = ecv_ChartType.Bar;
					host.When<SelectAssumption>(s =>
					{
						HostedSession.Field<ListBox>(s, "lstItems").SetSelected(1, true);
						HostedSession.Field<ListBox>(s, "lstItems").SetSelected(2, true);
						HostedSession.Click(s, "btnOK");
					});
					HostedSession.Field<TabControl>(d, "Tabs").SelectedTab = HostedSession.Field<TabPage>(d, "tabData");
					HostedSession.Click(d, "btnAddAssumption");
					// While switched to Stacked, the preview chart's Y axis must span the whole
					// stack, so its maximum is read before switching back.
					types.SelectedItem = ecv_ChartType.Stacked;
					stackTop = HostedSession.Field<System.Windows.Forms.DataVisualization.Charting.Chart>(d, "_TempChart").ChartAreas[0].AxisY.Maximum;
					BasicUI.ColorSchemeCombo schemes = HostedSession.Field<BasicUI.ColorSchemeCombo>(d, "cboColorScheme");
					// The scheme is changed while Stacked, then the type returns to Bar and only
					// item 1 gets DarkGreen; items 0 and 2 must keep the scheme's colours 0 and 2.
					schemes.SelectedIndex = (schemes.SelectedIndex + 1) % schemes.Items.Count;
					types.SelectedItem = ecv_ChartType.Bar;
					HostedSession.Field<ListView>(d, "lstElements").Items[1].Selected = true;
					HostedSession.Field<BasicUI.ColorCombo>(d, "cboElementColor").SelectedColor = System.Drawing.Color.DarkGreen;
					colors = new[] { schemes.SelectedScheme.GetColor(0).ToArgb(), System.Drawing.Color.DarkGreen.ToArgb(), schemes.SelectedScheme.GetColor(2).ToArgb() };
					HostedSession.Click(d, "btnOK");
				});
				ChartsGrid.NewChart(host.FormsManager);
				Assert.Empty(host.Unexpected);
				// The axis maximum only has to be at least 300, the stacked total; any larger
				// headroom passes.
				Assert.InRange(stackTop, 300, double.MaxValue);
				Assert.Equal(colors, analysis.Charts.Cast<ICVChart>().Single(c => c.Title == "Switched").Items.Cast<ICVChartItem>().Select(i => i.Color.ToArgb()));
			}
		}

		/// <summary>
		/// The assumptions window filtered by the indicator entry "None" lists the assumptions that
		/// no indicator uses.
		/// </summary>
		[Fact]
		public void AssumptionsFilteredByNoIndicatorAreThoseNoIndicatorUses()
		{
			using (HostedSession host = new HostedSession())
			{
				ICVAnalysis analysis = host.NewAnalysis(false);
				analysis.Assumptions.NewAssumption("Rate", ecv_RangeType.Continuous);
				analysis.Assumptions.NewAssumption("Spare", ecv_RangeType.Continuous);
				// Doubled reads Rate in its formula, so the filter applied below must leave only
				// Spare.
				analysis.Indicators.NewIndicator("Doubled", "", "", "", "[Assumption:Rate] * 2");
				host.FormsManager.ShowForm(ecv_Form.AssumptionsGrid);
				AssumptionsGrid grid = (AssumptionsGrid)host.FormsManager.GetForm(ecv_Form.AssumptionsGrid);
				HostedSession.Field<ComboBox>(grid, "cboSelectIndicator").SelectedIndex = 1;
				HostedSession.Click(grid, "btnFilter");
				// The filtered rows are read as the item texts of the grid control's ListView.
				Assert.Equal(new[] { "Spare" }, HostedSession.Field<CVGridControl>(grid, "_Grid").ListView.Items.Cast<ListViewItem>().Select(i => i.Text));
				grid.Close();
				Assert.Empty(host.Unexpected);
			}
		}

		/// <summary>
		/// The alert list shows the alerts active in the scenario, and all of them when asked.
		/// </summary>
		[Fact]
		public void AlertListShowsTheActiveAlertsOrAllOfThem()
		{
			using (HostedSession host = new HostedSession())
			{
				ICVAnalysis analysis = host.NewAnalysis(false);
				ICVScenario today = analysis.Scenarios["Today"];
				ICVAssumption rate = analysis.Assumptions.NewAssumption("Rate", ecv_RangeType.Continuous);
				rate.SetValue(today, new CVValue(10.0));
				// With Rate at 10, "High rate" (Greater than 8) holds and "Low rate" (Less than 2)
				// does not. Enum.Parse turns each operator name into its AlertOperator value for
				// the combo.
				foreach (string[] alert in new[] { new[] { "High rate", "Greater", "8" }, new[] { "Low rate", "Less", "2" } })
				{
					host.When<EditAlert>(d =>
					{
						HostedSession.SetText(d, "txtName", alert[0]);
						HostedSession.Field<ComboBox>(d, "cboOperator").SelectedItem = Enum.Parse(typeof(AlertOperator), alert[1]);
						HostedSession.SetText(d, "cboValue", alert[2]);
						HostedSession.Click(d, "btnOK");
					});
					AlertsGrid.NewAlert(host.FormsManager, ecv_ComponentType.Assumption, "Rate");
				}

				host.FormsManager.ShowForm(ecv_Form.Alerts);
				AlertListView list = (AlertListView)host.FormsManager.GetForm(ecv_Form.Alerts);
				// Collects the CVAlertRow controls in pnlAssumption by alert name, sorted so the
				// display order does not matter.
				Func<string[]> rows = () => HostedSession.Field<Panel>(list, "pnlAssumption").Controls.OfType<CVAlertRow>().Select(r => r.Alert.Name).OrderBy(n => n).ToArray();
				Assert.Equal(new[] { "High rate" }, rows());
				// Checking rdoAllAlerts widens the list to the inactive "Low rate" as well.
				HostedSession.Field<RadioButton>(list, "rdoAllAlerts").Checked = true;
				Assert.Equal(new[] { "High rate", "Low rate" }, rows());
				list.Close();
				Assert.Empty(host.Unexpected);
			}
		}

		/// <summary>
		/// A subtitle typed for a chart, also while its name is emptied, is the preview's second
		/// title; cleared again it leaves the chart without one.
		/// </summary>
		[Fact]
		public void ChartSubtitleIsTypedAndClearedAgain()
		{
			using (HostedSession host = new HostedSession())
			{
				ICVAnalysis analysis = host.NewAnalysis(false);
				ICVAssumption rate = analysis.Assumptions.NewAssumption("Rate", ecv_RangeType.Continuous);
				ICVChart chart = analysis.Charts.NewChart("Chart", "", ecv_ChartType.Column);
				chart.NewItem(rate, System.Drawing.Color.Red, "Rate");
				string[] titles = null;
				host.When<EditChart>(d =>
				{
					// The name is emptied and the subtitle typed in two steps; the preview titles
					// are captured while the name is still empty, giving "" then "Growth".
					HostedSession.SetText(d, "txtChartName", "");
					HostedSession.SetText(d, "txtSubtitle", "Gr");
					HostedSession.SetText(d, "txtSubtitle", "Growth");
					titles = HostedSession.Field<System.Windows.Forms.DataVisualization.Charting.Chart>(d, "_TempChart").Titles.Select(t => t.Text).ToArray();
					// The name is restored and the subtitle cleared before OK, so the saved chart
					// ends with an empty Subtitle.
					HostedSession.SetText(d, "txtChartName", "Chart");
					HostedSession.SetText(d, "txtSubtitle", "");
					HostedSession.Click(d, "btnOK");
				});
				ChartsGrid.EditChart(chart, host.FormsManager);
				Assert.Empty(host.Unexpected);
				Assert.Equal(new[] { "", "Growth" }, titles);
				Assert.Equal("", chart.Subtitle);
			}
		}

		/// <summary>
		/// The "parcels" layer is renamed to "lots" through LayerProperties. It must stay the same
		/// object, the old name must look up as null, and the ArcGIS layer behind it must carry the
		/// new name.
		/// </summary>
		[Fact]
		public void LayerIsRenamedThroughTheGrid()
		{
			using (HostedSession host = new HostedSession())
			{
				ICVAnalysis analysis = host.NewAnalysis(true);
				ICVLayer parcels = analysis.Layers["parcels"];
				host.When<LayerProperties>(d =>
				{
					HostedSession.SetText(d, "txtName", "lots");
					HostedSession.SetText(d, "txtDescription", "Building lots");
					HostedSession.Click(d, "btnOK");
				});
				DataLayersGrid.EditLayer(host.FormsManager, "parcels");
				Assert.Same(parcels, analysis.Layers["lots"]);
				Assert.Null(analysis.Layers["parcels"]);
				Assert.Equal("lots", ((ESRI.ArcGIS.Carto.ILayer)parcels.GetArcLayer()).Name);
				Assert.Equal("Building lots", parcels.Description);
				Assert.Empty(host.Unexpected);
			}
		}
	}
}
