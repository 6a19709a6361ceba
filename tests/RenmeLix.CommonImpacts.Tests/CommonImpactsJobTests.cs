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
			Assert.Equal(new string[0], Messages(answers));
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
		internal static ModalAnswers Run(HostSession host, Action<CommonImpactsWizard, ActiproSoftware.Wizard.Wizard> drive, string yesTo = null, Func<Form, bool> other = null)
		{
			return ModalAnswers.Run(() => Assert.True(host.App.Bars.FindCommand(CommonImpactsWizardCmd.ProgId, true).Click()), f =>
			{
				CommonImpactsWizard w = f as CommonImpactsWizard;
				if (w == null && yesTo != null && f.Text == yesTo)
				{
					f.BeginInvoke(new Action(() => f.Controls.Find("btn1", true).OfType<Button>().Single(b => b.Text == "Yes").PerformClick()));
					return true;
				}
				if (w == null) return other != null && other(f);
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

		/// <summary>
		/// The user's click on a cell of a grid, at its middle: the pointer there, the button pressed (the grid
		/// makes the cell current) and released (the grid is clicked).
		/// </summary>
		internal static void Click(DataGrid grid, int row, int column)
		{
			System.Drawing.Rectangle cell = grid.GetCellBounds(row, column);
			System.Drawing.Point at = new System.Drawing.Point(cell.X + cell.Width / 2, cell.Y + cell.Height / 2);
			Cursor.Position = grid.PointToScreen(at);
			MouseEventArgs button = new MouseEventArgs(MouseButtons.Left, 1, at.X, at.Y, 0);
			foreach (string step in new[] { "OnMouseDown", "OnClick", "OnMouseUp" })
				typeof(Control).GetMethod(step, BindingFlags.NonPublic | BindingFlags.Instance).Invoke(grid, new object[] { step == "OnClick" ? EventArgs.Empty : button });
		}

		/// <summary>
		/// All impacts chosen, DU and FA as the buildings' fields, schools as points of interest, wetlands
		/// (or what onSensitiveLands chooses) as sensitive lands, residential taxes at the millage rate on a
		/// property value of 100000 a dwelling unit and commercial taxes at 2 dollars a square foot; Next
		/// through the pages, then Finish.
		/// </summary>
		private static ModalAnswers RunAll(HostSession host, string millage, List<string> pages, string yesTo = null, Func<Form, bool> other = null, Action<CommonImpactsWizard> first = null, Action<ActiproSoftware.Wizard.Wizard> onTaxes = null, Action<CommonImpactsWizard> onSensitiveLands = null, Action<CommonImpactsWizard> onPointsOfInterest = null)
		{
			return Run(host, (w, wz) =>
			{
				if (first != null) first(w);
				foreach (ListViewItem item in Find<ListView>(w, "lstvwCustomImpacts").Items) item.Checked = true;
				while (wz.SelectedPage.Name != "wzdSummary" && pages.Count < 12)
				{
					pages.Add(wz.SelectedPage.Name);
					switch (wz.SelectedPage.Name)
					{
						case "wzdBuildings":
							Pick(Find<ComboBox>(w, "cboField_DwellingUnits"), "DU");
							Pick(Find<ComboBox>(w, "cboField_FloorArea"), "FA");
							break;
						case "wzdPointsOfInterest":
							if (onPointsOfInterest != null) onPointsOfInterest(w);
							else Check(Find<DataGrid>(w, "dgPointsOfInterest"), "schools");
							break;
						case "wzdSensitiveLands":
							if (onSensitiveLands != null) onSensitiveLands(w);
							else Check(Find<DataGrid>(w, "dgSensitiveLands"), "wetlands");
							break;
						case "wzdTaxes":
							if (onTaxes != null) onTaxes(wz);
							Find<CheckBox>(w, "chkbxResTaxes").Checked = true;
							Find<TextBox>(w, "txtbxResMillageRate").Text = millage;
							Find<ComboBox>(w, "cboResPropertyValue").Text = "100000";
							Find<CheckBox>(w, "chkbxComTaxes").Checked = true;
							Find<TextBox>(w, "txtbxComSFootRate").Text = "2";
							break;
					}
					Shot("p" + pages.Count + "_" + wz.SelectedPage.Name);
					wz.PerformNextButtonClick();
				}
				pages.Add(wz.SelectedPage.Name);
				wz.PerformFinishButtonClick();
			}, yesTo, other);
		}

		/// <summary>The windows answered besides the wizard itself.</summary>
		private static string[] Messages(ModalAnswers answers)
		{
			return answers.Seen.Where(s => !s.StartsWith("CommonImpactsWizard: ")).ToArray();
		}

		private static double Value(ICVAnalysis analysis, string indicator)
		{
			return analysis.Indicators[indicator].GetValue(analysis.Scenarios["Base"]).AsNumber();
		}

		/// <summary>
		/// The labels under a chart image's X axis (the longest dark line in its lower half): runs of columns holding
		/// dark pixels below the axis's tick marks, a label's words closer than 12 pixels.
		/// </summary>
		private static int AxisLabels(string file)
		{
			Func<System.Drawing.Color, bool> dark = c => c.R + c.G + c.B < 300;
			using (System.Drawing.Bitmap image = new System.Drawing.Bitmap(file))
			{
				int axis = 0, longest = 0;
				for (int y = image.Height / 2; y < image.Height; y++)
					for (int x = 0, run = 0; x < image.Width; x++)
					{
						run = dark(image.GetPixel(x, y)) ? run + 1 : 0;
						if (run > longest) { longest = run; axis = y; }
					}
				int labels = 0, gap = image.Width;
				for (int x = 0; x < image.Width; x++)
				{
					bool ink = Enumerable.Range(axis + 6, Math.Max(0, image.Height - axis - 6)).Any(y => dark(image.GetPixel(x, y)));
					if (ink && gap > 12) labels++;
					gap = ink ? 0 : gap + 1;
				}
				return labels;
			}
		}

		[Fact]
		public void Finish_makes_the_impacts_charts_and_report_and_a_second_run_replaces_them()
		{
			ICVAnalysis analysis;
			using (HostSession host = Start(out analysis))
			{
				ModalAnswers.Run(() => analysis.Scenarios.NewScenario("Growth", false, analysis.Scenarios["Base"]));
				List<string> pages = new List<string>();
				string today = DateTime.Now.ToLongDateString();
				ModalAnswers answers = RunAll(host, "20", pages);
				Assert.Equal(new string[0], Messages(answers));
				Assert.Equal(new[] { "wzdIndexPage", "wzdBuildings", "wzdPointsOfInterest", "wzdSensitiveLands", "wzdTaxes", "wzdReportInfo", "wzdSummary" }, pages);

				// By hand, from the default assumptions: 10 dwelling units, 3000 sq ft of floor area.
				Assert.Equal(2.61, analysis.Assumptions["People per Household"].GetValue(analysis.Scenarios["Base"]).AsNumber(), 6);
				Assert.Equal(10, Value(analysis, "Total Dwelling Units"), 6);
				Assert.Equal(26.1, Value(analysis, "Population"), 6);                       // 2.61 * 10
				Assert.Equal(4.5414, Value(analysis, "School Kids"), 6);                    // 17.4% of 26.1
				Assert.Equal(15.24501, Value(analysis, "Labor Force"), 6);                  // 58.41% of 26.1
				Assert.Equal(56.6, Value(analysis, "Vehicle Trips"), 6);                    // 5.66 * 10
				// 9.72 miles / 22.6 mpg * 226.34 g / 453.6 g per lb * 365 days * 56.6 trips
				Assert.Equal(9.72 / 22.6 * 226.34 / 453.6 * 365 * 56.6, Value(analysis, "Carbon Monoxide Emissions"), 6);
				Assert.Equal(1029300, Value(analysis, "Water Use"), 6);                     // 282 * 365 * 10
				Assert.Equal(950, Value(analysis, "Residential Household Energy Use"), 6);  // 95 * 10
				Assert.Equal(3000.0 / 890, Value(analysis, "Commercial Jobs"), 6);
				Assert.Equal(273, Value(analysis, "Commercial Building Energy Use"), 6);    // 91 * 3000 / 1000
				Assert.Equal(3000.0 / 890 / 10, Value(analysis, "Jobs Housing Ratio"), 6);
				// B2 overlaps the wetland by 5 m x 5 m = 25 sq m, in acres.
				Assert.Equal(25 / 4046.8564224, Value(analysis, "Area of Sensitive Lands Crossed"), 9);
				// Distances to the school: B1 20 m, B2 25 m; in the map's units (metres), weighted by dwelling units, per unit.
				Assert.Equal((20 * 4 + 25 * 6) / 10.0, Value(analysis, "Average Proximity to schools Including Zero"), 6);
				Assert.Equal(20000, Value(analysis, "Total Residential Taxes"), 6);         // 20 mills * 100000 * 10
				Assert.Equal(6000, Value(analysis, "Total Commercial Taxes"), 6);           // 2 * 3000

				Assert.Contains("Population", analysis.Charts.Cast<ICVChart>().Select(c => c.Name));
				Assert.Contains("Area of Sensitive Lands Crossed", analysis.Charts.Cast<ICVChart>().Select(c => c.Name));
				string folder = Path.Combine(analysis.Path, "Reports", "Town Common Impacts");
				Assert.True(analysis.Reports.Contains("Town Common Impacts"));
				string report = File.ReadAllText(Path.Combine(folder, "Report.htm"));
				string copy = Environment.GetEnvironmentVariable("SHOTS");
				if (!string.IsNullOrEmpty(copy)) File.Copy(Path.Combine(folder, "Report.htm"), Path.Combine(copy, "Report.htm"), true);
				Assert.Contains("Water Use", report);
				Assert.DoesNotContain("ERROR:", report);
				Assert.True(File.Exists(Path.Combine(folder, "PrintReport.htm")));
				// Both files show the date ("include date" is on) and hold the script their section headings
				// and description pop-ups call.
				foreach (string page in new[] { report, File.ReadAllText(Path.Combine(folder, "PrintReport.htm")) })
				{
					Assert.Contains("<p class=\"date\">" + today, page);
					Assert.Contains("onclick=\"toggle(", page);
					Assert.Contains("onmousemove=\"ShowTooltip(", page);
					foreach (string function in new[] { "toggle(", "ShowTooltip(", "HideTooltip(" })
						Assert.Contains("function " + function, page);
				}
				// The "Printable version" link opens that file: its path quoted once, as a script string.
				Assert.Contains("window.open(\"" + Path.Combine(folder, "PrintReport.htm").Replace("\\", "\\\\") + "\")", report);
				Assert.True(File.Exists(Path.Combine(folder, "Images", "Population.png")));
				Assert.Contains("<img src=\"Images/Population.png\"", report);
				// With two scenarios each chart image, in both files, stands a bar over each scenario: two labels on its axis.
				foreach (string image in Directory.GetFiles(Path.Combine(folder, "Images"), "*.png"))
					Assert.Equal(Path.GetFileName(image) + ": 2", Path.GetFileName(image) + ": " + AxisLabels(image));

				// Run again at 10 mills: the same components, recomputed, none added beside them.
				string[] indicators = analysis.Indicators.Cast<ICVIndicator>().Select(i => i.Name).ToArray();
				string[] charts = analysis.Charts.Cast<ICVChart>().Select(c => c.Name).ToArray();
				int assumptions = analysis.Assumptions.Count;
				// The report of the first run is there: the wizard asks before replacing it.
				answers = RunAll(host, "10", new List<string>(), "Create Report");
				Assert.Equal(new[] { "MessageBox: Create Report|A report named 'Town Common Impacts' already exists. Do you want to replace it?" },
					Messages(answers).Select(m => string.Join("|", m.Split('|').Take(2))).ToArray());
				Assert.Equal(indicators, analysis.Indicators.Cast<ICVIndicator>().Select(i => i.Name).ToArray());
				Assert.Equal(charts, analysis.Charts.Cast<ICVChart>().Select(c => c.Name).ToArray());
				Assert.Equal(assumptions, analysis.Assumptions.Count);
				Assert.Equal(10000, Value(analysis, "Total Residential Taxes"), 6);
				Assert.Equal(1, analysis.Reports.Cast<ICVReport>().Count(r => r.Name.StartsWith("Town Common Impacts")));

				// The user gives Population's item a label, colour and pattern of their own in Chart Properties, OK; a run
				// with "retain existing chart settings" ticked keeps them, one with it unticked gives the defaults back.
				Func<object[]> item = () => analysis.Charts["Population"].Items.Cast<ICVChartItem>().Select(i => new object[] { i.Label, i.Color.ToArgb(), i.ItemPattern, i.IsGradientFill }).Single();
				object[] defaults = item();
				answers = ModalAnswers.Run(() => AnalysisUI.ChartsGrid.EditChart(analysis.Charts["Population"], host.Extension.FormsManager), f =>
				{
					if (!(f is AnalysisUI.EditChart)) return false;
					f.BeginInvoke(new Action(() =>
					{
						Find<TabControl>(f, "Tabs").SelectedIndex = 1;
						Find<TextBox>(f, "txtElementLabel").Text = "My population label";
						((BasicUI.ColorCombo)Find<ComboBox>(f, "cboElementColor")).SelectedColor = System.Drawing.Color.DarkGreen;
						Pick(Find<ComboBox>(f, "cboPattern"), "Hatch: Cross");
						Find<Button>(f, "btnOK").PerformClick();
					}));
					return true;
				});
				Assert.Equal(new[] { "EditChart" }, answers.Seen.Select(s => s.Split(':')[0]).ToArray());
				object[] own = item();
				Assert.Equal(new object[] { "My population label", System.Drawing.Color.DarkGreen.ToArgb(), (int)System.Windows.Forms.DataVisualization.Charting.ChartHatchStyle.Cross, false }, own);
				foreach (bool retain in new[] { true, false })
				{
					answers = RunAll(host, "10", new List<string>(), "Create Report", first: w => Find<CheckBox>(w, "chkbxRetainChartSettings").Checked = retain);
					Assert.Equal(new[] { "MessageBox: Create Report" }, Messages(answers).Select(m => m.Split('|')[0]).ToArray());
					Assert.Equal(retain ? own : defaults, item());
				}
			}
		}

		[Fact]
		public void A_layer_item_added_to_a_layer_list_is_announced_once()
		{
			ICVAnalysis analysis;
			using (HostSession host = Start(out analysis))
			{
				CommonImpactsCollection layers = new CommonImpactsCollection();
				List<int> added = new List<int>();
				layers.ListChanged += (s, e) => { if (e.ListChangedType == System.ComponentModel.ListChangedType.ItemAdded) added.Add(e.NewIndex); };
				layers.Add(new CILayerItem("schools", analysis.Layers["schools"], "buildings", null, null));
				Assert.Equal(new[] { 0 }, added);
			}
		}

		[Fact]
		public void A_click_on_a_sensitive_lands_box_ticks_that_layer_alone_and_holds()
		{
			ICVAnalysis analysis;
			using (HostSession host = Start(out analysis))
			{
				List<string> ticked = new List<string>();
				// The user clicks the schools' box, then the wetlands' box, then the wetlands' Proximity cell.
				ModalAnswers answers = RunAll(host, "20", new List<string>(), onSensitiveLands: w =>
				{
					DataGrid grid = Find<DataGrid>(w, "dgSensitiveLands");
					List<CILayerItem> items = ((System.Collections.IList)grid.DataSource).Cast<CILayerItem>().ToList();
					int schools = items.FindIndex(i => i.ItemName == "schools"), wetlands = items.FindIndex(i => i.ItemName == "wetlands");
					Click(grid, schools, 0);
					Click(grid, wetlands, 0);
					Click(grid, wetlands, 3);
					ticked.AddRange(items.Where(i => i.Checked).Select(i => i.ItemName));
				});
				Assert.Equal(new string[0], Messages(answers));
				Assert.Equal(new[] { "wetlands" }, ticked);
				// The wetlands are the sensitive lands of the run: B2 overlaps them by 25 sq m, in acres.
				Assert.Equal(25 / 4046.8564224, Value(analysis, "Area of Sensitive Lands Crossed"), 9);
				Assert.False(analysis.Indicators.Contains("Number of Sensitive Lands Crossed"));
			}
		}

		[Fact]
		public void A_second_run_with_other_sensitive_lands_removes_the_first_runs_attributes()
		{
			ICVAnalysis analysis;
			using (HostSession host = Start(out analysis))
			{
				// marsh (5,0)-(15,10) overlaps B1 by 5 m x 10 m; nests at (8,8) in B1 and (22,2) in B2, their layer's name
				// putting a space at the 50th character of "Number of Sensitive Lands Crossed (<layer>)"
				analysis.Layers.AddLayer("marsh", (IDataset)Shapefile(host.Folder, "marsh", esriGeometryType.esriGeometryPolygon, new[] { "CLASS" },
					new object[] { Square(5, 0, 10), 2.0 }));
				analysis.Layers.AddLayer("Sea turtle egg sites", (IDataset)Shapefile(host.Folder, "nests", esriGeometryType.esriGeometryPoint, new[] { "CLASS" },
					new object[] { Point(8, 8), 1.0 }, new object[] { Point(22, 2), 1.0 }));
				// a point of interest whose name (as the analysis cuts it, "… the Cove") puts a space at the 50th character
				// of "Average Proximity to <layer> Including Zero" and of "Proximity to <layer>"
				string beach = analysis.Layers.AddLayer("Public beach and dune access walkway near the Cove (2026)", (IDataset)Shapefile(host.Folder, "beach",
					esriGeometryType.esriGeometryPoint, new[] { "CLASS" }, new object[] { Point(5, -20), 1.0 })).Name;
				Action<CommonImpactsWizard, string, IEnumerable<string>> click = (w, name, layers) =>
				{
					DataGrid grid = Find<DataGrid>(w, name);
					foreach (string layer in layers.Where(l => l != null))
						Click(grid, ((System.Collections.IList)grid.DataSource).Cast<CILayerItem>().ToList().FindIndex(i => i.ItemName == layer), 0);
				};
				Assert.Equal(new string[0], Messages(RunAll(host, "20", new List<string>())));
				ICVLayer buildings = analysis.Layers["buildings"];
				Assert.True(buildings.Attributes.Contains("Building Impact on wetlands"));
				// Run again, the user clicking the nests' box and, of the points of interest, the beach's (the schools' kept
				// ticked), again as it stands, again with "retain existing chart settings" unticked, then clicking the marsh's
				// box and the beach's: each run leaves the buildings the attributes of its own sensitive lands alone, the
				// analysis one proximity attribute and indicator for the beach while it is ticked, charted (no "Chart Cannot Be
				// Completed"), and none after, and one point-of-interest chart holding an item for each ticked layer's
				// indicator, shown in the report.
				string[] beachMade = { "Proximity to Public beach and dune access walkway", "Average Proximity to Public beach and dune access" };
				string[] proximity = { beachMade[1], "Average Proximity to schools Including Zero" };
				string[][] runs = { new[] { "Sea turtle egg sites", "Number of Sensitive Lands Crossed _Sea turtle egg", beach },
					new[] { null, "Number of Sensitive Lands Crossed _Sea turtle egg" }, new[] { null, "Number of Sensitive Lands Crossed _Sea turtle egg" },
					new[] { "marsh", "Building Impact on marsh", beach } };
				for (int k = 0; k < runs.Length; k++)
				{
					string[] run = runs[k];
					ModalAnswers answers = RunAll(host, "20", new List<string>(), "Create Report", first: w => { if (k == 2) Find<CheckBox>(w, "chkbxRetainChartSettings").Checked = false; },
						onSensitiveLands: w => click(w, "dgSensitiveLands", new[] { run[0] }), onPointsOfInterest: w => click(w, "dgPointsOfInterest", run.Skip(2)));
					Assert.Equal(new[] { "MessageBox: Create Report" }, Messages(answers).Select(m => m.Split('|')[0]).ToArray());
					Assert.Equal(new[] { run[1] }, buildings.Attributes.Cast<ICVAttribute>().Select(a => a.Name)
						.Where(n => new[] { "wetlands", "marsh", "turtle" }.Any(n.Contains)).ToArray());
					Assert.Equal(run[0] == "marsh" ? new string[0] : beachMade, buildings.Attributes.Cast<ICVAttribute>().Select(a => a.Name)
						.Concat(analysis.Indicators.Cast<ICVIndicator>().Select(i => i.Name)).Where(n => n.Contains("beach")).ToArray());
					ICVChart chart = analysis.Charts.Cast<ICVChart>().Single(c => c.Title.StartsWith("Proximity to Selected POI"));
					Assert.Equal(run[0] == "marsh" ? proximity.Skip(1) : proximity, chart.Items.Cast<ICVChartItem>().Select(item => item.Element.Name).OrderBy(n => n, System.StringComparer.Ordinal));
					Assert.Contains("<img src=\"Images/" + chart.Name.Replace(",", "_") + ".png\"", File.ReadAllText(Path.Combine(analysis.Path, "Reports", "Town Common Impacts", "Report.htm")));
				}
				Assert.Equal(50 / 4046.8564224, Value(analysis, "Area of Sensitive Lands Crossed"), 9);
			}
		}

		[Fact]
		public void A_refused_Next_on_the_taxes_page_leaves_the_summary_listing_each_row_once()
		{
			ICVAnalysis analysis;
			using (HostSession host = Start(out analysis))
			{
				List<string> pages = new List<string>();
				// No taxes ticked: Next asks, and No keeps the user on the page; then taxes are set and Next goes on.
				ModalAnswers answers = RunAll(host, "20", pages, other: f =>
				{
					Button no = f.Controls.Find("btn2", true).OfType<Button>().SingleOrDefault(b => b.Text == "No");
					if (f.Text != "Taxes Not Specified" || no == null) return false;
					f.BeginInvoke(new Action(no.PerformClick));
					return true;
				}, onTaxes: wz =>
				{
					wz.PerformNextButtonClick();
					Assert.Equal("wzdTaxes", wz.SelectedPage.Name);
				});
				Assert.Equal(new[] { "MessageBox: Taxes Not Specified" }, Messages(answers).Select(m => m.Split('|')[0]).ToArray());
				Assert.Equal(new[] { "wzdIndexPage", "wzdBuildings", "wzdPointsOfInterest", "wzdSensitiveLands", "wzdTaxes", "wzdReportInfo", "wzdSummary" }, pages);
				// The tool's settings, with its charts, are saved; the report has its charts.
				CommonImpactsDecisionTool tool = (CommonImpactsDecisionTool)analysis.Tools[new Guid(CommonImpactsDecisionTool.ClassId)];
				Assert.Contains("Population", tool.ChartNames.Keys.Cast<object>().Select(c => c.ToString()));
				Assert.Contains("Population.png", File.ReadAllText(Path.Combine(analysis.Path, "Reports", "Town Common Impacts", "Report.htm")));
			}
		}

		[Fact]
		public void A_title_graphic_heads_both_reports()
		{
			ICVAnalysis analysis;
			using (HostSession host = Start(out analysis))
			{
				string graphic = Path.Combine(host.Folder, "title.png");
				using (System.Drawing.Bitmap image = new System.Drawing.Bitmap(20, 10)) image.Save(graphic, System.Drawing.Imaging.ImageFormat.Png);
				((CommonImpactsDecisionTool)analysis.Tools[new Guid(CommonImpactsDecisionTool.ClassId)]).Report_PathToGraphic = graphic;
				Assert.Equal(new string[0], Messages(RunAll(host, "20", new List<string>())));
				string folder = Path.Combine(analysis.Path, "Reports", "Town Common Impacts");
				Assert.True(File.Exists(Path.Combine(folder, "Images", "title.png")));
				foreach (string page in new[] { "Report.htm", "PrintReport.htm" })
					Assert.Contains("<img src=\"Images/title.png\"", File.ReadAllText(Path.Combine(folder, page)));
			}
		}

		[Fact]
		public void A_millage_rate_typed_with_a_decimal_point_keeps_it()
		{
			ICVAnalysis analysis;
			using (HostSession host = Start(out analysis))
			{
				ModalAnswers answers = RunAll(host, "1.5", new List<string>());
				Assert.Equal(new string[0], Messages(answers));
				Assert.Equal(1500, Value(analysis, "Total Residential Taxes"), 6);         // 1.5 mills * 100000 * 10
			}
		}

		[Fact]
		public void The_tools_settings_are_saved_with_the_analysis_and_loaded_again()
		{
			ICVAnalysis analysis;
			using (HostSession host = Start(out analysis))
			{
				ModalAnswers answers = RunAll(host, "20", new List<string>());
				Assert.Equal(new string[0], Messages(answers));
				analysis.Save(true);
				ICVAnalysis reopened = host.Extension.OpenAnalysis(analysis.Path);
				CommonImpactsDecisionTool tool = (CommonImpactsDecisionTool)reopened.Tools[new Guid(CommonImpactsDecisionTool.ClassId)];
				Assert.Equal("DU", tool.DwellingUnits.Name);
				Assert.Equal("FA", tool.FloorArea.Name);
				Assert.True(tool.RunResidentialTaxes);
				Assert.Equal(20, tool.ResPropertyRate, 6);
				Assert.Equal(2, tool.ComUsageRate, 6);
				Assert.Equal("Town Common Impacts", tool.Report_ReportName);
				Assert.Contains("schools", tool.PointsOfInterest.Keys.Cast<object>().Select(k => k.ToString()));
			}
		}

		[Fact]
		public void The_wizards_pages_read_as_common_impacts()
		{
			ICVAnalysis analysis;
			using (HostSession host = Start(out analysis))
			{
				List<string> captions = new List<string>();
				ModalAnswers answers = Run(host, (w, wz) =>
				{
					captions.Add(wz.SelectedPage.PageCaption);
					wz.PerformNextButtonClick();
					captions.Add(wz.SelectedPage.PageCaption);
				});
				Assert.Equal(new string[0], Messages(answers));
				Assert.Equal(new[] { "Welcome to the Common Impacts Wizard", "Buildings Layer" }, captions);
			}
		}

		private const string EventsKept = "Analysis Events - Maximum number of events to store for immediate retrieval";

		[Fact]
		public void Modify_Defaults_changes_an_assumptions_default_for_the_run()
		{
			ICVAnalysis analysis;
			Dictionary<string, string> defaults;
			using (HostSession host = Start(out analysis))
			{
				List<string> seen = new List<string>();
				// A source without a web address makes the details window ask; the user goes on.
				ModalAnswers answers = RunAll(host, "20", new List<string>(), "Missing URL", f =>
				{
					if (f is CICompConfiguration)
					{
						f.BeginInvoke(new Action(() =>
						{
							Shot("defaults");
							DataGridView grid = Find<DataGridView>(f, "dgvAssumptions");
							DataGridViewRow row = grid.Rows.Cast<DataGridViewRow>().Single(r => r.Cells.Cast<DataGridViewCell>().Any(c => Equals(c.Value, "People per Household")));
							grid.ClearSelection();
							grid.CurrentCell = row.Cells[0];
							row.Selected = true;
							Find<CheckBox>(f, "chkTemporaryChanges").Checked = true;
							Find<Button>(f, "btnProperties").PerformClick();
							Find<Button>(f, "btnOK").PerformClick();
						}));
						return true;
					}
					if (f is CompAssumptionDetails)
					{
						f.BeginInvoke(new Action(() =>
						{
							Shot("details");
							TextBox value = Find<TextBox>(f, "txtDefaultValue");
							seen.Add(value.Text);
							value.Text = "3";
							// Leaving the box (to click OK) writes it to the bound parameters.
							value.DataBindings[0].WriteValue();
							Find<Button>(f, "btnOK").PerformClick();
						}));
						return true;
					}
					return false;
				}, w => Find<Button>(w, "btnModifyDefaults").PerformClick());
				Assert.Equal(new string[0], Messages(answers).Where(m => !m.StartsWith("CICompConfiguration: ") && !m.StartsWith("CompAssumptionDetails: ") && !m.StartsWith("MessageBox: Missing URL|")).ToArray());
				Assert.Equal(new[] { "2.61" }, seen);
				// 3 people in each of the 10 dwelling units.
				Assert.Equal(30, Value(analysis, "Population"), 6);
				// Default Settings… (setup registered the tool's classes): the wizard's defaults; a changed one is kept
				ArcMap.PartRegistration.Register(typeof(CommonImpactsConfigurationManager).Assembly);
				defaults = ToolConfiguration.Open(host, new[] { "Common Impacts Wizard", "Sensitive Lands Proximity Distance", "250" })["Common Impacts Wizard"];
				ToolConfiguration.Open(host, new[] { "S360 Environment Settings", EventsKept, "300" });
			}
			// the next ArcMap reads both, though the tool in DecisionTools is not loaded yet when it starts
			Dictionary<string, Dictionary<string, string>> next = ToolConfiguration.InNextSession();
			Assert.Equal("250", next["Common Impacts Wizard"]["Sensitive Lands Proximity Distance"]);
			Assert.Equal("300", next["S360 Environment Settings"][EventsKept]);
			Assert.True(defaults["Points of Interest Distance Units"] == "feet" && defaults["Currency Units"] == "dollars" && defaults["Commercial Floor Area Units"] == "square feet" && defaults["Sensitive Lands Proximity Distance"] == "0", string.Join("|", defaults.Select(kv => kv.Key + "=" + kv.Value)));
		}
	}
}
