using System;
using System.Collections;
using System.IO;
using ESRI.ArcGIS.Carto;
using ESRI.ArcGIS.Geodatabase;
using RenmeLix.Analysis;
using RenmeLix.MxExtension.Tests;
using Xunit;

[assembly: CollectionBehavior(DisableTestParallelization = true)]

namespace RenmeLix.BuildOut.Tests
{
	public class BuildOutTests
	{
		private static LandUseParameter Residential(string sCode, double dDUperAcre)
		{
			LandUseParameter rule = new LandUseParameter(sCode);
			rule.ResidentialMeasurement = "DU per acre";
			rule.ResidentialDensityValue = dDUperAcre;
			rule.NonResidentialMeasurement = "None";
			rule.CompositeBuildoutEfficiencyPercent = 100;
			rule.DwellingUnitsPerBuilding = 1;
			return rule;
		}

		[Fact]
		public void Setting_up_the_analysis_adds_the_build_out_layers_indicators_charts_and_alert_and_they_are_saved_with_it()
		{
			string sTool = BuildOutInput.InstallTool();
			try
			{
				using (HostSession host = new HostSession())
				{
					ICVAnalysis analysis = BuildOutInput.Open(host, "R");
					BuildOutInput.Environment(analysis, Residential("R", 4));
					BuildOutDecisionTool tool = BuildOutInput.Tool(analysis);

					IMap map = (IMap)analysis.Scenarios.BaseScenario.Map;
					IGroupLayer group = null;
					for (int i = 0; i < map.LayerCount; i++)
						if (map.get_Layer(i).Name == "Build-Out") group = (IGroupLayer)map.get_Layer(i);
					Assert.NotNull(group);
					Assert.Equal(3, ((ICompositeLayer)group).Count);
					Assert.Equal("Buildable Area", tool.BuildableAreaLayer.Name);
					Assert.Equal("Buildings", tool.BuildingsLayer.Name);
					Assert.Equal("Building Footprints", tool.BuildingFootprintsLayer.Name);
					foreach (string s in new[] { "Numeric Dwelling Units", "Spatial Dwelling Units", "Numeric Buildings", "Spatial Buildings", "Numeric Floor Area", "Spatial Floor Area" })
						Assert.NotNull(analysis.Indicators["Build-Out " + s]);
					foreach (string s in new[] { "Dwelling Units", "Buildings", "Floor Area" })
						Assert.NotNull(analysis.Charts["Build-Out " + s]);
					Assert.NotNull(analysis.Alerts["Not All Buildings Placed"]);

					// saved with the analysis and loaded by the next session's tool
					Hashtable settings = new Hashtable();
					tool.Save(settings);
					BuildOutDecisionTool loaded = new BuildOutDecisionTool();
					loaded.Start(analysis, true);
					loaded.Load(settings);
					Assert.Equal(tool.BuildableAreaLayer.ID, loaded.BuildableAreaLayer.ID);
					Assert.Equal(tool.BuildingsLayer.ID, loaded.BuildingsLayer.ID);
					IBuildOutAnalysisEnvironment env = loaded.GetAnalysisEnvironment(analysis.Scenarios.BaseScenario.ID);
					Assert.Equal("landuse", env.InputLayer.LayerName);
					Assert.Equal("LANDUSE", env.InputLayer.DesignationAttribute);
				}
			}
			finally
			{
				File.Delete(sTool);
			}
		}
	}
}
