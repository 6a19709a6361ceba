/*
 * Runs the build-out tool end to end inside a HostSession. Each test installs the tool DLL where
 * the host loads it, opens generated land-use data and builds a scenario environment with rules.
 * It then runs the engine inside one editor operation and reads the numeric, spatial and visual
 * results back from the build-out tables. The installed DLL is deleted in finally, even when the
 * session fails. Parallel runs are off because tests share the host and the tool file.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Linq;
using ESRI.ArcGIS.Editor;
using ESRI.ArcGIS.Geometry;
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
		/// <summary>
		/// A residential rule at 100% efficiency with one dwelling unit per building, so its
		/// buildings equal its dwelling units.
		/// </summary>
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

		/// <summary>
		/// A FAR rule with a 10000 sq ft footprint on two floors, which gives 20000 sq ft of floor
		/// area per building.
		/// </summary>
		private static LandUseParameter Commercial(string sCode, double dFAR)
		{
			LandUseParameter rule = new LandUseParameter(sCode);
			rule.ResidentialMeasurement = "None";
			rule.NonResidentialMeasurement = "FAR";
			rule.NonResidentialDensityValue = dFAR;
			rule.BuildingFootprintArea = 10000;
			rule.BuildingFootprintUnits = CVUnits.Instance["sq feet"];
			rule.FloorsPerBuilding = 2;
			return rule;
		}

		/// <summary>The build-out as the wizard's OK runs it: in one edit operation of ArcMap's editor.</summary>
		private static ModelStatistics Run(HostSession host, IBuildOutAnalysisEnvironment env)
		{
			IEditor editor = (IEditor)host.App.FindExtensionByName("ESRI Object Editor");
			editor.StartEditing(env.BuildOutWorkspace.Workspace);
			editor.StartOperation();
			ModelStatistics result;
			// The engine is disposed before the operation and the edit session are closed.
			using (BuildOutEngine engine = new BuildOutEngine(env.BuildOutWorkspace))
				result = engine.Execute(env);
			editor.StopOperation("Build-Out");
			editor.StopEditing(true);
			return result;
		}

		/// <summary>The Buildable Area rows by use code: numeric dwelling units, floor area, buildings.</summary>
		internal static Dictionary<string, double[]> Results(IBuildOutAnalysisEnvironment env)
		{
			Dictionary<string, double[]> rows = new Dictionary<string, double[]>();
			// All rows are read with no scenario filter. Add throws on a repeated use code, so
			// each code must have a single row.
			ITable table = (ITable)env.BuildOutWorkspace.OpenObjectClass(BuildOutWorkspace.cvboObjectClasses.CLASS_BUILDABLEAREA);
			ICursor cursor = table.Search(null, false);
			for (IRow row = cursor.NextRow(); row != null; row = cursor.NextRow())
				rows.Add(Convert.ToString(row.get_Value(table.FindField("USE_CODE"))), new[] {
					Convert.ToDouble(row.get_Value(table.FindField("NUMERIC_DWELLING_UNITS"))),
					Convert.ToDouble(row.get_Value(table.FindField("NUMERIC_FLOOR_AREA"))),
					Convert.ToDouble(row.get_Value(table.FindField("NUMERIC_BUILDINGS"))) });
			return rows;
		}

		[Fact]
		public void Numeric_build_out_applies_density_FAR_mixed_use_constraints_existing_buildings_and_minimum_lot_size()
		{
			string sTool = BuildOutInput.InstallTool();
			try
			{
				using (HostSession host = new HostSession())
				{
					// three 100 m squares (2.471 acres); the wetland takes the left half of R
					ICVAnalysis analysis = BuildOutInput.Open(host, "R", "C", "M");
					LandUseParameter mixed = Residential("M", 10);
					mixed.NonResidentialMeasurement = "FAR";
					mixed.NonResidentialDensityValue = 0.5;
					// Half of M's area is residential and half non-residential, which the M
					// figures below rely on.
					mixed.ResidentialUsePercent = 50;
					mixed.NonResidentialUsePercent = 50;
					mixed.DwellingUnitsPerBuilding = 4;
					mixed.BuildingFootprintArea = 10000;
					mixed.FloorsPerBuilding = 2;
					IBuildOutAnalysisEnvironment env = BuildOutInput.Environment(analysis, Residential("R", 4), Commercial("C", 0.5), mixed);
					env.ConstraintLayers.Add(new ConstraintLayerParameter(BuildOutInput.Layer(analysis, "wetlands"), false, ""));
					BuildingLayerParameter houses = new BuildingLayerParameter(BuildOutInput.Layer(analysis, "houses"));
					// The dwelling-units attribute is set to "1" here and to "ID" later. The R
					// result below expects one unit deducted for the house in R.
					houses.DwelllingUnitsAttribute = "1";
					houses.FloorAreaAttribute = "0";
					env.ExistingBuildingLayers.Add(houses);
					env.ExecutionLevel = ecv_BuildOutExecution.Numeric;

					Assert.Empty(Run(host, env).Errors);
					Dictionary<string, double[]> rows = Results(env);
					// R: 5000 m2 = 1.2355 acres x 4 DU = 4.94 -> 4 DU, less the existing house's 1 = 3 DU in
					// 3 buildings, no floor area
					Assert.Equal(new double[] { 3, 0, 3 }, rows["R"]);
					// C: 10000 m2 x FAR 0.5 = 5000 m2 = 53819.6 sq ft; 20000 sq ft a building -> 2 + 1
					Assert.Equal(0, rows["C"][0]);
					// 0.092903 m2 is one square foot, and the value is compared to one decimal
					// place.
					Assert.Equal(5000 / 0.092903, rows["C"][1], 1);
					Assert.Equal(3, rows["C"][2]);
					// M: half residential 1.2355 acres x 10 = 12 DU (3 buildings of 4), half at FAR 0.5 =
					// 2500 m2 = 26909.8 sq ft (2 buildings of 20000 sq ft)
					Assert.Equal(12, rows["M"][0]);
					Assert.Equal(2500 / 0.092903, rows["M"][1], 1);
					// 12 dwelling units at 4 per building give 3 buildings; 26909.8 sq ft at 20000
					// per building gives 2; that makes 5 in all.
					Assert.Equal(5, rows["M"][2]);

					// a minimum lot of 2 acres leaves out R's 1.2355 acres; the run replaces the last one
					env.UseMinLotSize = true;
					env.MinLotSize = 2;
					env.MinLotSizeUnit = CVUnits.Instance["acres"];
					Run(host, env);
					// C and M each have 2.471 acres, above the 2-acre minimum. Because Results
					// reads every row, seeing only C and M shows the earlier rows were replaced.
					Assert.Equal(new[] { "C", "M" }, Results(env).Keys.OrderBy(k => k));

					// dwelling units read from the houses' ID, and a house in C whose ID is empty: C fails
					// with its error listed, not built out as if it had no house
					IFeature house = BuildOutInput.Layer(analysis, "houses").FeatureClass.CreateFeature();
					PointClass spot = new PointClass();
					// An x offset of 275 lies in C's square (200 to 300). No ID is stored, so that
					// value stays empty.
					spot.PutCoords(BuildOutInput.X0 + 275, BuildOutInput.Y0 + 75);
					house.Shape = spot;
					house.Store();
					houses.DwelllingUnitsAttribute = "ID";
					Assert.Single(Run(host, env).Errors);
					// C is reported as one error and left out, while R stays excluded by the
					// minimum lot size.
					Assert.Equal(new[] { "M" }, Results(env).Keys);
				}
			}
			finally
			{
				File.Delete(sTool);
			}
		}

		/// <summary>The shapes of a build-out class by use code.</summary>
		private static List<KeyValuePair<string, IFeature>> Features(IBuildOutAnalysisEnvironment env, BuildOutWorkspace.cvboObjectClasses eClass)
		{
			List<KeyValuePair<string, IFeature>> list = new List<KeyValuePair<string, IFeature>>();
			IFeatureClass fc = (IFeatureClass)env.BuildOutWorkspace.OpenObjectClass(eClass);
			IFeatureCursor cursor = fc.Search(env.StorageQueryFilter, false);
			for (IFeature f = cursor.NextFeature(); f != null; f = cursor.NextFeature())
				list.Add(new KeyValuePair<string, IFeature>(Convert.ToString(f.get_Value(fc.FindField("USE_CODE"))), f));
			return list;
		}

		/// <summary>
		/// Shared spatial settings: 5 m between buildings and a 10 m setback from roads.
		/// </summary>
		private static LandUseParameter Spatial(LandUseParameter rule, ecv_BuildOutSpatialLayoutPatterns ePattern, ecv_BuildOutSpatialBuildingType eType)
		{
			rule.SpatialLayoutPattern = ePattern;
			rule.SpatialBuildingType = eType;
			rule.MinimumBuildingSeparation = 5;
			rule.MinimumBuildingSeparationUnits = CVUnits.Instance["meter"];
			rule.SpatialLayoutRoadSetbackDistance = 10;
			rule.SpatialLayoutRoadSetbackUnits = CVUnits.Instance["meter"];
			return rule;
		}

		[Fact]
		public void Spatial_build_out_places_points_and_footprints_at_random_on_a_grid_and_along_roads_and_visual_gives_each_a_model()
		{
			string sTool = BuildOutInput.InstallTool();
			try
			{
				using (HostSession host = new HostSession())
				{
					ICVAnalysis analysis = BuildOutInput.Open(host, "R", "C", "F");
					LandUseParameter roads = Spatial(Residential("F", 4), ecv_BuildOutSpatialLayoutPatterns.FOLLOW_ROADS, ecv_BuildOutSpatialBuildingType.POINTS);
					roads.SpatialLayoutRoadsLayer = new BuildOutLayerParameter(BuildOutInput.Layer(analysis, "roads"));
					LandUseParameter residential = Spatial(Residential("R", 4), ecv_BuildOutSpatialLayoutPatterns.RANDOM, ecv_BuildOutSpatialBuildingType.POINTS);
					residential.DDDModels.Add(new DDDModelParameter("R", "House", 1, "house.3ds"));
					IBuildOutAnalysisEnvironment env = BuildOutInput.Environment(analysis, residential,
						Spatial(Commercial("C", 0.5), ecv_BuildOutSpatialLayoutPatterns.GRID, ecv_BuildOutSpatialBuildingType.FOOTPRINTS), roads);
					env.ConstraintLayers.Add(new ConstraintLayerParameter(BuildOutInput.Layer(analysis, "wetlands"), false, ""));
					env.ExecutionLevel = ecv_BuildOutExecution.Numeric | ecv_BuildOutExecution.Spatial;
					Assert.Empty(Run(host, env).Errors);

					// every building of the numeric result placed, inside its land use and off the wetland
					List<KeyValuePair<string, IFeature>> points = Features(env, BuildOutWorkspace.cvboObjectClasses.CLASS_BUILDINGS);
					List<KeyValuePair<string, IFeature>> footprints = Features(env, BuildOutWorkspace.cvboObjectClasses.CLASS_BUILDINGFOOTPRINTS);
					// R counts 1.2355 acres x 4 = 4 buildings and C counts 3 as before. F uses its
					// whole 2.471 acres x 4 = 9.88, which gives 9 buildings.
					Assert.Equal(4, points.Count(p => p.Key == "R"));
					Assert.Equal(3, footprints.Count(p => p.Key == "C"));
					Assert.Equal(9, points.Count(p => p.Key == "F"));
					// Offsets 50 to 100 are the right half of the first square, outside the
					// wetland strip.
					foreach (KeyValuePair<string, IFeature> p in points.Where(p => p.Key == "R"))
						Assert.InRange(((IPoint)p.Value.Shape).X - BuildOutInput.X0, 50, 100);
					// footprints of 10000 sq ft (929 m2) around grid points inside C
					foreach (KeyValuePair<string, IFeature> p in footprints)
					{
						Assert.Equal(10000 * 0.092903, ((IArea)p.Value.Shape).Area, 1);
						// Each footprint's centroid must lie inside C's square at offset 200.
						Assert.True(((IRelationalOperator)BuildOutInput.Square(200)).Contains(((IArea)p.Value.Shape).Centroid));
					}
					// along the road (y = 50) at its setback
					IGeometry road = BuildOutInput.Layer(analysis, "roads").FeatureClass.Search(null, false).NextFeature().Shape;
					foreach (KeyValuePair<string, IFeature> p in points.Where(p => p.Key == "F"))
						Assert.Equal(10, ((IProximityOperator)p.Value.Shape).ReturnDistance(road), 6);

					// visual: a model of its land use for each building
					env.ExecutionLevel = ecv_BuildOutExecution.Visual;
					Assert.Empty(Run(host, env).Errors);
					foreach (KeyValuePair<string, IFeature> p in Features(env, BuildOutWorkspace.cvboObjectClasses.CLASS_BUILDINGS))
						Assert.Equal(p.Key == "R" ? "house.3ds" : "", Convert.ToString(p.Value.get_Value(p.Value.Fields.FindField("MODEL_NAME"))));

					// the report of the run, named as the wizard's OK names it
					string sName = "Build-Out " + env.Name + " " + DateTime.Now.ToShortDateString().Replace("/", ".");
					BuildOutReport report = (BuildOutReport)analysis.Reports.NewReport(sName, ecv_ReportType.BuildOutResults);
					report.Environment = env;
					string sFile = report.CreateReport(Path.Combine(analysis.Path, "Reports", sName));
					string sHtml = File.ReadAllText(sFile);
					Assert.Contains("<title>Build-Out Report - Base</title>", sHtml);
					// R's dwelling units: 4 numeric, 4 placed; its model file
					Assert.Contains("<tr><td class=\"TableBodyText\">R</td><td class=\"TableBodyNumber\">4</td><td class=\"TableBodyNumber\">4</td><td class=\"TableBodyNumber\">0</td>", sHtml);
					Assert.Contains("<td class=\"TableBodyText\">house.3ds</td>", sHtml);
					// The finished report must contain no HTML comment markers.
					Assert.DoesNotContain("<!--", sHtml);
					// The stylesheet must be written next to the report file.
					Assert.True(File.Exists(Path.Combine(Path.GetDirectoryName(sFile), "BuildOutReport.css")));
				}
			}
			finally
			{
				File.Delete(sTool);
			}
		}

		[Fact]
		public void Grid_layout_without_building_separation_places_each_building_at_its_own_spot()
		{
			string sTool = BuildOutInput.InstallTool();
			try
			{
				using (HostSession host = new HostSession())
				{
					ICVAnalysis analysis = BuildOutInput.Open(host, "C");
					LandUseParameter grid = Spatial(Commercial("C", 0.5), ecv_BuildOutSpatialLayoutPatterns.GRID, ecv_BuildOutSpatialBuildingType.POINTS);
					// With zero separation, the grid must still give each building its own point.
					grid.MinimumBuildingSeparation = 0;
					IBuildOutAnalysisEnvironment env = BuildOutInput.Environment(analysis, grid);
					env.ExecutionLevel = ecv_BuildOutExecution.Numeric | ecv_BuildOutExecution.Spatial;
					Assert.Empty(Run(host, env).Errors);

					List<IPoint> points = Features(env, BuildOutWorkspace.cvboObjectClasses.CLASS_BUILDINGS).Select(p => (IPoint)p.Value.Shape).ToList();
					// 53819.6 sq ft at 20000 per building gives 3 buildings, each at a distinct
					// coordinate.
					Assert.Equal(3, points.Count);
					Assert.Equal(3, points.Select(p => p.X + "," + p.Y).Distinct().Count());
				}
			}
			finally
			{
				File.Delete(sTool);
			}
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
					IBuildOutAnalysisEnvironment saved = BuildOutInput.Environment(analysis, Residential("R", 4));
					BuildOutDecisionTool tool = BuildOutInput.Tool(analysis);

					IMap map = (IMap)analysis.Scenarios.BaseScenario.Map;
					IGroupLayer group = null;
					for (int i = 0; i < map.LayerCount; i++)
						if (map.get_Layer(i).Name == "Build-Out") group = (IGroupLayer)map.get_Layer(i);
					Assert.NotNull(group);
					// SetupAnalysis adds one group holding three layers: buildable area, buildings
					// and footprints.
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
					// The new tool is started on the analysis before Load, and then must find the
					// same layers by ID and the base scenario's environment.
					loaded.Start(analysis, true);
					loaded.Load(settings);
					Assert.Equal(tool.BuildableAreaLayer.ID, loaded.BuildableAreaLayer.ID);
					Assert.Equal(tool.BuildingsLayer.ID, loaded.BuildingsLayer.ID);
					IBuildOutAnalysisEnvironment env = loaded.GetAnalysisEnvironment(analysis.Scenarios.BaseScenario.ID);
					Assert.Equal("landuse", env.InputLayer.LayerName);
					Assert.Equal("LANDUSE", env.InputLayer.DesignationAttribute);

					// the scenario's rules kept in the Land Uses table, as the wizard leaves them
					saved.LandUseRules.Flush(saved.BuildOutWorkspace, AnalysisWorkspace.ScenarioFieldName, saved.Name, true);
					LandUseParameter rule = new LandUseRulesCollection(saved.BuildOutWorkspace, saved.StorageQueryFilter.WhereClause)["R"];
					Assert.Equal(4, rule.ResidentialDensityValue);
					Assert.Equal(ecv_BuildOutDensityTypes.DUpA, rule.ResidentialDensityType);
					Assert.Equal("acre", rule.ResidentialDensityUnits.Name);
				}
			}
			finally
			{
				File.Delete(sTool);
			}
		}
	}
}
