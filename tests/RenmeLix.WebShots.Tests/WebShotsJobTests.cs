using System;
using System.Collections.Generic;
using System.Drawing;
using System.IO;
using System.Linq;
using System.Runtime.CompilerServices;
using System.Windows.Forms;
using System.Xml.Linq;
using RenmeLix.Analysis;
using RenmeLix.MxExtension.Tests;
using RenmeLix.Utility;
using Xunit;
using Wizard = ActiproSoftware.Wizard.Wizard;

namespace RenmeLix.WebShots.Tests
{
	/// <summary>
	/// The WebShots wizard as ArcMap runs it: the tool installed in the DecisionTools folder, an analysis with
	/// the scenarios Base and Plan, the assumption Rate and the indicator Doubled (twice Rate plus 3), the
	/// command clicked and the wizard driven by its buttons.
	/// </summary>
	public class WebShotsJobTests
	{
		private static HostSession Start(out ICVAnalysis analysis)
		{
			RuntimeHelpers.RunClassConstructor(typeof(HostSession).TypeHandle);
			File.Copy(typeof(WebShotsDecisionTool).Assembly.Location, Path.Combine(CVInfo.DecisionToolFolder, "RenmeLix.WebShots.dll"), true);
			File.Copy(typeof(BuildOut.BuildOutDecisionTool).Assembly.Location, Path.Combine(CVInfo.DecisionToolFolder, "RenmeLix.BuildOut.dll"), true);
			HostSession host = new HostSession();
			analysis = DataViewPresentTests.OpenTwoScenarios(host);
			DataViewPresentTests.Doubled(analysis);
			((ICVContinuousRange)analysis.Assumptions["Rate"].Range).SetRange(0, 10, 1, true, true, true, true);
			return host;
		}

		private static void When(Func<Form, bool> which, Action<Form> act)
		{
			Timer timer = new Timer { Interval = 50 };
			DateTime end = DateTime.Now.AddSeconds(30);
			timer.Tick += (s, e) =>
			{
				Form form = Application.OpenForms.Cast<Form>().LastOrDefault(f => f.Visible && f.Modal && which(f));
				if (form == null && DateTime.Now < end) return;
				timer.Dispose();
				if (form != null) act(form);
			};
			timer.Start();
		}

		private static T Find<T>(Control form, string name) where T : Control
		{
			return (T)form.Controls.Find(name, true).Single();
		}

		private static string Texts(Control c)
		{
			return c.Text + "|" + string.Join("|", c.Controls.Cast<Control>().Select(Texts));
		}

		/// <summary>
		/// Drives the top modal window on each tick: the wizard gets the step for its page (the button clicks go
		/// through BeginInvoke, so a window they open is answered on a later tick); any other window is given
		/// to answer. Stops when the wizard is gone.
		/// </summary>
		private static void Drive(Func<Wizard, bool> step, Func<Form, bool> answer)
		{
			Timer timer = new Timer { Interval = 100 };
			DateTime end = DateTime.Now.AddSeconds(90);
			bool seen = false;
			timer.Tick += (s, e) =>
			{
				Form top = Application.OpenForms.Cast<Form>().LastOrDefault(f => f.Visible && f.Modal);
				if (top is WebShotsWizard)
				{
					seen = true;
					Wizard w = Find<Wizard>(top, "wzdWebShots");
					if (DateTime.Now > end || !step(w)) top.Close();
				}
				else if (top != null)
				{
					if (!answer(top)) top.Close();
				}
				else if (seen || DateTime.Now > end)
				{
					timer.Dispose();
				}
			};
			timer.Start();
		}

		/// <summary>
		/// The wizard's button of that text clicked as the user does, once it is on and inside the window's visible area
		/// (a window manager keeps the window within the form's maximum size); else the walk notes where it was and stops.
		/// </summary>
		private static bool Press(Wizard w, string text, List<string> pages)
		{
			Button b = w.Controls.OfType<Button>().Single(x => x.Visible && x.Text == text);
			Form form = w.FindForm();
			Rectangle seen = form.RectangleToClient(b.RectangleToScreen(b.ClientRectangle)), visible = form.ClientRectangle;
			if (!form.MaximumSize.IsEmpty)
				visible.Intersect(new Rectangle(Point.Empty, form.MaximumSize - (form.Size - form.ClientSize)));
			if (!b.Enabled || !visible.Contains(seen))
			{
				pages.Add(text + (b.Enabled ? "" : " off") + " at " + seen + " in " + visible);
				return false;
			}
			w.BeginInvoke((Action)b.PerformClick);
			return true;
		}

		/// <summary>Walks the wizard page by page with Next, giving each page what the user would, to Finish.</summary>
		private static void WalkToFinish(List<string> pages, List<string> messages)
		{
			string last = null;
			int same = 0;
			Drive(w =>
			{
				string name = w.SelectedPage.Name;
				if (name == last)
				{
					// A page that showed a message and stayed is tried again, as the user would.
					if (++same > 40) return false;
					return same % 10 != 0 || Press(w, w.NextButtonText, pages);
				}
				last = name;
				same = 0;
				pages.Add(name);
				foreach (ListView lv in w.SelectedPage.Controls.OfType<ListView>().Where(l => l.CheckBoxes))
					foreach (ListViewItem item in lv.Items) item.Checked = true;
				if (name == "wzdSetValues")
				{
					// The values 3 and 4 for Rate, typed and moved across one at a time.
					foreach (string v in new[] { "3", "4" })
					{
						Find<TextBox>(w, "txtbxNewValues").Text = v;
						Find<Button>(w, "btnShiftRight").PerformClick();
					}
					// The scenarios' defaults sorted by a click on the Scenario column's header, which the list then reports.
					DataGrid defaults = Find<DataGrid>(w, "dgScenarioValues");
					typeof(DataGrid).GetMethod("OnMouseDown", System.Reflection.BindingFlags.NonPublic | System.Reflection.BindingFlags.Instance)
						.Invoke(defaults, new object[] { new MouseEventArgs(MouseButtons.Left, 1, 10, 5, 0) });
					if (!((System.ComponentModel.IBindingList)defaults.DataSource).IsSorted) pages.Add("defaults not sorted");
				}
				if (name == "wzdChooseWebShots")
				{
					// Two shots in the slide show: Base with Rate 2 and Base with Rate 3.
					DataGrid grid = Find<DataGrid>(w, "dgChooseWebShots");
					grid[0, 3] = true;
					grid[1, 3] = true;
				}
				if (name == "wzdLink2Reports")
				{
					Find<RadioButton>(w, "rdoReportsLink").Checked = true;
					foreach (ListViewItem item in Find<ListView>(w, "lstvwReports").Items) item.Checked = true;
				}
				if (name == "wzdFinishPage")
				{
					Find<TextBox>(w, "txtbxWebShotsTitle").Text = "Shots";
					Find<TextBox>(w, "txtbxWebShotsAuthor").Text = "Planner";
					Find<CheckBox>(w, "chkbxOpenWebShots").Checked = false;
					return Press(w, w.FinishButtonText, pages);
				}
				return Press(w, w.NextButtonText, pages);
			}, box => { messages.Add(Texts(box)); return false; });
		}

		private static string[] Values(XElement data, string scenario)
		{
			return data.Elements("scenarioAssumptionValues").Single(e => (string)e.Element("scenarioName") == scenario)
				.Descendants("value").Select(v => (string)v.Element("assumptionValue") + "=" + (string)v.Element("itemValue")).ToArray();
		}

		[Fact]
		public void The_wizard_writes_the_web_package_with_the_values_each_combination_computed_and_puts_the_assumptions_back()
		{
			ICVAnalysis analysis;
			using (HostSession host = Start(out analysis))
			{
				// The user keeps wells in a group layer of the analysis's map document, which is opened again.
				analysis.Save(true);
				string sMxd = Path.Combine(analysis.Path, CVInfo.CVMxdName);
				XElement mxd = XElement.Load(sMxd);
				foreach (XElement wells in mxd.Descendants("FeatureLayer").Where(l => (string)l.Attribute("name") == "wells").ToList())
					wells.ReplaceWith(new XElement("GroupLayer", new XAttribute("name", "Sites"), new XAttribute("visible", true), wells));
				mxd.Save(sMxd);
				analysis = host.Extension.OpenAnalysis(analysis.Path);
				ICVAssumption rate = analysis.Assumptions["Rate"];
				// Relative is a scenario's Rate over Base's, so Base is a scenario the others depend on.
				analysis.Indicators.NewIndicator("Relative", "", "", "", "[Assumption:Rate] / [Assumption:Rate:Base]");
				// A fixed assumption, shown in the presentation but not varied.
				analysis.Assumptions.NewAssumption("Extra", ecv_RangeType.Continuous, true, "", "");
				// A report made earlier, in the analysis's Reports folder.
				Directory.CreateDirectory(Path.Combine(analysis.Path, "Reports", "Summary"));
				File.WriteAllText(Path.Combine(analysis.Path, "Reports", "Summary", "report.htm"), "<html><body>Summary</body></html>");
				// The Build-Out tool sets up its layers, in their group layer, in the map.
				BuildOut.BuildOutDecisionTool buildOut = (BuildOut.BuildOutDecisionTool)analysis.Tools[new Guid(BuildOut.BuildOutDecisionTool.ClassId)];
				buildOut.Start(analysis, true);
				new BuildOut.BuildOutWorkspace(AnalysisWorkspace.GetWorkspaceName(analysis, false)).CreateSchema(new ESRI.ArcGIS.Geometry.UnknownCoordinateSystemClass());
				Assert.True(buildOut.SetupAnalysis(null));
				List<string> pages = new List<string>(), messages = new List<string>();
				WalkToFinish(pages, messages);
				Assert.True(host.App.Bars.FindCommand(WebShotsWizardCmd.ProgId, true).Click());

				Assert.Equal(new[] { "wzdWelcomePage", "wzdChooseScenarios", "wzdChooseAssumptions", "wzdAffectedComponents", "wzdSetValues",
					"wzdChooseWebShots", "wzdSlideShowOrder", "wzdReportAssumptions", "wzdReportIndicators", "wzdReportCharts",
					"wzdDescriptions", "wzdLink2Reports", "wzdFinishPage" }, pages);
				// The scenarios' own values (2 and 5) join the typed ones, and the wizard says so.
				Assert.Single(messages);

				string folder = Path.Combine(analysis.Path, "WebShots", "Shots");
				Assert.Contains("<title>Shots</title>", File.ReadAllText(Path.Combine(folder, "WebShots.html")));
				Assert.True(File.Exists(Path.Combine(folder, "index.htm")));
				foreach (string scenario in new[] { "Base", "Plan" })
					foreach (string value in new[] { "2", "3", "4", "5" })
						Assert.True(new FileInfo(Path.Combine(folder, "images", "Map_" + scenario + "_Rate_" + value + ".jpg")).Length > 0);
				XElement xml = XElement.Load(Path.Combine(folder, "resources", "WebShotsElementsData.xml"));
				Assert.Equal("Planner", (string)xml.Element("General").Element("author"));
				Assert.Equal(new[] { "0", "1" }, xml.Descendants("webShotItem").Where(i => (string)i.Element("isSlideShow") == "True")
					.Select(i => (string)i.Element("slideNumber")).ToArray());
				// Doubled is twice Rate plus 3, worked out for every value in both scenarios.
				XElement doubled = xml.Element("Indicators").Elements("Indicator").Single(i => (string)i.Element("name") == "Doubled").Element("data");
				Assert.Equal(new[] { "2=7", "3=9", "4=11", "5=13" }, Values(doubled, "Base"));
				Assert.Equal(new[] { "2=7", "3=9", "4=11", "5=13" }, Values(doubled, "Plan"));
				// Plan's combinations are worked out with Base at its own value, 2.
				XElement relative = xml.Element("Indicators").Elements("Indicator").Single(i => (string)i.Element("name") == "Relative").Element("data");
				Assert.Equal(new[] { "2=1", "3=1.5", "4=2", "5=2.5" }, Values(relative, "Plan"));
				// The layers of the map are analysis layers, each with its legend image.
				Assert.Equal(new[] { "Buildable Area", "Building Footprints", "Buildings", "parcels", "wells" }, xml.Element("Layers").Elements("Layer").Select(l => (string)l.Element("name")));
				Assert.All(xml.Element("Layers").Elements("Layer"), l => Assert.True(File.Exists(Path.Combine(folder, (string)l.Element("image")))));
				// wells, in its group layer, has its own legend: its name and the grey point of its renderer.
				using (Bitmap wells = new Bitmap(Path.Combine(folder, "images", "Legend_wells.png")))
					Assert.Contains(Enumerable.Range(0, wells.Width * wells.Height), i => wells.GetPixel(i % wells.Width, i / wells.Width).ToArgb() == Color.FromArgb(190, 190, 190).ToArgb());
				// In the Build-Out group layer, Buildings' plain new markers are drawn beside its building uses, and Building
				// Footprints' hollow fill shows its black outline alone, not its grey: the patches' column, in the lower half.
				Func<string, int[]> patches = name => { using (Bitmap b = new Bitmap(Path.Combine(folder, "images", "Legend_" + name + ".png")))
					return Enumerable.Range(0, 28 * (b.Height / 2)).Select(i => b.GetPixel(5 + i % 28, b.Height - b.Height / 2 + i / 28).ToArgb()).ToArray(); };
				Assert.Contains(Color.Black.ToArgb(), patches("Buildings"));
				Assert.Contains(Color.Black.ToArgb(), patches("Building Footprints"));
				Assert.DoesNotContain(Color.FromArgb(128, 128, 128).ToArgb(), patches("Building Footprints"));

				// The report is linked from the presentation.
				XElement report = xml.Element("Reports").Elements("report").Single();
				Assert.Equal("Summary", (string)report.Element("name"));
				Assert.EndsWith("report.htm", (string)report.Element("path"));

				// The scenarios have their own values back.
				Assert.Equal(2.0, rate.GetValue(analysis.Scenarios["Base"]).AsNumber());
				Assert.Equal(5.0, rate.GetValue(analysis.Scenarios["Plan"]).AsNumber());

				// The settings are saved with the analysis and come back when it opens again.
				analysis.Save(true);
				ICVAnalysis reopened = host.Extension.OpenAnalysis(analysis.Path);
				WebShotsDecisionTool tool = (WebShotsDecisionTool)reopened.Tools[new Guid(WebShotsDecisionTool.ClassId)];
				Assert.Equal("Shots", tool.WebShotsTitle);
				Assert.Equal("Planner", tool.WebShotsAuthor);
				Assert.Equal(new[] { "Base", "Plan" }, tool.Scenarios.Names.Cast<string>().ToArray());

				// Extra, one of the presentation's assumptions, is deleted, and so is the presentation; the next run
				// leaves Extra out.
				Assert.Equal(new[] { "Rate", "Extra" }, xml.Element("Assumptions").Elements("Assumption").Select(a => (string)a.Element("name")));
				reopened.Assumptions.Remove("Extra");
				Directory.Delete(folder, true);
				pages.Clear();
				// An error the export shows once the wizard is hidden is answered as well.
				When(f => f is RenmeLix.BasicUI.MessageBox, f => { messages.Add(Texts(f)); f.Close(); });
				WalkToFinish(pages, messages);
				Assert.True(host.App.Bars.FindCommand(WebShotsWizardCmd.ProgId, true).Click());
				xml = XElement.Load(Path.Combine(folder, "resources", "WebShotsElementsData.xml"));
				Assert.Equal(new[] { "Rate" }, xml.Element("Assumptions").Elements("Assumption").Select(a => (string)a.Element("name")));
			}
		}

		[Fact]
		public void The_description_editor_gives_the_edited_text_on_OK_and_the_old_one_on_Cancel()
		{
			string label = null;
			When(f => f is frmDescription, f =>
			{
				label = Find<Label>(f, "lblDesc_Assumption").Text;
				Find<TextBox>(f, "txtbxDescription").Text = "  Rate at its high value ";
				Find<Button>(f, "btnOk").PerformClick();
			});
			Assert.Equal("Rate at its high value", frmDescription.Show(null, "Rate", "Base", "4", "old"));
			Assert.Equal("Assumption: Rate", label);

			When(f => f is frmDescription, f =>
			{
				Find<TextBox>(f, "txtbxDescription").Text = "changed";
				Find<Button>(f, "btnCancel").PerformClick();
			});
			Assert.Equal("old", frmDescription.Show(null, "Rate", "Base", "4", " old "));
		}
	}
}
