using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Runtime.CompilerServices;
using System.Windows.Forms;
using System.Xml;
using ESRI.ArcGIS.Carto;
using ESRI.ArcGIS.Geodatabase;
using ESRI.ArcGIS.PublisherControls;
using ICSharpCode.SharpZipLib.Zip;
using RenmeLix.Analysis;
using RenmeLix.MxExtension.Tests;
using RenmeLix.Utility;
using AnalysisViewer = RenmeLix.Viewer.AnalysisViewer;
using ReportsGrid = RenmeLix.Viewer.ReportsGrid;
using Xunit;

[assembly: CollectionBehavior(DisableTestParallelization = true)]

namespace RenmeLix.Publish.Tests
{
	/// <summary>
	/// The publisher as ArcMap runs it: its tool installed in the DecisionTools folder and started
	/// behind the licence check, an analysis "Town" with the scenarios Base and Growth, the parcels
	/// made a dynamic layer of its own, two report folders (Summary, Costs) and a web shot (Tour).
	/// Publish Analysis writes a .psc that 025's viewer opens; Publish Settings choose what goes in.
	/// </summary>
	public class PublishTests : IDisposable
	{
		private readonly RefusedLicence _licence;
		private readonly string _toolDll;
		private readonly HostSession _host;
		private readonly CVAnalysis _analysis;
		private readonly ICVDecisionTool _tool;

		public PublishTests()
		{
			// The tool is copied to the install folder's DecisionTools before ArcMap starts, as setup installs it.
			RuntimeHelpers.RunClassConstructor(typeof(HostSession).TypeHandle);
			_toolDll = Path.Combine(CVInfo.DecisionToolFolder, "RenmeLix.Publish.dll");
			File.Copy(typeof(PublishTool).Assembly.Location, _toolDll, true);
			// A network licence at the licence server stand-in of this machine, which refuses every tool.
			_licence = new RefusedLicence();
			_host = new HostSession();
			_analysis = (CVAnalysis)_host.Extension.NewAnalysis(ecv_NewAnalysisMethod.NewBlank, Path.Combine(_host.Folder, "Town"), "Town", "", "Base", "", true, null, "", ecv_SaveAnalysis.NoAction);
			_analysis.Document.Extent = new CVExtent(0, 0, 60, 60);
			_analysis.Layers.AddLayer("parcels", (IDataset)DynamicLayerTests.ParcelsShapefile(_host.Folder));
			ModalAnswers.Run(() => _analysis.MakeLayerDynamic(_analysis.Layers["parcels"], true));
			ModalAnswers.Run(() => _analysis.Scenarios.NewScenario("Growth", false, _analysis.Scenarios["Base"]));
			foreach (string report in new[] { @"Reports\Summary\Report.htm", @"Reports\Costs\Report.htm", @"WebShots\Tour\index.htm" })
			{
				string file = Path.Combine(new[] { _analysis.Path }.Concat(report.Split('\\')).ToArray());
				Directory.CreateDirectory(Path.GetDirectoryName(file));
				File.WriteAllText(file, "<html><body>" + report + "</body></html>");
			}
			_analysis.Save(false);
			_tool = _analysis.Tools[new Guid(PublishTool.ClassId)];
		}

		public void Dispose()
		{
			_host.Dispose();
			File.Delete(_toolDll);
			_licence.Dispose();
		}

		/// <summary>Clicks Publish Analysis and answers its file dialog with the .psc; the windows seen (and message boxes' texts) come back.</summary>
		private List<string> Publish(string psc)
		{
			List<string> texts = new List<string>();
			// ArcMap's click asks the command whether it is enabled first.
			return ModalAnswers.Run(() => Assert.True(_host.App.Bars.FindCommand(PublishCommand.ProgId, true).Click()), f =>
			{
				FieldInfo text = f.GetType().GetField("msgbox_text", BindingFlags.NonPublic | BindingFlags.Instance);
				if (text != null) texts.Add((string)text.GetValue(f));
				if (f.GetType().Name != "DialogForm") return false;
				ComboBox name = f.Controls.OfType<ComboBox>().First(c => c.GetType() == typeof(ComboBox) && c.Text.EndsWith(".psc"));
				name.Text = psc;
				f.Controls.OfType<Button>().First(b => b.Text == "Save").PerformClick();
				return true;
			}).Seen.Concat(texts).ToList();
		}

		/// <summary>Publish Settings: the dialog is answered by the given choice and OK.</summary>
		private void Settings(string choice, params string[] ticked)
		{
			ModalAnswers.Run(() => Assert.True(_host.App.Bars.FindCommand(PublishSettingsCommand.ProgId, true).Click()), f =>
			{
				if (!(f is PublishSettingsDialog)) return false;
				((RadioButton)f.Controls.Find(choice, true).Single()).Checked = true;
				foreach (ListViewItem item in ((ListView)f.Controls.Find("lstReports", true).Single()).Items)
					item.Checked = ticked.Contains(item.Text);
				((Button)f.Controls.Find("btnOK", true).Single()).PerformClick();
				return true;
			});
		}

		private List<string> Captions(string bar)
		{
			ToolStrip strip = new ToolStrip();
			_host.App.Bars.AddItems(((ArcMap.BarItem)_host.App.Bars.Find(bar, false, false)).Definition, strip.Items, false, 0);
			return strip.Items.Cast<ToolStripItem>().Select(i => i.Text).ToList();
		}

		private static List<string> Entries(string psc)
		{
			using (ZipFile zip = new ZipFile(psc))
				return zip.Cast<ZipEntry>().Where(e => e.IsFile).Select(e => e.Name).ToList();
		}

		[Fact]
		public void Published_analysis_opens_in_the_viewer_with_its_scenarios_layers_and_reports()
		{
			// The tool's category puts both commands on the Present menu and toolbar.
			foreach (string bar in new[] { RenmeLix.MxExtension.CVPresentMenu.ProgId, RenmeLix.MxExtension.CVPresentToolbar.ProgId })
				Assert.Empty(new[] { "Publish Analysis", "Publish Settings..." }.Except(Captions(bar)));
			PublishCommand publish = _host.Command<PublishCommand>();
			// Refused without a licence.
			Assert.Equal(ecv_DecisionToolStatus.InvalidLicense, _tool.Status);
			Assert.False(publish.Enabled);
			Assert.Contains("invalid license", publish.Message);

			Assert.True(_tool.Start(_analysis, true));
			Assert.True(publish.Enabled);
			string psc = Path.Combine(_host.Folder, "Town.psc");
			List<string> seen = Publish(psc);
			Assert.True(File.Exists(psc), string.Join(Environment.NewLine, seen));
			Assert.Single(seen);

			// The class extension is back on the dynamic layer's class once published.
			IFeatureClass fc = ((IFeatureLayer)_analysis.Layers["parcels"].GetArcLayer("Base")).FeatureClass;
			Assert.Equal("{DA1DCB47-485C-48CD-A6B0-B6A6C115031C}", fc.EXTCLSID.Value.ToString().ToUpperInvariant());

			Microsoft.Win32.Registry.CurrentUser.DeleteSubKeyTree(@"Software\RenmeLix\Analysis Viewer", false);
			using (AnalysisViewer viewer = new AnalysisViewer())
			{
				viewer.Show();
				Application.DoEvents();
				typeof(AnalysisViewer).GetMethod("LoadAnalysis", BindingFlags.NonPublic | BindingFlags.Instance).Invoke(viewer, new object[] { psc });
				Application.DoEvents();
				Assert.Equal("Town - RenmeLix Analysis Viewer", viewer.Text);
				Assert.Equal(new[] { "Base", "Growth" }, viewer.cboActiveScenario.Items.Cast<string>().ToArray());
				ARPageLayout page = viewer.Reader.ARPageLayout;
				foreach (string scenario in new[] { "Base", "Growth" })
				{
					ARMap map = Enumerable.Range(0, page.ARMapCount).Select(page.ARMap).Single(m => m.Name == scenario);
					ARLayer parcels = Enumerable.Range(0, map.ARLayerCount).Select(map.ARLayer).Single(l => l.Name == "parcels");
					ARFeatureSet features = parcels.QueryARFeatures(new ArcReaderSearchDef());
					// Each scenario's map shows its own two parcels.
					Assert.Equal(2, features.ARFeatureCount);
					int field = Enumerable.Range(0, features[0].FieldCount).Single(i => features[0].FieldName(i) == "SCENARIO");
					Assert.All(Enumerable.Range(0, 2), i => Assert.Equal(scenario, features[i].Value(field)));
				}
				viewer.btnReports.PerformClick();
				ReportsGrid reports = Application.OpenForms.OfType<ReportsGrid>().Single();
				Application.DoEvents();
				Assert.Contains("Summary", reports.pnlRecent.Controls.OfType<LinkLabel>().Select(l => l.Text));
				viewer.Close();
			}

			// A publish that fails on the way (the .psc can't be written: its folder is missing) says so.
			seen = Publish(Path.Combine(_host.Folder, "Missing", "Town.psc"));
			Assert.True(seen.Any(s => s.Contains("An error occurred while publishing the analysis")), string.Join(Environment.NewLine, seen));
		}

		[Fact]
		public void Publish_settings_choose_the_reports_and_web_shots_in_the_published_analysis()
		{
			_tool.Start(_analysis, true);

			Settings("rdoNoReports");
			string psc = Path.Combine(_host.Folder, "None.psc");
			Publish(psc);
			List<string> entries = Entries(psc);
			Assert.Contains("pmf/CVAnalysisInfo.xml", entries);
			Assert.DoesNotContain(entries, e => e.StartsWith("Reports/") || e.StartsWith("WebShots/"));

			Settings("rdoSelectedReports", "Costs");
			psc = Path.Combine(_host.Folder, "Selected.psc");
			Publish(psc);
			entries = Entries(psc);
			Assert.Contains("Reports/Costs/Report.htm", entries);
			Assert.DoesNotContain("Reports/Summary/Report.htm", entries);
			Assert.DoesNotContain(entries, e => e.StartsWith("WebShots/"));
			// The published analysis file lists no report: the viewer lists the report folders it holds.
			using (ZipFile zip = new ZipFile(psc))
			{
				XmlDocument info = new XmlDocument();
				info.Load(zip.GetInputStream(zip.GetEntry("pmf/CVAnalysisInfo.xml")));
				Assert.Empty(info.SelectSingleNode("//Analysis/Reports").ChildNodes);
			}

			Settings("rdoAllReports");
			psc = Path.Combine(_host.Folder, "All.psc");
			Publish(psc);
			entries = Entries(psc);
			Assert.Contains("Reports/Summary/Report.htm", entries);
			Assert.Contains("Reports/Costs/Report.htm", entries);
			Assert.Contains("WebShots/Tour/index.htm", entries);

			// The choice is kept with the analysis, in the tool's settings.
			Settings("rdoSelectedReports", "Summary");
			_analysis.Save(true);
			ICVAnalysis reopened = null;
			List<string> seen = ModalAnswers.Run(() => reopened = _host.Extension.OpenAnalysis(_analysis.Path)).Seen;
			Assert.True(reopened != null, string.Join(Environment.NewLine, seen));
			PublishTool kept = PublishTool.GetPublishTool(reopened);
			Assert.True(kept.ExportReports);
			Assert.False(kept.ExportAllReports);
			Assert.Equal(new[] { "Summary" }, kept.ExportedReports);
		}
	}
}
