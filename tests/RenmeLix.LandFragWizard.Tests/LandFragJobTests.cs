using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Runtime.CompilerServices;
using System.Windows.Forms;
using ESRI.ArcGIS.Carto;
using ESRI.ArcGIS.DataSourcesRaster;
using RenmeLix.Analysis;
using RenmeLix.MxExtension.Tests;
using RenmeLix.Utility;
using Xunit;

namespace RenmeLix.LandFragWizard.Tests
{
	/// <summary>
	/// The LandFrag wizard as ArcMap runs it: the tool installed in the DecisionTools folder, a land-cover grid
	/// (41 forest, 21 developed, 11 water) as a raster layer of the analysis, the command clicked and the
	/// wizard driven by its buttons.
	/// </summary>
	public class LandFragJobTests
	{
		private const string LandCover =
			"ncols 5\nnrows 5\nxllcorner 0\nyllcorner 0\ncellsize 30\nNODATA_value -9999\n" +
			"41 41 41 21 21\n" +
			"41 41 41 21 21\n" +
			"41 41 41 21 41\n" +
			"21 21 21 21 21\n" +
			"11 11 21 21 21\n";

		/// <summary>ArcMap with the tool installed, the grid and the shapefiles in its map, and an analysis of that map.</summary>
		private static HostSession Start(out ICVAnalysis analysis)
		{
			RuntimeHelpers.RunClassConstructor(typeof(HostSession).TypeHandle);
			File.Copy(typeof(LandFragDecisionTool).Assembly.Location, Path.Combine(CVInfo.DecisionToolFolder, "RenmeLix.LandFragWizard.dll"), true);
			HostSession host = new HostSession();
			string grid = Path.Combine(host.Folder, "landcover.asc");
			File.WriteAllText(grid, LandCover);
			MapInput.AddLayers(host.Folder, host.App.HostDoc.FocusMap);
			analysis = host.Extension.NewAnalysis(ecv_NewAnalysisMethod.UseCurrentMap, Path.Combine(host.Folder, "Plan"), "Plan", "", "Base", "", true, null, "", ecv_SaveAnalysis.NoAction);
			// Added to the analysis's map as ArcMap's Add Data adds it.
			RasterLayerClass layer = new RasterLayerClass();
			layer.CreateFromFilePath(grid);
			host.App.HostDoc.FocusMap.AddLayer(layer);
			return host;
		}

		/// <summary>Runs the action on the wizard once ArcMap has shown it, then the command is clicked as --run clicks it.</summary>
		private static void RunWizard(HostSession host, Action<LandFragWizard> drive)
		{
			When<LandFragWizard>(drive);
			Assert.True(host.App.Bars.FindCommand(LandFragCommand.ProgId, true).Click());
		}

		private static void When<T>(Action<T> act) where T : Form
		{
			When(f => f is T, f => act((T)f));
		}

		private static void When(Func<Form, bool> which, Action<Form> act)
		{
			Timer timer = new Timer { Interval = 50 };
			DateTime end = DateTime.Now.AddSeconds(20);
			timer.Tick += (s, e) =>
			{
				Form form = Application.OpenForms.Cast<Form>().FirstOrDefault(f => f.Visible && which(f));
				if (form == null && DateTime.Now < end) return;
				timer.Dispose();
				if (form != null) act(form);
			};
			timer.Start();
		}

		/// <summary>Answers the next message box with its button of that text and keeps its message (mono's message box holds it in msgbox_text).</summary>
		private static void Answer(string button, List<string> messages)
		{
			When(f => f.GetType().Name == "MessageBoxForm", box =>
			{
				messages.Add((string)box.GetType().GetField("msgbox_text", BindingFlags.NonPublic | BindingFlags.Instance).GetValue(box));
				box.Controls.OfType<Button>().First(b => b.Text == button).PerformClick();
			});
		}

		private static T Find<T>(Control form, string name) where T : Control
		{
			return (T)form.Controls.Find(name, true).Single();
		}

		private static ActiproSoftware.Wizard.Wizard Pages(LandFragWizard w)
		{
			return Find<ActiproSoftware.Wizard.Wizard>(w, "wzdLandFrag");
		}

		[Fact]
		public void The_wizard_classifies_the_fragmentation_of_the_grid_and_adds_the_outputs_to_the_map()
		{
			ICVAnalysis analysis;
			using (HostSession host = Start(out analysis))
			{
				string frag = Path.Combine(host.Folder, "frag.asc"), cover = Path.Combine(host.Folder, "cover.asc"), conn = Path.Combine(host.Folder, "conn.asc");
				LandFragDecisionTool tool = LandFragDecisionTool.GetTool(analysis);
				// No licence here: the command stays off until the tool starts behind the check.
				LandFragCommand cmd = host.Command<LandFragCommand>();
				Assert.False(cmd.Enabled);
				Assert.Contains("LandFrag Wizard is unavailable", cmd.Message);
				Assert.True(tool.Start(analysis, true));

				object[] values = null;
				RunWizard(host, w =>
				{
					Find<TextBox>(w, "txtDestRaster").Text = frag;
					Find<TextBox>(w, "txtCovRaster").Text = cover;
					Find<TextBox>(w, "txtConnRaster").Text = conn;
					Pages(w).PerformNextButtonClick();
					// The grid lists the raster's values; water is left out, developed land is not covered.
					DataGridView grid = Find<DataGridView>(w, "dgReclass");
					values = grid.Rows.Cast<DataGridViewRow>().Select(r => r.Cells[0].Value).ToArray();
					grid.Rows[0].Cells[3].Value = true;
					grid.Rows[1].Cells[2].Value = true;
					Pages(w).PerformNextButtonClick();
					Find<NumericUpDown>(w, "udWindowSize").Value = 3;
					Find<NumericUpDown>(w, "udEdgeBias").Value = 0.02m;
					Find<CheckBox>(w, "chkAddOutputsToMap").Checked = true;
					Pages(w).PerformNextButtonClick();
					Pages(w).PerformFinishButtonClick();
				});

				Assert.Equal(new object[] { "11", "21", "41" }, values);
				// The reclassified grid was a temporary file of the run, gone once it ends.
				Assert.DoesNotContain(Directory.GetDirectories(Path.GetTempPath()), d => File.Exists(Path.Combine(d, "reclass")));
				// By hand, 3x3 windows: (0,0) all forest: interior; (2,4) 1 of 6 forest: patch; (2,2) 4 of 9:
				// transitional; (1,2) Pf 6/9, Pff 7/10 and (2,0) Pf = Pff = 4/6 lie below the bias 0.02: edge.
				AsciiGrid classes = AsciiGrid.Read(frag);
				Assert.Equal(new double[] { 5, 5, 3, 3, 2, 1, 0, -9999 },
					new[] { classes.Cells[0, 0], classes.Cells[1, 1], classes.Cells[1, 2], classes.Cells[2, 0], classes.Cells[2, 2], classes.Cells[2, 4], classes.Cells[3, 0], classes.Cells[4, 0] });
				Assert.Equal(100.0 / 6, AsciiGrid.Read(cover).Cells[2, 4], 6);
				Assert.Equal(70.0, AsciiGrid.Read(conn).Cells[1, 2], 6);

				// The same run given the grid's path rather than its layer classifies it alike.
				string byPath = Path.Combine(host.Folder, "frag2.asc");
				new LandFragAnalysis(analysis) { InputRaster = Path.Combine(host.Folder, "landcover.asc"), Reclass = tool.LastAnalysis.Reclass, WindowSize = 3,
					ClassEdgeBias = 0.02, OutputClassRaster = byPath, AddOutputsToMap = false }.Run(new ESRI.ArcGIS.Display.CancelTrackerClass());
				Assert.Equal(classes.Cells, AsciiGrid.Read(byPath).Cells);

				IMap map = host.App.HostDoc.FocusMap;
				string[] layers = Enumerable.Range(0, map.LayerCount).Select(i => map.get_Layer(i).Name).ToArray();
				Assert.Superset(new[] { "frag.asc", "cover.asc", "conn.asc" }.ToHashSet(), layers.ToHashSet());
				Assert.Equal(frag, tool.LastAnalysis.OutputClassRaster);

				// The wizard opens again with the last run's settings; cancelled, it keeps them.
				LandFragAnalysis last = tool.LastAnalysis;
				object[] shown = null;
				RunWizard(host, w =>
				{
					shown = new object[] { Find<TextBox>(w, "txtDestRaster").Text, Find<TextBox>(w, "txtCovRaster").Text, Find<TextBox>(w, "txtConnRaster").Text,
						Find<NumericUpDown>(w, "udWindowSize").Value, Find<NumericUpDown>(w, "udEdgeBias").Value };
					Answer("Yes", new List<string>());
					Pages(w).PerformNextButtonClick();
					shown = shown.Concat(Find<DataGridView>(w, "dgReclass").Rows.Cast<DataGridViewRow>().Select(r => r.Cells[3].Value)).ToArray();
					Pages(w).PerformCancelButtonClick();
				});
				Assert.Equal(new object[] { frag, cover, conn, 3m, 0.02m, true, false, false }, shown);
				Assert.Same(last, tool.LastAnalysis);

				// The settings are saved with the analysis and come back when it opens again.
				analysis.Save(true);
				LandFragDecisionTool reopened = LandFragDecisionTool.GetTool(host.Extension.OpenAnalysis(analysis.Path));
				Assert.Equal(3, reopened.LastAnalysis.WindowSize);
				Assert.Equal(0.02, reopened.LastAnalysis.ClassEdgeBias, 6);
				Assert.Equal(new[] { LandClass.NoData, LandClass.NotCovered, LandClass.Covered }, reopened.LastAnalysis.Reclass.Select(i => i.LandClass).ToArray());
			}
		}
	

		[Fact]
		public void The_first_page_offers_the_raster_layers_and_asks_for_distinct_output_rasters_and_leave_to_overwrite()
		{
			ICVAnalysis analysis;
			using (HostSession host = Start(out analysis))
			{
				LandFragDecisionTool tool = LandFragDecisionTool.GetTool(analysis);
				tool.Start(analysis, true);
				string output = Path.Combine(host.Folder, "frag.asc"), existing = Path.Combine(host.Folder, "landcover.asc");
				List<string> messages = new List<string>(), pages = new List<string>();
				string[] inputs = null;
				RunWizard(host, w =>
				{
					ActiproSoftware.Wizard.Wizard wizard = Pages(w);
					inputs = Find<ComboBox>(w, "cboInputLayer").Items.Cast<object>().Select(i => i.ToString()).ToArray();
					Action next = () => { wizard.PerformNextButtonClick(); pages.Add(wizard.SelectedPage.Name); };
					Answer("OK", messages);
					next();
					// Names differing only in case are the same raster.
					Find<TextBox>(w, "txtDestRaster").Text = output;
					Find<TextBox>(w, "txtCovRaster").Text = output.ToUpperInvariant();
					Answer("OK", messages);
					next();
					Find<TextBox>(w, "txtDestRaster").Text = existing;
					Find<TextBox>(w, "txtCovRaster").Text = "";
					Answer("No", messages);
					next();
					Answer("Yes", messages);
					next();
					wizard.PerformCancelButtonClick();
				});

				Assert.Equal(new[] { "landcover.asc" }, inputs);
				Assert.Equal(new[] { "You must specify an output raster.", "All output rasters must have different names.",
					"The output raster '" + existing + "' already exists.  Do you want to overwrite it?",
					"The output raster '" + existing + "' already exists.  Do you want to overwrite it?" }, messages);
				Assert.Equal(new[] { "wzdLayers", "wzdLayers", "wzdLayers", "wzdReclass" }, pages);
				// Cancelled: nothing ran and no settings are kept.
				Assert.Null(tool.LastAnalysis);
			}
		}
	}
}
