/*
 * Covers the wizard's state across a cancel and across a save and reopen. Each reopen test runs
 * the wizard through Drive and saves the analysis. It then reopens the analysis from its path
 * under ModalAnswers, so that any window shown while opening is recorded, and runs the wizard
 * again with the overwrite dialog answered OK. The second run's results are compared with those
 * taken before the save, so the saved rules must give the same numbers. The last test gives a
 * second scenario its own rules and checks that both scenarios keep them after a reopen.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Windows.Forms;
using ESRI.ArcGIS.Carto;
using RenmeLix.Analysis;
using RenmeLix.MxExtension.Tests;
using Xunit;
using static RenmeLix.BuildOut.Tests.WizardJobTests;

namespace RenmeLix.BuildOut.Tests
{
	/// <summary>The Build-Out wizard cancelled on a new scenario, and run again in the analysis saved and reopened.</summary>
	public class ReopenedBuildOutTests
	{
		[Fact]
		public void Cancel_before_a_land_use_layer_is_chosen_closes_quietly()
		{
			using (BuildOutPlan plan = new BuildOutPlan())
			{
				BuildOutDecisionTool tool = plan.StartTool();
				// Cancel on the Begin page shows no window at all, not even the saved message that
				// Cancel shows on later pages, and it stores no input layer.
				List<string> seen = Drive(plan, null, f => Assert.Equal("wzdBegin", Page(f)), f => Press(f, "Cancel"));
				Assert.True(seen.Count == 0, string.Join(Environment.NewLine, seen));
				Assert.Null(plan.Environment(tool).InputLayer);
			}
		}

		[Fact]
		public void The_analysis_saved_and_reopened_keeps_the_build_out_and_the_wizard_runs_it_again()
		{
			using (BuildOutPlan plan = new BuildOutPlan())
			{
				BuildOutDecisionTool first = plan.StartTool();
				List<string> seen = Drive(plan, null, AllPages(f => Press(f, "Finish")));
				Assert.True(seen.Count == 1 && seen[0].StartsWith("MessageBox: Build-Out completed"), string.Join(Environment.NewLine, seen));
				// Per-land-use results are taken before the save, for comparison after the rerun.
				Dictionary<string, double[]> before = BuildOutTests.Results(plan.Environment(first));
				plan.Analysis.Save(true);
				ICVAnalysis reopened = null;
				// A null analysis fails with the list of windows seen while opening it.
				seen = ModalAnswers.Run(() => reopened = plan.Host.Extension.OpenAnalysis(plan.Analysis.Path)).Seen;
				Assert.True(reopened != null, string.Join(Environment.NewLine, seen));

				BuildOutDecisionTool tool = (BuildOutDecisionTool)reopened.Tools[new Guid(BuildOutDecisionTool.ClassId)];
				IBuildOutAnalysisEnvironment env = tool.GetAnalysisEnvironment(reopened.Scenarios["Base"].ID);
				// All three execution flags set by AllPages are read back from the saved analysis.
				Assert.Equal(ecv_BuildOutExecution.Numeric | ecv_BuildOutExecution.Spatial | ecv_BuildOutExecution.Visual, env.ExecutionLevel);
				Assert.True(reopened.Reports.Contains(ReportName("Base")), ReportName("Base"));

				// Run from the Begin page with the rules read back, all three steps, overwriting the results
				seen = Drive(plan, dialog => dialog is OverwriteBuildOutForm && ClickLater(dialog, "OK"),
					f => Click(f, "btnFinish"),
					f => Field<CheckBox>(f, "chkNumeric").Checked = true,
					f => Field<CheckBox>(f, "chkSpatial").Checked = true,
					f => Field<CheckBox>(f, "chkVisual").Checked = true,
					f => Press(f, "Finish"));
				// Two windows: the overwrite dialog answered OK, then the completion message.
				Assert.True(seen.Count == 2 && seen[1].StartsWith("MessageBox: Build-Out completed"), string.Join(Environment.NewLine, seen));
				// The 10 DU per acre typed in the first run survived the save, and the rerun gives
				// the same results per land use.
				Assert.Equal(10.0, env.LandUseRules["R"].ResidentialDensityValue);
				Assert.Equal(before, BuildOutTests.Results(env));
			}
		}

		[Fact]
		public void An_analysis_made_from_a_map_with_two_polygon_layers_runs_on_its_land_use_layer_again_when_reopened()
		{
			// InstallTool returns the path of the copied DLL, which is deleted in the finally.
			string sTool = BuildOutInput.InstallTool();
			try
			{
				using (HostSession host = new HostSession())
				{
					// landuse and wetlands, both polygons, already in the map when the analysis is made of it;
					// the parcels' integer ID is the ID field
					ICVAnalysis analysis = BuildOutInput.Open(host, "R", "C");
					// This map has two polygon layers, so the land-use layer, its field and the ID
					// field are each chosen; after the density page, five Next presses reach the
					// end of the numeric pages.
					List<string> seen = Drive(host, null, f => Click(f, "btnAdvanced"), f => Click(f, "btnNumeric"),
						f => Field<ComboBox>(f, "cboLandUseLayer").SelectedItem = Field<ComboBox>(f, "cboLandUseLayer").Items.Cast<object>().First(o => o.ToString() == "landuse"),
						f => Field<ComboBox>(f, "cboLandUseField").SelectedItem = "LANDUSE",
						f => Field<ComboBox>(f, "cboIDField").SelectedItem = "ID",
						f => Press(f, "Next >"), f => Type(f, "grdDensity", 1, "ResidentialDensityValue", 10.0),
						f => Press(f, "Next >"), f => Press(f, "Next >"), f => Press(f, "Next >"), f => Press(f, "Next >"), f => Press(f, "Next >"),
						f => Click(f, "btnEndNumericFinish"), f => Press(f, "Finish"));
					Assert.True(seen.Count == 1 && seen[0].StartsWith("MessageBox: Build-Out completed"), string.Join(Environment.NewLine, seen));
					Dictionary<string, double[]> before = BuildOutTests.Results(BuildOutInput.Tool(analysis).GetAnalysisEnvironment(analysis.Scenarios.BaseScenario.ID));
					analysis.Save(true);
					ICVAnalysis reopened = null;
					seen = ModalAnswers.Run(() => reopened = host.Extension.OpenAnalysis(analysis.Path)).Seen;
					Assert.True(reopened != null, string.Join(Environment.NewLine, seen));

					// the wizard opens on that layer with its fields, and runs it again to the same numbers
					seen = Drive(host, dialog => dialog is OverwriteBuildOutForm && ClickLater(dialog, "OK"), f => Click(f, "btnAdvanced"), f => Click(f, "btnNumeric"),
						f => Assert.Equal(new[] { "landuse", "LANDUSE", "ID" }, new[] { "cboLandUseLayer", "cboLandUseField", "cboIDField" }.Select(c => Field<ComboBox>(f, c).SelectedItem?.ToString())),
						f => Press(f, "Next >"), f => Press(f, "Next >"), f => Press(f, "Next >"), f => Press(f, "Next >"), f => Press(f, "Next >"), f => Press(f, "Next >"),
						f => Click(f, "btnEndNumericFinish"), f => Press(f, "Finish"));
					// The rerun, started on the reopened layer and fields, must give exactly the
					// first run's results.
					Assert.True(seen.Count == 2 && seen[1].StartsWith("MessageBox: Build-Out completed"), string.Join(Environment.NewLine, seen));
					Assert.Equal(before, BuildOutTests.Results(BuildOutInput.Tool(reopened).GetAnalysisEnvironment(reopened.Scenarios.BaseScenario.ID)));
				}
			}
			finally
			{
				System.IO.File.Delete(sTool);
			}
		}

		[Fact]
		public void Each_scenario_keeps_its_own_rules_when_one_is_run_again_in_the_reopened_analysis()
		{
			using (BuildOutPlan plan = new BuildOutPlan())
			{
				plan.StartTool();
				// Messages of every stage are gathered in one list, so a failure shows all of
				// them.
				List<string> seen = Drive(plan, null, NumericPages(f => Press(f, "Finish")));
				// the build-out again in a new scenario Growth, with the rules of Base
				seen.AddRange(Drive(plan, dialog =>
				{
					if (!(dialog is OverwriteBuildOutForm)) return false;
					// The overwrite dialog is answered with a new scenario, Growth, instead of
					// overwriting Base.
					Field<RadioButton>(dialog, "rdoCreateNewScenario").Checked = true;
					Field<TextBox>(dialog, "txtNewScenarioName").Text = "Growth";
					return ClickLater(dialog, "OK");
				}, f => Click(f, "btnFinish"), f => Field<CheckBox>(f, "chkNumeric").Checked = true, f => Press(f, "Finish")));
				plan.Analysis.Save(true);
				ICVAnalysis reopened = null;
				seen.AddRange(ModalAnswers.Run(() => reopened = plan.Host.Extension.OpenAnalysis(plan.Analysis.Path)).Seen);
				// The reopened analysis is on Growth's map, so the next Drive reruns Growth.
				Assert.True(reopened != null && reopened.ActiveMapName == "Growth", string.Join(Environment.NewLine, seen));

				// Growth run again, overwriting its results
				seen = Drive(plan, dialog => dialog is OverwriteBuildOutForm && ClickLater(dialog, "OK"),
					f => Click(f, "btnFinish"), f => Field<CheckBox>(f, "chkNumeric").Checked = true, f => Press(f, "Finish"));
				Assert.True(seen.Count == 2 && seen[1].StartsWith("MessageBox: Build-Out completed"), string.Join(Environment.NewLine, seen));
				BuildOutDecisionTool tool = (BuildOutDecisionTool)reopened.Tools[new Guid(BuildOutDecisionTool.ClassId)];
				// One build-out workspace is reached through Growth's environment, and each
				// scenario's rules are loaded from it by the scenario's definition.
				BuildOutWorkspace ws = tool.GetAnalysisEnvironment(reopened.Scenarios["Growth"].ID).BuildOutWorkspace;
				foreach (string sScenario in new[] { "Base", "Growth" })
				{
					LandUseRulesCollection rules = new LandUseRulesCollection(ws, AnalysisWorkspace.GetScenarioDefinition(sScenario));
					Assert.Equal(new[] { "C", "R" }, rules.Cast<LandUseParameter>().Select(r => r.UseCode).OrderBy(c => c));
					// the scenario's map shows its own rules in its Land Uses table
					IStandaloneTableCollection tables = (IStandaloneTableCollection)reopened.Scenarios[sScenario].Map;
					// The Land Uses table is found by name among the map's standalone tables;
					// Single fails if it is missing or appears twice.
					IStandaloneTable table = Enumerable.Range(0, tables.StandaloneTableCount).Select(tables.get_StandaloneTable).Single(t => t.Name == "Land Uses");
					// Its definition expression ends with the scenario's quoted name, so each
					// map's table shows only that scenario's rows.
					Assert.EndsWith("'" + sScenario + "'", ((ITableDefinition)table).DefinitionExpression);
				}
			}
		}
	}
}
