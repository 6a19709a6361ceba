/*
 * Covers the new-analysis wizard run by Sequencer.ShowUser, the grids' New/Edit/Duplicate/Delete
 * calls for assumptions, indicators and attributes, attribute medians, the formula editor's check
 * and the formula wizard, then the rules underneath. Those rules are template field alignment, the
 * assumption dialog's refusals and the question asked before a delete. Each test opens a
 * HostedSession, registers host.When handlers for the dialogs the call will open, makes the call,
 * and checks the model, the files on disk or the captured message text. Each test also asserts
 * that host.Unexpected is empty. The class is in the "Install" collection, so xUnit does not run
 * it in parallel with the other classes there.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Windows.Forms;
using RenmeLix.Analysis;
using RenmeLix.Utility;
using Xunit;
using Wizard = ActiproSoftware.Wizard.Wizard;
using MessageBox = RenmeLix.BasicUI.MessageBox;

namespace RenmeLix.AnalysisUI.Tests
{
	/// <summary>
	/// The jobs of 005's windows that go through the host: the new analysis written by the
	/// Sequencer, the grids' New/Edit/Duplicate/Delete with the Edit* dialogs, the formula
	/// editor's check; then the rules they rest on.
	/// </summary>
	[Collection("Install")]
	public class HostedJobTests
	{
		/// <summary>
		/// The wizard is stepped with three Next clicks and Finish, the description being typed on
		/// the second page. Controls.Find with true searches nested children, and Single fails
		/// unless exactly one control has that name.
		/// </summary>
		[Fact]
		public void SequencerNewAnalysisWizardWritesTheAnalysisOnDisk()
		{
			using (HostedSession host = new HostedSession())
			{
				host.When<NewAnalysisWizard>(wizard =>
				{
					// method (a new blank analysis) -> properties -> base scenario -> finish
					Wizard steps = HostedSession.Field<Wizard>(wizard, "wzdNewAnalysis");
					steps.PerformNextButtonClick();
					wizard.Controls.Find("txtW3AnalysisDescript", true).Single().Text = "A test plan";
					steps.PerformNextButtonClick();
					steps.PerformNextButtonClick();
					steps.PerformFinishButtonClick();
				});
				// The name "Plan" and the session folder are passed in; the analysis is written to
				// a subfolder named after it, where both the XML and MXD files must exist.
				DialogResult result = new Sequencer().ShowUser(host.Extension, null, CVUserEntryPoint.NewAnalysisWizard, "Plan", host.Folder);

				Assert.Equal(DialogResult.OK, result);
				Assert.Empty(host.Unexpected);
				string sPath = Path.Combine(host.Folder, "Plan");
				Assert.True(File.Exists(Path.Combine(sPath, CVInfo.CVXmlName)));
				Assert.True(File.Exists(Path.Combine(sPath, CVInfo.CVMxdName)));
				ICVAnalysis analysis = host.Extension.ActiveAnalysis;
				Assert.Equal("Plan", analysis.Name);
				Assert.Equal("A test plan", analysis.Description);
				// The base scenario's name comes from the resource string str_DefaultBaseName, not
				// from a literal.
				Assert.True(analysis.Scenarios.Contains(CVResourceLoader.LoadString("str_DefaultBaseName")));
			}
		}

		/// <summary>
		/// With a null name and no base-scenario page, the result must still be named "Analysis 1"
		/// with a scenario called "Base Scenario". The Next button is found among the wizard's
		/// child buttons by matching NextButtonText.
		/// </summary>
		[Fact]
		public void NewAnalysisFromTheCurrentMapIsFinishedByTheUserAndNamedByDefault()
		{
			using (HostedSession host = new HostedSession())
			{
				host.When<NewAnalysisWizard>(wizard =>
				{
					// "from the current map", then Next, Next (no base scenario page) and Return
					HostedSession.Field<RadioButton>(wizard, "rdoCreateFromTemplate").Checked = true;
					HostedSession.Field<RadioButton>(wizard, "rdoW2UseCurrent").Checked = true;
					Wizard steps = HostedSession.Field<Wizard>(wizard, "wzdNewAnalysis");
					Button next = steps.Controls.OfType<Button>().Single(b => b.Text == steps.NextButtonText);
					next.PerformClick();
					next.PerformClick();
					wizard.AcceptButton.PerformClick();
				});
				DialogResult result = new Sequencer().ShowUser(host.Extension, null, CVUserEntryPoint.NewAnalysisWizard, null, host.Folder);

				Assert.Equal(DialogResult.OK, result);
				Assert.Empty(host.Unexpected);
				ICVAnalysis analysis = host.Extension.ActiveAnalysis;
				Assert.Equal("Analysis 1", analysis.Name);
				Assert.Equal("Base Scenario", analysis.Scenarios.BaseScenario.Name);
			}
		}

		/// <summary>
		/// Rate is created with maximum 50 and default 10 in Today, renamed to Growth with units,
		/// duplicated with range and units copied, and the copy deleted while Growth stays.
		/// </summary>
		[Fact]
		public void AssumptionIsCreatedEditedDuplicatedAndDeletedThroughTheGrid()
		{
			using (HostedSession host = new HostedSession())
			{
				ICVAnalysis analysis = host.NewAnalysis(false);
				host.When<EditAssumption>(d =>
				{
					HostedSession.SetText(d, "txtName", "Rate");
					HostedSession.SetText(d, "txtMaximum", "50");
					HostedSession.SetText(d, "txtDefault", "10");
					HostedSession.Click(d, "btnOK");
				});
				AssumptionsGrid.NewAssumption(host.FormsManager);
				ICVAssumption rate = analysis.Assumptions["Rate"];
				Assert.Equal(50.0, ((ICVContinuousRange)rate.Range).Maximum);
				Assert.Equal(10.0, rate.GetValue(analysis.Scenarios["Today"]).AsNumber());

				host.When<EditAssumption>(d =>
				{
					HostedSession.SetText(d, "txtName", "Growth");
					HostedSession.SetText(d, "txtUnits", "%");
					HostedSession.Click(d, "btnOK");
				});
				// EditAssumption returns true after OK, and the old name must be gone rather than
				// kept beside the new one.
				Assert.True(AssumptionsGrid.EditAssumption(host.FormsManager, "Rate"));
				Assert.False(analysis.Assumptions.Contains("Rate"));
				Assert.Equal("%", analysis.Assumptions["Growth"].Units);

				string sCopy = null;
				host.When<EditAssumption>(d =>
				{
					sCopy = HostedSession.Field<Control>(d, "txtName").Text;
					HostedSession.Click(d, "btnOK");
				});
				Assert.True(AssumptionsGrid.DuplicateAssumption(host.FormsManager, "Growth"));
				Assert.NotEqual("Growth", sCopy);
				Assert.Equal(50.0, ((ICVContinuousRange)analysis.Assumptions[sCopy].Range).Maximum);
				Assert.Equal("%", analysis.Assumptions[sCopy].Units);

				host.When<MessageBox>(m => HostedSession.Answer(m, DialogResult.Yes));
				// The copy is deleted under the name captured from the dialog, which leaves the
				// original Growth.
				AssumptionsGrid.DeleteAssumption(analysis, sCopy);
				Assert.False(analysis.Assumptions.Contains(sCopy));
				Assert.True(analysis.Assumptions.Contains("Growth"));
				Assert.Empty(host.Unexpected);
			}
		}

		/// <summary>
		/// The formula "[Assumption:Rate] * 2" must make Rate one of Doubled's precedents, read
		/// through GetLinked with ecv_LinkType.Precedents.
		/// </summary>
		[Fact]
		public void IndicatorIsCreatedEditedDuplicatedAndDeletedThroughTheGrid()
		{
			using (HostedSession host = new HostedSession())
			{
				ICVAnalysis analysis = host.NewAnalysis(false);
				analysis.Assumptions.NewAssumption("Rate", ecv_RangeType.Continuous);
				host.When<EditIndicator>(d =>
				{
					HostedSession.SetText(d, "txtName", "Doubled");
					HostedSession.SetText(d, "txtFormula", "[Assumption:Rate] * 2");
					HostedSession.Click(d, "btnOK");
				});
				IndicatorsGrid.NewIndicator(host.FormsManager);
				ICVIndicator doubled = analysis.Indicators["Doubled"];
				Assert.Contains(analysis.Assumptions["Rate"], doubled.GetLinked(ecv_LinkType.Precedents, null).GetComponentList().Cast<object>());

				host.When<EditIndicator>(d =>
				{
					HostedSession.SetText(d, "txtFormula", "[Assumption:Rate] * 3");
					HostedSession.SetText(d, "txtDescription", "Three times");
					HostedSession.Click(d, "btnOK");
				});
				IndicatorsGrid.EditIndicator(host.FormsManager, "Doubled");
				Assert.Equal("Three times", doubled.Description);
				// The edited multiplier is checked only with Contains("3"), so the exact form of
				// FormulaString stays free.
				Assert.Contains("3", doubled.FormulaString);

				string sCopy = null;
				host.When<EditIndicator>(d =>
				{
					sCopy = HostedSession.Field<Control>(d, "txtName").Text;
					HostedSession.Click(d, "btnOK");
				});
				IndicatorsGrid.DuplicateIndicator(host.FormsManager, "Doubled");
				Assert.NotEqual("Doubled", sCopy);
				// The duplicate must carry the same formula string as the original.
				Assert.Equal(doubled.FormulaString, analysis.Indicators[sCopy].FormulaString);

				host.When<MessageBox>(m => HostedSession.Answer(m, DialogResult.Yes));
				IndicatorsGrid.DeleteIndicator(analysis, sCopy);
				Assert.False(analysis.Indicators.Contains(sCopy));
				Assert.Empty(host.Unexpected);
			}
		}

		/// <summary>
		/// A calculated attribute on "parcels" is created from the formula "2 + 3" and comes out as
		/// Double, though the dialog sets only name and formula. It is then edited for units,
		/// duplicated with its formula, and the copy deleted.
		/// </summary>
		[Fact]
		public void AttributeIsCreatedEditedDuplicatedAndDeletedThroughTheGrid()
		{
			using (HostedSession host = new HostedSession())
			{
				ICVAnalysis analysis = host.NewAnalysis(true);
				ICVLayer parcels = analysis.Layers["parcels"];
				host.When<EditCalculatedAttribute>(d =>
				{
					HostedSession.SetText(d, "txtName", "HOMES");
					HostedSession.SetText(d, "txtFormula", "2 + 3");
					HostedSession.Click(d, "btnOK");
				});
				AttributesGrid.NewAttribute(host.FormsManager, "parcels");
				ICVAttribute homes = parcels.Attributes["HOMES"];
				Assert.NotNull(homes);
				Assert.Equal(ecv_FieldType.Double, homes.DataType);

				host.When<EditCalculatedAttribute>(d =>
				{
					HostedSession.SetText(d, "txtUnits", "homes");
					HostedSession.Click(d, "btnOK");
				});
				// EditAttribute takes the attribute name first and the layer name second.
				AttributesGrid.EditAttribute(host.FormsManager, "HOMES", "parcels");
				Assert.Equal("homes", parcels.Attributes["HOMES"].Units);

				string sCopy = null;
				host.When<EditCalculatedAttribute>(d =>
				{
					sCopy = HostedSession.Field<Control>(d, "txtName").Text;
					HostedSession.Click(d, "btnOK");
				});
				AttributesGrid.DuplicateAttribute(host.FormsManager, "HOMES", "parcels");
				Assert.NotEqual("HOMES", sCopy);
				Assert.Equal(homes.FormulaString, parcels.Attributes[sCopy].FormulaString);

				host.When<MessageBox>(m => HostedSession.Answer(m, DialogResult.Yes));
				AttributesGrid.DeleteAttribute(analysis, sCopy, "parcels");
				// Attributes[name] gives null for a missing attribute, which is how the deletion
				// is checked.
				Assert.Null(parcels.Attributes[sCopy]);
				Assert.NotNull(parcels.Attributes["HOMES"]);
				Assert.Empty(host.Unexpected);
			}
		}

		/// <summary>
		/// Medians of a long-named layer's attributes, made twice from the attributes window with
		/// the chart title offered, give two charts: the second does not replace the first.
		/// </summary>
		[Fact]
		public void AttributeMediansMadeTwiceKeepTheFirstChart()
		{
			using (HostedSession host = new HostedSession())
			{
				ICVAnalysis analysis = host.NewAnalysis(true);
				// The long layer name is what the scenario calls for; NewLayer adds it next to the
				// analysis's existing layers.
				ICVLayer layer = analysis.Layers.NewLayer("parcels_of_the_old_town_centre_and_harbour", ecv_GeometryType.Polygon, true);
				layer.Attributes.NewAttribute("HOMES", ecv_FieldType.Double);
				layer.Attributes.NewAttribute("JOBS", ecv_FieldType.Double);
				host.FormsManager.ShowForm(ecv_Form.AttributesGrid);
				AttributesGrid grid = (AttributesGrid)host.FormsManager.GetForm(ecv_Form.AttributesGrid);
				// The layer is chosen by setting the combo's Text, then btnFilter loads its
				// attributes into the grid.
				HostedSession.Field<ComboBox>(grid, "cboSelectLayer").Text = layer.Name;
				HostedSession.Click(grid, "btnFilter");
				CVDataGridView rows = HostedSession.Field<CVDataGridView>(grid, "_Grid");
				for (int i = 0; i < 2; i++)
				{
					// Each round selects every row again, registers a handler that accepts the
					// offered chart title with OK, and clicks btnMedian; after two rounds two
					// charts must exist.
					foreach (DataGridViewRow row in rows.Rows) row.Selected = true;
					host.When<BasicUI.InputBox>(d => HostedSession.Click(d, "btnOK"));
					HostedSession.Click(grid, "btnMedian");
				}
				grid.Close();
				Assert.Equal(2, analysis.Charts.Count);
				Assert.Empty(host.Unexpected);
			}
		}

		[Fact]
		public void FormulaEditorChecksAValidAndAnInvalidFormula()
		{
			using (HostedSession host = new HostedSession())
			{
				ICVAnalysis analysis = host.NewAnalysis(false);
				analysis.Assumptions.NewAssumption("Rate", ecv_RangeType.Continuous);
				string sFormula = analysis.Indicators.NewIndicator("Doubled", "", "", "", "[Assumption:Rate] * 2").FormulaString;
				List<string> valid = null, invalid = null;
				string sReport = null;
				// The formula editor's handler also registers the EditIndicator handler after its
				// own Cancel, so the indicator dialog is cancelled once the formula editor has
				// closed.
				host.When<FormulaEditor>(fe =>
				{
					ListView errors = HostedSession.Field<ListView>(fe, "lstErrors");
					HostedSession.Field<ActiproSoftware.SyntaxEditor.SyntaxEditor>(fe, "Editor").Document.Text = "[Assumption:Rate] + 1";
					HostedSession.Click(fe, "btnCheck");
					// A valid formula leaves exactly one line in lstErrors: the msg_noerrorsfound
					// text.
					valid = errors.Items.Cast<ListViewItem>().Select(i => i.Text).ToList();
					// This formula names an unknown assumption and ends on an operator. The check
					// reports through a MessageBox whose text is captured before answering OK.
					HostedSession.Field<ActiproSoftware.SyntaxEditor.SyntaxEditor>(fe, "Editor").Document.Text = "[Assumption:Nowhere] + ";
					host.When<MessageBox>(m => { sReport = m.Message; HostedSession.Answer(m, DialogResult.OK); });
					HostedSession.Click(fe, "btnCheck");
					invalid = errors.Items.Cast<ListViewItem>().Select(i => i.Text).ToList();
					HostedSession.Click(fe, "btnCancel");
					host.When<EditIndicator>(d => HostedSession.Click(d, "btnCancel"));
				});
				// The indicator's editor opens the formula editor at once.
				IndicatorsGrid.EditIndicator(host.FormsManager, "Doubled", true);

				Assert.Equal(new[] { CVResourceLoader.LoadString("msg_noerrorsfound") }, valid);
				Assert.NotEmpty(invalid);
				Assert.DoesNotContain(CVResourceLoader.LoadString("msg_noerrorsfound"), invalid);
				// The report is msg_errorsfound filled with the number of error lines; 2 lines
				// would give it the argument "2".
				Assert.Equal(CVResourceLoader.CreateString("msg_errorsfound", invalid.Count.ToString()), sReport);
				// cancelled: the indicator keeps its formula
				Assert.Equal(sFormula, analysis.Indicators["Doubled"].FormulaString);
				Assert.Empty(host.Unexpected);
			}
		}

		/// <summary>
		/// The formula wizard takes an empty number box as 0: a numeric attribute's value, given
		/// when a condition holds, emptied; a yes/no attribute's proximity test, whose distance box
		/// opens empty. A yes/no attribute's value box, opening on yes, gives true.
		/// </summary>
		[Fact]
		public void FormulaWizardTakesAnEmptyNumberBoxAsZero()
		{
			// Three separate wizards are each disposed by their using block before the next opens.
			// The numeric box is first given 12 and then emptied, so it reaches empty through a
			// change rather than by opening that way.
			using (HostedSession host = new HostedSession())
			{
				ICVAnalysis analysis = host.NewAnalysis(true);
				ICVAttribute homes = analysis.Layers["parcels"].Attributes.NewAttribute("HOMES", ecv_FieldType.Double);
				using (FormulaWizard wizard = new FormulaWizard(host.FormsManager))
				{
					wizard.HostElement = homes;
					wizard.Show();
					Wizard steps = HostedSession.Field<Wizard>(wizard, "wzdFormulaWizard");
					Button next = steps.Controls.OfType<Button>().Single(b => b.Text == steps.NextButtonText);
					HostedSession.Field<RadioButton>(wizard, "rdoGetNumericConditional").Checked = true;
					next.PerformClick();		// -> the condition
					next.PerformClick();		// -> what it gives
					HostedSession.Field<RadioButton>(wizard, "rdoAssignSpecificValue").Checked = true;
					next.PerformClick();		// -> the value
					Assert.Equal("SelectValue", steps.SelectedPage.Name);
					HostedSession.Field<RadioButton>(wizard, "rdoEnterSpecificValue").Checked = true;
					HostedSession.SetText(wizard, "txtEnterValue", "12");
					HostedSession.SetText(wizard, "txtEnterValue", "");
					// The emptied number box must yield 0 in the formula being built.
					Assert.Contains("Then ( 0 )", HostedSession.Field<Control>(wizard, "txtFormulaInProgress").Text);
				}
				ICVAttribute near = analysis.Layers["parcels"].Attributes.NewAttribute("NEAR", ecv_FieldType.SmallInteger);
				// IsBoolean on a SmallInteger attribute is what makes NEAR the yes/no attribute in
				// the two wizards that follow.
				near.IsBoolean = true;
				using (FormulaWizard wizard = new FormulaWizard(host.FormsManager))
				{
					wizard.HostElement = near;
					wizard.Show();
					Wizard steps = HostedSession.Field<Wizard>(wizard, "wzdFormulaWizard");
					Button next = steps.Controls.OfType<Button>().Single(b => b.Text == steps.NextButtonText);
					HostedSession.Field<RadioButton>(wizard, "rdoProximity").Checked = true;
					next.PerformClick();		// -> the proximity test, MinDistance first
					Assert.Equal("AttribTestForProximity", steps.SelectedPage.Name);
					// The proximity test's distance box opens empty and must already show as "<=
					// 0", with no typing.
					Assert.EndsWith("<= 0", HostedSession.Field<Control>(wizard, "txtFormulaInProgress").Text);
				}
				using (FormulaWizard wizard = new FormulaWizard(host.FormsManager))
				{
					wizard.HostElement = near;
					wizard.Show();
					Wizard steps = HostedSession.Field<Wizard>(wizard, "wzdFormulaWizard");
					Button next = steps.Controls.OfType<Button>().Single(b => b.Text == steps.NextButtonText);
					HostedSession.Field<RadioButton>(wizard, "rdoGetBooleanConditional").Checked = true;
					next.PerformClick();		// -> the condition
					next.PerformClick();		// -> what it gives
					HostedSession.Field<RadioButton>(wizard, "rdoAssignSpecificValue").Checked = true;
					next.PerformClick();		// -> the value, which opens on yes
					Assert.Equal("SelectValue", steps.SelectedPage.Name);
					HostedSession.Field<RadioButton>(wizard, "rdoEnterSpecificValue").Checked = true;
					next.PerformClick();		// -> the condition's summary
					// With no box edited, the value page opens on yes and gives True in the
					// condition's summary.
					Assert.Contains("Then ( True )", HostedSession.Field<Control>(wizard, "txtFormulaInProgress").Text);
				}
				Assert.Empty(host.Unexpected);
			}
		}

		/// <summary>
		/// A template layer aligned to a geodatabase table takes, for each field, the table's
		/// field of the same name and type: a date field its date column, a string field its
		/// string column.
		/// </summary>
		[Fact]
		public void TemplateLayerAlignedToATableTakesItsFieldsOfTheSameType()
		{
			using (HostedSession host = new HostedSession())
			{
				ICVAnalysis analysis = host.NewAnalysis(true);
				ICVLayer parcels = analysis.Layers["parcels"];
				ICVAttribute built = parcels.Attributes.NewAttribute("BUILT", ecv_FieldType.Date);
				ICVAttribute owner = parcels.Attributes.NewAttribute("OWNER", ecv_FieldType.String);
				// The layer is aligned to its own feature class, so BUILT and OWNER each find a
				// column of the same name and type, and AlignObject holds that column's name.
				TemplateAnalysisGraph graph = new TemplateAnalysisGraph(analysis, false, analysis);
				graph.SetAlign(graph.GetNode(parcels), ((ESRI.ArcGIS.Carto.IFeatureLayer)parcels.GetArcLayer()).FeatureClass);
				Assert.Equal("BUILT", graph.GetNode(built).AlignObject);
				Assert.Equal("OWNER", graph.GetNode(owner).AlignObject);
				Assert.Empty(host.Unexpected);
			}
		}

		/// <summary>
		/// The assumption dialog refuses an existing name, an empty name and a default outside the
		/// range, telling the user and staying open; nothing is created.
		/// </summary>
		[Fact]
		public void AssumptionDialogRefusesADuplicateNameAnEmptyNameAndABadRange()
		{
			using (HostedSession host = new HostedSession())
			{
				ICVAnalysis analysis = host.NewAnalysis(false);
				analysis.Assumptions.NewAssumption("Rate", ecv_RangeType.Continuous);
				List<string> refusals = new List<string>();
				bool bStillOpen = true;
				host.When<EditAssumption>(d =>
				{
					// Each entry is refused for one reason in turn: "Rate" already exists, " "
					// counts as an empty name, and a default of 500 falls outside the range.
					foreach (string[] entry in new[] { new[] { "Rate", "5" }, new[] { " ", "5" }, new[] { "Other", "500" } })
					{
						HostedSession.SetText(d, "txtName", entry[0]);
						HostedSession.SetText(d, "txtDefault", entry[1]);
						// A fresh MessageBox handler is registered before each OK, since every
						// refusal opens its own box.
						host.When<MessageBox>(m => { refusals.Add(m.Message); HostedSession.Answer(m, DialogResult.OK); });
						HostedSession.Click(d, "btnOK");
						// The &= keeps bStillOpen false once any refusal closes the dialog or sets
						// a result.
						bStillOpen &= d.Visible && d.DialogResult == DialogResult.None;
					}
					HostedSession.Click(d, "btnCancel");
				});
				AssumptionsGrid.NewAssumption(host.FormsManager);

				// The messages must come in entry order, the first one filled with the refused
				// name.
				Assert.Equal(new[] {
					CVResourceLoader.CreateString("msg_nameexists", "Rate"),
					CVResourceLoader.LoadString("msg_entername"),
					CVResourceLoader.LoadString("msg_badrange") }, refusals);
				Assert.True(bStillOpen);
				// Cancel after the refusals means only the pre-made Rate exists.
				Assert.Equal(1, analysis.Assumptions.Count);
				Assert.Empty(host.Unexpected);
			}
		}

		/// <summary>
		/// Deleting asks first: No keeps the component; an assumption others read lists them in the
		/// question, and Yes removes it.
		/// </summary>
		[Fact]
		public void DeleteAsksAndListsTheDependentsFirst()
		{
			using (HostedSession host = new HostedSession())
			{
				ICVAnalysis analysis = host.NewAnalysis(false);
				analysis.Assumptions.NewAssumption("Rate", ecv_RangeType.Continuous);
				analysis.Indicators.NewIndicator("Doubled", "", "", "", "[Assumption:Rate] * 2");

				// Answering No must leave Doubled in place.
				host.When<MessageBox>(m => HostedSession.Answer(m, DialogResult.No));
				IndicatorsGrid.DeleteIndicator(analysis, "Doubled");
				Assert.True(analysis.Indicators.Contains("Doubled"));

				string sDetails = null;
				// Rate is read by Doubled, so the question's Details must name Doubled; Yes then
				// removes Rate.
				host.When<MessageBox>(m => { sDetails = m.Details; HostedSession.Answer(m, DialogResult.Yes); });
				AssumptionsGrid.DeleteAssumption(analysis, "Rate");
				Assert.Contains("Doubled", sDetails);
				Assert.False(analysis.Assumptions.Contains("Rate"));
				Assert.Empty(host.Unexpected);
			}
		}
	}
}
