using System;
using System.IO;
using System.Runtime.CompilerServices;
using ESRI.ArcGIS.Carto;
using ESRI.ArcGIS.Geodatabase;
using ESRI.ArcGIS.Geometry;
using ESRI.ArcGIS.SystemUI;
using RenmeLix.Analysis;
using RenmeLix.MxExtension.Tests;
using RenmeLix.Utility;

// Each test starts its own ArcMap host; two at once would share the WinForms thread and registry.
[assembly: Xunit.CollectionBehavior(DisableTestParallelization = true)]

namespace RenmeLix.Sketch.Tests
{
	/// <summary>
	/// ArcMap with the Sketch tools installed as setup installs them (RenmeLix.Sketch.dll in the
	/// product's DecisionTools folder, its COM classes registered), the analysis Town open with the
	/// dynamic layer parcels (features A and B, field LABEL) in the scenarios Base and Plan, and Plan
	/// being edited.
	/// </summary>
	internal sealed class SketchSession : IDisposable
	{
		public readonly HostSession Host;
		public readonly ICVAnalysis Analysis;
		public readonly ArcMap.HostEditor Editor;
		private readonly string _toolFile;

		public SketchSession()
		{
			RuntimeHelpers.RunClassConstructor(typeof(HostSession).TypeHandle);
			_toolFile = Path.Combine(CVInfo.DecisionToolFolder, "RenmeLix.Sketch.dll");
			File.Copy(typeof(SketchDecisionTool).Assembly.Location, _toolFile, true);
			ArcMap.PartRegistration.Register(typeof(SketchDecisionTool).Assembly);
			Host = new HostSession();
			Analysis = DataCommandTests.OpenDynamicParcels(Host);
			Editor = DataCommandTests.EditPlan(Host, Analysis);
		}

		public StyleManager Styles
		{
			get { return SketchDecisionTool.GetSketchTool(Analysis).StyleManager; }
		}

		public ICVLayer Parcels
		{
			get { return Analysis.Layers["parcels"]; }
		}

		public IFeatureLayer PlanLayer
		{
			get { return (IFeatureLayer)Parcels.GetArcLayer("Plan"); }
		}

		/// <summary>A style of parcels giving LABEL the value, added as the style manager adds one (with its feature template).</summary>
		public Style AddStyle(string name, string label)
		{
			Style style = new Style(name, esriGeometryType.esriGeometryPolygon);
			style.SetFieldValue("LABEL", label, true);
			Styles.AddStyleToLayer(Parcels, style, true);
			return style;
		}

		/// <summary>The user picks the style's feature template in the Create Features window.</summary>
		public IEditTemplate PickTemplate(string name)
		{
			IEditTemplate template = EditTemplateUtilities.GetEditTemplate(Parcels, name);
			Editor.ChooseTemplate(template);
			return template;
		}

		/// <summary>LABEL of the feature of the scenario that had the label at first (its object id).</summary>
		public string Label(string scenario, int oid)
		{
			IFeatureClass fc = ((IFeatureLayer)Parcels.GetArcLayer(scenario)).FeatureClass;
			IFeature f = fc.GetFeature(oid);
			return Convert.ToString(f.get_Value(fc.FindField("LABEL")));
		}

		/// <summary>The object id of the scenario's feature labelled so.</summary>
		public int Oid(string scenario, string label)
		{
			IFeatureLayer layer = (IFeatureLayer)Parcels.GetArcLayer(scenario);
			IQueryFilter filter = new QueryFilterClass();
			filter.WhereClause = "LABEL = '" + label + "'";
			IFeatureCursor cursor = layer.Search(filter, false);
			return cursor.NextFeature().OID;
		}

		/// <summary>The screen point of the map point in the edited map, less the painter's brush offset.</summary>
		public void ScreenPoint(double x, double y, out int sx, out int sy)
		{
			IActiveView view = ((ESRI.ArcGIS.ArcMapUI.IMxDocument)Host.App.Document).ActiveView;
			IPoint p = new PointClass();
			p.PutCoords(x, y);
			view.ScreenDisplay.DisplayTransformation.FromMapPoint(p, out sx, out sy);
			sx += 7;
			sy -= 8;
		}

		public void Dispose()
		{
			try { Editor.StopEditing(false); } catch { }
			Host.Dispose();
			File.Delete(_toolFile);
		}
	}
}
