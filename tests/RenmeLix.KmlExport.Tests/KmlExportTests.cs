/*
 * Exercises the KML export commands against an ArcMap session. KmlPlan builds two UTM shapefiles
 * and an analysis whose Base and Growth scenarios draw the blocks in different colours, and offers
 * helpers to store export settings and read back the written KMZ. Tests either drive the settings
 * dialog through its named controls, or build KmlExportSettings in code and store them with
 * KeepSettings before clicking the export command. They then open the KMZ's doc.kml and check the
 * folders per scenario and layer, coordinates in degrees, styles, extrusion, models, image
 * overlays and refusal messages. Dialog finds controls by name and reads a message box's text from
 * its private fields.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Globalization;
using System.IO;
using System.IO.Compression;
using System.Linq;
using System.Reflection;
using System.Windows.Forms;
using System.Xml.Linq;
using ESRI.ArcGIS.Carto;
using ESRI.ArcGIS.Display;
using ESRI.ArcGIS.Geodatabase;
using NetTopologySuite.Features;
using NetTopologySuite.Geometries;
using NetTopologySuite.IO.Esri;
using RenmeLix.Analysis;
using RenmeLix.KmlExport;
using RenmeLix.MxExtension.Tests;
using Xunit;

namespace RenmeLix.KmlExport.Tests
{
	/// <summary>
	/// ArcMap with an analysis of two scenarios (Base drawing the blocks red, Growth blue) over two
	/// shapefiles in WGS 1984 UTM zone 33N: blocks (polygons with a HEIGHT) and trees (points).
	/// Easting 500000 is the zone's central meridian, 15°E, and northing 0 the equator.
	/// </summary>
	internal sealed class KmlPlan : IDisposable
	{
		/// <summary>
		/// Written as each shapefile's .prj, so the coordinates are read in this projection.
		/// </summary>
		private const string Utm33N = "PROJCS[\"WGS_1984_UTM_Zone_33N\",GEOGCS[\"GCS_WGS_1984\",DATUM[\"D_WGS_1984\",SPHEROID[\"WGS_1984\",6378137.0,298.257223563]],PRIMEM[\"Greenwich\",0.0],UNIT[\"Degree\",0.0174532925199433]],PROJECTION[\"Transverse_Mercator\"],PARAMETER[\"False_Easting\",500000.0],PARAMETER[\"False_Northing\",0.0],PARAMETER[\"Central_Meridian\",15.0],PARAMETER[\"Scale_Factor\",0.9996],PARAMETER[\"Latitude_Of_Origin\",0.0],UNIT[\"Meter\",1.0]]";

		/// <summary>
		/// Each KmlPlan opens its own HostSession and disposes of it in Dispose.
		/// </summary>
		public readonly HostSession Host = new HostSession();
		public readonly ICVAnalysis Analysis;

		public KmlPlan()
		{
			GeometryFactory gf = new GeometryFactory();
			// Two 1000 m squares at eastings 500000 and 502000, with a 1000 m gap between them.
			// They are written to Host.Folder, which is opened later as the shapefile workspace.
			WriteShapefile("blocks",
				Feature(Square(gf, 500000, 0), "HEIGHT", 12.5),
				Feature(Square(gf, 502000, 0), "HEIGHT", 30.0));
			// One point 500 m east and 500 m north of the first block's corner.
			WriteShapefile("trees", Feature(gf.CreatePoint(new Coordinate(500500, 500)), "KIND", "oak"));
			Analysis = Host.Extension.NewAnalysis(ecv_NewAnalysisMethod.UseCurrentMap, Path.Combine(Host.Folder, "Plan"), "Plan", "", "Base", "", true, null, "", ecv_SaveAnalysis.NoAction);
			// added to the open analysis's map, as Add Data adds them: they join the analysis
			IFeatureWorkspace ws = (IFeatureWorkspace)new ESRI.ArcGIS.DataSourcesFile.ShapefileWorkspaceFactoryClass().OpenFromFile(Host.Folder, 0);
			IMap map = Host.App.HostDoc.FocusMap;
			map.AddLayer(new FeatureLayerClass { FeatureClass = ws.OpenFeatureClass("blocks"), Name = "blocks" });
			map.AddLayer(new FeatureLayerClass { FeatureClass = ws.OpenFeatureClass("trees"), Name = "trees" });
			// Growth is created from Base, and each scenario then gets its own renderer for
			// blocks.
			Analysis.Scenarios.NewScenario("Growth", false, Analysis.Scenarios["Base"]);
			// Base is red and Growth blue; the KML colours and image pixels are checked against
			// these.
			SetColor("Base", 255, 0, 0);
			SetColor("Growth", 0, 0, 255);
		}

		/// <summary>Where the settings dialog puts the file: beside the analysis's map document.</summary>
		public string KmzPath
		{
			get { return Path.Combine(Analysis.Path, "Plan.kmz"); }
		}

		private static Polygon Square(GeometryFactory gf, double x, double y)
		{
			// clockwise, as shapefiles keep exterior rings
			return gf.CreatePolygon(new[] { new Coordinate(x, y), new Coordinate(x, y + 1000), new Coordinate(x + 1000, y + 1000), new Coordinate(x + 1000, y), new Coordinate(x, y) });
		}

		private static NetTopologySuite.Features.IFeature Feature(NetTopologySuite.Geometries.Geometry g, string field, object value)
		{
			AttributesTable a = new AttributesTable();
			a.Add(field, value);
			return new NetTopologySuite.Features.Feature(g, a);
		}

		private void WriteShapefile(string name, params NetTopologySuite.Features.IFeature[] features)
		{
			string shp = Path.Combine(Host.Folder, name + ".shp");
			// The .prj beside the shapefile is written separately, from the same path.
			Shapefile.WriteAllFeatures(features, shp);
			File.WriteAllText(Path.ChangeExtension(shp, ".prj"), Utm33N);
		}

		private void SetColor(string scenario, int r, int g, int b)
		{
			// GetArcLayer(scenario) gives that scenario's ArcMap layer, so each scenario keeps its
			// own renderer.
			IGeoFeatureLayer layer = (IGeoFeatureLayer)Analysis.Layers["blocks"].GetArcLayer(scenario);
			layer.Renderer = new SimpleRendererClass { Symbol = new SimpleFillSymbolClass { Color = new RgbColorClass { Red = r, Green = g, Blue = b } } };
		}

		public T Command<T>() where T : ESRI.ArcGIS.SystemUI.ICommand, new()
		{
			return Host.Command<T>();
		}

		/// <summary>The settings kept with the analysis, as the setup command keeps them.</summary>
		public void KeepSettings(KmlExportSettings settings)
		{
			Hashtable dict = new Hashtable();
			// settings.Save fills the Hashtable, which is stored under the export command's class
			// id, the key that GetToolSettings reads in the last test.
			settings.Save(dict);
			Analysis.Tools.SetToolSettings(new Guid(KmlExportCmd.ClassId), dict);
		}

		/// <summary>
		/// The KML 2.2 namespace. Every element lookup below qualifies its name with it, since
		/// unqualified names would not match.
		/// </summary>
		public static XNamespace Kml = "http://www.opengis.net/kml/2.2";

		public XDocument ReadKml()
		{
			// The KMZ is a zip archive, and the doc.kml entry is the document read.
			using (ZipArchive zip = ZipFile.OpenRead(KmzPath))
			using (Stream s = zip.GetEntry("doc.kml").Open())
			{
				return XDocument.Load(s);
			}
		}

		/// <summary>The folders of a scenario's folder, by name.</summary>
		public static Dictionary<string, XElement> Folders(XDocument kml, string scenario)
		{
			// Takes the Document's top-level folder named after the scenario; Single fails if
			// there is none or more than one.
			XElement folder = kml.Root.Element(Kml + "Document").Elements(Kml + "Folder").Single(f => (string)f.Element(Kml + "name") == scenario);
			// Its child folders, one per exported layer, are keyed by name. Two layer folders with
			// the same name would make ToDictionary throw.
			return folder.Elements(Kml + "Folder").ToDictionary(f => (string)f.Element(Kml + "name"));
		}

		public static List<double[]> Coordinates(XElement e)
		{
			// Each coordinates element is split on spaces into tuples, and each tuple on commas,
			// using the invariant culture. Every entry is longitude, latitude and, when present,
			// altitude, in document order.
			return e.Descendants(Kml + "coordinates").SelectMany(c => ((string)c).Split(new[] { ' ' }, StringSplitOptions.RemoveEmptyEntries))
				.Select(t => t.Split(',').Select(v => double.Parse(v, CultureInfo.InvariantCulture)).ToArray()).ToList();
		}

		public void Dispose()
		{
			Host.Dispose();
		}
	}

	internal static class Dialog
	{
		public static T Find<T>(Control parent, string name) where T : Control
		{
			// Searches every descendant by name; Single requires exactly one match.
			return (T)parent.Controls.Find(name, true).Single();
		}

		/// <summary>The text of a message box (mono draws it, with no label to read).</summary>
		public static string MessageOf(Form f)
		{
			// Walks from the dialog's own type up to, but not into, Form, and returns the first
			// private string field that is set and differs from the caption. For a plain Form the
			// loop never runs and "" is returned.
			for (Type t = f.GetType(); t != typeof(Form); t = t.BaseType)
				foreach (FieldInfo fi in t.GetFields(BindingFlags.Instance | BindingFlags.NonPublic | BindingFlags.DeclaredOnly))
					if (fi.FieldType == typeof(string) && (string)fi.GetValue(f) != f.Text && !String.IsNullOrEmpty((string)fi.GetValue(f)))
						return (string)fi.GetValue(f);
			return "";
		}
	}

	public class KmlExportTests
	{
		[Fact]
		public void Setup_keeps_the_settings_with_the_analysis_and_Export_Now_writes_each_scenario_in_its_colours()
		{
			using (KmlPlan plan = new KmlPlan())
			{
				// The Present menu's items are expanded into a ToolStrip so their captions can be
				// read.
				ArcMap.BarItem menu = (ArcMap.BarItem)plan.Host.App.Bars.Find("RenmeLix.MxExtension.PresentMenu", false, false);
				ToolStrip strip = new ToolStrip();
				plan.Host.App.Bars.AddItems(menu.Definition, strip.Items, false, 0);
				List<string> captions = strip.Items.Cast<ToolStripItem>().Select(i => i.Text).ToList();
				Assert.Contains(new KmlExportCmd().Caption, captions);
				Assert.Contains(new KmlSetupCmd().Caption, captions);

				KmlSetupCmd setup = plan.Command<KmlSetupCmd>();
				Assert.True(setup.Enabled);
				string[] tabs = null;
				System.Drawing.Color shownColor = System.Drawing.Color.Empty;
				// Only the settings dialog is acted on: its tabs and the blocks colour are read,
				// chkOpenGE is cleared, trees is unchecked, and Export Now is clicked.
				ModalAnswers answers = ModalAnswers.Run(setup.OnClick, f =>
				{
					if (!(f is ExportSettingsDlg)) return false;
					tabs = Dialog.Find<TabControl>(f, "Tabs").TabPages.Cast<TabPage>().Select(p => p.Text).ToArray();
					// the colour offered for the blocks: the active map's (Growth draws them blue)
					shownColor = ((KmlExportNode)Dialog.Find<ListView>(f, "lstLayers").Items.Cast<ListViewItem>().Single(i => i.Text == "blocks").Tag).Color;
					Dialog.Find<CheckBox>(f, "chkOpenGE").Checked = false;
					// With trees unchecked, blocks is the only layer folder per scenario, as
					// checked below.
					Dialog.Find<ListView>(f, "lstLayers").Items.Cast<ListViewItem>().Single(i => i.Text == "trees").Checked = false;
					Dialog.Find<Button>(f, "btnExportNow").PerformClick();
					return true;
				});
				Assert.True(answers.Seen.Count == 1, String.Join(Environment.NewLine, answers.Seen));
				Assert.Equal(new[] { "General", "Scenarios", "Layers", "TimeScope", "Charts" }, tabs);
				Assert.Equal(System.Drawing.Color.Blue.ToArgb(), shownColor.ToArgb());

				XDocument kml = plan.ReadKml();
				foreach (string scenario in new[] { "Base", "Growth" })
				{
					Dictionary<string, XElement> layers = KmlPlan.Folders(kml, scenario);
					Assert.Equal(new[] { "blocks" }, layers.Keys.ToArray());
					// Two placemarks, one per block square.
					Assert.Equal(2, layers["blocks"].Elements(KmlPlan.Kml + "Placemark").Count());
					// projected from UTM 33N: (500000, 0) is (15°E, 0°); 1000 m is about 0.009°
					List<double[]> coords = KmlPlan.Coordinates(layers["blocks"]);
					// The first vertex is the first block's corner (500000, 0), which falls
					// exactly on 15°E, 0°.
					Assert.Equal(15.0, coords[0][0], 6);
					Assert.Equal(0.0, coords[0][1], 6);
					// The vertices span 3000 m east, about 0.027°, and 1000 m north.
					Assert.All(coords, c => Assert.InRange(c[0], 15.0, 15.03));
					Assert.All(coords, c => Assert.InRange(c[1], 0.0, 0.0091));
					// At least one vertex lies on the northern edge, just past 0.009° latitude.
					Assert.Contains(coords, c => c[1] > 0.009);
				}
				// KML colours are aabbggrr: Base red, Growth blue
				Assert.All(KmlPlan.Folders(kml, "Base")["blocks"].Descendants(KmlPlan.Kml + "PolyStyle"), s => Assert.Equal("ff0000ff", (string)s.Element(KmlPlan.Kml + "color")));
				Assert.All(KmlPlan.Folders(kml, "Growth")["blocks"].Descendants(KmlPlan.Kml + "PolyStyle"), s => Assert.Equal("ffff0000", (string)s.Element(KmlPlan.Kml + "color")));

				// Kept with the analysis: saved, opened again and shown again by the dialog.
				plan.Analysis.Save(true);
				// Opening again reads the settings stored with the saved analysis, which the
				// dialog then shows.
				plan.Host.Extension.OpenAnalysis(plan.Analysis.Path);
				bool openGE = true, treesChecked = true;
				string fileName = null;
				ModalAnswers.Run(plan.Command<KmlSetupCmd>().OnClick, f =>
				{
					if (!(f is ExportSettingsDlg)) return false;
					openGE = Dialog.Find<CheckBox>(f, "chkOpenGE").Checked;
					treesChecked = Dialog.Find<ListView>(f, "lstLayers").Items.Cast<ListViewItem>().Single(i => i.Text == "trees").Checked;
					fileName = Dialog.Find<Label>(f, "lblFileName").Text;
					return false;
				});
				// These are the three values left when Export Now was clicked: chkOpenGE off,
				// trees unchecked, and the default file beside the analysis.
				Assert.False(openGE);
				Assert.False(treesChecked);
				Assert.Equal(plan.KmzPath, fileName);
			}
		}

		[Fact]
		public void Export_extrudes_polygons_by_their_height_field_and_places_the_chosen_model_at_each_point()
		{
			using (KmlPlan plan = new KmlPlan())
			{
				// A models KMZ holding one entry, models/oak.dae. Its content is compared later
				// with what the export carries.
				string models = Path.Combine(plan.Host.Folder, "trees.kmz");
				using (ZipArchive zip = ZipFile.Open(models, ZipArchiveMode.Create))
				using (StreamWriter w = new StreamWriter(zip.CreateEntry("models/oak.dae").Open()))
					w.Write("<COLLADA/>");

				// The settings are built in code rather than through the dialog: only the Growth
				// scenario, blocks extruded by HEIGHT, and trees drawn as models turned 45°.
				KmlExportSettings settings = new KmlExportSettings(plan.Analysis);
				settings.FileName = plan.KmzPath;
				settings.OpenGEAfterExport = false;
				settings.Scenarios.Add(plan.Analysis.Scenarios["Growth"]);
				ICVLayer blocks = plan.Analysis.Layers["blocks"];
				KmlExportNode extrude = settings.Nodes.Add(blocks);
				extrude.Mode = ExportMode.Extrude;
				extrude.Extrude = ExtrudeMode.Field;
				extrude.ExtrudeField = blocks.Attributes["HEIGHT"];
				KmlExportNode trees = settings.Nodes.Add(plan.Analysis.Layers["trees"]);
				trees.Mode = ExportMode.Models;
				trees.ModelFiles.AddRange(GEUtil.GetModelFilesInZip(models));
				trees.Orientation = 45;
				// Stored with the analysis, so the export command reads them when clicked.
				plan.KeepSettings(settings);

				ModalAnswers answers = ModalAnswers.Run(plan.Command<KmlExportCmd>().OnClick);
				// No message box or other window appeared during the export.
				Assert.True(answers.Seen.Count == 0, String.Join(Environment.NewLine, answers.Seen));

				Dictionary<string, XElement> layers = KmlPlan.Folders(plan.ReadKml(), "Growth");
				XElement[] polygons = layers["blocks"].Descendants(KmlPlan.Kml + "Polygon").ToArray();
				// Every polygon has extrude set to 1.
				Assert.All(polygons, p => Assert.Equal("1", (string)p.Element(KmlPlan.Kml + "extrude")));
				// Each polygon's vertices all share one altitude, its HEIGHT, in shapefile order:
				// 12.5 for the block at 500000 and 30.0 for the block at 502000.
				Assert.Equal(new[] { 12.5, 30.0 }, polygons.Select(p => KmlPlan.Coordinates(p).Select(c => c[2]).Distinct().Single()).ToArray());
				// Growth draws the blocks blue
				Assert.Equal("ffff0000", (string)layers["blocks"].Descendants(KmlPlan.Kml + "PolyStyle").First().Element(KmlPlan.Kml + "color"));

				XElement model = layers["trees"].Descendants(KmlPlan.Kml + "Model").Single();
				// 500 m east and north of (15°E, 0°)
				Assert.InRange((double)model.Descendants(KmlPlan.Kml + "longitude").Single(), 15.0044, 15.0046);
				Assert.InRange((double)model.Descendants(KmlPlan.Kml + "latitude").Single(), 0.0044, 0.0046);
				// Orientation 45 becomes the model's heading.
				Assert.Equal(45.0, (double)model.Descendants(KmlPlan.Kml + "heading").Single());
				// The href names an entry inside the exported KMZ. Its content must equal the
				// model written above, so the model file is carried into the export.
				string href = (string)model.Descendants(KmlPlan.Kml + "href").Single();
				using (ZipArchive zip = ZipFile.OpenRead(plan.KmzPath))
				using (StreamReader r = new StreamReader(zip.GetEntry(href).Open()))
					Assert.Equal("<COLLADA/>", r.ReadToEnd());
			}
		}

		[Fact]
		public void Image_mode_lays_the_drawn_layer_over_its_geographic_extent_and_charts_go_in_as_images()
		{
			using (KmlPlan plan = new KmlPlan())
			{
				KmlExportSettings settings = new KmlExportSettings(plan.Analysis);
				settings.FileName = plan.KmzPath;
				settings.OpenGEAfterExport = false;
				settings.Scenarios.Add(plan.Analysis.Scenarios["Base"]);
				// One chart is added to the export settings, so the KMZ should hold exactly one
				// ScreenOverlay, named Homes.
				settings.Charts.Add(plan.Analysis.Charts.NewChart("Homes", ecv_ChartType.Bar));
				// the blocks' extent is 3000 m by 1000 m: 10 m a pixel
				KmlExportNode image = settings.Nodes.Add(plan.Analysis.Layers["blocks"]);
				image.Mode = ExportMode.Image;
				image.ImageSize = new System.Drawing.Size(300, 100);
				plan.KeepSettings(settings);

				ModalAnswers answers = ModalAnswers.Run(plan.Command<KmlExportCmd>().OnClick);
				Assert.True(answers.Seen.Count == 0, String.Join(Environment.NewLine, answers.Seen));

				XDocument kml = plan.ReadKml();
				XElement overlay = KmlPlan.Folders(kml, "Base")["blocks"].Element(KmlPlan.Kml + "GroundOverlay");
				XElement box = overlay.Element(KmlPlan.Kml + "LatLonBox");
				Assert.Equal(15.0, (double)box.Element(KmlPlan.Kml + "west"), 6);
				Assert.Equal(0.0, (double)box.Element(KmlPlan.Kml + "south"), 6);
				// 3000 m east of 15°E is about 0.027°.
				Assert.InRange((double)box.Element(KmlPlan.Kml + "east"), 15.026, 15.028);
				// 1000 m north of the equator is about 0.009°.
				Assert.InRange((double)box.Element(KmlPlan.Kml + "north"), 0.0089, 0.0091);
				XElement chart = kml.Descendants(KmlPlan.Kml + "ScreenOverlay").Single();
				Assert.Equal("Homes", (string)chart.Element(KmlPlan.Kml + "name"));
				using (ZipArchive zip = ZipFile.OpenRead(plan.KmzPath))
				{
					using (System.Drawing.Bitmap bmp = new System.Drawing.Bitmap(zip.GetEntry((string)overlay.Descendants(KmlPlan.Kml + "href").Single()).Open()))
					{
						Assert.Equal(new System.Drawing.Size(300, 100), bmp.Size);
						// Base draws the blocks red; between them the ground shows through
						Assert.Equal(System.Drawing.Color.Red.ToArgb(), bmp.GetPixel(50, 50).ToArgb());
						// Pixel x 150 is 1500 m from the west edge, inside the gap between 501000
						// and 502000, so its alpha is 0.
						Assert.Equal(0, bmp.GetPixel(150, 50).A);
					}
					using (System.Drawing.Bitmap bmp = new System.Drawing.Bitmap(zip.GetEntry((string)chart.Descendants(KmlPlan.Kml + "href").Single()).Open()))
						Assert.Equal(new System.Drawing.Size(400, 300), bmp.Size);
				}
			}
		}

		[Fact]
		public void Export_is_refused_with_the_dialogs_message_until_a_file_and_a_scenario_are_set()
		{
			using (KmlPlan plan = new KmlPlan())
			{
				List<string> messages = new List<string>();
				// Records the text of each window that appears during a click, without acting on
				// it.
				Func<Form, bool> note = f => { messages.Add(Dialog.MessageOf(f)); return false; };
				// Nothing is stored for the export yet, so this click is refused for the file
				// name.
				ModalAnswers.Run(plan.Command<KmlExportCmd>().OnClick, note);

				// the only scenario chosen has been deleted since
				KmlExportSettings settings = new KmlExportSettings(plan.Analysis);
				settings.FileName = plan.KmzPath;
				settings.Nodes.Add(plan.Analysis.Layers["blocks"]);
				plan.KeepSettings(settings);
				ModalAnswers.Run(plan.Command<KmlExportCmd>().OnClick, note);

				Assert.Equal(new[] { "You must specify a file name.", "Please select at least one scenario." }, messages);
				// Neither refusal wrote a file.
				Assert.False(File.Exists(plan.KmzPath));
			}
		}

		[Fact]
		public void Settings_dialog_refuses_no_scenario_and_an_overwrite_declined_and_keeps_nothing()
		{
			using (KmlPlan plan = new KmlPlan())
			{
				// An existing file at the output path makes OK ask about overwriting.
				File.WriteAllText(plan.KmzPath, "older export");
				List<string> messages = new List<string>();
				bool stayedOpen = false;
				// the message boxes of a click: the first question declined, the next accepted
				Func<Form, bool> answerBox = f =>
				{
					if (f is ExportSettingsDlg) return true;
					messages.Add(Dialog.MessageOf(f));
					// The first message box is answered No and every later one Yes; a box with
					// neither button is only recorded.
					Button answer = f.Controls.OfType<Button>().FirstOrDefault(b => b.Text.Replace("&", "") == (messages.Count == 1 ? "No" : "Yes"));
					if (answer == null) return false;
					answer.PerformClick();
					return true;
				};
				ModalAnswers.Run(plan.Command<KmlSetupCmd>().OnClick, f =>
				{
					if (!(f is ExportSettingsDlg)) return false;
					Button ok = Dialog.Find<Button>(f, "btnOK");
					// The first OK click: the overwrite question it raises is answered No.
					ModalAnswers.Run(ok.PerformClick, answerBox);
					// With every scenario unchecked, the second OK click must end in the scenario
					// refusal.
					foreach (ListViewItem i in Dialog.Find<ListView>(f, "lstScenarios").Items) i.Checked = false;
					ModalAnswers.Run(ok.PerformClick, answerBox);
					stayedOpen = f.Visible;
					return false;
				});
				Assert.True(stayedOpen);
				// Three messages across both clicks: the first is the overwrite question and the
				// last is the scenario refusal.
				Assert.Equal(3, messages.Count);
				Assert.Contains("already exists", messages[0]);
				Assert.Equal("Please select at least one scenario.", messages[2]);
				// The dialog stayed open, no settings were stored with the analysis, and the older
				// file was left as it was.
				Assert.Null(plan.Analysis.Tools.GetToolSettings(new Guid(KmlExportCmd.ClassId)));
				Assert.Equal("older export", File.ReadAllText(plan.KmzPath));
			}
		}
	}
}
