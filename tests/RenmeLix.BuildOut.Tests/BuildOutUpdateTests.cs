using System;
using System.Collections.Generic;
using System.Windows.Forms;
using RenmeLix.Analysis;
using Xunit;

namespace RenmeLix.BuildOut.Tests
{
	/// <summary>Dynamic updates on: what a Build-Out run writes reaches its indicators, without Force Update.</summary>
	public class BuildOutUpdateTests
	{
		[Fact]
		public void A_numeric_run_from_the_wizard_gives_the_build_out_indicators_their_totals()
		{
			using (BuildOutPlan plan = new BuildOutPlan())
			{
				plan.StartTool();
				List<string> seen = WizardJobTests.Drive(plan, null, WizardJobTests.NumericPages(f => WizardJobTests.Press(f, "Finish")));
				Assert.True(seen.Count == 1 && seen[0].StartsWith("MessageBox: Build-Out completed"), string.Join(System.Environment.NewLine, seen));

				// R: 100 m square = 2.471 acres x 10 DU = 24 DU, one a building; C has no density
				ICVScenario scenario = plan.Analysis.Scenarios["Base"];
				Assert.Equal(24, plan.Analysis.Indicators["Build-Out Numeric Dwelling Units"].GetValue(scenario).AsNumber());
				Assert.Equal(24, plan.Analysis.Indicators["Build-Out Numeric Buildings"].GetValue(scenario).AsNumber());
			}
		}

		[Fact]
		public void A_run_that_overwrites_the_results_gives_the_indicators_the_totals_of_the_new_results()
		{
			using (BuildOutPlan plan = new BuildOutPlan())
			{
				BuildOutDecisionTool tool = plan.StartTool();
				List<string> seen = WizardJobTests.Drive(plan, null, WizardJobTests.AllPages(f => WizardJobTests.Press(f, "Finish")));
				Assert.True(seen.Count == 1 && seen[0].StartsWith("MessageBox: Build-Out completed"), string.Join(System.Environment.NewLine, seen));

				// the same numeric and spatial build-out again, its results overwritten
				seen = WizardJobTests.Drive(plan, dialog => dialog is OverwriteBuildOutForm && WizardJobTests.ClickLater(dialog, "OK"),
					f => WizardJobTests.Click(f, "btnFinish"),
					f => WizardJobTests.Field<CheckBox>(f, "chkNumeric").Checked = true,
					f => WizardJobTests.Field<CheckBox>(f, "chkSpatial").Checked = true,
					f => WizardJobTests.Press(f, "Finish"));
				Assert.True(seen.Count == 2 && seen[1].StartsWith("MessageBox: Build-Out completed"), string.Join(System.Environment.NewLine, seen));
				// R: 2.471 acres x 10 DU x 80% = 19, less the existing house = 18 DU in 18 buildings, all placed;
				// C: the half outside the wetland, 5000 m2 x FAR 0.5 = 26,909.79 sq ft in one building
				Assert.Equal(new[] { 18.0, 0, 18 }, BuildOutTests.Results(plan.Environment(tool))["R"]);
				ICVScenario scenario = plan.Analysis.Scenarios["Base"];
				Func<string, double> indicator = s => plan.Analysis.Indicators["Build-Out " + s].GetValue(scenario).AsNumber();
				Assert.Equal(18, indicator("Numeric Dwelling Units"));
				Assert.Equal(19, indicator("Numeric Buildings"));
				Assert.Equal(26909.79, indicator("Numeric Floor Area"), 2);
				Assert.Equal(18, indicator("Spatial Dwelling Units"));
			}
		}
	}
}
