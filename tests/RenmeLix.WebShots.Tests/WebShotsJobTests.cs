using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Runtime.CompilerServices;
using System.Windows.Forms;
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
			HostSession host = new HostSession();
			analysis = DataViewPresentTests.OpenTwoScenarios(host);
			DataViewPresentTests.Doubled(analysis);
			((ICVContinuousRange)analysis.Assumptions["Rate"].Range).SetRange(0, 10, 1, true, true, true, true);
			foreach (ICVScenario scenario in analysis.Scenarios)
				((ESRI.ArcGIS.Carto.IMap)scenario.Map).MapUnits = ESRI.ArcGIS.esriSystem.esriUnits.esriMeters;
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

		[Fact]
		public void Explore()
		{
			ICVAnalysis analysis;
			using (HostSession host = Start(out analysis))
			{
				List<string> log = new List<string>();
				WebShotsWizardCmd cmd = host.Command<WebShotsWizardCmd>();
				log.Add("enabled " + cmd.Enabled + " " + cmd.Message);
				string last = null; int same = 0;
				Drive(w =>
				{
					string name = w.SelectedPage.Name;
					if (name == last)
					{
						if (++same > 40) { log.Add(" stuck " + name); return false; }
						if (same % 10 == 0) w.BeginInvoke((Action)w.PerformNextButtonClick);
						return true;
					}
					last = name; same = 0;
					log.Add("page " + name);
					foreach (ListView lv in w.SelectedPage.Controls.OfType<ListView>())
					{
						log.Add(" lv " + lv.Name + ": " + string.Join(",", lv.Items.Cast<ListViewItem>().Select(x => x.Text)));
						foreach (ListViewItem it in lv.Items) if (lv.CheckBoxes) it.Checked = true;
					}
					if (name == "wzdSetValues")
					{
						foreach (string v in new[] { "3", "4" })
						{
							Find<TextBox>(w, "txtbxNewValues").Text = v;
							Button b = Find<Button>(w, "btnShiftRight");
							log.Add(" t=" + Find<TextBox>(w, "txtbxNewValues").Text + " en=" + b.Enabled + " cs=" + b.CanSelect + " vis=" + b.Visible);
							b.PerformClick();
						}
						log.Add(" use " + string.Join(",", Find<ListView>(w, "lstvwUseValues").Items.Cast<ListViewItem>().Select(x => x.Text)));
					}
					foreach (DataGrid g in w.SelectedPage.Controls.OfType<DataGrid>())
					{
						CurrencyManager cm = (CurrencyManager)g.BindingContext[g.DataSource, g.DataMember];
						log.Add(" grid " + g.Name + " rows " + cm.Count);
						for (int r = 0; r < cm.Count; r++) log.Add("  " + g[r, 0] + "|" + g[r, 1] + "|" + g[r, 2] + "|" + g[r, 3]);
						if (name == "wzdChooseWebShots") { g[0, 3] = true; g[1, 3] = true; }
					}
					if (name == "wzdFinishPage")
					{
						log.Add(" finish " + Texts(w.SelectedPage));
						return false;
					}
					w.BeginInvoke((Action)w.PerformNextButtonClick);
					return true;
				}, b => { log.Add(" box " + b.GetType().Name + " " + Texts(b)); return false; });
				try { cmd.OnClick(); } finally { File.WriteAllLines("/tmp/ws31.log", log); }
			}
		}
	}
}
