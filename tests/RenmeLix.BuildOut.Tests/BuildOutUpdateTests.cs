using System.Collections.Generic;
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
	}
}
