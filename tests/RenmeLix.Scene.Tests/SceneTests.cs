/*
 * Runs ArcMap and ArcScene host sessions in one process through ScenePlan. ScenePlan builds and
 * saves an analysis in the map session and registers the scene extension's assembly. It then
 * starts the scene session, either directly or through ArcMap's View in ArcScene command. Tests
 * take the scene extension by its ProgId, open the saved analysis in it, and call commands'
 * OnClick while ModalAnswers.Run answers the modal forms they raise. Shared helpers build a point
 * shapefile of buildings, an ASCII terrain grid, sorted scene layer names and bar captions.
 * Disposing the plan shuts the extension down before disposing both hosts.
 */
using System;
using System.IO;
using System.Collections;
using System.Collections.Generic;
using System.Linq;
using System.Reflection;
using System.Windows.Forms;
using Microsoft.Win32;
using ESRI.ArcGIS.Analyst3D;
using ESRI.ArcGIS.Carto;
using ESRI.ArcGIS.Display;
using ESRI.ArcGIS.Framework;
using ESRI.ArcGIS.Geometry;
using ESRI.ArcGIS.SystemUI;
using ESRI.ArcGIS.Geodatabase;
using ESRI.ArcGIS.esriSystem;
using RenmeLix.Analysis;
using RenmeLix.MxExtension.Tests;
using Xunit;

namespace RenmeLix.Scene.Tests
{
	/// <summary>
	/// ArcMap with an analysis of two scenarios (Base and Plan) over parcels (a shapefile) and ArcScene
	/// started in the same process as the host starts it with --scene, with the scene extension as
	/// ArcScene loads it; or ArcScene started by ArcMap's View in ArcScene, on an analysis over parcels
	/// and buildings.
	/// </summary>
	internal sealed class ScenePlan : IDisposable
	{
		/// <summary>
		/// Map is created by the field initializer, before the constructor body, so the analysis
		/// can be built in its folder.
		/// </summary>
		public readonly HostSession Map = new HostSession();
		public readonly ICVAnalysis Analysis;
		/// <summary>
		/// Scene is assigned only after the analysis has been saved and the extension's assembly
		/// registered.
		/// </summary>
		public readonly HostSession Scene;
		public readonly SceneExtension Extension;

		/// <param name="viewInArcScene">ArcMap's View in ArcScene starts ArcScene.</param>
		/// <param name="sceneSetUp">The analysis was set up in a scene before, with no base heights layer, so no initial Scene Setup opens.</param>
		public ScenePlan(bool viewInArcScene = false, bool sceneSetUp = true)
		{
			Analysis = Map.Extension.NewAnalysis(ecv_NewAnalysisMethod.NewBlank, Path.Combine(Map.Folder, "Town"), "Town", "", "Base", "", true, null, "", ecv_SaveAnalysis.NoAction);
			Analysis.Layers.AddLayer("parcels", (IDataset)DynamicLayerTests.ParcelsShapefile(Map.Folder));
			// The buildings layer is added only for the View in ArcScene case.
			if (viewInArcScene) Analysis.Layers.AddLayer("buildings", (IDataset)SceneTests.Buildings(Map.Folder));
			Analysis.Scenarios.NewScenario("Plan", false, Analysis.Scenarios["Base"]);
			// When sceneSetUp is false the 3DScene properties stay unset, and the first-scene test
			// relies on Scene Setup opening on Open.
			if (sceneSetUp) Analysis.SetExtendedProperties("3DScene", new Hashtable { { "LayerID", Guid.Empty.ToString() } });
			// Saving before the scene starts matters because Open reads the analysis from
			// Analysis.Path on disk.
			Analysis.Save(true);
			ArcMap.PartRegistration.Register(typeof(SceneExtension).Assembly);
			Scene = viewInArcScene ? new HostSession(ViewInArcScene()) : new HostSession(true);
			UIDClass uid = new UIDClass();
			uid.Value = SceneExtension.ProgId;
			// The cast throws if the extension found is not a SceneExtension.
			Extension = (SceneExtension)Scene.App.FindExtensionByCLSID(uid);
		}

		/// <summary>
		/// View in ArcScene clicked in ArcMap (the stand-in has no 3D Analyst licence, so the command shows off and is
		/// tried with its OnClick); its hand-off thread ends once ArcScene has started, and clears the path it handed on.
		/// </summary>
		private ArcMap.HostApplication ViewInArcScene()
		{
			RenmeLix.MxExtension.CVArcSceneCmd cmd = Map.Command<RenmeLix.MxExtension.CVArcSceneCmd>();
			// The command reports disabled, so OnClick is called directly, bypassing the enabled
			// check a real click makes.
			Assert.False(cmd.Enabled);
			cmd.OnClick();
			// The private static _AnalysisPath is read by reflection. It turns null once the
			// hand-off has finished.
			FieldInfo handedOn = typeof(RenmeLix.MxExtension.CVArcSceneCmd).GetField("_AnalysisPath", BindingFlags.NonPublic | BindingFlags.Static);
			System.Diagnostics.Stopwatch wait = System.Diagnostics.Stopwatch.StartNew();
			// The loop waits at most 60000 ms. It pumps messages every 20 ms because the ArcScene
			// window is made and painted on this thread. On timeout it just falls through to the
			// Single below.
			while (handedOn.GetValue(null) != null && wait.ElapsedMilliseconds < 60000)
			{
				Application.DoEvents();
				System.Threading.Thread.Sleep(20);
			}
			// Single throws unless exactly one running application is a scene.
			return AppROTClass.Running.OfType<ArcMap.HostApplication>().Single(a => a.IsScene);
		}

		/// <summary>The analysis opened in the scene as ArcMap's hand-off opens it.</summary>
		public ICVAnalysis Open()
		{
			return Extension.OpenAnalysis(Analysis.Path, true);
		}

		/// <summary>The captions of a menu or toolbar of ArcScene, as the host shows its items.</summary>
		public string[] Items(string progId)
		{
			// The cast fails if the ProgId names something other than a bar.
			ArcMap.BarItem bar = (ArcMap.BarItem)Scene.App.Bars.Find(progId, false, false);
			ToolStrip strip = new ToolStrip();
			// AddItems fills a throwaway ToolStrip, so the captions are those the host would show;
			// separators are dropped below so the lists hold only commands.
			Scene.App.Bars.AddItems(bar.Definition, strip.Items, false, 0);
			return strip.Items.Cast<ToolStripItem>().Where(i => !(i is ToolStripSeparator)).Select(i => i.Text).ToArray();
		}

		/// <summary>
		/// The finally disposes Scene before Map, and disposes both even when Shutdown throws.
		/// </summary>
		public void Dispose()
		{
			// ArcScene shuts its extension down as it closes (disposing the host window does not): the scene's analysis and
			// its windows (Alerts) close and are disposed here, none is left open for the finalizer at exit
			try { Extension.Shutdown(); }
			finally
			{
				Scene.Dispose();
				Map.Dispose();
			}
		}
	}

	public class SceneTests
	{
		[Fact]
		public void View_in_ArcScene_shows_the_analysis_layers_in_a_second_window_of_the_host()
		{
			using (ScenePlan plan = new ScenePlan(viewInArcScene: true))
			{
				// ArcScene is a second window of ArcMap's program, made on the thread of ArcMap's window (which paints
				// it), not on the command's thread that has ended: the running-applications table holds both
				Assert.Equal(new[] { "ArcMap", "ArcScene" }, AppROTClass.Running.Select(a => a.Name).OrderBy(n => n).ToArray());
				// InvokeRequired false shows the scene window's handle belongs to the test's own
				// thread.
				Assert.False(plan.Scene.App.InvokeRequired);
				ICVAnalysis scene = plan.Extension.ActiveAnalysis;
				Assert.Equal(plan.Analysis.ID, scene.ID);
				// OpenSubKey returns null if the key is missing, and the next line then throws.
				using (RegistryKey key = Registry.CurrentUser.OpenSubKey(@"Software\RenmeLix\Scenario 360", true))
				{
					Assert.Equal("", key.GetValue("OpenArcSceneAnalysis"));
					// The handed-on value has been emptied; deleting it keeps later runs from
					// seeing it.
					key.DeleteValue("OpenArcSceneAnalysis");
				}
				// the base scenario's layers are copied into the scene from ArcMap
				Assert.Equal(new[] { "Alert Graphics", "buildings", "parcels" }, SceneLayers(plan));

				// The command's hWnd must belong to a managed control holding exactly one
				// ComboBox. Otherwise FromHandle gives null or Single throws.
				ComboBox combo = Control.FromHandle(new IntPtr(plan.Scene.Command<ActiveScenarioCmd>().hWnd)).Controls.OfType<ComboBox>().Single();
				Assert.Equal(new[] { "Base", "Plan" }, combo.Items.Cast<string>().ToArray());
				// Selecting Plan in the combo switches both the analysis's active map and the
				// scene's focus map. The layer set stays the same.
				combo.SelectedItem = "Plan";
				Assert.Equal("Plan", scene.ActiveMapName);
				Assert.Equal("Plan", plan.Scene.App.HostDoc.FocusMap.Name);
				Assert.Equal(new[] { "Alert Graphics", "buildings", "parcels" }, SceneLayers(plan));
				// Refresh Analysis is on when it finds the ArcMap that has the same analysis open (and the scene's extension is
				// enabled, which the licence server refuses here)
				Assert.Same(plan.Map.App, ArcHelper.FindArcMap(scene));
			}
		}

		private static string[] SceneLayers(ScenePlan plan)
		{
			IMap map = plan.Scene.App.HostDoc.FocusMap;
			// Names are sorted, so the assertions do not depend on layer order in the map.
			return Enumerable.Range(0, map.LayerCount).Select(i => map.get_Layer(i).Name).OrderBy(n => n).ToArray();
		}

		[Fact]
		public void Scene_toolbar_and_menus_hold_the_commands_and_enabling_is_refused_without_a_licence()
		{
			using (ScenePlan plan = new ScenePlan())
			{
				// Captions come in bar order with separators removed, so moving or renaming any
				// item changes these arrays.
				Assert.Equal(new[] { "Scenario 360", "Open Analysis", "Assumptions", "Alerts", "Charts", "Indicators", "Reports", "Saved Views", "Active Scenario" }, plan.Items(S360Toolbar.ProgId));
				Assert.Equal(new[] { "Open Analysis", "Refresh Analysis", "Data", "View", "Alerts", "Tools", "Help", "About" }, plan.Items(S360Menu.ProgId));
				Assert.Equal(new[] { "Dynamic Updates...", "Update Analysis" }, plan.Items(DataMenu.ProgId));
				Assert.Equal(new[] { "Assumptions", "Indicators", "Charts", "Saved Views", "Reports", "View in ArcMap" }, plan.Items(ViewMenu.ProgId));
				Assert.Equal(new[] { "Scene Setup", "3D Symbology Wizard" }, plan.Items(ToolsMenu.ProgId));
				Assert.Equal(new[] { "Suspend Alerts", "Run All", "Clear All", "Alerts" }, plan.Items("RenmeLix.Scene.AlertsMenu"));

				// enabling asks the product licence, which the licence server refuses
				Assert.Throws<RenmeLix.MxExtension.ExtensionStateException>(() => plan.Extension.State = esriExtensionState.esriESEnabled);
				Assert.Equal(esriExtensionState.esriESDisabled, plan.Extension.State);
				// with no analysis open Suspend Alerts shows unchecked; Active Scenario follows the analysis opened later
				Assert.False(plan.Scene.Command<SuspendAlertsCmd>().Checked);
				ComboBox combo = Control.FromHandle(new IntPtr(plan.Scene.Command<ActiveScenarioCmd>().hWnd)).Controls.OfType<ComboBox>().Single();
				plan.Open();
				// Plan is activated through the document, not the combo, and the combo follows.
				plan.Extension.ActiveAnalysis.Document.ActivateMap("Plan");
				Assert.Equal("Plan", combo.SelectedItem);
				Assert.False(plan.Scene.Command<ViewAssumptionsCmd>().Enabled);
			}
		}

		[Fact]
		public void Open_Analysis_opens_the_analysis_picked_in_the_welcome_dialog()
		{
			using (ScenePlan plan = new ScenePlan())
			{
				OpenAnalysisCmd cmd = plan.Scene.Command<OpenAnalysisCmd>();
				// The first history link is clicked by invoking the protected OnLinkClicked, since
				// LinkLabel has no public click.
				ModalAnswers answers = ModalAnswers.Run(cmd.OnClick, f =>
				{
					LinkLabel link = (LinkLabel)DataViewPresentTests.FindControl(f, "lnkHistory1");
					Assert.Equal("Town", link.Text);
					typeof(LinkLabel).GetMethod("OnLinkClicked", BindingFlags.NonPublic | BindingFlags.Instance).Invoke(link, new object[] { new LinkLabelLinkClickedEventArgs(link.Links[0]) });
					return true;
				});
				// Seen is joined into the failure message so a missing form shows what appeared
				// instead.
				Assert.True(answers.Has("WelcomeToCV"), string.Join(Environment.NewLine, answers.Seen));
				Assert.Equal(plan.Analysis.Path, plan.Extension.ActiveAnalysis.Path);
				// Browsed, the folder holding Town typed into the box: OK says it is no analysis and Town stays open.
				ICVAnalysis town = plan.Extension.ActiveAnalysis;
				// The welcome form is answered with Browse, the folder browser with the map folder
				// and OK. Any other form, such as the message box, gets false, which leaves it to
				// ModalAnswers.
				answers = ModalAnswers.Run(cmd.OnClick, f =>
				{
					if (!(f is RenmeLix.AnalysisUI.WelcomeToCV || f is RenmeLix.BasicUI.FolderBrowser)) return false;
					if (f is RenmeLix.BasicUI.FolderBrowser) DataViewPresentTests.FindControl(f, "txtFolder").Text = plan.Map.Folder;
					((Button)DataViewPresentTests.FindControl(f, f is RenmeLix.BasicUI.FolderBrowser ? "btnOK" : "btnBrowse")).PerformClick();
					return true;
				});
				// Exactly three forms are expected: welcome, folder browser and the message box.
				Assert.True(answers.Has("MessageBox", "Not a valid Scenario 360 analysis path.") && answers.Seen.Count == 3, string.Join(Environment.NewLine, answers.Seen));
				Assert.Same(town, plan.Extension.ActiveAnalysis);
			}
		}

		[Fact]
		public void Refresh_Analysis_copies_the_analysis_again_from_ArcMap()
		{
			using (ScenePlan plan = new ScenePlan())
			{
				ICVAnalysis scene = plan.Open();
				// The assumption is added in ArcMap's copy after the scene opened. The scene's
				// copy lacks it until Refresh copies the analysis again.
				plan.Analysis.Assumptions.NewAssumption("Rate", ecv_RangeType.Continuous);
				Assert.Null(scene.Assumptions["Rate"]);
				plan.Scene.Command<RefreshAnalysisCmd>().OnClick();
				Assert.NotNull(scene.Assumptions["Rate"]);
			}
		}

		[Fact]
		public void ArcMap_starts_ArcMap_with_the_analysis_when_no_ArcMap_has_it_open()
		{
			using (ScenePlan plan = new ScenePlan())
			{
				plan.Open();
				// ArcMap starts a new document, closing the analysis there without saving it
				ModalAnswers.Run(() => plan.Map.App.NewDocument(false, null), f =>
				{
					// Forms without a No control get false. The click is queued by BeginInvoke so
					// it runs inside the dialog's own message loop.
					Control no = DataViewPresentTests.FindControl(f, "No");
					if (no == null) return false;
					f.BeginInvoke((Action)((Button)no).PerformClick);
					return true;
				});
				Assert.Null(plan.Map.Extension.ActiveAnalysis);

				List<ArcMap.HostApplication> started = new List<ArcMap.HostApplication>();
				// The real launcher is saved and restored in the finally, so other tests launch
				// normally. The replacement records every application it starts.
				Func<bool, IApplication> launcher = AppROTClass.Launcher;
				AppROTClass.Launcher = isScene =>
				{
					ArcMap.HostApplication app = (ArcMap.HostApplication)ArcMap.HostApplication.Launch(isScene);
					started.Add(app);
					return app;
				};
				try
				{
					// bringing ArcMap to the front needs user32, which is not here: its error is shown and closed
					ModalAnswers.Run(plan.Scene.Command<ArcMapCmd>().OnClick);
				}
				finally
				{
					AppROTClass.Launcher = launcher;
				}
				try
				{
					// Exactly one application was started. It is ArcMap, and its extension opened
					// the same analysis path.
					Assert.Single(started);
					Assert.Equal("ArcMap", started[0].Name);
					ICVApplication ext = (ICVApplication)started[0].FindExtensionByCLSID(new UIDClass { Value = "RenmeLix.MxExtension.MxExtension" });
					Assert.Equal(plan.Analysis.Path, ext.ActiveAnalysis.Path);
				}
				finally
				{
					// Started applications are disposed even when an assertion fails.
					foreach (ArcMap.HostApplication app in started) app.Dispose();
				}
			}
		}

		[Fact]
		public void View_commands_show_and_hide_their_windows()
		{
			using (ScenePlan plan = new ScenePlan())
			{
				plan.Open();
				ICVFormsManager fm = plan.Extension.FormsManager;
				foreach (Tuple<ICommand, ecv_Form> view in new[] {
					Tuple.Create((ICommand)plan.Scene.Command<ViewAssumptionsCmd>(), ecv_Form.AssumptionControl),
					Tuple.Create((ICommand)plan.Scene.Command<ViewIndicatorsCmd>(), ecv_Form.Indicators),
					Tuple.Create((ICommand)plan.Scene.Command<ViewChartsCmd>(), ecv_Form.Charts),
					Tuple.Create((ICommand)plan.Scene.Command<ViewReportsCmd>(), ecv_Form.Reports),
					Tuple.Create((ICommand)plan.Scene.Command<ViewDiagramCmd>(), ecv_Form.AnalysisDiagram) })
				{
					// the diagram window shows the graph component's licence message first
					ModalAnswers.Run(view.Item1.OnClick);
					Assert.True(fm.IsFormVisible(view.Item2), view.Item2.ToString());
					ModalAnswers.Run(view.Item1.OnClick);
					Assert.False(fm.IsFormVisible(view.Item2), view.Item2.ToString());
				}
			}
		}

		[Fact]
		public void Dynamic_Updates_Update_Analysis_and_Saved_Views_open_their_dialogs()
		{
			using (ScenePlan plan = new ScenePlan())
			{
				plan.Open();
				// Has matches the dialog by its name among the forms ModalAnswers saw.
				Assert.True(ModalAnswers.Run(plan.Scene.Command<DynamicUpdatesCmd>().OnClick).Has("DynamicUpdates"));
				Assert.True(ModalAnswers.Run(plan.Scene.Command<UpdateAnalysisCmd>().OnClick).Has("UpdateAnalysis"));
				Assert.True(ModalAnswers.Run(plan.Scene.Command<SavedViewsCmd>().OnClick).Has("SavedViews"));
			}
		}

		/// <summary>A TIN as the stand-in reads it (an ASCII grid): nodes every 10 from x 0 to 40 and y 0 to 20, height 100 at y 0 and 100 + y + x at y 10 and 20.</summary>
		private static string Terrain(string folder)
		{
			string path = Path.Combine(folder, "terrain.asc");
			// In this ASCII grid the rows run top first and each value sits at a cell centre. With
			// xllcorner -5 and cellsize 10, the first column's centre is x 0 and the top row's
			// centre is y -5 + 2 × 10 + 5 = 20.
			File.WriteAllText(path, "ncols 5\nnrows 3\nxllcorner -5\nyllcorner -5\ncellsize 10\nNODATA_value -9999\n120 130 140 150 160\n110 120 130 140 150\n100 100 100 100 100\n");
			return path;
		}

		[Fact]
		public void Scene_Setup_bases_the_scene_on_a_TIN_browsed_on_disk_and_lists_it_again_from_the_analysis()
		{
			using (ScenePlan plan = new ScenePlan())
			{
				Terrain(plan.Map.Folder);
				ICVAnalysis scene = plan.Open();
				SetupSceneCmd cmd = plan.Scene.Command<SetupSceneCmd>();
				// The catalog dialog starts in the current folder, so it is switched to the map
				// folder and restored in the finally.
				string current = Environment.CurrentDirectory;
				// the catalog dialog starts in the current folder
				Environment.CurrentDirectory = plan.Map.Folder;
				try
				{
					ModalAnswers.Run(cmd.OnClick, f =>
					{
						if (f.Name == "SceneSetup")
						{
							// Browse and OK are queued by BeginInvoke so they run once the
							// dialog's loop is running. Browse opens the catalog, which the same
							// callback answers below.
							f.BeginInvoke((Action)(() =>
							{
								((Button)DataViewPresentTests.FindControl(f, "btnBrowseBaseHeight")).PerformClick();
								((Button)DataViewPresentTests.FindControl(f, "btnOK")).PerformClick();
							}));
							return true;
						}
						// Any form other than SceneSetup is taken as the catalog; Single throws
						// unless it holds exactly one ListBox.
						ListBox items = f.Controls.OfType<ListBox>().Single();
						items.SelectedItem = items.Items.Cast<object>().Single(i => i.ToString().StartsWith("terrain.asc"));
						f.BeginInvoke((Action)((Button)DataViewPresentTests.FindControl(f, "Add")).PerformClick);
						return true;
					});
				}
				finally
				{
					Environment.CurrentDirectory = current;
				}
				IDictionary saved = scene.GetExtendedProperties("3DScene");
				Assert.Equal("terrain.asc", saved["Name"]);
				// The stored workspace path is the full folder path without a trailing slash.
				Assert.Equal(Path.GetFullPath(plan.Map.Folder).TrimEnd('/'), saved["WSNPathName"]);
				// the scene's layers stand on the TIN, heights interpolated in its triangles
				I3DProperties props = ArcHelper.Get3DLayerProps(SceneLayer(plan, "parcels"));
				Assert.Equal(esriBaseOption.esriBaseOptionSurface, props.BaseOption);
				// (5, 7) lies in the triangle (0,0), (0,10), (10,10), where z = 100 + x + y gives
				// 112. At (25, 5) the point lies on the cell's diagonal, and both triangles give
				// 120. x 45 is past the last node at 40, so the height is NaN.
				Assert.Equal(112.0, props.BaseSurface.get_Z(5, 7), 6);
				Assert.Equal(120.0, props.BaseSurface.get_Z(25, 5), 6);
				Assert.True(double.IsNaN(props.BaseSurface.get_Z(45, 5)));

				string listed = null;
				// The callback reads the base-height combo and returns false, leaving the dialog
				// to ModalAnswers. The name is listed without its extension.
				ModalAnswers.Run(cmd.OnClick, f => { listed = DataViewPresentTests.FindControl(f, "cboBaseHeightLayer").Text; return false; });
				Assert.Equal("terrain", listed);
			}
		}

		[Fact]
		public void First_scene_of_an_analysis_sets_up_the_Build_Out_buildings_models_on_its_TIN_where_alerts_stand()
		{
			// Without earlier scene settings, opening the analysis raises Scene Setup.
			using (ScenePlan plan = new ScenePlan(sceneSetUp: false))
			{
				string folder = plan.Map.Folder;
				Terrain(folder);
				string house = Path.Combine(folder, "house.dae");
				File.WriteAllText(house, "<COLLADA/>");
				TinNameClass tin = new TinNameClass { Name = "terrain.asc", WorkspaceName = new WorkspaceNameClass { PathName = folder, WorkspaceFactoryProgID = "esriDataSourcesFile.TinWorkspaceFactory" } };
				// The TIN is opened from a TinNameClass over the folder and added as an analysis
				// layer named terrain.
				RenmeLix.Analysis.ArcHelper.AddLayer(plan.Analysis, "terrain", new CVDatasetProps((IDataset)((IName)tin).Open(), ecv_Valid.True), "");
				ICVLayer terrain = plan.Analysis.Layers["terrain"];
				ICVLayer buildings = plan.Analysis.Layers.AddLayer("buildings", (IDataset)Buildings(folder, house));
				// the Build-Out tool's settings as it saves them with the analysis
				plan.Analysis.Tools.SetToolSettings(new Guid(RenmeLix.BuildOut.BuildOutDecisionTool.ClassId), new Hashtable { { "VERSION", new Version(3, 0, 0, 0) }, { "BUILDINGS_LAYERID", buildings.ID.ToString() } });
				plan.Analysis.Save(true);

				ICVAnalysis scene = null;
				bool offered = false;
				ModalAnswers answers = ModalAnswers.Run(() => scene = plan.Open(), f =>
				{
					if (f.Name != "SceneSetup") return false;
					offered = DataViewPresentTests.FindControl(f, "grpSymbology").Visible;
					ComboBox surfaces = (ComboBox)DataViewPresentTests.FindControl(f, "cboBaseHeightLayer");
					surfaces.SelectedItem = surfaces.Items.Cast<object>().Single(i => i.ToString() == "terrain");
					f.BeginInvoke((Action)((Button)DataViewPresentTests.FindControl(f, "btnOK")).PerformClick);
					return true;
				});
				Assert.True(answers.Has("SceneSetup"), string.Join(Environment.NewLine, answers.Seen));
				Assert.True(offered);
				// OK saves the chosen terrain layer's ID as the scene's LayerID.
				Assert.Equal(terrain.ID.ToString(), scene.GetExtendedProperties("3DScene")["LayerID"]);
				// the buildings show their model files
				IUniqueValueRenderer renderer = (IUniqueValueRenderer)((IGeoFeatureLayer)SceneLayer(plan, "buildings")).Renderer;
				// One value, because the single building names the one model file.
				Assert.Equal(1, renderer.ValueCount);
				Assert.Equal(house, ((MultiPatchClass)((IMarker3DSymbol)renderer.get_Symbol(house)).Shape).SourceFile);

				// an alert on a parcel is drawn standing on the TIN
				ICVLayer parcels = scene.Layers["parcels"];
				IFeatureClass fc = ((IFeatureLayer)parcels.GetArcLayer("Base")).FeatureClass;
				ICVAttribute label = parcels.Dataset.Attributes.NewAttributeWrapper("Label", new CVFieldProps(fc.Fields.get_Field(fc.FindField("LABEL"))));
				ICVAlert alert = scene.Alerts.NewAlert("Parcel P4", ecv_RangeType.ChoiceString, label);
				((ICVDiscreteRange)alert.Range).Default = new CVValue("P4");
				alert.AlertInRange = true;
				plan.Scene.Command<ViewAlertsCmd>().OnClick();
				plan.Scene.Command<RunAllAlertsCmd>().OnClick();
				IGraphicsContainer3D alerts = (IGraphicsContainer3D)SceneLayer(plan, "Alert Graphics");
				Assert.Equal(1, alerts.ElementCount);
				IPointCollection outline = (IPointCollection)((MultiPatchClass)alerts.get_Element(0).Geometry).Footprint;
				// Six outline points are checked one by one. A vertex at y 0 gets 100, and one at
				// y 10 gets 110 + x, so (30, 10) gets 140, matching the grid heights.
				Assert.Equal(6, outline.PointCount);
				for (int i = 0; i < outline.PointCount; i++)
				{
					IPoint p = outline.get_Point(i);
					Assert.Equal(p.Y == 0 ? 100 : 110 + p.X, p.Z, 6);
				}
			}
		}

		private static ILayer SceneLayer(ScenePlan plan, string name)
		{
			IMap map = plan.Scene.App.HostDoc.FocusMap;
			// Single throws if no layer, or more than one, has the name.
			return Enumerable.Range(0, map.LayerCount).Select(i => map.get_Layer(i)).Single(l => l.Name == name);
		}

		[Fact]
		public void Symbology_wizard_gives_each_model_file_a_3D_model_symbol_turned_by_the_rotation_field()
		{
			using (ScenePlan plan = new ScenePlan())
			{
				string house = Path.Combine(plan.Map.Folder, "house.dae");
				string barn = Path.Combine(plan.Map.Folder, "barn.dae");
				File.WriteAllText(house, "<COLLADA/>");
				File.WriteAllText(barn, "<COLLADA/>");
				// Two buildings: house at (5, 5) with angle 0 and barn at (25, 5) with angle 45.
				IFeatureClass fc = Buildings(plan.Map.Folder, house, barn);
				IFeatureLayer layer = new FeatureLayerClass { FeatureClass = fc, Name = "buildings" };
				plan.Open();
				// The layer is added straight to the scene's map, not to the analysis.
				plan.Scene.App.HostDoc.FocusMap.AddLayer(layer);
				SymbologyWizardCmd cmd = plan.Scene.Command<SymbologyWizardCmd>();
				ModalAnswers answers = ModalAnswers.Run(cmd.OnClick, f =>
				{
					if (f.Name != "SetupAdvancedSymbol") return false;
					ActiproSoftware.Wizard.Wizard wizard = (ActiproSoftware.Wizard.Wizard)DataViewPresentTests.FindControl(f, "wzdSymbol");
					// The wizard steps are queued by BeginInvoke to run inside the dialog's loop.
					// The pages go layer, model field, angle with arithmetic rotation, then size.
					f.BeginInvoke((Action)(() =>
					{
						Choose(f, "cboLayer", "buildings");
						wizard.PerformNextButtonClick();
						Choose(f, "cboField", "DDD_MODEL");
						wizard.PerformNextButtonClick();
						Choose(f, "cboAngle", "ANGLE");
						((RadioButton)DataViewPresentTests.FindControl(f, "rdoArithmetic")).Checked = true;
						wizard.PerformNextButtonClick();
						((NumericUpDown)DataViewPresentTests.FindControl(f, "udSize")).Value = 12;
						wizard.PerformFinishButtonClick();
					}));
					return true;
				});
				Assert.True(answers.Has("SetupAdvancedSymbol"), string.Join(Environment.NewLine, answers.Seen));

				IUniqueValueRenderer renderer = (IUniqueValueRenderer)((IGeoFeatureLayer)layer).Renderer;
				// The renderer holds one value per model file.
				Assert.Equal(2, renderer.ValueCount);
				foreach (string model in new[] { house, barn })
				{
					IMarker3DSymbol symbol = (IMarker3DSymbol)renderer.get_Symbol(model);
					Assert.Equal(model, ((MultiPatchClass)symbol.Shape).SourceFile);
					Assert.Equal(12.0, ((IMarker3DPlacement)symbol).Size);
				}
				Assert.Equal("ANGLE", ((IRotationRenderer)renderer).RotationField);
				Assert.Equal(esriSymbolRotationType.esriRotateSymbolArithmetic, ((IRotationRenderer)renderer).RotationType);
			}
		}

		private static void Choose(Control form, string combo, string item)
		{
			ComboBox box = (ComboBox)DataViewPresentTests.FindControl(form, combo);
			// Single throws if the item is absent or listed twice.
			box.SelectedItem = box.Items.Cast<object>().Single(i => i.ToString() == item);
		}

		/// <summary>Buildings (points at x 5, 25 …, y 5) whose DDD_MODEL names a 3D model file and ANGLE turns it.</summary>
		internal static IFeatureClass Buildings(string folder, params string[] models)
		{
			IFeatureWorkspace ws = (IFeatureWorkspace)new ESRI.ArcGIS.DataSourcesFile.ShapefileWorkspaceFactoryClass().OpenFromFile(folder, 0);
			IFieldsEdit fields = new FieldsClass();
			IGeometryDefEdit geomDef = new GeometryDefClass();
			geomDef.GeometryType = esriGeometryType.esriGeometryPoint;
			fields.AddField(new FieldClass { Name = "FID", Type = esriFieldType.esriFieldTypeOID });
			fields.AddField(new FieldClass { Name = "Shape", Type = esriFieldType.esriFieldTypeGeometry, GeometryDef = geomDef });
			fields.AddField(new FieldClass { Name = "DDD_MODEL", Type = esriFieldType.esriFieldTypeString });
			fields.AddField(new FieldClass { Name = "ANGLE", Type = esriFieldType.esriFieldTypeDouble });
			IFeatureClass fc = ws.CreateFeatureClass("buildings", fields, null, null, esriFeatureType.esriFTSimple, "Shape", "");
			for (int i = 0; i < models.Length; i++)
			{
				IFeature f = fc.CreateFeature();
				PointClass pt = new PointClass();
				// The i-th feature goes at x 5 + 20 × i, y 5, so two models give x 5 and 25.
				pt.PutCoords(5 + 20 * i, 5);
				f.Shape = pt;
				f.set_Value(fc.FindField("DDD_MODEL"), models[i]);
				// The angle is 45 × i, so the first model gets 0. With no models the class stays
				// empty.
				f.set_Value(fc.FindField("ANGLE"), 45.0 * i);
				f.Store();
			}
			return fc;
		}

		[Fact]
		public void Listed_alerts_are_drawn_in_the_scene_cleared_and_suspended()
		{
			using (ScenePlan plan = new ScenePlan())
			{
				ICVAnalysis scene = plan.Open();
				ICVLayer parcels = scene.Layers["parcels"];
				IFeatureClass fc = ((IFeatureLayer)parcels.GetArcLayer("Base")).FeatureClass;
				ICVAttribute label = parcels.Dataset.Attributes.NewAttributeWrapper("Label", new CVFieldProps(fc.Fields.get_Field(fc.FindField("LABEL"))));
				// The alert fires on parcels whose LABEL is P4.
				ICVAlert alert = scene.Alerts.NewAlert("Parcel P4", ecv_RangeType.ChoiceString, label);
				((ICVDiscreteRange)alert.Range).Default = new CVValue("P4");
				alert.AlertInRange = true;
				alert.Color = System.Drawing.Color.Red;

				IGraphicsContainer3D alerts = (IGraphicsContainer3D)SceneLayer(plan, "Alert Graphics");
				// the alerts window draws the alerts it lists
				plan.Scene.Command<ViewAlertsCmd>().OnClick();
				Assert.True(plan.Extension.FormsManager.IsFormVisible(ecv_Form.Alerts));
				plan.Scene.Command<RunAllAlertsCmd>().OnClick();
				Assert.Equal(1, alerts.ElementCount);
				plan.Scene.Command<ClearAllAlertsCmd>().OnClick();
				// Clear All removes the drawn element again.
				Assert.Equal(0, alerts.ElementCount);

				plan.Scene.Command<SuspendAlertsCmd>().OnClick();
				// Suspend Alerts sets the analysis's suspended flag.
				Assert.True(scene.AlertsSuspended);
			}
		}

		[Fact]
		public void About_shows_the_product_dialog()
		{
			using (ScenePlan plan = new ScenePlan())
			{
				// Has looks for the AboutCV form among those ModalAnswers saw while the click ran.
				Assert.True(ModalAnswers.Run(plan.Scene.Command<AboutCmd>().OnClick).Has("AboutCV"));
			}
		}
	}
}
