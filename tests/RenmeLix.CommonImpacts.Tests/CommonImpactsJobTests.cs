using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Runtime.CompilerServices;
using System.Windows.Forms;
using ESRI.ArcGIS.Carto;
using ESRI.ArcGIS.Geodatabase;
using ESRI.ArcGIS.Geometry;
using RenmeLix.Analysis;
using RenmeLix.MxExtension.Tests;
using RenmeLix.Utility;
using Xunit;

namespace RenmeLix.CommonImpacts.Tests
{
	/// <summary>
	/// Common Impacts as ArcMap runs it: the tool installed in the DecisionTools folder, an analysis with a
	/// dynamic buildings layer (dwelling units and floor area per building), schools as points of interest
	/// and wetlands as sensitive lands, the command clicked and the wizard driven by its buttons.
	/// </summary>
	public class CommonImpactsJobTests
	{
		/// <summary>Shapefile in the folder: polygons or points with their numeric fields.</summary>
		internal static IFeatureClass Shapefile(string folder, string name, esriGeometryType type, string[] fields, params object[][] rows)
		{
			IFeatureWorkspace ws = (IFeatureWorkspace)new ESRI.ArcGIS.DataSourcesFile.ShapefileWorkspaceFactoryClass().OpenFromFile(folder, 0);
			IFieldsEdit fs = new FieldsClass();
			IGeometryDefEdit geomDef = new GeometryDefClass();
			geomDef.GeometryType = type;
			geomDef.SpatialReference = new SpatialReferenceEnvironmentClass().CreateProjectedCoordinateSystem(26918);
			fs.AddField(new FieldClass { Name = "FID", Type = esriFieldType.esriFieldTypeOID });
			fs.AddField(new FieldClass { Name = "Shape", Type = esriFieldType.esriFieldTypeGeometry, GeometryDef = geomDef });
			foreach (string f in fields)
				fs.AddField(new FieldClass { Name = f, Type = esriFieldType.esriFieldTypeDouble });
			IFeatureClass fc = ws.CreateFeatureClass(name, fs, null, null, esriFeatureType.esriFTSimple, "Shape", "");
			foreach (object[] row in rows)
			{
				IFeature feature = fc.CreateFeature();
				feature.Shape = (IGeometry)row[0];
				for (int i = 0; i < fields.Length; i++)
					feature.set_Value(fc.FindField(fields[i]), row[i + 1]);
				feature.Store();
			}
			return fc;
		}

		internal static IGeometry Square(double x, double y, double size)
		{
			PolygonClass poly = new PolygonClass();
			foreach (double[] xy in new[] { new[] { x, y }, new[] { x, y + size }, new[] { x + size, y + size }, new[] { x + size, y }, new[] { x, y } })
			{
				PointClass pt = new PointClass();
				pt.PutCoords(xy[0], xy[1]);
				object missing = Type.Missing;
				((IPointCollection)poly).AddPoint(pt, ref missing, ref missing);
			}
			return poly;
		}

		internal static IGeometry Point(double x, double y)
		{
			PointClass pt = new PointClass();
			pt.PutCoords(x, y);
			return pt;
		}

		/// <summary>
		/// ArcMap with the tool installed and an analysis of buildings B1 (0,0)-(10,10): 4 dwelling units,
		/// 1000 sq ft; B2 (20,0)-(30,10): 6 dwelling units, 2000 sq ft (dynamic), school S1 at (5,30),
		/// wetland W1 (25,5)-(35,15).
		/// </summary>
		internal static HostSession Start(out ICVAnalysis analysis)
		{
			RuntimeHelpers.RunClassConstructor(typeof(HostSession).TypeHandle);
			File.Copy(typeof(CommonImpactsDecisionTool).Assembly.Location, Path.Combine(CVInfo.DecisionToolFolder, "RenmeLix.CommonImpacts.dll"), true);
			HostSession host = new HostSession();
			ICVAnalysis a = host.Extension.NewAnalysis(ecv_NewAnalysisMethod.NewBlank, Path.Combine(host.Folder, "Town"), "Town", "", "Base", "", true, null, "", ecv_SaveAnalysis.NoAction);
			a.Layers.AddLayer("buildings", (IDataset)Shapefile(host.Folder, "buildings", esriGeometryType.esriGeometryPolygon, new[] { "DU", "FA" },
				new object[] { Square(0, 0, 10), 4.0, 1000.0 }, new object[] { Square(20, 0, 10), 6.0, 2000.0 }));
			a.Layers.AddLayer("schools", (IDataset)Shapefile(host.Folder, "schools", esriGeometryType.esriGeometryPoint, new[] { "SEATS" },
				new object[] { Point(5, 30), 100.0 }));
			a.Layers.AddLayer("wetlands", (IDataset)Shapefile(host.Folder, "wetlands", esriGeometryType.esriGeometryPolygon, new[] { "CLASS" },
				new object[] { Square(25, 5, 10), 1.0 }));
			ModalAnswers answers = ModalAnswers.Run(() => Assert.True(((CVAnalysis)a).MakeLayerDynamic(a.Layers["buildings"], true)));
			Assert.True(answers.Seen.Count == 0, string.Join(Environment.NewLine, answers.Seen));
			analysis = a;
			return host;
		}

		internal static void When<T>(Action<T> act) where T : Form
		{
			When(f => f is T, f => act((T)f));
		}

		internal static void When(Func<Form, bool> which, Action<Form> act)
		{
			Timer timer = new Timer { Interval = 50 };
			DateTime end = DateTime.Now.AddSeconds(30);
			timer.Tick += (s, e) =>
			{
				Form form = Application.OpenForms.Cast<Form>().LastOrDefault(f => f.Visible && which(f));
				if (form == null && DateTime.Now < end) return;
				timer.Dispose();
				if (form != null) act(form);
			};
			timer.Start();
		}

		internal static T Find<T>(Control form, string name) where T : Control
		{
			return (T)form.Controls.Find(name, true).Single();
		}

		internal static void Shot(string name)
		{
			string dir = Environment.GetEnvironmentVariable("SHOTS");
			if (string.IsNullOrEmpty(dir)) return;
			Application.DoEvents();
			System.Diagnostics.Process.Start("sh", "-c \"import -window root " + Path.Combine(dir, name) + ".png\"").WaitForExit();
		}

		/// <summary>
		/// Clicks the command as ArcMap does and drives the wizard once it shows; the drive runs outside the
		/// answering timer, so message boxes and error windows it opens are recorded and closed.
		/// </summary>
		internal static ModalAnswers Run(HostSession host, Action<CommonImpactsWizard, ActiproSoftware.Wizard.Wizard> drive)
		{
			return ModalAnswers.Run(() => Assert.True(host.App.Bars.FindCommand(CommonImpactsWizardCmd.ProgId, true).Click()), f =>
			{
				CommonImpactsWizard w = f as CommonImpactsWizard;
				if (w == null) return false;
				w.BeginInvoke(new Action(() =>
				{
					try { drive(w, Find<ActiproSoftware.Wizard.Wizard>(w, "wzdCImpacts")); }
					finally { if (w.Visible) w.Close(); }
				}));
				return true;
			});
		}

		internal static void Pick(ComboBox box, string text)
		{
			box.SelectedIndex = box.Items.Cast<object>().Select(o => o.ToString()).ToList().IndexOf(text);
		}

		/// <summary>Ticks the layer's row of a layer grid.</summary>
		internal static void Check(DataGrid grid, string layer)
		{
			CILayerItem item = ((System.Collections.IList)grid.DataSource).Cast<CILayerItem>().Single(i => i.ItemName == layer);
			item.Checked = true;
		}

		[Fact]
		public void Walk()
		{
			ICVAnalysis analysis;
			using (HostSession host = Start(out analysis))
			{
				List<string> pages = new List<string>();
				ModalAnswers answers = Run(host, (w, wz) =>
				{
					foreach (ListViewItem item in Find<ListView>(w, "lstvwCustomImpacts").Items) item.Checked = true;
					for (int i = 0; i < 12; i++)
					{
						pages.Add(wz.SelectedPage.Name);
						if (wz.SelectedPage.Name == "wzdBuildings")
						{
							Pick(Find<ComboBox>(w, "cboField_DwellingUnits"), "DU");
							Pick(Find<ComboBox>(w, "cboField_FloorArea"), "FA");
						}
						if (wz.SelectedPage.Name == "wzdPointsOfInterest") Check(Find<DataGrid>(w, "dgPointsOfInterest"), "schools");
						if (wz.SelectedPage.Name == "wzdSensitiveLands") Check(Find<DataGrid>(w, "dgSensitiveLands"), "wetlands");
						if (wz.SelectedPage.Name == "wzdTaxes")
						{
							Find<CheckBox>(w, "chkbxResTaxes").Checked = true;
							Find<TextBox>(w, "txtbxResMillageRate").Text = "20";
							Find<ComboBox>(w, "cboResPropertyValue").Text = "100000";
							Find<CheckBox>(w, "chkbxComTaxes").Checked = true;
							Find<TextBox>(w, "txtbxComSFootRate").Text = "2";
						}
						Shot("p" + i + "_" + wz.SelectedPage.Name);
						if (wz.SelectedPage.Name == "wzdSummary") { wz.PerformFinishButtonClick(); break; }
						wz.PerformNextButtonClick();
					}
				});
				ICVScenario b = analysis.Scenarios["Base"];
				var _x = (analysis.Indicators.Cast<ICVIndicator>().Select(x => x.Name + " = " + x.GetValue(b).AsString() + " :: " + x.FormulaString).ToArray());
				File.WriteAllLines("/tmp/ind21.txt", analysis.Indicators.Cast<ICVIndicator>().Select(x => x.Name + " = " + x.GetValue(b).AsString() + " :: " + x.FormulaString).Concat(analysis.Attributes.Cast<ICVAttribute>().Select(x => "ATTR " + x.Name + " :: " + x.FormulaString)).Concat(answers.Seen).Concat(Directory.GetFiles(analysis.Path, "*", SearchOption.AllDirectories)).Concat(analysis.Charts.Cast<ICVChart>().Select(c => "CHART " + c.Name)).Concat(analysis.Alerts.Cast<ICVAlert>().Select(c => "ALERT " + c.Name)).Concat(analysis.Reports.Cast<ICVReport>().Select(c => "REPORT " + c.Name)));
				Assert.Equal(new string[0], pages);
			}
		}
	}
}
