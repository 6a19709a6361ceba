using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Runtime.CompilerServices;
using System.Windows.Forms;
using ActiproSoftware.Wizard;
using ESRI.ArcGIS.DataSourcesFile;
using ESRI.ArcGIS.Geodatabase;
using ESRI.ArcGIS.Geometry;
using RenmeLix.Analysis;
using RenmeLix.MxExtension.Tests;
using RenmeLix.Utility;
using Xunit;
using Xunit.Abstractions;

[assembly: CollectionBehavior(DisableTestParallelization = true)]

namespace RenmeLix.Suitability.Tests
{
	/// <summary>
	/// The Suitability Wizard as ArcMap runs it: the tool installed in the DecisionTools folder, an
	/// analysis "Town" whose parcels are a dynamic layer of its own, with wells (points) and zones
	/// (polygons) beside them; the wizard is driven by its buttons from the Tools menu's command.
	/// </summary>
	public class SuitabilityTests : IDisposable
	{
		private readonly ITestOutputHelper _out;
		private readonly string _toolDll;
		private readonly HostSession _host;
		private readonly CVAnalysis _analysis;

		public SuitabilityTests(ITestOutputHelper output)
		{
			_out = output;
			RuntimeHelpers.RunClassConstructor(typeof(HostSession).TypeHandle);
			_toolDll = Path.Combine(CVInfo.DecisionToolFolder, "RenmeLix.Suitability.dll");
			File.Copy(typeof(SuitabilityDecisionTool).Assembly.Location, _toolDll, true);
			_host = new HostSession();
			_analysis = (CVAnalysis)_host.Extension.NewAnalysis(ecv_NewAnalysisMethod.NewBlank, Path.Combine(_host.Folder, "Town"), "Town", "", "Base", "", true, null, "", ecv_SaveAnalysis.NoAction);
			_analysis.Document.Extent = new CVExtent(0, 0, 60, 60);
			IFeatureWorkspace ws = (IFeatureWorkspace)new ShapefileWorkspaceFactoryClass().OpenFromFile(_host.Folder, 0);
			// Parcels 10 x 10 at x = 0, 20, 40 with 4, 6 and 2 homes.
			IFeatureClass parcels = Shapefile(ws, "parcels", esriGeometryType.esriGeometryPolygon,
				new object[] { Square(0, 0, 10), 4.0 }, new object[] { Square(20, 0, 10), 6.0 }, new object[] { Square(40, 0, 10), 2.0 });
			// A well at (5, 25): 20 from the first parcel.
			IFeatureClass wells = Shapefile(ws, "wells", esriGeometryType.esriGeometryPoint, new object[] { Point(5, 25), 0.0 });
			// A zone over the first parcel and half of the second.
			IFeatureClass zones = Shapefile(ws, "zones", esriGeometryType.esriGeometryPolygon, new object[] { Rectangle(-5, -5, 25, 15), 0.0 });
			_analysis.Layers.AddLayer("parcels", (IDataset)parcels);
			_analysis.Layers.AddLayer("wells", (IDataset)wells);
			_analysis.Layers.AddLayer("zones", (IDataset)zones);
			ModalAnswers.Run(() => _analysis.MakeLayerDynamic(_analysis.Layers["parcels"], true));
			_analysis.Save(false);
		}

		public void Dispose()
		{
			_host.Dispose();
			File.Delete(_toolDll);
		}

		private static IPoint Point(double x, double y)
		{
			IPoint p = new PointClass();
			p.PutCoords(x, y);
			return p;
		}

		private static IGeometry Square(double x, double y, double size) { return Rectangle(x, y, x + size, y + size); }

		private static IGeometry Rectangle(double x0, double y0, double x1, double y1)
		{
			PolygonClass poly = new PolygonClass();
			foreach (double[] xy in new[] { new[] { x0, y0 }, new[] { x0, y1 }, new[] { x1, y1 }, new[] { x1, y0 }, new[] { x0, y0 } })
				{ object missing = Type.Missing; ((IPointCollection)poly).AddPoint(Point(xy[0], xy[1]), ref missing, ref missing); }
			return poly;
		}

		/// <summary>A shapefile with a numeric field HOMES; each row is a shape and its HOMES.</summary>
		private static IFeatureClass Shapefile(IFeatureWorkspace ws, string name, esriGeometryType type, params object[][] rows)
		{
			IFieldsEdit fields = new FieldsClass();
			IGeometryDefEdit geomDef = new GeometryDefClass();
			geomDef.GeometryType = type;
			geomDef.SpatialReference = new SpatialReferenceEnvironmentClass().CreateProjectedCoordinateSystem(26918);
			fields.AddField(new FieldClass { Name_2 = "FID", Type_2 = esriFieldType.esriFieldTypeOID });
			fields.AddField(new FieldClass { Name_2 = "Shape", Type_2 = esriFieldType.esriFieldTypeGeometry, GeometryDef_2 = geomDef });
			fields.AddField(new FieldClass { Name_2 = "HOMES", Type_2 = esriFieldType.esriFieldTypeDouble });
			IFeatureClass fc = ws.CreateFeatureClass(name, fields, null, null, esriFeatureType.esriFTSimple, "Shape", "");
			foreach (object[] row in rows)
			{
				IFeature f = fc.CreateFeature();
				f.Shape = (IGeometry)row[0];
				f.set_Value(fc.FindField("HOMES"), row[1]);
				f.Store();
			}
			return fc;
		}

		private static T Find<T>(Control form, string name) where T : Control
		{
			return (T)form.Controls.Find(name, true).Single();
		}

		/// <summary>
		/// Clicks the Tools menu's Suitability Wizard; the wizard is driven by <paramref name="steps"/>
		/// (run through BeginInvoke, so the windows they open are answered too), other windows by
		/// <paramref name="answer"/> or closed. The windows seen come back.
		/// </summary>
		private List<string> Wizard(Action<Form, Wizard> steps, Func<Form, bool> answer = null)
		{
			Exception failed = null;
			List<string> seen = ModalAnswers.Run(() => Assert.True(_host.App.Bars.FindCommand(SuitabilityWizardCmd.ProgId, true).Click()), f =>
			{
				if (!(f is SuitabilityWizard))
					return answer != null && answer(f);
				f.BeginInvoke((Action)(() =>
				{
					try { steps(f, Find<Wizard>(f, "wzdSuitability")); }
					catch (Exception ex) { failed = ex; }
					finally { if (f.Visible) f.Close(); }
				}));
				return true;
			}).Seen;
			if (failed != null) throw new Exception("The wizard's steps failed; windows seen:" + Environment.NewLine + Table(seen), failed);
			return seen;
		}

		/// <summary>The start page in Edit or Del(ete) mode with the parcels' measure picked, then Next.</summary>
		private static void Pick(Form f, string mode, string page, string measure = "Homesite")
		{
			Find<RadioButton>(f, "rdo" + mode + "Suitability").Checked = true;
			Select(Find<ComboBox>(f, "cbo" + mode + "SuitabilityLayer"), "parcels");
			Select(Find<ComboBox>(f, "cbo" + mode + "SuitabilityField"), measure);
			Next(f, page);
		}

		/// <summary>New factor on the summary page: its name, its kind and settings, Next, Next.</summary>
		private static void AddFactor(Form f, string name, string kind, Action settings)
		{
			Find<Button>(f, "btnNewFactor").PerformClick();
			Find<TextBox>(f, "txtbxFactorName").Text = name;
			Find<RadioButton>(f, kind).Checked = true;
			settings();
			Next(f, "wzdFactors_VariableWeighting");
			Next(f, "wzdFactorSummary");
		}

		private static void Next(Form f, string page) { Go(f, page, w => w.NextButtonText); }

		private static void Back(Form f, string page) { Go(f, page, w => w.BackButtonText); }

		private static void Go(Form f, string page, Func<Wizard, string> button)
		{
			Wizard w = Find<Wizard>(f, "wzdSuitability");
			Press(w, button(w));
			Assert.Equal(page, w.SelectedPage.Name);
		}

		/// <summary>Clicks a button of the wizard as the mouse does: it must show and be enabled.</summary>
		private static void Press(Wizard w, string text)
		{
			Button b = w.Controls.OfType<Button>().Single(c => c.Text == text);
			Assert.True(b.Visible && b.Enabled, text + " is off on " + w.SelectedPage.Name);
			b.PerformClick();
		}

		private static void Select(ComboBox combo, string text)
		{
			combo.SelectedIndex = combo.FindStringExact(text);
		}

		/// <summary>
		/// The measure "Homesite" on the parcels: more homes, nearer the well, inside the zone
		/// are better.
		/// </summary>
		private List<string> NewHomesite(bool index = true)
		{
			return Wizard((f, w) =>
			{
				Find<RadioButton>(f, "rdoNewSuitability").Checked = true;
				Select(Find<ComboBox>(f, "cboNewSuitabilityLayer"), "parcels");
				Find<TextBox>(f, "txtbxNewSuitabilityField").Text = "Homesite";
				Next(f, "wzdFactorSummary");
				AddFactor(f, "Housing", "rdoFactor_FromAttribute", () => Select(Find<ComboBox>(f, "cboFactor_FromAttributeField"), "HOMES"));
				AddFactor(f, "Water", "rdoFactor_Proximity", () =>
				{
					Select(Find<ComboBox>(f, "cboFactor_ProxLayer"), "wells");
					Find<ComboBox>(f, "cboFactor_ProxType").SelectedIndex = 0;
					Find<ComboBox>(f, "cboFactor_ProxMaxDist").Text = "100";
					Select(Find<ComboBox>(f, "cboFactor_ProximityRule"), "Higher");
				});
				AddFactor(f, "Zoned", "rdoFactor_Overlap", () => Select(Find<ComboBox>(f, "cboFactor_OverlapLayer"), "zones"));
				Find<CheckBox>(f, "chkbxRunNow").Checked = true;
				Find<CheckBox>(f, "chkCreateAttributeIndex").Checked = index;
				Press(w, w.FinishButtonText);
			});
		}

		/// <summary>The values of the parcels' attribute, by FID.</summary>
		private double[] Values(string attribute)
		{
			ICVAttribute a = _analysis.Layers["parcels"].Attributes[attribute];
			IFeatureClass fc = ((ESRI.ArcGIS.Carto.IFeatureLayer)_analysis.Layers["parcels"].GetArcLayer("Base")).FeatureClass;
			List<double> values = new List<double>();
			IFeatureCursor cursor = fc.Search(new QueryFilterClass { WhereClause = "", SubFields = "*" }, false);
			for (IFeature row = cursor.NextFeature(); row != null; row = cursor.NextFeature())
				values.Add(Math.Round(Convert.ToDouble(row.get_Value(fc.FindField(a.FieldName))), 2));
			return values.ToArray();
		}

		private static string Table(List<string> seen) { return string.Join(Environment.NewLine, seen); }

		[Fact]
		public void Wizard_creates_edits_and_deletes_a_measure_worked_from_its_factors()
		{
			// The tool's command is on the Tools menu and the Decision Tools toolbar.
			foreach (string bar in new[] { RenmeLix.MxExtension.CVToolsMenu.ProgId, RenmeLix.MxExtension.CVDecisionToolsToolbar.ProgId })
			{
				ToolStrip strip = new ToolStrip();
				_host.App.Bars.AddItems(((ArcMap.BarItem)_host.App.Bars.Find(bar, false, false)).Definition, strip.Items, false, 0);
				Assert.Contains("Suitability Wizard", strip.Items.Cast<ToolStripItem>().Select(i => i.Text));
			}
			List<string> seen = NewHomesite();
			ICVLayer parcels = _analysis.Layers["parcels"];
			Assert.True(parcels.Attributes.Contains("Homesite"), Table(seen));
			Assert.Single(seen);
			// The factors' formulas, the weight assumptions and the weights chart.
			Assert.Contains("[ Attribute:HOMES ]", parcels.Attributes["Housing Value"].FormulaString);
			Assert.Contains("MinDistance ( [ Layer:wells ] )", parcels.Attributes["Water Value"].FormulaString);
			Assert.Contains("IsContainedIn ( [ Layer:zones ] )", parcels.Attributes["Zoned Value"].FormulaString);
			foreach (string factor in new[] { "Housing", "Water", "Zoned" })
			{
				Assert.True(_analysis.Assumptions.Contains(factor + " Weight"));
				Assert.Contains("[ Attribute:" + factor + " ] * [ Assumption:" + factor + " Weight ]", parcels.Attributes["Homesite Raw Score"].FormulaString);
			}
			Assert.Contains(_analysis.Charts.Cast<ICVChart>(), c => c.Name.StartsWith("Homesite"));
			SuitabilityDecisionTool tool = (SuitabilityDecisionTool)_analysis.Tools[new Guid(SuitabilityDecisionTool.ClassId)];
			Assert.Same(parcels.Attributes["Homesite"], tool.LastMeasure);

			// Parcels at x = 0, 20, 40 with 4, 6, 2 homes; the well at (5, 25) is 15, 21.21 and
			// 38.08 away; the zone holds only the first parcel. Each factor is scaled 0..100 over
			// the parcels (the well's distance reversed: nearer is better) and weighted 5:
			// Housing 50, 100, 0; Water 100, 73.08, 0; Zoned 100, 0, 0.
			Assert.Equal(new[] { 50.0, 100, 0 }, Values("Housing"));
			Assert.Equal(new[] { 100.0, 73.08, 0 }, Values("Water"));
			Assert.Equal(new[] { 100.0, 0, 0 }, Values("Zoned"));
			Assert.Equal(new[] { 1250.0, 865.39, 0 }, Values("Homesite Raw Score"));
			Assert.Equal(new[] { 100.0, 69.23, 0 }, Values("Homesite"));

			// Edit: the Zoned factor is deleted from the measure (and stays deleted over Back to the
			// start page and Next); Water, opened and left by Back, then turned round: farther is better.
			seen = Wizard((f, w) =>
			{
				Pick(f, "Edit", "wzdFactorSummary");
				ListView factors = Find<ListView>(f, "lstvwFactorSummary");
				Func<string[]> names = () => factors.Items.Cast<ListViewItem>().Select(i => i.Text).OrderBy(s => s).ToArray();
				Assert.Equal(new[] { "Housing", "Water", "Zoned" }, names());
				factors.Items.Cast<ListViewItem>().Single(i => i.Text == "Zoned").Selected = true;
				Find<Button>(f, "btnDeleteFactor").PerformClick();
				Back(f, "wzdStart");
				Next(f, "wzdFactorSummary");
				Assert.Equal(new[] { "Housing", "Water" }, names());
				Action editWater = () =>
				{
					factors.Items.Cast<ListViewItem>().Single(i => i.Text == "Water").Selected = true;
					Find<Button>(f, "btnEditFactor").PerformClick();
					Assert.Equal("wzdFactors_New", w.SelectedPage.Name);
				};
				editWater();
				Back(f, "wzdFactorSummary");
				editWater();
				Select(Find<ComboBox>(f, "cboFactor_ProximityRule"), "Lower");
				Next(f, "wzdFactors_VariableWeighting");
				Next(f, "wzdFactorSummary");
				Find<CheckBox>(f, "chkbxRunNow").Checked = true;
				Press(w, w.FinishButtonText);
			});
			Assert.Single(seen);
			Assert.DoesNotContain("Zoned", parcels.Attributes["Homesite Raw Score"].FormulaString);
			Assert.False(parcels.Attributes.Contains("Zoned"));
			// Water now 0, 26.92, 100 (15, 21.21, 38.08 away); raw 250, 634.6, 500 scaled over the
			// parcels gives 0, 100 and (500 - 250) / (634.6 - 250) = 65.
			Assert.Equal(new[] { 0.0, 26.92, 100 }, Values("Water"));
			Assert.Equal(new[] { 0.0, 100, 65 }, Values("Homesite"));

			// Delete: the measure goes with its factors once the question is answered Yes.
			seen = Wizard((f, w) =>
			{
				Pick(f, "Del", "wzdDeleteSuitability");
				Back(f, "wzdStart");
				Next(f, "wzdDeleteSuitability");
				Assert.Contains("Housing Value", Find<ListView>(f, "lstvwDeleteElements").Items.Cast<ListViewItem>().Select(i => i.Text));
				Press(w, w.FinishButtonText);
			}, f =>
			{
				Button yes = All(f).OfType<Button>().FirstOrDefault(b => b.Visible && b.Text.Replace("&", "") == "Yes");
				if (yes == null) return false;
				yes.PerformClick();
				return true;
			});
			Assert.Contains(seen, s => s.Contains("Delete the suitability measure Homesite"));
			foreach (string gone in new[] { "Homesite", "Homesite Raw Score", "Housing", "Housing Value", "Water", "Water Value" })
				Assert.False(parcels.Attributes.Contains(gone), gone + Environment.NewLine + Table(seen));
			Assert.Empty(tool.Attributes);
		}

		[Fact]
		public void Decision_tool_keeps_measures_and_factors_with_the_saved_analysis()
		{
			NewHomesite(false);
			_analysis.Save(true);
			ICVAnalysis reopened = null;
			List<string> seen = ModalAnswers.Run(() => reopened = _host.Extension.OpenAnalysis(_analysis.Path)).Seen;
			Assert.True(reopened != null, Table(seen));
			SuitabilityDecisionTool tool = (SuitabilityDecisionTool)reopened.Tools[new Guid(SuitabilityDecisionTool.ClassId)];
			ICVAttribute homesite = reopened.Layers["parcels"].Attributes["Homesite"];
			Assert.Equal(new[] { homesite }, tool.Attributes.Cast<ICVAttribute>());
			Assert.Same(homesite, tool.LastMeasure);
			Assert.False(tool.AutomaticallyIndexAttributes);

			// The stored factors come back in the wizard: each with its kind, layer and weighting.
			seen = Wizard((f, w) =>
			{
				Assert.False(Find<CheckBox>(f, "chkCreateAttributeIndex").Checked);
				Pick(f, "Edit", "wzdFactorSummary");
				Assert.Equal(new[] { "Housing,Attribute,parcels,Yes,No", "Water,Proximity,wells,Yes,No", "Zoned,Overlap,zones,Yes,No" },
					Find<ListView>(f, "lstvwFactorSummary").Items.Cast<ListViewItem>()
						.Select(i => string.Join(",", i.SubItems.Cast<ListViewItem.ListViewSubItem>().Select(s => s.Text))).OrderBy(s => s).ToArray());
				// The proximity factor opens with its layer and rule.
				Find<ListView>(f, "lstvwFactorSummary").Items.Cast<ListViewItem>().Single(i => i.Text == "Water").Selected = true;
				Find<Button>(f, "btnEditFactor").PerformClick();
				Assert.True(Find<RadioButton>(f, "rdoFactor_Proximity").Checked);
				Assert.Equal("wells", Find<ComboBox>(f, "cboFactor_ProxLayer").Text);
				Assert.Equal("Higher", Find<ComboBox>(f, "cboFactor_ProximityRule").Text);
			});
			Assert.True(seen.Count == 1, Table(seen));

			// Its settings handed on in memory, as the template utility does, load again into the tool.
			System.Collections.Hashtable settings = new System.Collections.Hashtable();
			tool.Save(settings);
			Assert.True(tool.Load(settings));
		}

		[Fact]
		public void Required_factor_leaves_out_features_and_a_restraint_reverses_the_overlap()
		{
			List<string> seen = Wizard((f, w) =>
			{
				Find<TextBox>(f, "txtbxNewSuitabilityField").Text = "Quiet";
				Next(f, "wzdFactorSummary");
				AddFactor(f, "Housing", "rdoFactor_FromAttribute", () =>
				{
					Select(Find<ComboBox>(f, "cboFactor_FromAttributeField"), "HOMES");
					Find<RadioButton>(f, "rdoFactor_Requirement").Checked = true;
					Select(Find<ComboBox>(f, "cboFactor_RequiredOpt"), "<");
					Find<ComboBox>(f, "cboFactor_RequiredInput").Text = "4";
				});
				AddFactor(f, "Open", "rdoFactor_Overlap", () =>
				{
					Select(Find<ComboBox>(f, "cboFactor_OverlapLayer"), "zones");
					Select(Find<ComboBox>(f, "cboFactor_OverlapRule"), "Lower");
				});
				Find<CheckBox>(f, "chkbxRunNow").Checked = true;
				Press(w, w.FinishButtonText);
			});
			Assert.True(seen.Count == 1, Table(seen));
			ICVLayer parcels = _analysis.Layers["parcels"];
			Assert.StartsWith("If ( ( ( [ Attribute:Housing ] = -1 ) ), Then ( -1 )", parcels.Attributes["Quiet Raw Score"].FormulaString);
			// Fewer than 4 homes leaves the third parcel (2 homes) out: -1 all the way through.
			Assert.Equal(new[] { 0.0, 0, -1 }, Values("Housing"));
			// Outside the zone is better: the first parcel lies in it, the others are not inside it.
			Assert.Equal(new[] { 0.0, 100, 100 }, Values("Open"));
			Assert.Equal(new[] { 0.0, 500, -1 }, Values("Quiet Raw Score"));
			// Scaled over the parcels left in.
			Assert.Equal(new[] { 0.0, 100, -1 }, Values("Quiet"));

			// Editing the measure keeps the user's own field that the required factor tests.
			seen = Wizard((f, w) =>
			{
				Pick(f, "Edit", "wzdFactorSummary", "Quiet");
				Find<CheckBox>(f, "chkbxRunNow").Checked = true;
				Press(w, w.FinishButtonText);
			});
			Assert.True(seen.Count == 1, Table(seen));
			Assert.True(parcels.Attributes.Contains("HOMES"));
			Assert.Equal(new[] { 0.0, 100, -1 }, Values("Quiet"));
		}

		private static IEnumerable<Control> All(Control c)
		{
			foreach (Control child in c.Controls)
			{
				yield return child;
				foreach (Control below in All(child)) yield return below;
			}
		}
	}
}
