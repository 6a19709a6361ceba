/*
 * Supplies the fixture and helpers that the Build-Out tests share, and tests the wizard itself.
 * BuildOutPlan copies the tool DLL into the decision-tool folder and starts a host session. It
 * writes shapefiles and a rules table into the session folder and builds the analysis "Plan" on
 * them; Dispose closes the host and then deletes the DLL. Drive clicks the wizard's command and,
 * from a timer, plays the given steps one message at a time once the wizard is the top modal form,
 * recording any other modal window and answering or closing it. Field, Press, Click, Type, Choose
 * and Move reach the forms' private controls by reflection, and AllPages and NumericPages give
 * ready step lists that end with the caller's own steps.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Drawing;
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

namespace RenmeLix.BuildOut.Tests
{
	/// <summary>
	/// ArcMap with the Build-Out tool in the DecisionTools folder and an analysis "Plan" on a
	/// projected map of shapefiles: land uses (R at 0,0 and C at 200,0, 100 m squares), a road
	/// along them, an existing building in R and a wetland over half of C.
	/// </summary>
	internal sealed class BuildOutPlan : IDisposable
	{
		/// <summary>
		/// Path of the copied tool DLL, deleted in Dispose after the host has closed.
		/// </summary>
		private readonly string _toolDll;
		public readonly HostSession Host;
		public readonly ICVAnalysis Analysis;

		/// <param name="withUnzoned">A third parcel (400,0) with no land use.</param>
		public BuildOutPlan(bool withUnzoned = false)
		{
			// HostSession's static constructor is forced to run here, ahead of the folder lookup
			// and the copy that the new session then finds.
			RuntimeHelpers.RunClassConstructor(typeof(HostSession).TypeHandle);
			_toolDll = Path.Combine(CVInfo.DecisionToolFolder, "RenmeLix.BuildOut.dll");
			File.Copy(typeof(BuildOutDecisionTool).Assembly.Location, _toolDll, true);
			Host = new HostSession();
			// The shapefiles go straight into the session's folder, opened as a shapefile
			// workspace.
			IFeatureWorkspace ws = (IFeatureWorkspace)new ESRI.ArcGIS.DataSourcesFile.ShapefileWorkspaceFactoryClass().OpenFromFile(Host.Folder, 0);
			// LU is the text field holding each parcel's land-use code; the values Add passes
			// start at field index 2, after FID and Shape.
			IFeatureClass landuse = Create(ws, "landuse", esriGeometryType.esriGeometryPolygon, "LU");
			Add(landuse, Box(0, 0, 100, 100), "R");
			Add(landuse, Box(200, 0, 300, 100), "C");
			if (withUnzoned)
				Add(landuse, Box(400, 0, 500, 100));
			IFeatureClass roads = Create(ws, "roads", esriGeometryType.esriGeometryPolyline);
			// A road 20 units below both parcels' lower edges, running from x 0 to x 300.
			Add(roads, Shape(new PolylineClass(), 0, -20, 300, -20));
			IFeatureClass buildings = Create(ws, "buildings", esriGeometryType.esriGeometryPoint);
			IPoint pt = new PointClass();
			// The existing building stands at the centre of R's square, from 0 to 100.
			pt.PutCoords(50, 50);
			Add(buildings, pt);
			IFeatureClass wetland = Create(ws, "wetland", esriGeometryType.esriGeometryPolygon);
			// The wetland covers the east half of C, from x 250 to 300, which leaves 5000 square
			// units of C outside it.
			Add(wetland, Box(250, 0, 300, 100));
			ISpatialReference utm = new SpatialReferenceEnvironmentClass().CreateProjectedCoordinateSystem(26918);
			// A blank analysis in the same projected system as the shapefiles; the four layers are
			// added to it afterwards.
			Analysis = Host.Extension.NewAnalysis(ecv_NewAnalysisMethod.NewBlank, Path.Combine(Host.Folder, "Plan"), "Plan", "", "Base", "", true, utm, "", ecv_SaveAnalysis.NoAction);
			foreach (IFeatureClass fc in new[] { landuse, roads, buildings, wetland })
				Analysis.Layers.AddLayer(((IDataset)fc).Name, (IDataset)fc);
			// a table of densities to import: R 12 DU per acre, C a FAR of 0.4, both along the roads
			IFieldsEdit fields = new FieldsClass();
			// OID comes first, so each row's values are set from field index 1 below.
			fields.AddField(new FieldClass { Name = "OID", Type = esriFieldType.esriFieldTypeOID });
			fields.AddField(new FieldClass { Name = "ZONE", Type = esriFieldType.esriFieldTypeString });
			fields.AddField(new FieldClass { Name = "DUA", Type = esriFieldType.esriFieldTypeDouble });
			fields.AddField(new FieldClass { Name = "FAR", Type = esriFieldType.esriFieldTypeDouble });
			fields.AddField(new FieldClass { Name = "ROADS", Type = esriFieldType.esriFieldTypeString });
			ITable rules = ws.CreateTable("rules", fields, null, null, "");
			// R takes 12 DU per acre and C a FAR of 0.4, and both name roads as their roads layer;
			// the Import tests read these through ZONE, DUA, FAR and ROADS.
			foreach (object[] row in new[] { new object[] { "R", 12.0, 0.0, "roads" }, new object[] { "C", 0.0, 0.4, "roads" } })
			{
				IRow r = rules.CreateRow();
				// Values fill the fields after OID in order: ZONE, DUA, FAR, ROADS.
				for (int i = 0; i < row.Length; i++)
					r.set_Value(1 + i, row[i]);
				r.Store();
			}
			Analysis.Layers.AddLayer("rules", (IDataset)rules);
		}

		private static IFeatureClass Create(IFeatureWorkspace ws, string sName, esriGeometryType geomType, params string[] fieldNames)
		{
			IFieldsEdit fields = new FieldsClass();
			IGeometryDefEdit geomDef = new GeometryDefClass();
			geomDef.GeometryType = geomType;
			// Each feature class gets the projected system 26918, the same one the analysis is
			// built in.
			geomDef.SpatialReference = new SpatialReferenceEnvironmentClass().CreateProjectedCoordinateSystem(26918);
			fields.AddField(new FieldClass { Name = "FID", Type = esriFieldType.esriFieldTypeOID });
			fields.AddField(new FieldClass { Name = "Shape", Type = esriFieldType.esriFieldTypeGeometry, GeometryDef = geomDef });
			// Extra fields are all text fields, placed after FID and Shape.
			foreach (string sField in fieldNames)
				fields.AddField(new FieldClass { Name = sField, Type = esriFieldType.esriFieldTypeString });
			return ws.CreateFeatureClass(sName, fields, null, null, esriFeatureType.esriFTSimple, "Shape", "");
		}

		private static IGeometry Box(double x0, double y0, double x1, double y1)
		{
			// A closed ring of five points: (x0,y0), up to y1, across to x1, down, and back to the
			// start.
			return Shape(new PolygonClass(), x0, y0, x0, y1, x1, y1, x1, y0, x0, y0);
		}

		private static IGeometry Shape(IPointCollection shape, params double[] xy)
		{
			object missing = Type.Missing;
			// The array is read as x,y pairs, so its length must be even.
			for (int i = 0; i < xy.Length; i += 2)
			{
				IPoint p = new PointClass();
				p.PutCoords(xy[i], xy[i + 1]);
				shape.AddPoint(p, ref missing, ref missing);
			}
			return (IGeometry)shape;
		}

		private static void Add(IFeatureClass fc, IGeometry geom, params object[] values)
		{
			// the shape in the layer's coordinate system, as read from the shapefile
			geom.SpatialReference = ((IGeoDataset)fc).SpatialReference;
			IFeature f = fc.CreateFeature();
			f.Shape = geom;
			// Values after the shape fill fields from index 2, past FID and Shape.
			for (int i = 0; i < values.Length; i++)
				f.set_Value(2 + i, values[i]);
			f.Store();
		}

		public BuildOutDecisionTool StartTool()
		{
			// Start must return true, or the test fails here, before any wizard step.
			BuildOutDecisionTool tool = (BuildOutDecisionTool)Analysis.Tools[new Guid(BuildOutDecisionTool.ClassId)];
			Assert.True(tool.Start(Analysis, true));
			return tool;
		}

		/// <summary>The build-out environment of the Base scenario, as the command keeps it.</summary>
		public IBuildOutAnalysisEnvironment Environment(BuildOutDecisionTool tool)
		{
			// The Base scenario is used whichever scenario is active.
			return tool.GetAnalysisEnvironment(Analysis.Scenarios["Base"].ID);
		}

		public void Dispose()
		{
			// The host is closed first, then the DLL it loaded from the tool folder is deleted.
			Host.Dispose();
			File.Delete(_toolDll);
		}
	}

	/// <summary>The Build-Out wizard opened from the Tools menu's command and driven by its buttons.</summary>
	public class WizardJobTests
	{
		internal static T Field<T>(object f, string name)
		{
			// GetField with these flags looks only at the private fields of the runtime type, so a
			// field declared in a base class, or a wrong name, gives null and GetValue throws.
			return (T)f.GetType().GetField(name, BindingFlags.NonPublic | BindingFlags.Instance).GetValue(f);
		}

		internal static void Press(Form f, string caption)
		{
			ActiproSoftware.Wizard.Wizard wizard = Field<ActiproSoftware.Wizard.Wizard>(f, "wzdBuildout");
			// Wizard buttons are matched by caption with the '&' mnemonic removed, and only an
			// enabled, visible one counts; First throws when none matches.
			wizard.Controls.OfType<Button>().First(b => b.Text.Replace("&", "") == caption && b.Enabled && b.Visible).PerformClick();
		}

		internal static void Click(Form f, string button)
		{
			Button b = Field<Button>(f, button);
			// A disabled or hidden button fails the test with its field name rather than making a
			// click that does nothing.
			Assert.True(b.Enabled && b.Visible, button);
			b.PerformClick();
		}

		internal static string Page(Form f)
		{
			return Field<ActiproSoftware.Wizard.Wizard>(f, "wzdBuildout").SelectedPage.Name;
		}

		/// <summary>Picks a list item by its text and clicks the button that moves it.</summary>
		internal static void Move(Form f, string list, string item, string button)
		{
			ListBox lst = Field<ListBox>(f, list);
			// Clearing first matters on multi-select lists, where setting SelectedIndex adds to
			// the selection; an absent item gives index -1, which leaves nothing selected.
			lst.ClearSelected();
			lst.SelectedIndex = lst.Items.Cast<object>().ToList().FindIndex(o => o.ToString() == item);
			Click(f, button);
		}

		/// <summary>Types a value into a cell of a grid of land-use rules.</summary>
		internal static void Type(Form f, string grid, int row, string column, object value)
		{
			DataGrid grd = Field<DataGrid>(f, grid);
			// The column is found by its mapping name in the first table style, and the value is
			// written into the grid's cell by column index, without going through an edit control.
			DataGridColumnStyle col = grd.TableStyles[0].GridColumnStyles[column];
			grd[row, grd.TableStyles[0].GridColumnStyles.IndexOf(col)] = value;
		}

		/// <summary>
		/// Picks an item of a drop-down cell as a user does, with the mouse: a click on the cell, on
		/// the arrow of the combo box shown over it and on the item in the list it drops.
		/// </summary>
		internal static void Choose(Form f, string grid, int row, string column, string item)
		{
			DataGrid grd = Field<DataGrid>(f, grid);
			BODataGridComboBoxColumn col = (BODataGridComboBoxColumn)grd.TableStyles[0].GridColumnStyles[column];
			ComboBox cbx = col.ComboBox;
			Rectangle cell = grd.GetCellBounds(row, grd.TableStyles[0].GridColumnStyles.IndexOf(col));
			// Each click waits for its visible result before the next one: first the combo box
			// shown over the clicked cell's centre.
			ClickAt(grd, cell.X + cell.Width / 2, cell.Y + cell.Height / 2, () => cbx.Visible, "combo box over the cell");
			// where the grid put the combo box: its arrow, and the item's line of the list below it
			Rectangle box = cbx.Bounds;
			// The arrow is aimed 8 pixels in from the box's right edge, at its vertical middle.
			ClickAt(grd, box.Right - 8, box.Y + box.Height / 2, () => cbx.DroppedDown, "list dropped");
			// The list drops just below the box, so an item's line is at Bottom + 1 + index ×
			// ItemHeight, aimed at its middle; for index 2 with ItemHeight 13 that is Bottom + 1 +
			// 26 + 6. A missing item gives index -1, and the Text check then fails.
			ClickAt(grd, box.X + 10, box.Bottom + 1 + cbx.ItemHeight * cbx.FindStringExact(item) + cbx.ItemHeight / 2, () => !cbx.DroppedDown, "list closed");
			Assert.Equal(item, cbx.Text);
		}

		/// <summary>A real click of the mouse (xdotool) at a point of a control, then waits for its outcome.</summary>
		private static void ClickAt(Control c, int x, int y, Func<bool> done, string what)
		{
			// Screen coordinates, because xdotool moves the real pointer.
			Point p = c.PointToScreen(new Point(x, y));
			// --sync waits for the pointer to arrive before the click, and WaitForExit keeps the
			// next step from starting before the click is sent.
			System.Diagnostics.Process.Start("xdotool", "mousemove --sync " + p.X + " " + p.Y + " click 1").WaitForExit();
			// Polls every 20 ms for up to 5 seconds, pumping messages so that the click reaches
			// the control and its effect can show.
			for (DateTime end = DateTime.Now.AddSeconds(5); !done(); System.Threading.Thread.Sleep(20))
			{
				Assert.True(DateTime.Now < end, "after a click, no " + what);
				Application.DoEvents();
			}
		}

		/// <summary>
		/// The command clicked with the user's steps played in the wizard, each its own message of
		/// the window's queue; any other window that opens (a message, an error) is recorded and
		/// answered by <paramref name="answer"/> or closed. Returns what was recorded.
		/// </summary>
		internal static List<string> Drive(BuildOutPlan plan, Func<Form, bool> answer, params Action<Form>[] steps)
		{
			return Drive(plan.Host, answer, steps);
		}

		internal static List<string> Drive(HostSession host, Func<Form, bool> answer, params Action<Form>[] steps)
		{
			CVLaunchBOWizardCmd cmd = host.Command<CVLaunchBOWizardCmd>();
			// ArcMap offers the command only with the product licence, which the stand-in refuses: the
			// command is clicked behind that check.
			Assert.False(cmd.Enabled);
			// The command is disabled and says why, yet OnClick is still called on it below.
			Assert.Contains("extension is disabled", cmd.Message);
			List<string> seen = new List<string>();
			// Each non-wizard form is recorded and offered to answer only once; a form that is
			// still open on a later tick is closed, so an answered dialog has one 150 ms tick for
			// its queued click.
			HashSet<Form> handled = new HashSet<Form>();
			bool started = false;
			// A Windows Forms timer ticks on the UI thread, which keeps pumping messages while the
			// command's modal windows are open.
			using (Timer player = new Timer { Interval = 150 })
			{
				player.Tick += (o, e) =>
				{
					// The top modal window is taken as the last visible modal form in OpenForms.
					Form top = Application.OpenForms.Cast<Form>().LastOrDefault(x => x.Modal && x.Visible);
					// Once the steps have started, later ticks leave the wizard alone, so the
					// steps run only once.
					if (top == null || (top is BuildoutWizard && started))
						return;
					if (!(top is BuildoutWizard))
					{
						if (handled.Add(top))
						{
							seen.Add(top.GetType().Name + ": " + string.Join("|", All(top).Select(c => c.Text)));
							if (answer != null && answer(top)) return;
						}
						top.Close();
						return;
					}
					started = true;
					int i = 0;
					Action next = null;
					// Each step runs in its own queued message and queues the next, so the wizard
					// handles the events a step raises before the following step runs.
					next = () =>
					{
						try
						{
							if (i == steps.Length)
							{
								// After the last step the wizard must be closed or have a result;
								// otherwise the page it stayed on is reported.
								if (top.Visible && top.DialogResult == DialogResult.None)
									throw new InvalidOperationException("the wizard stayed open on " + Page(top));
								return;
							}
							steps[i++](top);
							top.BeginInvoke(next);
						}
						catch (Exception ex)
						{
							// i was incremented before the call, so a failing step is recorded by
							// its 1-based number; the wizard is then closed so that the modal loop
							// ends.
							seen.Add("step " + i + ": " + ex);
							top.Close();
						}
					};
					top.BeginInvoke(next);
				};
				player.Start();
				// OnClick returns only after the wizard closes; meanwhile the timer drives it, and
				// the timer is disposed afterwards.
				cmd.OnClick();
			}
			return seen;
		}

		internal static IEnumerable<Control> All(Control c)
		{
			// Depth first: each child comes before its own descendants.
			return c.Controls.Cast<Control>().SelectMany(child => new[] { child }.Concat(All(child)));
		}

		/// <summary>Every page of the numeric, spatial and visual build-out, from the Begin page to Finish.</summary>
		internal static Action<Form>[] AllPages(params Action<Form>[] atFinish)
		{
			// Each step asserts the page it expects, so a missing or extra page fails where it
			// occurs. The steps set R to 10 DU per acre and C to a FAR of 0.5, R's efficiency to
			// 80%, wetland as a constraint and buildings as existing buildings, and lay R out as a
			// grid along roads.
			List<Action<Form>> steps = new List<Action<Form>>
			{
				f => Assert.Equal("wzdBegin", Page(f)),
				f => Click(f, "btnNumeric"),
				f => { Assert.Equal("wzdLandUseLayer", Page(f)); Field<ComboBox>(f, "cboLandUseLayer").SelectedItem = Field<ComboBox>(f, "cboLandUseLayer").Items.Cast<object>().First(o => o.ToString() == "landuse"); },
				f => Field<ComboBox>(f, "cboLandUseField").SelectedItem = "LU",
				f => Press(f, "Next >"),
				// R: 10 DU per acre; C: FAR 0.5
				f => { Assert.Equal("wzdDensityRules", Page(f)); Type(f, "grdDensity", 1, "ResidentialDensityValue", 10.0); Type(f, "grdDensity", 0, "NonResidentialDensityValue", 0.5); },
				f => Press(f, "Next >"),
				f => { Assert.Equal("wzdEfficiency", Page(f)); Field<RadioButton>(f, "rdoEnterEffData").Checked = true; Type(f, "grdEfficiency", 1, "CompositeBuildoutEfficiencyPercent", 80.0); },
				f => Press(f, "Next >"),
				f => { Assert.Equal("wzdConstraints", Page(f)); Move(f, "lstAvailableConstraintLayers", "wetland", "btnAddConstraint"); },
				f => Press(f, "Next >"),
				f => { Assert.Equal("wzdExistingBuildings", Page(f)); Move(f, "lstAvailableBuildingLayers", "buildings", "btnAddComLayer"); },
				f => Press(f, "Next >"),
				f => Assert.Equal("wzdEndOfNumeric", Page(f)),
				f => Click(f, "btnEndNumericDoSpatial"),
				f => { Assert.Equal("wzdLayout", Page(f)); Choose(f, "grdLayout", 1, "SpatialLayoutPatternString", "Grid"); },
				f => Choose(f, "grdLayout", 1, "SpatialLayoutRoadsLayer", "roads"),
				// Next clicked with the mouse takes the focus from the grid, which keeps the cell's choice
				f => ClickAt(Field<ActiproSoftware.Wizard.Wizard>(f, "wzdBuildout").Controls.OfType<Button>().First(b => b.Text == "&Next >" && b.Visible), 10, 10, () => Page(f) != "wzdLayout", "next page"),
				f => Assert.Equal("wzdEndOfSpatial", Page(f)),
				f => Click(f, "btnEndSpatialVisual"),
				f => Assert.Equal("wzdVisual", Page(f)),
				f => Press(f, "Next >"),
				f => Assert.Equal("wzdFinish", Page(f)),
			};
			// The caller's steps run on the Finish page.
			steps.AddRange(atFinish);
			return steps.ToArray();
		}

		private static List<string> Captions(HostSession host, string bar)
		{
			// Lists a bar's item captions by expanding its definition into a throwaway ToolStrip,
			// leaving out separators.
			ArcMap.BarItem item = (ArcMap.BarItem)host.App.Bars.Find(bar, false, false);
			ToolStrip strip = new ToolStrip();
			host.App.Bars.AddItems(item.Definition, strip.Items, false, 0);
			return strip.Items.Cast<ToolStripItem>().Where(i => !(i is ToolStripSeparator)).Select(i => i.Text).ToList();
		}

		[Fact]
		public void The_wizard_on_the_Tools_menu_sets_up_every_page_of_the_scenario_and_Finish_runs_the_build_out()
		{
			using (BuildOutPlan plan = new BuildOutPlan())
			{
				BuildOutDecisionTool tool = plan.StartTool();
				Assert.Contains(new CVLaunchBOWizardCmd().Caption, Captions(plan.Host, RenmeLix.MxExtension.CVToolsMenu.ProgId));

				List<string> seen = Drive(plan, null, AllPages(
					f => Assert.Contains("Land Use Layer: landuse", Field<TextBox>(f, "txtSummary").Text),
					f => Assert.Contains("Constraint Layers: " + System.Environment.NewLine + "\twetland", Field<TextBox>(f, "txtSummary").Text),
					f => Press(f, "Finish")));

				// Only the completion message may open; any other window would be recorded here.
				Assert.True(seen.Count == 1 && seen[0].StartsWith("MessageBox: Build-Out completed"), string.Join(System.Environment.NewLine, seen));
				// The report name holds today's date, so it matches only when checked on the same
				// day as the build-out.
				Assert.True(plan.Analysis.Reports.Contains(ReportName("Base")), ReportName("Base"));
				IBuildOutAnalysisEnvironment env = plan.Environment(tool);
				Assert.Equal("landuse", env.InputLayer.LayerName);
				Assert.Equal("LU", ((InputLayerParameter)env.InputLayer).DesignationAttribute);
				Assert.Equal(ecv_BuildOutExecution.Numeric | ecv_BuildOutExecution.Spatial | ecv_BuildOutExecution.Visual, env.ExecutionLevel);
				Assert.Equal("wetland", ((BuildOutLayerParameter)env.ConstraintLayers[0]).LayerName);
				Assert.Equal("buildings", ((BuildOutLayerParameter)env.ExistingBuildingLayers[0]).LayerName);
				LandUseParameter r = env.LandUseRules["R"], c = env.LandUseRules["C"];
				Assert.Equal(10.0, r.ResidentialDensityValue);
				Assert.Equal(80.0, r.CompositeBuildoutEfficiencyPercent);
				Assert.Equal(ecv_BuildOutSpatialLayoutPatterns.GRID, r.SpatialLayoutPattern);
				Assert.Equal("roads", r.SpatialLayoutRoadsLayer.LayerName);
				Assert.Equal(0.5, c.NonResidentialDensityValue);
			}
		}

		internal static string ReportName(string scenario)
		{
			// Slashes in the culture's short date are turned into dots.
			return "Build-Out " + scenario + " " + DateTime.Now.ToShortDateString().Replace("/", ".");
		}

		/// <summary>The numeric build-out only: Begin, land-use layer, densities, through to Finish.</summary>
		internal static Action<Form>[] NumericPages(params Action<Form>[] atFinish)
		{
			// The land-use layer is left as the wizard selects it and only its LU field is chosen;
			// after the density page, four Next presses pass efficiency, constraints and existing
			// buildings with their defaults to the numeric end page.
			List<Action<Form>> steps = new List<Action<Form>>
			{
				f => Click(f, "btnNumeric"),
				f => Field<ComboBox>(f, "cboLandUseField").SelectedItem = "LU",
				f => Press(f, "Next >"),
				f => Type(f, "grdDensity", 1, "ResidentialDensityValue", 10.0),
				f => Press(f, "Next >"),
				f => Press(f, "Next >"),
				f => Press(f, "Next >"),
				f => Press(f, "Next >"),
				f => Click(f, "btnEndNumericFinish"),
				f => Assert.Equal("wzdFinish", Page(f)),
			};
			steps.AddRange(atFinish);
			return steps.ToArray();
		}

		/// <summary>Clicks a button of a dialog by its text, from the dialog's own message queue.</summary>
		internal static bool ClickLater(Form dialog, string text)
		{
			// The button is searched among all descendants by caption without '&', and the click
			// is queued on the dialog so that Drive's tick can return first.
			Button b = All(dialog).OfType<Button>().First(x => x.Text.Replace("&", "") == text);
			dialog.BeginInvoke((Action)(() => b.PerformClick()));
			// Always true, so a call can end an answer function joined with &&.
			return true;
		}

		[Fact]
		public void Per_feature_errors_of_the_build_out_are_saved_to_a_text_file_when_asked()
		{
			// The plan is built with the unzoned third parcel, the one the build-out reports an
			// error for.
			using (BuildOutPlan plan = new BuildOutPlan(true))
			{
				plan.StartTool();
				string sFile = Path.Combine(plan.Host.Folder, "errors.txt");
				List<string> seen = Drive(plan, dialog =>
				{
					// The save-file dialog is recognised by its type name.
					if (dialog.GetType().Name == "DialogForm")
					{
						// the dialog opens in the last folder of mono's file-dialog history in HOME, or
						// on the Desktop (no folder here, so Save is refused) when that one is gone:
						// first the Personal place, as a user picks a folder
						typeof(Control).GetMethod("OnClick", BindingFlags.NonPublic | BindingFlags.Instance).Invoke(All(dialog).First(c => c.Text == "Personal"), new object[] { EventArgs.Empty });
						ComboBox name = dialog.Controls.OfType<ComboBox>().First(c => c.Text == "Build-Out Calculation Errors.txt");
						// A full path is typed in place of the default file name.
						name.Text = sFile;
						return ClickLater(dialog, "Save");
					}
					// The Build-Out window that offers to save the error information is answered
					// Yes, and the save dialog above is then answered.
					return dialog.Text.Contains("Build-Out") && All(dialog).Any(c => c.Text.Contains("save this information")) && ClickLater(dialog, "Yes");
				}, NumericPages(f => Press(f, "Finish")));

				// the parcel without a land use is the one that failed; the others are built out
				Assert.True(File.Exists(sFile), string.Join(System.Environment.NewLine, seen));
				string sText = File.ReadAllText(sFile);
				Assert.Contains("Feature ID:3", sText);
				Assert.DoesNotContain("Feature ID:1", sText);
				// The completion message still comes last, after the errors are saved.
				Assert.Contains("MessageBox: Build-Out completed", seen.Last());
				Assert.True(plan.Analysis.Reports.Contains(ReportName("Base")), ReportName("Base"));
			}
		}

		[Fact]
		public void Finish_on_a_scenario_with_results_asks_first_and_a_new_scenario_keeps_them()
		{
			using (BuildOutPlan plan = new BuildOutPlan())
			{
				BuildOutDecisionTool tool = plan.StartTool();
				List<string> seen = Drive(plan, null, NumericPages(f => Press(f, "Finish")));
				Assert.True(seen.Count == 1 && seen[0].StartsWith("MessageBox: Build-Out completed"), string.Join(System.Environment.NewLine, seen));

				// run again from the Begin page: the overwrite dialog offers a new scenario
				seen = Drive(plan, dialog =>
				{
					OverwriteBuildOutForm ow = dialog as OverwriteBuildOutForm;
					if (ow == null) return false;
					// The warning names the scenario whose results would be overwritten.
					Assert.Contains("Base", Field<Label>(ow, "lblWarning").Text);
					Field<RadioButton>(ow, "rdoCreateNewScenario").Checked = true;
					Field<TextBox>(ow, "txtNewScenarioName").Text = "Growth";
					return ClickLater(dialog, "OK");
				},
					f => Click(f, "btnFinish"),
					f => Field<CheckBox>(f, "chkNumeric").Checked = true,
					f => Press(f, "Finish"));
				// The overwrite dialog is recorded first, then the completion message.
				Assert.True(seen.Count == 2 && seen[0].StartsWith("OverwriteBuildOutForm") && seen[1].StartsWith("MessageBox: Build-Out completed"), string.Join(System.Environment.NewLine, seen));
				Assert.NotNull(plan.Analysis.Scenarios["Growth"]);
				// The new scenario's environment carries its own name.
				Assert.Equal("Growth", tool.GetAnalysisEnvironment(plan.Analysis.Scenarios["Growth"].ID).Name);
				Assert.True(plan.Analysis.Reports.Contains(ReportName("Growth")));
			}
		}

		[Fact]
		public void Import_reads_the_densities_of_each_land_use_from_a_table_of_the_map()
		{
			using (BuildOutPlan plan = new BuildOutPlan())
			{
				BuildOutDecisionTool tool = plan.StartTool();
				List<string> seen = Drive(plan, dialog =>
				{
					ImportTable import = dialog as ImportTable;
					if (import == null) return false;
					Field<ComboBox>(import, "cboTable").SelectedItem = Field<ComboBox>(import, "cboTable").Items.Cast<object>().First(o => o.ToString() == "rules");
					Field<ComboBox>(import, "cboLandUseField").SelectedItem = "ZONE";
					foreach (ParameterFieldMap map in import.Fields)
						map.ToName = map.FromParam == ecv_BuildOutValueType.DUQuantity ? "DUA" : map.FromParam == ecv_BuildOutValueType.FAQuantity ? "FAR" : map.ToName;
					return ClickLater(dialog, "OK");
				},
					f => Click(f, "btnAdvanced"),
					f => Click(f, "btnNumeric"),
					f => Field<ComboBox>(f, "cboLandUseField").SelectedItem = "LU",
					f => Press(f, "Next >"),
					f => Click(f, "btnImport"),
					f => Press(f, "Cancel"));
				// Cancel after an import still stores the imported values, and the window shows
				// the saved message.
				Assert.True(seen.Count == 2 && seen[0].StartsWith("ImportTable") && seen[1].StartsWith("MessageBox: Build-Out saved"), string.Join(System.Environment.NewLine, seen));
				LandUseRulesCollection rules = plan.Environment(tool).LandUseRules;
				Assert.Equal(12.0, rules["R"].ResidentialDensityValue);
				Assert.Equal(0.4, rules["C"].NonResidentialDensityValue);
			}
		}

		[Fact]
		public void Import_reads_the_roads_layer_of_each_land_use_from_a_table_of_the_map()
		{
			using (BuildOutPlan plan = new BuildOutPlan())
			{
				BuildOutDecisionTool tool = plan.StartTool();
				List<string> seen = Drive(plan, dialog =>
				{
					ImportTable import = dialog as ImportTable;
					if (import == null) return false;
					Field<ComboBox>(import, "cboTable").SelectedItem = Field<ComboBox>(import, "cboTable").Items.Cast<object>().First(o => o.ToString() == "rules");
					Field<ComboBox>(import, "cboLandUseField").SelectedItem = "ZONE";
					import.Fields.Cast<ParameterFieldMap>().Single(m => m.FromParam == ecv_BuildOutValueType.RoadLayer).ToName = "ROADS";
					return ClickLater(dialog, "OK");
				},
					f => Click(f, "btnAdvanced"),
					f => Click(f, "btnNumeric"),
					f => Field<ComboBox>(f, "cboLandUseField").SelectedItem = "LU",
					f => Press(f, "Next >"),
					f => Click(f, "btnImport"),
					f => Press(f, "Cancel"));
				Assert.True(seen.Count == 2 && seen[0].StartsWith("ImportTable") && seen[1].StartsWith("MessageBox: Build-Out saved"), string.Join(System.Environment.NewLine, seen));
				LandUseParameter r = plan.Environment(tool).LandUseRules["R"];
				Assert.Equal("roads", r.SpatialLayoutRoadsLayer?.LayerName);
			}
		}

		[Fact]
		public void The_FAR_estimator_writes_the_estimated_floor_area_ratio_into_the_land_use()
		{
			using (BuildOutPlan plan = new BuildOutPlan())
			{
				BuildOutDecisionTool tool = plan.StartTool();
				double estimate = 0;
				// Starts true, so the assertion fails if the dialog never opened.
				bool applyPast = true;
				List<string> seen = Drive(plan, dialog =>
				{
					FARCalculator far = dialog as FARCalculator;
					if (far == null) return false;
					// setbacks wider and deeper than the lot's side of 100 leave nothing to apply
					Field<CheckBox>(far, "chkLotSize").Checked = true;
					Field<TextBox>(far, "txtLotSize").Text = "10000";
					Field<TextBox>(far, "txtFrontSetback").Text = "120";
					Field<CheckBox>(far, "chkSideSetback").Checked = true;
					Field<TextBox>(far, "txtSideSetback").Text = "60";
					// Read while only the lot size and the setbacks are set.
					applyPast = Field<Button>(far, "btnApply").Enabled;
					// two floors on half the lot: a FAR of 1
					Field<CheckBox>(far, "chkBuildingRatio").Checked = true;
					Field<TextBox>(far, "txtBuildingRatio").Text = "50";
					Field<CheckBox>(far, "chkMaxHeights").Checked = true;
					Field<TextBox>(far, "txtFloors").Text = "2";
					// Queued, so the estimate is read after the dialog has handled the text
					// changes: 50% coverage on 2 floors gives 0.5 × 2 = 1.
					dialog.BeginInvoke((Action)(() => { estimate = far.FAR; Field<Button>(far, "btnApply").PerformClick(); Field<Button>(far, "btnClose").PerformClick(); }));
					return true;
				},
					f => Click(f, "btnAdvanced"),
					f => Click(f, "btnNumeric"),
					f => Field<ComboBox>(f, "cboLandUseField").SelectedItem = "LU",
					f => Press(f, "Next >"),
					f => Field<DataGrid>(f, "grdDensity").CurrentRowIndex = 0,
					f => Click(f, "btnFAREstimator"),
					f => Press(f, "Cancel"));
				Assert.False(applyPast);
				Assert.Equal(1.0, estimate);
				Assert.True(seen.Count == 2 && seen[0].StartsWith("FARCalculator") && seen[1].StartsWith("MessageBox: Build-Out saved"), string.Join(System.Environment.NewLine, seen));
				LandUseParameter c = plan.Environment(tool).LandUseRules["C"];
				// Apply wrote the FAR of 1 into C's non-residential density and set its type to
				// FAR.
				Assert.Equal(1.0, c.NonResidentialDensityValue);
				Assert.Equal(ecv_BuildOutDensityTypes.FAR, c.NonResidentialDensityType);
			}
		}

		[Fact]
		public void The_tool_configuration_offers_the_build_out_defaults_and_keeps_a_changed_one()
		{
			Dictionary<string, string> defaults;
			using (BuildOutPlan plan = new BuildOutPlan())
			{
				// setup registers the tool's classes (regasm): its settings join the configuration category
				ArcMap.PartRegistration.Register(typeof(BOConfigurationSettings).Assembly);
				// The Build-Out Wizard values returned are checked as defaults below, and the road
				// setback of 15 is checked in the next session.
				defaults = ToolConfiguration.Open(plan.Host, new[] { "Build-Out Wizard", "Road setback distance", "15" })["Build-Out Wizard"];
			}
			// saved when ArcMap closed, read by the next one
			Assert.Equal("15", ToolConfiguration.InNextSession()["Build-Out Wizard"]["Road setback distance"]);
			Assert.True(defaults["Minimum lot size units"] == "acres" && defaults["Floor area output units"] == "sq feet" && defaults["Residential density units"] == "DU per acre",
				string.Join("|", defaults.Select(kv => kv.Key + "=" + kv.Value)));
			// a unit default is the menu's own spelling of it
			BOConfigurationSettings config = new BOConfigurationSettings();
			// A unit default must be one of the values the settings class offers for its key.
			Assert.Contains(defaults["Building footprint units"], (string[])config.GetValidValues(BOConfigurationSettings.BldFtprntUnitsKey));
			Assert.Contains(defaults["Minimum separation units"], (string[])config.GetValidValues(BOConfigurationSettings.MinSepUnitsKey));
		}

	}
}
