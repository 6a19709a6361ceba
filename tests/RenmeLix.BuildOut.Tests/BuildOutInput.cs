using System;
using System.IO;
using System.Runtime.CompilerServices;
using ESRI.ArcGIS.Carto;
using ESRI.ArcGIS.DataSourcesFile;
using ESRI.ArcGIS.Geodatabase;
using ESRI.ArcGIS.Geometry;
using RenmeLix.Analysis;
using RenmeLix.MxExtension.Tests;
using RenmeLix.Utility;

namespace RenmeLix.BuildOut.Tests
{
	/// <summary>
	/// The input of a build-out as a user has it: shapefiles in UTM metres (land uses as polygons with a
	/// designation and an id, roads as lines, a constraint polygon) shown in the focus map, and an analysis
	/// on that map with the Build-Out tool loaded from the DecisionTools folder.
	/// </summary>
	internal static class BuildOutInput
	{
		private const string Utm17N = "PROJCS[\"WGS_1984_UTM_Zone_17N\",GEOGCS[\"GCS_WGS_1984\",DATUM[\"D_WGS_1984\",SPHEROID[\"WGS_1984\",6378137.0,298.257223563]],PRIMEM[\"Greenwich\",0.0],UNIT[\"Degree\",0.0174532925199433]],PROJECTION[\"Transverse_Mercator\"],PARAMETER[\"False_Easting\",500000.0],PARAMETER[\"False_Northing\",0.0],PARAMETER[\"Central_Meridian\",-81.0],PARAMETER[\"Scale_Factor\",0.9996],PARAMETER[\"Latitude_Of_Origin\",0.0],UNIT[\"Meter\",1.0]]";
		public const double X0 = 500000, Y0 = 4000000;
		private static object missing = Type.Missing;

		/// <summary>The tool DLL where setup puts it; deleted by the caller.</summary>
		public static string InstallTool()
		{
			RuntimeHelpers.RunClassConstructor(typeof(HostSession).TypeHandle);
			string sTool = Path.Combine(CVInfo.DecisionToolFolder, "RenmeLix.BuildOut.dll");
			File.Copy(typeof(BuildOutDecisionTool).Assembly.Location, sTool, true);
			return sTool;
		}

		/// <summary>
		/// Land uses: a 100 m square per code, 200 m apart, ids 1..; a road through their middle; the
		/// constraint a 50 m x 100 m strip over the left half of the first square, an existing house in
		/// its right half; then an analysis on the map, tool started.
		/// </summary>
		public static ICVAnalysis Open(HostSession host, params string[] codes)
		{
			string sData = Path.Combine(host.Folder, "data");
			Directory.CreateDirectory(sData);
			IFeatureWorkspace ws = (IFeatureWorkspace)new ShapefileWorkspaceFactoryClass().OpenFromFile(sData, 0);
			IFeatureClass landuse = Create(ws, "landuse", esriGeometryType.esriGeometryPolygon, "LANDUSE");
			for (int i = 0; i < codes.Length; i++)
				Add(landuse, Rectangle(i * 200, 0, 100, 100), codes[i], i + 1);
			IFeatureClass roads = Create(ws, "roads", esriGeometryType.esriGeometryPolyline, "NAME");
			PolylineClass road = new PolylineClass();
			road.AddPoint(Point(-20, 50), ref missing, ref missing);
			road.AddPoint(Point(200 * codes.Length, 50), ref missing, ref missing);
			Add(roads, road, "Main", 1);
			IFeatureClass constraint = Create(ws, "wetlands", esriGeometryType.esriGeometryPolygon, "NAME");
			Add(constraint, Rectangle(0, 0, 50, 100), "W", 1);
			IFeatureClass buildings = Create(ws, "houses", esriGeometryType.esriGeometryPoint, "NAME");
			Add(buildings, Point(75, 75), "H", 1);
			((IWorkspaceEdit)ws).StartEditing(false);
			((IWorkspaceEdit)ws).StopEditing(true);
			// the files as a user has them: copied with their projection to the folder the map reads
			string sInput = Path.Combine(host.Folder, "input");
			Directory.CreateDirectory(sInput);
			foreach (string sFile in Directory.GetFiles(sData))
				File.Copy(sFile, Path.Combine(sInput, Path.GetFileName(sFile)));
			foreach (string s in new[] { "landuse", "roads", "wetlands", "houses" })
				File.WriteAllText(Path.Combine(sInput, s + ".prj"), Utm17N);
			ws = (IFeatureWorkspace)new ShapefileWorkspaceFactoryClass().OpenFromFile(sInput, 0);
			IMap map = host.App.HostDoc.FocusMap;
			foreach (string s in new[] { "landuse", "roads", "wetlands", "houses" })
				map.AddLayer(new FeatureLayerClass { FeatureClass = ws.OpenFeatureClass(s), Name = s });
			ICVAnalysis analysis = host.Extension.NewAnalysis(ecv_NewAnalysisMethod.UseCurrentMap, Path.Combine(host.Folder, "Plan"), "Plan", "", "Base", "", true, null, "", ecv_SaveAnalysis.NoAction);
			Tool(analysis).Start(analysis, true);
			return analysis;
		}

		public static BuildOutDecisionTool Tool(ICVAnalysis analysis)
		{
			return (BuildOutDecisionTool)analysis.Tools[new Guid(BuildOutDecisionTool.ClassId)];
		}

		/// <summary>A layer of the map by name.</summary>
		public static IFeatureLayer Layer(ICVAnalysis analysis, string sName)
		{
			IMap map = (IMap)analysis.Scenarios.BaseScenario.Map;
			for (int i = 0; i < map.LayerCount; i++)
				if (map.get_Layer(i).Name == sName)
					return (IFeatureLayer)map.get_Layer(i);
			return null;
		}

		/// <summary>
		/// The environment of the base scenario filled as the wizard leaves it: the land-use layer with its
		/// designation and id fields, the rules, the schema created and the analysis set up.
		/// </summary>
		public static IBuildOutAnalysisEnvironment Environment(ICVAnalysis analysis, params LandUseParameter[] rules)
		{
			BuildOutDecisionTool tool = Tool(analysis);
			ICVScenario scenario = analysis.Scenarios.BaseScenario;
			IBuildOutAnalysisEnvironment env = tool.GetAnalysisEnvironment(scenario.ID) ?? tool.Add(scenario.ID);
			env.StorageQueryFilter.WhereClause = AnalysisWorkspace.GetScenarioDefinition(scenario.Name);
			env.Name = scenario.Name;
			env.Initialize((IMap)scenario.Map);
			InputLayerParameter input = new InputLayerParameter(Layer(analysis, "landuse"));
			input.DesignationAttribute = "LANDUSE";
			input.IDAttribute = "ID";
			env.InputLayer = input;
			foreach (LandUseParameter rule in rules)
				env.LandUseRules.Add(rule);
			env.Analysis = analysis;
			string sState = "";
			if (!env.BuildOutWorkspace.GetSchemaStatus(ref sState, true))
				env.BuildOutWorkspace.CreateSchema(env.SpatialReference);
			tool.SetupAnalysis(null);
			return env;
		}

		private static IFeatureClass Create(IFeatureWorkspace ws, string sName, esriGeometryType geomType, string sText)
		{
			IFieldsEdit fields = new FieldsClass();
			IFieldEdit oid = new FieldClass();
			oid.Name_2 = "FID";
			oid.Type_2 = esriFieldType.esriFieldTypeOID;
			fields.AddField(oid);
			IGeometryDefEdit geomDef = new GeometryDefClass();
			geomDef.GeometryType = geomType;
			IFieldEdit shape = new FieldClass();
			shape.Name_2 = "Shape";
			shape.Type_2 = esriFieldType.esriFieldTypeGeometry;
			shape.GeometryDef_2 = geomDef;
			fields.AddField(shape);
			IFieldEdit text = new FieldClass();
			text.Name_2 = sText;
			text.Type_2 = esriFieldType.esriFieldTypeString;
			text.Length_2 = 20;
			fields.AddField(text);
			IFieldEdit id = new FieldClass();
			id.Name_2 = "ID";
			id.Type_2 = esriFieldType.esriFieldTypeInteger;
			fields.AddField(id);
			return ws.CreateFeatureClass(sName, fields, null, null, esriFeatureType.esriFTSimple, "Shape", "");
		}

		private static IPoint Point(double x, double y)
		{
			PointClass p = new PointClass();
			p.PutCoords(X0 + x, Y0 + y);
			return p;
		}

		/// <summary>The land-use square at that x offset.</summary>
		public static IGeometry Square(double x)
		{
			return Rectangle(x, 0, 100, 100);
		}

		private static IGeometry Rectangle(double x, double y, double w, double h)
		{
			PolygonClass poly = new PolygonClass();
			foreach (double[] xy in new[] { new[] { x, y }, new[] { x, y + h }, new[] { x + w, y + h }, new[] { x + w, y }, new[] { x, y } })
				poly.AddPoint(Point(xy[0], xy[1]), ref missing, ref missing);
			return poly;
		}

		private static void Add(IFeatureClass fc, IGeometry geom, string sText, int iId)
		{
			IFeature f = fc.CreateFeature();
			f.Shape = geom;
			f.set_Value(2, sText);
			f.set_Value(3, iId);
			f.Store();
		}
	}
}
