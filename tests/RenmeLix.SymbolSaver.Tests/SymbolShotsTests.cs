using System;
using System.Collections.Generic;
using System.Drawing;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Runtime.CompilerServices;
using System.Windows.Forms;
using System.Xml.Linq;
using ESRI.ArcGIS.Carto;
using ESRI.ArcGIS.Display;
using RenmeLix.Analysis;
using RenmeLix.MxExtension.Tests;
using RenmeLix.TimeScope;
using RenmeLix.TimeScope.Tests;
using RenmeLix.Utility;
using Xunit;

[assembly: CollectionBehavior(DisableTestParallelization = true)]

namespace RenmeLix.SymbolSaver.Tests
{
	/// <summary>
	/// The Symbol Shots dialog on an analysis in ArcMap, with the Symbol Saver tool installed in the
	/// DecisionTools folder (so the analysis loads it with its other tools), driven by its buttons;
	/// then the new-shot dialog's checks.
	/// </summary>
	public class SymbolShotsTests
	{
		private static void Paint(ICVAnalysis analysis, ICVLayer layer, int red, int blue)
		{
			foreach (ICVScenario scenario in analysis.Scenarios)
				((IGeoFeatureLayer)layer.GetArcLayer(scenario.Name)).Renderer = new SimpleRendererClass
				{
					Label = "Parcels",
					Symbol = new SimpleFillSymbolClass { Color = new RgbColorClass { Red = red, Blue = blue } }
				};
		}

		private static int ColorOf(object renderer)
		{
			return ((IFillSymbol)((ISimpleRenderer)renderer).Symbol).Color.RGB;
		}

		/// <summary>Each value of a unique-values renderer with its label and its symbol's colour.</summary>
		private static string[] Classes(object renderer)
		{
			IUniqueValueRenderer r = Assert.IsAssignableFrom<IUniqueValueRenderer>(renderer);
			return Enumerable.Range(0, r.ValueCount).Select(i => r.get_Value(i)).Select(v =>
			{
				IColor c = r.get_Symbol(v) is IFillSymbol ? ((IFillSymbol)r.get_Symbol(v)).Color : ((IMarkerSymbol)r.get_Symbol(v)).Color;
				return v + ": " + r.get_Label(v) + " " + (c is RgbColorClass && ((RgbColorClass)c).NullColor ? "none" : c.RGB.ToString());
			}).ToArray();
		}

		/// <summary>The labels of a renderer's legend classes, in the order the legend preview lists them.</summary>
		private static string[] LegendLabels(object renderer)
		{
			ILegendInfo info = Assert.IsAssignableFrom<ILegendInfo>(renderer);
			return Enumerable.Range(0, info.LegendGroupCount).Select(info.get_LegendGroup).SelectMany(g => Enumerable.Range(0, g.ClassCount).Select(c => g.get_Class(c).Label)).ToArray();
		}

		private static T Find<T>(Control parent, string name) where T : Control
		{
			return (T)parent.Controls.Find(name, true).Single();
		}

		private static void ClickButton(SymbolShotsDialog dialog, string name)
		{
			Find<ToolStrip>(dialog, "Toolbar").Items[name].PerformClick();
		}

		/// <summary>Selects the shot (the dialog draws its legend preview); no message may come up.</summary>
		private static void Select(SymbolShotsDialog dialog, string name)
		{
			ListView shots = Find<ListView>(dialog, "lstShots");
			ModalAnswers answers = ModalAnswers.Run(() => shots.Items.Cast<ListViewItem>().Single(i => i.Text == name).Selected = true);
			Assert.Empty(answers.Seen);
		}

		/// <summary>New: the layers' current renderers become the shot named in the new-shot dialog.</summary>
		private static void NewShot(SymbolShotsDialog dialog, string name)
		{
			ModalAnswers.Run(() => ClickButton(dialog, "btnNew"), f =>
			{
				if (!(f is NewSymbolShotDialog)) return false;
				Find<TextBox>(f, "txtName").Text = name;
				f.BeginInvoke(new MethodInvoker(Find<Button>(f, "btnOK").PerformClick));
				return true;
			});
		}

		private static string[] Listed(SymbolShotsDialog dialog)
		{
			return Find<ListView>(dialog, "lstShots").Items.Cast<ListViewItem>().Select(i => i.Text).ToArray();
		}

		/// <summary>
		/// ArcMap started with the tool (and the other tools given) installed in its DecisionTools folder,
		/// as setup installs it, and uninstalled afterwards (their classes leave the registry too).
		/// </summary>
		private static void Installed(Action<HostSession> test, params Type[] others)
		{
			RuntimeHelpers.RunClassConstructor(typeof(HostSession).TypeHandle);
			Assembly[] tools = others.Prepend(typeof(SymbolSaverDecisionTool)).Select(t => t.Assembly).ToArray();
			foreach (Assembly tool in tools)
				File.Copy(tool.Location, Path.Combine(CVInfo.DecisionToolFolder, Path.GetFileName(tool.Location)), true);
			try
			{
				using (HostSession host = new HostSession())
					test(host);
			}
			finally
			{
				foreach (Assembly tool in tools)
				{
					File.Delete(Path.Combine(CVInfo.DecisionToolFolder, Path.GetFileName(tool.Location)));
					foreach (Type t in tool.GetTypes())
						Microsoft.Win32.Registry.ClassesRoot.DeleteSubKeyTree("CLSID\\{" + t.GUID + "}", false);
				}
			}
		}

		/// <summary>The command on the Tools menu, as ArcMap builds it from the tool's CommandID.</summary>
		private static ToolStripMenuItem ToolsMenuItem(HostSession host)
		{
			ArcMap.BarItem tools = (ArcMap.BarItem)host.App.Bars.Find(RenmeLix.MxExtension.CVToolsMenu.ProgId, false, false);
			ToolStrip strip = new ToolStrip();
			host.App.Bars.AddItems(tools.Definition, strip.Items, false, 0);
			return strip.Items.OfType<ToolStripMenuItem>().Single(i => i.Text == new SymbolShotsCmd().Caption);
		}

		[Fact]
		public void The_tools_menu_command_shows_and_closes_the_symbol_shots_of_the_active_analysis()
		{
			Installed(host =>
			{
				Assert.False(ToolsMenuItem(host).Enabled);
				host.Extension.NewAnalysis(ecv_NewAnalysisMethod.NewBlank, Path.Combine(host.Folder, "Plan"), "Plan", "", "Base", "", true, null, "", ecv_SaveAnalysis.NoAction);

				ToolStripMenuItem item = ToolsMenuItem(host);
				Assert.False(item.Checked);
				item.PerformClick();
				Assert.True(SymbolShotsDialog.InstanceVisible);
				Assert.Equal("Symbol Shots in Plan", SymbolShotsDialog.Instance.Text);

				// Checked while it shows; a second click closes it.
				item = ToolsMenuItem(host);
				Assert.True(item.Checked);
				item.PerformClick();
				Assert.False(SymbolShotsDialog.InstanceVisible);
				Assert.False(ToolsMenuItem(host).Checked);
			});
		}

		[Fact]
		public void A_shot_is_made_applied_to_every_scenario_kept_with_the_analysis_and_deleted()
		{
			Installed(host =>
			{
				string sPath = Path.Combine(host.Folder, "Plan");
				ICVAnalysis analysis = host.Extension.NewAnalysis(ecv_NewAnalysisMethod.NewBlank, sPath, "Plan", "", "Base", "", true, null, "", ecv_SaveAnalysis.NoAction);
				ICVLayer parcels = analysis.Layers.AddLayer("parcels", (ESRI.ArcGIS.Geodatabase.IDataset)DynamicLayerTests.ParcelsShapefile(host.Folder));
				ModalAnswers added = ModalAnswers.Run(() => analysis.Scenarios.NewScenario("Growth", false, analysis.Scenarios["Base"]));
				Assert.Empty(added.Seen);
				// The user keeps the parcels in a group layer within a group layer of the analysis's map document, opened again.
				analysis.Save(true);
				XElement mxd = XElement.Load(Path.Combine(sPath, CVInfo.CVMxdName));
				foreach (XElement layer in mxd.Descendants("FeatureLayer").Where(l => (string)l.Attribute("name") == "parcels").ToList())
					layer.ReplaceWith(new XElement("GroupLayer", new XAttribute("name", "Land"), new XAttribute("visible", true),
						new XElement("GroupLayer", new XAttribute("name", "Sites"), new XAttribute("visible", true), layer)));
				mxd.Save(Path.Combine(sPath, CVInfo.CVMxdName));
				analysis = host.Extension.OpenAnalysis(sPath);
				parcels = analysis.Layers["parcels"];
				Paint(analysis, parcels, 255, 0);
				// The Build-Out tool sets up its layers, Building Footprints drawn with a hollow fill.
				BuildOut.BuildOutDecisionTool buildOut = (BuildOut.BuildOutDecisionTool)analysis.Tools[new Guid(BuildOut.BuildOutDecisionTool.ClassId)];
				buildOut.Start(analysis, true);
				new BuildOut.BuildOutWorkspace(AnalysisWorkspace.GetWorkspaceName(analysis, false)).CreateSchema(new ESRI.ArcGIS.Geometry.UnknownCoordinateSystemClass());
				Assert.True(buildOut.SetupAnalysis(null));

				// New: the parcels' current renderer becomes the shot "Red parcels".
				SymbolShotsDialog dialog = SymbolShotsDialog.Show(analysis);
				NewShot(dialog, "Red parcels");
				Assert.Equal(new[] { "Red parcels" }, Listed(dialog));

				// Apply puts it back on every scenario's map after the parcels were painted blue.
				Paint(analysis, parcels, 0, 255);
				Select(dialog, "Red parcels");
				// The preview shows the shot's red patch of the parcels under their group layers' names.
				Bitmap preview = (Bitmap)Find<PictureBox>(dialog, "pctPreview").Image;
				Assert.Contains(Enumerable.Range(0, preview.Width * preview.Height), i => preview.GetPixel(i % preview.Width, i / preview.Width).ToArgb() == Color.Red.ToArgb());
				ClickButton(dialog, "btnApply");
				foreach (ICVScenario scenario in analysis.Scenarios)
				{
					Assert.Equal(255, ColorOf(((IGeoFeatureLayer)parcels.GetArcLayer(scenario.Name)).Renderer));
					// Building Footprints stay hollow.
					Assert.Equal(esriSimpleFillStyle.esriSFSHollow, ((ISimpleFillSymbol)((ISimpleRenderer)((IGeoFeatureLayer)buildOut.BuildingFootprintsLayer.GetArcLayer(scenario.Name)).Renderer).Symbol).Style);
				}
				dialog.Close();

				// The shot is saved with the analysis and there again when it is opened.
				analysis.Save(true);
				ICVAnalysis reopened = host.Extension.OpenAnalysis(sPath);
				SymbolSaverDecisionTool tool = (SymbolSaverDecisionTool)reopened.Tools[new Guid(SymbolSaverDecisionTool.ClassId)];
				Assert.Equal(new[] { "Red parcels" }, tool.GetShotNames());
				Assert.Equal(255, ColorOf(tool.Shots[0].GetRenderer(reopened.Layers["parcels"])));

				// Delete.
				dialog = SymbolShotsDialog.Show(reopened);
				Assert.Equal(new[] { "Red parcels" }, Listed(dialog));
				Select(dialog, "Red parcels");
				ClickButton(dialog, "btnDelete");
				Assert.Empty(Listed(dialog));
				Assert.Empty(tool.Shots);
				// The analysis has a change to save, so closing it asks to save the deletion.
				bool dirty = reopened.Dirty;
				dialog.Close();
				Assert.True(dirty);
			}, typeof(BuildOut.BuildOutDecisionTool));
		}

		[Fact]
		public void A_shot_of_parcels_drawn_by_unique_values_is_kept_with_the_analysis_and_applied()
		{
			Installed(host =>
			{
				// TimeScope's layer wizard draws the parcels by unique values: built and not yet built.
				ICVAnalysis analysis = DataCommandTests.OpenDynamicParcels(host);
				TimeScopeTests.EditParcels(host, w => TimeScopeTests.FillWizard(w, false));
				ICVLayer parcels = analysis.Layers["parcels"];
				string[] drawn = Classes(((IGeoFeatureLayer)parcels.GetArcLayer("")).Renderer);
				Assert.Equal(2, drawn.Length);
				SymbolShotsDialog dialog = SymbolShotsDialog.Show(analysis);
				NewShot(dialog, "Built");
				dialog.Close();

				// Run again without the symbology: one symbol for every parcel.
				TimeScopeTests.EditParcels(host, w => TimeScopeTests.FillWizard(w, false, bSymbology: false));
				Assert.IsAssignableFrom<ISimpleRenderer>(((IGeoFeatureLayer)parcels.GetArcLayer("")).Renderer);

				// Saved with no message, there again when the analysis is opened, and applied to every scenario.
				ModalAnswers saved = ModalAnswers.Run(() => analysis.Save(true));
				Assert.Empty(saved.Seen);
				ICVAnalysis reopened = host.Extension.OpenAnalysis(analysis.Path);
				dialog = SymbolShotsDialog.Show(reopened);
				Assert.Equal(new[] { "Built" }, Listed(dialog));
				Select(dialog, "Built");
				ClickButton(dialog, "btnApply");
				dialog.Close();
				foreach (ICVScenario scenario in reopened.Scenarios)
				{
					IFeatureRenderer applied = ((IGeoFeatureLayer)reopened.Layers["parcels"].GetArcLayer(scenario.Name)).Renderer;
					Assert.Equal(drawn, Classes(applied));
					Assert.Equal(new[] { "", "Not Yet Built" }, LegendLabels(applied));
					Assert.Equal("TS_BUILT", ((IUniqueValueRenderer)applied).get_Field(0));
				}
			}, typeof(TimeScopeDecisionTool));
		}

		[Fact]
		public void A_new_shot_needs_a_name_not_yet_taken_and_a_layer()
		{
			NewSymbolShotDialog dialog = new NewSymbolShotDialog { ExistingNames = new List<string> { "Red parcels" } };
			DialogResult result = DialogResult.None;
			ModalAnswers answers = ModalAnswers.Run(() => result = dialog.ShowDialog(), f =>
			{
				if (!(f is NewSymbolShotDialog)) return false;
				f.BeginInvoke(new MethodInvoker(() =>
				{
					foreach (string name in new[] { "", "red PARCELS", "Blue parcels" })
					{
						Find<TextBox>(f, "txtName").Text = name;
						Find<Button>(f, "btnOK").PerformClick();
					}
					f.Close();
				}));
				return true;
			});
			// No layer is offered here, so even a good name is refused; the messages are closed and the dialog stays.
			Assert.Equal(3, answers.Seen.Count(s => !s.StartsWith("NewSymbolShotDialog")));
			Assert.True(answers.Seen.Any(s => s.Contains("enter a name")), string.Join(Environment.NewLine, answers.Seen));
			Assert.True(answers.Seen.Any(s => s.Contains("'red PARCELS' already exists")), string.Join(Environment.NewLine, answers.Seen));
			Assert.True(answers.Seen.Any(s => s.Contains("at least one layer")), string.Join(Environment.NewLine, answers.Seen));
			Assert.NotEqual(DialogResult.OK, result);
		}
	}
}
