using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Runtime.CompilerServices;
using System.Windows.Forms;
using ESRI.ArcGIS.Geodatabase;
using ESRI.ArcGIS.Geometry;
using RenmeLix.Analysis;
using RenmeLix.CommonImpacts.Tests;
using RenmeLix.MxExtension.Tests;
using RenmeLix.Utility;
using Xunit;
using C = RenmeLix.CommonImpacts.Tests.CommonImpactsJobTests;

[assembly: CollectionBehavior(DisableTestParallelization = true)]

namespace RenmeLix.CustomImpacts.Tests
{
	/// <summary>
	/// Custom Impacts as ArcMap runs it: the tool installed in the DecisionTools folder, an analysis with
	/// a dynamic buildings layer, points of interest and sensitive lands written as shapefiles, the
	/// command clicked and the wizard driven by its buttons.
	/// </summary>
	public class CustomImpactsJobTests
	{
		/// <summary>
		/// Buildings (dynamic) B1 (0,0)-(10,10) DU 4, FA 1000, ZONE 1; B2 (20,0)-(30,10) DU 6, FA 2000, ZONE 2;
		/// B3 (40,0)-(50,10) DU 2, FA 500, ZONE 1. Points of interest P1 (5,30) CODE 7, P2 (45,-22) CODE 9.
		/// Wetlands W1 (25,5)-(35,15) and W2 (-5,-5)-(15,15), which holds B1 whole.
		/// </summary>
		private static HostSession Start(out ICVAnalysis analysis)
		{
			RuntimeHelpers.RunClassConstructor(typeof(HostSession).TypeHandle);
			File.Copy(typeof(CustomImpactsDecisionTool).Assembly.Location, Path.Combine(CVInfo.DecisionToolFolder, "RenmeLix.CustomImpacts.dll"), true);
			HostSession host = new HostSession();
			ICVAnalysis a = host.Extension.NewAnalysis(ecv_NewAnalysisMethod.NewBlank, Path.Combine(host.Folder, "Town"), "Town", "", "Base", "", true, null, "", ecv_SaveAnalysis.NoAction);
			a.Layers.AddLayer("buildings", (IDataset)C.Shapefile(host.Folder, "buildings", esriGeometryType.esriGeometryPolygon, new[] { "DU", "FA", "ZONE" },
				new object[] { C.Square(0, 0, 10), 4.0, 1000.0, 1.0 }, new object[] { C.Square(20, 0, 10), 6.0, 2000.0, 2.0 },
				new object[] { C.Square(40, 0, 10), 2.0, 500.0, 1.0 }));
			a.Layers.AddLayer("poi", (IDataset)C.Shapefile(host.Folder, "poi", esriGeometryType.esriGeometryPoint, new[] { "CODE" },
				new object[] { C.Point(5, 30), 7.0 }, new object[] { C.Point(45, -22), 9.0 }));
			a.Layers.AddLayer("wetlands", (IDataset)C.Shapefile(host.Folder, "wetlands", esriGeometryType.esriGeometryPolygon, new[] { "CLASS" },
				new object[] { C.Square(25, 5, 10), 1.0 }, new object[] { C.Square(-5, -5, 20), 2.0 }));
			ModalAnswers answers = ModalAnswers.Run(() => Assert.True(((CVAnalysis)a).MakeLayerDynamic(a.Layers["buildings"], true)));
			Assert.Empty(answers.Seen);
			analysis = a;
			return host;
		}

		/// <summary>
		/// Clicks the command, picks the model type, fills its page, goes on to the outputs page and
		/// finishes; the pages seen are noted.
		/// </summary>
		private static ModalAnswers Run(HostSession host, string model, Action<CustomImpactsWizard> fill, List<string> pages, Action<CustomImpactsWizard> back)
		{
			// The wizard's command as ArcMap places it on the Tools menu from the decision tool.
			ArcMap.BarItem tools = (ArcMap.BarItem)host.App.Bars.Find(RenmeLix.MxExtension.CVToolsMenu.ProgId, false, false);
			ToolStrip strip = new ToolStrip();
			host.App.Bars.AddItems(tools.Definition, strip.Items, false, 0);
			ToolStripItem item = strip.Items.Cast<ToolStripItem>().Single(i => i.Text == new CustomImpactsWizardCmd().Caption);
			return ModalAnswers.Run(() => item.PerformClick(), f =>
			{
				CustomImpactsWizard w = f as CustomImpactsWizard;
				// The New Assumption window is answered by the drive.
				if (w == null) return f.Name == "EditAssumption";
				// The answering timer closes a window it has handed on; the wizard stays while it is driven.
				bool driving = true;
				w.FormClosing += (s, e) => e.Cancel = driving;
				w.BeginInvoke(new Action(() =>
				{
					try
					{
						ActiproSoftware.Wizard.Wizard wz = C.Find<ActiproSoftware.Wizard.Wizard>(w, "wzdCImpacts");
						C.Find<RadioButton>(w, model).Checked = true;
						for (int i = 0; i < 2; i++)
						{
							pages.Add(wz.SelectedPage.Name);
							if (i == 1) fill(w);
							Shot(w, model + "_" + wz.SelectedPage.Name);
							wz.PerformNextButtonClick();
						}
						pages.Add(wz.SelectedPage.Name);
						Shot(w, model + "_" + wz.SelectedPage.Name);
						if (back != null)
						{
							// Back to the model's page for a change, and on to the outputs again.
							wz.PerformBackButtonClick();
							pages.Add(wz.SelectedPage.Name);
							back(w);
							wz.PerformNextButtonClick();
							pages.Add(wz.SelectedPage.Name);
						}
						driving = false;
						wz.PerformFinishButtonClick();
					}
					finally
					{
						driving = false;
						if (w.Visible) w.Close();
					}
				}));
				return true;
			});
		}

		/// <summary>
		/// The screen under Xvfb, when SHOTS names a folder; the windows go on drawing while it is taken.
		/// </summary>
		private static void Shot(Form w, string name)
		{
			string dir = Environment.GetEnvironmentVariable("SHOTS");
			if (string.IsNullOrEmpty(dir)) return;
			DateTime until = DateTime.Now.AddMilliseconds(500);
			while (DateTime.Now < until) { Application.DoEvents(); System.Threading.Thread.Sleep(20); }
			System.Diagnostics.Process p = System.Diagnostics.Process.Start("sh", "-c \"import -window root " + Path.Combine(dir, name) + ".png\"");
			while (!p.HasExited) { Application.DoEvents(); System.Threading.Thread.Sleep(20); }
		}

		private static T Field<T>(Form form, string name)
		{
			return (T)form.GetType().GetField(name, System.Reflection.BindingFlags.NonPublic | System.Reflection.BindingFlags.Instance).GetValue(form);
		}

		private static T Find<T>(Control form, string name) where T : Control { return C.Find<T>(form, name); }

		private static double Value(ICVAnalysis analysis, string indicator)
		{
			Assert.True(analysis.Indicators.Contains(indicator), indicator);
			return analysis.Indicators[indicator].GetValue(analysis.Scenarios["Base"]).AsNumber();
		}

		private static void RunClean(HostSession host, string model, string page, Action<CustomImpactsWizard> fill, Action<CustomImpactsWizard> back = null)
		{
			List<string> pages = new List<string>();
			ModalAnswers answers = Run(host, model, fill, pages, back);
			Assert.Equal(new string[0], answers.Seen.Where(s => !s.StartsWith("CustomImpactsWizard: ") && !s.StartsWith("EditAssumption: ")).ToArray());
			Assert.Equal(back == null ? new[] { "wzdModelType", page, "wzdOutputs" } : new[] { "wzdModelType", page, "wzdOutputs", page, "wzdOutputs" }, pages);
		}

		[Fact]
		public void Each_model_type_makes_its_indicators_and_chart_with_the_values_worked_by_hand()
		{
			ICVAnalysis analysis;
			using (HostSession host = Start(out analysis))
			{
				// Count features in or overlapping wetlands: B1 and B2 touch one, only B1 lies in one.
				RunClean(host, "featuresBasedRadioBtn", "wzdCountFeaturesLoc", w =>
				{
					C.Pick(Find<ComboBox>(w, "secondLyrComboBox"), "wetlands");
					Find<ComboBox>(w, "layerIntersectcomboBox").SelectedIndex = 2;
				});
				Assert.Equal(2, Value(analysis, "buildings intersecting wetlands"));
				RunClean(host, "featuresBasedRadioBtn", "wzdCountFeaturesLoc", w => C.Pick(Find<ComboBox>(w, "secondLyrComboBox"), "wetlands"));
				Assert.Equal(1, Value(analysis, "buildings contained in wetlands"));

				// Near a point of interest, within the 23 m of an assumption made by New Assumption: B1 20 m,
				// B2 25 m, B3 22 m.
				RunClean(host, "featuresBasedRadioBtn", "wzdCountFeaturesLoc", w =>
				{
					Find<RadioButton>(w, "nearFeatureRadioBtn").Checked = true;
					C.Pick(Find<ComboBox>(w, "secondLyrComboBox2"), "poi");
					Find<ComboBox>(w, "cboPOI_Units").Text = "meters";
					w.BeginInvoke(new Action(() =>
					{
						Form d = Application.OpenForms.Cast<Form>().Last(f => f.Name == "EditAssumption");
						Field<TextBox>(d, "txtName").Text = "Near distance";
						Field<TextBox>(d, "txtDefault").Text = "23";
						d.AcceptButton.PerformClick();
					}));
					Find<Button>(w, "btnNewAssump_CntFeatures").PerformClick();
					Assert.True(Find<RadioButton>(w, "assumptionRadioBtn").Checked);
					Assert.Equal("Near distance", Find<ComboBox>(w, "assumptionComboBox").Text);
				});
				Assert.Equal(2, Value(analysis, "buildings near poi"));
				Assert.Contains("Near distance", analysis.Indicators["buildings near poi"].FormulaString);

				// Count items: 3 trees in each of the 3 buildings, named Shrubs at first and renamed after Back.
				RunClean(host, "itemsRadioBtn", "wzdCountItems", w =>
				{
					Find<TextBox>(w, "nameOfItem").Text = "Shrubs";
					Find<TextBox>(w, "useExactNumTextBox").Text = "3";
				}, w => Find<TextBox>(w, "nameOfItem").Text = "Trees");
				Assert.Equal(9, Value(analysis, "Total Trees"));
				Assert.False(analysis.Indicators.Contains("Total Shrubs"));
				Assert.Contains("Total Trees - Custom Impacts", analysis.Charts.Cast<ICVChart>().Select(c => c.Name));

				// Add amounts: the assumption's 2 gallons per square foot of floor area, 1000 + 2000 + 500.
				ICVAssumption gallons = analysis.Assumptions.NewAssumption("Gallons per sq ft", ecv_RangeType.Continuous);
				gallons.SetValue(analysis.Scenarios["Base"], new CVValue(2.0));
				RunClean(host, "perFeatureAttrRadioBtn", "wzdAddAmts2", w =>
				{
					C.Pick(Find<ComboBox>(w, "attributeComboBox_addAmts"), "FA");
					Find<RadioButton>(w, "variableAssumRadioBtn_addAmts").Checked = true;
					C.Pick(Find<ComboBox>(w, "assumptionComboBox_addAmts"), "Gallons per sq ft");
					Find<TextBox>(w, "nameOfItem_addAmts").Text = "Water";
				});
				Assert.Equal(7000, Value(analysis, "Total Water"));

				// Classify by the zone's values: two buildings in zone 1, one in zone 2, in one chart.
				RunClean(host, "classifyByAttrRadioBtn", "wzdClassifyAndCount", w => C.Pick(Find<ComboBox>(w, "attributeComboBox_classify"), "ZONE"));
				Assert.Equal(2, Value(analysis, "Count of 1"));
				Assert.Equal(1, Value(analysis, "Count of 2"));
				Assert.Equal(2, analysis.Charts["Count of ZONE - Custom Impacts"].Items.Count);

				// Classify floor area in 2 equal classes of 500..2000: up to 1250 (B1, B3) and up to 2000 (B2).
				RunClean(host, "classifyByAttrRadioBtn", "wzdClassifyAndCount", w =>
				{
					Find<RadioButton>(w, "classifyDistributionRadioBtn").Checked = true;
					C.Pick(Find<ComboBox>(w, "attributeComboBox_classify2"), "FA");
					Find<ComboBox>(w, "numClasses_ComboBox").SelectedIndex = 1;
					Shot(w, "classified");
				});
				Assert.Equal(2, Value(analysis, "Count of Class 1"));
				Assert.Equal(1, Value(analysis, "Count of Class 2"));

				// Classify by the nearest point of interest's code: P1 (7) is nearest B1 and B2, P2 (9) B3.
				RunClean(host, "classifyByProxRadioBtn", "wzdClassifyAndCountBy", w =>
				{
					C.Pick(Find<ComboBox>(w, "layerComboBox_classifyNear"), "poi");
					C.Pick(Find<ComboBox>(w, "attrComboBox_classify"), "CODE");
				});
				Assert.Equal(2, Value(analysis, "Count of 7"));
				Assert.Equal(1, Value(analysis, "Count of 9"));

				Assert.Contains("Total Water - Custom Impacts", analysis.Charts.Cast<ICVChart>().Select(c => c.Name));
			}
		}

		[Fact]
		public void A_number_typed_with_a_decimal_point_keeps_it()
		{
			ICVAnalysis analysis;
			using (HostSession host = Start(out analysis))
			{
				// 1.5 trees in each of the 3 buildings, typed and left with Tab.
				RunClean(host, "itemsRadioBtn", "wzdCountItems", w =>
				{
					Find<TextBox>(w, "nameOfItem").Text = "Trees";
					TextBox number = Find<TextBox>(w, "useExactNumTextBox");
					Assert.True(number.Focus());
					number.Text = "1.5";
					w.SelectNextControl(number, true, true, true, true);
					Assert.Equal("1.5", number.Text);
				});
				Assert.Equal(4.5, Value(analysis, "Total Trees"), 6);
			}
		}

		[Fact]
		public void The_tools_settings_are_saved_with_the_analysis_and_loaded_again()
		{
			ICVAnalysis analysis;
			using (HostSession host = Start(out analysis))
			{
				RunClean(host, "itemsRadioBtn", "wzdCountItems", w => Find<TextBox>(w, "nameOfItem").Text = "Trees");
				analysis.Save(true);
				ICVAnalysis reopened = host.Extension.OpenAnalysis(analysis.Path);
				CustomImpactsDecisionTool tool = (CustomImpactsDecisionTool)reopened.Tools[new Guid(CustomImpactsDecisionTool.ClassId)];
				Assert.Equal(new[] { "Total Trees" }, tool.CustomImpactNames.Keys.Cast<object>().Select(k => k.ToString()).ToArray());
			}
		}
	}
}
