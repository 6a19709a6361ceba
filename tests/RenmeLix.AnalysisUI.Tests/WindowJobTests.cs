/*
 * Drives the analysis dialogs end to end inside a HostedSession. Most tests build an analysis,
 * register a handler with When for the dialog they are about to open, open that dialog modally,
 * and then check the analysis. ShowDialog blocks until the dialog closes, so the handler plays the
 * user's part from inside the dialog: it reads and sets private controls by field name and clicks
 * named buttons. Nested When calls answer the dialogs and message boxes that those clicks raise.
 * The two where-condition tests instead put a WhereConditionRow on a plain Form and drive its
 * combo box directly. The xUnit collection "Install" keeps these tests from running in parallel
 * with other tests in that collection.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Windows.Forms;
using RenmeLix.Analysis;
using RenmeLix.Utility;
using Xunit;
using MessageBox = RenmeLix.BasicUI.MessageBox;

namespace RenmeLix.AnalysisUI.Tests
{
	/// <summary>
	/// The jobs of 005's analysis windows opened as 015's commands open them, with a real
	/// analysis in the host: saved views, the welcome screen, add data, external tables, update
	/// analysis, summary, templates; then what they refuse.
	/// </summary>
	[Collection("Install")]
	public class WindowJobTests
	{
		/// <summary>
		/// A saved view is stored under the name typed, brings back the layer visibility it
		/// captured, and is removed once deletion is confirmed.
		/// </summary>
		[Fact]
		public void SavedViewIsSavedAppliedAndDeleted()
		{
			// Disposing the session at the end of the using block ends the hosted session for this
			// test only.
			using (HostedSession host = new HostedSession())
			{
				ICVAnalysis analysis = host.NewAnalysis(true);
				ESRI.ArcGIS.Carto.ILayer parcels = (ESRI.ArcGIS.Carto.ILayer)analysis.Layers["parcels"].GetArcLayer();
				// The handler must be registered before ShowDialog, because ShowDialog does not
				// return until the dialog is closed. The inner handler for NewSavedView is
				// registered before btnSaveCurrent is clicked, since that click is what opens the
				// naming dialog.
				host.When<SavedViews>(d =>
				{
					host.When<NewSavedView>(n =>
					{
						HostedSession.SetText(n, "txtName", "Parcels shown");
						HostedSession.Click(n, "btnOK");
					});
					HostedSession.Click(d, "btnSaveCurrent");
					HostedSession.Click(d, "btnCancel");
				});
				// Each SavedViews dialog is a new instance on the same FormsManager, so every step
				// below starts from the list as the analysis now holds it.
				new SavedViews(host.FormsManager).ShowDialog(host.FormsManager.AppWindow);
				Assert.True(analysis.ViewStates.Contains("Parcels shown"));

				// the view puts back the layer's visibility
				parcels.Visible = false;
				// The parcels layer was visible when the view was saved, so loading the view must
				// set it back to visible.
				host.When<SavedViews>(d =>
				{
					ListView views = HostedSession.Field<ListView>(d, "lstViews");
					views.Select();
					// The list is focused before its first item is selected, which here is the
					// only saved view. btnLoad then acts on that selection.
					views.Items[0].Selected = true;
					HostedSession.Click(d, "btnLoad");
				});
				new SavedViews(host.FormsManager).ShowDialog(host.FormsManager.AppWindow);
				Assert.True(parcels.Visible);

				host.When<SavedViews>(d =>
				{
					ListView views = HostedSession.Field<ListView>(d, "lstViews");
					views.Select();
					views.Items[0].Selected = true;
					// Deletion asks for confirmation. Answering Yes lets btnDelete remove the
					// view, and btnCancel then closes the dialog.
					host.When<MessageBox>(m => HostedSession.Answer(m, DialogResult.Yes));
					HostedSession.Click(d, "btnDelete");
					HostedSession.Click(d, "btnCancel");
				});
				new SavedViews(host.FormsManager).ShowDialog(host.FormsManager.AppWindow);
				// The view is asserted first to exist and then to be gone, so this checks that the
				// delete click itself removed it.
				Assert.False(analysis.ViewStates.Contains("Parcels shown"));
				Assert.Empty(host.Unexpected);
			}
		}

		/// <summary>
		/// The welcome screen lists the analyses opened last; picking one opens it again.
		/// </summary>
		[Fact]
		public void SequencerWelcomeScreenOpensAnAnalysisFromTheHistory()
		{
			// Passing false yields an analysis named "Plan" with a "Today" scenario, and the later
			// assertions rely on both.
			using (HostedSession host = new HostedSession())
			{
				ICVAnalysis analysis = host.NewAnalysis(false);
				string[] history = null;
				host.When<WelcomeToCV>(w =>
				{
					// Hidden and null entries in _HistoryLinks are dropped, so history holds only
					// the entries the screen shows.
					LinkLabel[] links = HostedSession.Field<LinkLabel[]>(w, "_HistoryLinks").Where(l => l != null && l.Visible).ToArray();
					history = links.Select(l => l.Text).ToArray();
					// OnKeyPress is protected, so reflection calls it on the "Plan" link with a
					// space key, as the user pressing space on that link.
					typeof(Control).GetMethod("OnKeyPress", System.Reflection.BindingFlags.NonPublic | System.Reflection.BindingFlags.Instance).Invoke(links.First(l => l.Text == "Plan"), new object[] { new KeyPressEventArgs(' ') });
				});
				new Sequencer().ShowUser(host.Extension, analysis, CVUserEntryPoint.WelcomeScreen);

				Assert.Empty(host.Unexpected);
				Assert.Contains("Plan", history);
				ICVAnalysis opened = host.Extension.ActiveAnalysis;
				Assert.NotSame(analysis, opened);
				Assert.Equal("Plan", opened.Name);
				// Both paths are made absolute and stripped of trailing slashes, so for example
				// "x/Plan/" and "x/Plan" compare equal. The reopened analysis is a new object
				// loaded from the same folder.
				Assert.Equal(Path.GetFullPath(analysis.Path).TrimEnd('/', '\\'), Path.GetFullPath(opened.Path).TrimEnd('/', '\\'));
			}
		}

		/// <summary>
		/// A new saved view may not take a name in use: the dialog says so, puts a free name in
		/// its place and waits for the user to confirm it.
		/// </summary>
		[Fact]
		public void NewSavedViewOffersAFreeNameForOneInUse()
		{
			using (HostedSession host = new HostedSession())
			{
				ICVAnalysis analysis = host.NewAnalysis(true);
				// Creating "Overview" first forces the name conflict. The count of 2 at the end is
				// this view plus the view saved with the offered name.
				analysis.ViewStates.NewViewState("Overview", "", "");
				string sMessage = null, sOffered = null;
				host.When<SavedViews>(d =>
				{
					host.When<NewSavedView>(n =>
					{
						HostedSession.SetText(n, "txtName", "Overview");
						// The message text is captured before OK is answered, so the assertion can
						// check that the message quotes the name in use.
						host.When<MessageBox>(m => { sMessage = m.Message; HostedSession.Answer(m, DialogResult.OK); });
						HostedSession.Click(n, "btnOK");
						// After the refusal, the dialog is still open and the name box holds the
						// replacement name. It is read before the second btnOK accepts it.
						sOffered = HostedSession.Field<TextBox>(n, "txtName").Text;
						HostedSession.Click(n, "btnOK");
					});
					HostedSession.Click(d, "btnSaveCurrent");
					HostedSession.Click(d, "btnCancel");
				});
				new SavedViews(host.FormsManager).ShowDialog(host.FormsManager.AppWindow);

				Assert.Empty(host.Unexpected);
				Assert.Contains("'Overview'", sMessage);
				Assert.NotEqual("Overview", sOffered);
				// From 1 to 2 views: the original "Overview" is kept, and a new view is saved
				// under the offered name.
				Assert.Equal(2, analysis.ViewStates.Count);
				Assert.True(analysis.ViewStates.Contains(sOffered));
			}
		}

		/// <summary>
		/// Picking the data source at index 1 in Add Data leads to the NewLayer dialog. The point
		/// layer it makes must then appear in the analysis under the typed name.
		/// </summary>
		[Fact]
		public void AddDataMakesANewLayerOfTheAnalysis()
		{
			using (HostedSession host = new HostedSession())
			{
				ICVAnalysis analysis = host.NewAnalysis(true);
				host.When<AddData>(d =>
				{
					// Index 1 is the second choice in the list. Index 0 is the choice that runs
					// the host's Add Data command, as the shapefile test shows.
					HostedSession.Field<ListBox>(d, "lbxSelectDataSource").SelectedIndex = 1;
					host.When<NewLayer>(n =>
					{
						HostedSession.SetText(n, "txtName", "wells");
						// The geometry chosen here is checked at the end against the ArcGIS shape
						// type of the new feature class.
						HostedSession.Field<ComboBox>(n, "cboGeometry").SelectedItem = ecv_GeometryType.Point;
						HostedSession.Click(n, "btnOK");
					});
					HostedSession.Click(d, "btnContinue");
				});
				DataLayersGrid.AddData(host.FormsManager);

				ICVLayer wells = analysis.Layers["wells"];
				Assert.NotNull(wells);
				Assert.Equal(ESRI.ArcGIS.Geometry.esriGeometryType.esriGeometryPoint, ((ESRI.ArcGIS.Carto.IFeatureLayer)wells.GetArcLayer()).FeatureClass.ShapeType);
				Assert.Empty(host.Unexpected);
			}
		}

		[Fact]
		public void ExternalTableWizardImportsACsvFileIntoANewTable()
		{
			using (HostedSession host = new HostedSession())
			{
				ICVAnalysis analysis = host.NewAnalysis(true);
				string sFile = Path.Combine(host.Folder, "zones.csv");
				// With the first row taken as field names, this file gives two data rows (A,5 and
				// B,7) and the fields ZONE and HOMES.
				File.WriteAllText(sFile, "ZONE,HOMES\r\nA,5\r\nB,7\r\n");
				List<string> pages = new List<string>();
				host.When<ExternalTableWizard>(w =>
				{
					ActiproSoftware.Wizard.Wizard steps = HostedSession.Field<ActiproSoftware.Wizard.Wizard>(w, "wzdTable");
					HostedSession.SetText(w, "txtFile", sFile);
					HostedSession.SetText(w, "txtNewTable", "zones");
					HostedSession.Field<CheckBox>(w, "chkFirstRowFieldNames").Checked = true;
					// file -> import settings -> text field lengths -> finish
					for (int i = 0; i < 3; i++)
					{
						// Each page's name is recorded before leaving it, so three Next clicks
						// record the first three pages. The page reached last is added after the
						// loop.
						pages.Add(steps.SelectedPage.Name);
						steps.PerformNextButtonClick();
					}
					// Finish is pressed on the fourth page. Pressing it earlier would skip the
					// field lengths page, and the page list assertion would fail.
					pages.Add(steps.SelectedPage.Name);
					steps.PerformFinishButtonClick();
				});
				DialogResult result;
				using (ExternalTableWizard wizard = new ExternalTableWizard(analysis))
					result = wizard.ShowDialog(host.FormsManager.AppWindow);

				Assert.Empty(host.Unexpected);
				Assert.Equal(DialogResult.OK, result);
				// The expected order is file, import settings, text field lengths, finish, as the
				// four pages were recorded.
				Assert.Equal(new[] { "wpgLayer", "wpgImportSettings", "wpgFields", "wpgFinish" }, pages);
				ICVLayer zones = analysis.Layers["zones"];
				Assert.NotNull(zones);
				ICVExternalTable link = analysis.ExternalTables.Cast<ICVExternalTable>().Single();
				Assert.Same(zones, link.Layer);
				Assert.Equal(sFile, link.SourceFile);
				ESRI.ArcGIS.Geodatabase.ITable table = (ESRI.ArcGIS.Geodatabase.ITable)((ESRI.ArcGIS.Carto.IStandaloneTable)zones.GetArcLayer("")).Table;
				// Passing null to RowCount counts every row: 2 here, because the header row became
				// field names and was not imported as data.
				Assert.Equal(2, table.RowCount(null));
				Assert.True(table.FindField("HOMES") >= 0);
			}
		}

		/// <summary>
		/// A header row naming two columns alike still gives a preview of both columns.
		/// </summary>
		[Fact]
		public void ExternalTableWizardPreviewsAHeaderWithARepeatedName()
		{
			using (HostedSession host = new HostedSession())
			{
				ICVAnalysis analysis = host.NewAnalysis(true);
				string sFile = Path.Combine(host.Folder, "counts.csv");
				// The header names HOMES twice, yet the preview must still have two columns, one
				// for each value in the row 5,7.
				File.WriteAllText(sFile, "HOMES,HOMES\r\n5,7\r\n");
				string sPage = null;
				int iColumns = 0;
				host.When<ExternalTableWizard>(w =>
				{
					ActiproSoftware.Wizard.Wizard steps = HostedSession.Field<ActiproSoftware.Wizard.Wizard>(w, "wzdTable");
					HostedSession.SetText(w, "txtFile", sFile);
					HostedSession.SetText(w, "txtNewTable", "counts");
					HostedSession.Field<CheckBox>(w, "chkFirstRowFieldNames").Checked = true;
					steps.PerformNextButtonClick();
					sPage = steps.SelectedPage.Name;
					// The preview table is read from the wizard's private _Preview field on the
					// import settings page, right after the first Next.
					iColumns = HostedSession.Field<System.Data.DataTable>(w, "_Preview").Columns.Count;
					// Setting DialogResult on a modal form closes it, so the wizard ends without
					// finishing and no table is made.
					w.DialogResult = DialogResult.Cancel;
				});
				using (ExternalTableWizard wizard = new ExternalTableWizard(analysis))
					wizard.ShowDialog(host.FormsManager.AppWindow);

				Assert.Empty(host.Unexpected);
				Assert.Equal("wpgImportSettings", sPage);
				Assert.Equal(2, iColumns);
			}
		}

		/// <summary>
		/// Force Update recomputes the checked indicators in every scenario; bringing the host
		/// window to the front (user32, missing under mono) fails as without the DLL and the
		/// update goes on.
		/// </summary>
		[Fact]
		public void UpdateAnalysisForcesTheIndicatorsToBeRecomputed()
		{
			using (HostedSession host = new HostedSession())
			{
				ICVAnalysis analysis = host.NewAnalysis(false);
				ICVScenario today = analysis.Scenarios["Today"];
				ICVAssumption rate = analysis.Assumptions.NewAssumption("Rate", ecv_RangeType.Continuous);
				rate.SetValue(today, new CVValue(5.0));
				ICVIndicator doubled = analysis.Indicators.NewIndicator("Doubled", "", "", "", "[Assumption:Rate] * 2");
				// Computations are turned back on only after the assumption and indicator exist.
				// The next assertion shows the indicator is not yet 10, so the final check
				// measures the forced update's own effect.
				analysis.ComputationsSuspended = false;
				Assert.NotEqual(10.0, doubled.GetValue(today).AsNumber());

				host.When<UpdateAnalysis>(d =>
				{
					host.When<MessageBox>(m => HostedSession.Answer(m, DialogResult.Yes));
					HostedSession.Click(d, "btnForceUpdate");
				});
				// btnForceUpdate asks for confirmation first. The handler answers Yes, and
				// afterwards Doubled reads 5.0 × 2 = 10.0 in the Today scenario.
				new UpdateAnalysis(analysis).ShowDialog(host.FormsManager.AppWindow);

				Assert.Empty(host.Unexpected);
				Assert.Equal(10.0, doubled.GetValue(today).AsNumber());
			}
		}

		/// <summary>
		/// The summary's title, description, path and scenario list must match the analysis that
		/// NewAnalysis(false) made, which is named "Plan" and described as "A test plan".
		/// </summary>
		[Fact]
		public void AnalysisSummaryShowsTheAnalysisAndItsScenarios()
		{
			using (HostedSession host = new HostedSession())
			{
				ICVAnalysis analysis = host.NewAnalysis(false);
				string sTitle = null, sDescription = null, sPath = null, sScenarios = null;
				host.When<AnalysisSummary>(d =>
				{
					sTitle = HostedSession.Field<Label>(d, "lblScreenTitle").Text;
					sDescription = HostedSession.Field<TextBox>(d, "txtDescription").Text;
					sPath = HostedSession.Field<Label>(d, "lblAnalysisPathDisplay").Text;
					sScenarios = HostedSession.Field<RichTextBox>(d, "txtScenarios").Text;
					HostedSession.Click(d, "btnClose");
				});
				new AnalysisSummary(analysis).ShowDialog(host.FormsManager.AppWindow);

				Assert.Empty(host.Unexpected);
				Assert.Equal(CVResourceLoader.CreateString("str_summaryof", "Plan"), sTitle);
				Assert.Equal("A test plan", sDescription);
				Assert.Equal(analysis.Path, sPath);
				// Carriage returns are removed before comparing, so the scenario list must begin
				// with the name "Today" followed by a tab-indented "As it is" line, whichever line
				// ending the box uses.
				Assert.StartsWith("Today\n\tAs it is\n", sScenarios.Replace("\r", ""));
			}
		}

		/// <summary>
		/// What can't be made is refused with a message: a new layer in a map without a
		/// coordinate system, and an external table without a file, where the wizard stays on
		/// its first page.
		/// </summary>
		[Fact]
		public void NewLayerAndExternalTableRefuseWhatTheyCannotMake()
		{
			using (HostedSession host = new HostedSession())
			{
				ICVAnalysis analysis = host.NewAnalysis(false);
				string sRefusal = null;
				// NewAnalysis(false) gives an analysis whose map has no coordinate system, so
				// btnOK must be refused. btnCancel then closes the dialog.
				host.When<NewLayer>(n =>
				{
					HostedSession.SetText(n, "txtName", "wells");
					host.When<MessageBox>(m => { sRefusal = m.Message; HostedSession.Answer(m, DialogResult.OK); });
					HostedSession.Click(n, "btnOK");
					HostedSession.Click(n, "btnCancel");
				});
				DataLayersGrid.NewLayer(host.FormsManager);
				// StartsWith allows the message to carry more text after the resource string.
				Assert.StartsWith(CVResourceLoader.LoadErrorString("err_spatialreference_not_set"), sRefusal);
				// Zero layers shows that the refusal left nothing half-made.
				Assert.Equal(0, analysis.Layers.Count);

				string sPage = null;
				host.When<ExternalTableWizard>(w =>
				{
					host.When<MessageBox>(m => { sRefusal = m.Message; HostedSession.Answer(m, DialogResult.OK); });
					ActiproSoftware.Wizard.Wizard steps = HostedSession.Field<ActiproSoftware.Wizard.Wizard>(w, "wzdTable");
					// No file was set, so Next must show the message and leave the wizard on its
					// first page, wpgLayer.
					steps.PerformNextButtonClick();
					sPage = steps.SelectedPage.Name;
					w.DialogResult = DialogResult.Cancel;
				});
				using (ExternalTableWizard wizard = new ExternalTableWizard(analysis))
					wizard.ShowDialog(host.FormsManager.AppWindow);
				// Passing means the message was raised by this wizard: sRefusal was still set from
				// the earlier refusal, so the message box handler must have replaced its text.
				Assert.Equal("Please specify an external data file.", sRefusal);
				Assert.Equal("wpgLayer", sPage);
				Assert.Empty(analysis.ExternalTables.Cast<object>());
				Assert.Empty(host.Unexpected);
			}
		}

		/// <summary>
		/// Add Data's first choice runs the host's Add Data command: the wells shapefile picked in
		/// the catalog dialog joins the scenario's map and becomes a layer of the analysis.
		/// </summary>
		[Fact]
		public void AddDataAddsAnExistingDatasetAsALayerOfTheAnalysis()
		{
			using (HostedSession host = new HostedSession())
			{
				ICVAnalysis analysis = host.NewAnalysis(true);
				string sData = Path.Combine(host.Folder, "data");
				Directory.CreateDirectory(sData);
				WritePoints(sData, "wells");
				host.When<AddData>(d =>
				{
					// The handler registered for any Form catches the catalog dialog that Add Data
					// opens. That dialog is found by its controls, not by its type.
					host.When<Form>(browse =>
					{
						// Single() requires the dialog to have exactly one text box, the location
						// box. It is focused so the key sent next goes to it.
						TextBox location = AllControls(browse).OfType<TextBox>().Single();
						location.Text = sData;
						location.Focus();
						// The user presses Return in the box (a key of the X server): the folder typed opens, and the wells are added from it.
						System.Diagnostics.Process.Start("xdotool", "key --window " + browse.Handle + " Return").WaitForExit();
						ListBox items = AllControls(browse).OfType<ListBox>().Single();
						// The file list fills only after the folder opens, so a 50 ms timer polls
						// it until an entry starting with "wells" appears.
						Timer opened = new Timer { Interval = 50 };
						opened.Tick += delegate
						{
							object wells = items.Items.Cast<object>().FirstOrDefault(o => o.ToString().StartsWith("wells"));
							// Until the wells entry shows up, each tick returns and the timer
							// keeps polling.
							if (wells == null) return;
							// The timer is disposed before the click so that the Add click cannot
							// happen twice.
							opened.Dispose();
							items.SelectedItem = wells;
							AllControls(browse).OfType<Button>().Single(b => b.Text == "Add").PerformClick();
						};
						// If the dialog closes before the wells entry ever appears, the timer is
						// disposed here.
						browse.FormClosed += delegate { opened.Dispose(); };
						opened.Start();
					});
					HostedSession.Click(d, "btnContinue");
				});
				DataLayersGrid.AddData(host.FormsManager);

				Assert.Empty(host.Unexpected);
				ICVLayer wells = analysis.Layers["wells"];
				Assert.NotNull(wells);
				Assert.Equal(1, ((ESRI.ArcGIS.Carto.IFeatureLayer)wells.GetArcLayer()).FeatureClass.FeatureCount(null));
			}
		}

		/// <summary>
		/// Yields every control below parent depth first, each before its own children. A parent
		/// with no controls yields nothing.
		/// </summary>
		private static IEnumerable<Control> AllControls(Control parent)
		{
			foreach (Control c in parent.Controls)
			{
				yield return c;
				foreach (Control inner in AllControls(c)) yield return inner;
			}
		}

		/// <summary>
		/// A where condition offers the first 20 values of an attribute, and 20 more each time
		/// more are asked for.
		/// </summary>
		[Fact]
		public void WhereConditionOffersTheNextValuesWhenMoreAreAsked()
		{
			using (HostedSession host = new HostedSession())
			{
				ICVAnalysis analysis = host.NewAnalysis(true);
				ICVLayer lots = analysis.Layers.NewLayer("lots", ecv_GeometryType.Point, false);
				ICVAttribute homes = lots.Attributes.NewAttribute("HOMES", ecv_FieldType.Integer);
				ESRI.ArcGIS.Geodatabase.IFeatureClass fc = ((ESRI.ArcGIS.Carto.IFeatureLayer)lots.GetArcLayer()).FeatureClass;
				// Forty-five features with HOMES from 1 to 45 give more than two pages of 20
				// values, so "Show More Values..." remains after the second page.
				for (int i = 1; i <= 45; i++)
				{
					ESRI.ArcGIS.Geodatabase.IFeature f = fc.CreateFeature();
					f.set_Value(fc.FindField("HOMES"), i);
					f.Store();
				}
				using (Form form = new Form())
				{
					WhereConditionRow row = new WhereConditionRow(host.FormsManager);
					form.Controls.Add(row);
					form.Show();
					row.Attributes = new System.Collections.ArrayList { homes };
					ComboBox values = HostedSession.Field<ComboBox>(row, "cboValue");
					// The combo box's first three entries are skipped, so only the attribute
					// values and the trailing item are compared.
					Func<string[]> offered = () => values.Items.Cast<object>().Skip(3).Select(v => v.ToString()).ToArray();
					Assert.Equal(Enumerable.Range(1, 20).Select(i => i.ToString()).Concat(new[] { "Show More Values..." }), offered());
					// the user picks "Show More Values..."
					values.SelectedIndex = values.Items.Count - 1;
					// Setting SelectedIndex does not raise SelectionChangeCommitted, so the
					// protected handler is invoked through reflection, as a user's pick would.
					typeof(ComboBox).GetMethod("OnSelectionChangeCommitted", System.Reflection.BindingFlags.NonPublic | System.Reflection.BindingFlags.Instance).Invoke(values, new object[] { EventArgs.Empty });
					// After one request the list holds 1 to 40. Values 41 to 45 are still unshown,
					// so the trailing item stays.
					Assert.Equal(Enumerable.Range(1, 40).Select(i => i.ToString()).Concat(new[] { "Show More Values..." }), offered());
				}
			}
		}

		/// <summary>
		/// A where condition on a numeric attribute is valid with a number or a lookup, and not with
		/// other text; on a yes/no attribute, with its yes.
		/// </summary>
		[Fact]
		public void WhereConditionOnANumberTakesANumberOrALookup()
		{
			using (HostedSession host = new HostedSession())
			{
				ICVAnalysis analysis = host.NewAnalysis(true);
				ICVAttribute homes = analysis.Layers["parcels"].Attributes.NewAttribute("HOMES", ecv_FieldType.Integer);
				using (Form form = new Form())
				{
					WhereConditionRow row = new WhereConditionRow(host.FormsManager);
					form.Controls.Add(row);
					form.Show();
					row.Attributes = new System.Collections.ArrayList { homes };
					ComboBox values = HostedSession.Field<ComboBox>(row, "cboValue");
					// "many" is neither a number nor a lookup, so the row is invalid for the
					// integer attribute HOMES.
					values.Text = "many";
					Assert.False(row.IsValid);
					values.Text = "12";
					Assert.True(row.IsValid);
					// A bracketed lookup, spaces included, is accepted in place of a number on a
					// numeric attribute.
					values.Text = "[ Assumption:Rate ]";
					Assert.True(row.IsValid);
					ICVAttribute sewered = analysis.Layers["parcels"].Attributes.NewAttribute("SEWERED", ecv_FieldType.Integer);
					// SEWERED is an integer field flagged as yes/no. After the row's attributes
					// are replaced, "Yes" must be accepted as its value.
					sewered.IsBoolean = true;
					row.Attributes = new System.Collections.ArrayList { sewered };
					values.Text = "Yes";
					Assert.True(row.IsValid);
				}
			}
		}

		/// <summary>A point shapefile with one feature.</summary>
		private static void WritePoints(string sFolder, string sName)
		{
			// Opens the given folder as a shapefile workspace. The feature class is created inside
			// it under sName.
			ESRI.ArcGIS.Geodatabase.IFeatureWorkspace ws = (ESRI.ArcGIS.Geodatabase.IFeatureWorkspace)new ESRI.ArcGIS.DataSourcesFile.ShapefileWorkspaceFactoryClass().OpenFromFile(sFolder, 0);
			ESRI.ArcGIS.Geodatabase.IFieldsEdit fields = new ESRI.ArcGIS.Geodatabase.FieldsClass();
			ESRI.ArcGIS.Geodatabase.IFieldEdit oid = new ESRI.ArcGIS.Geodatabase.FieldClass();
			oid.Name_2 = "FID";
			oid.Type_2 = ESRI.ArcGIS.Geodatabase.esriFieldType.esriFieldTypeOID;
			fields.AddField(oid);
			ESRI.ArcGIS.Geodatabase.IGeometryDefEdit geomDef = new ESRI.ArcGIS.Geodatabase.GeometryDefClass();
			geomDef.GeometryType = ESRI.ArcGIS.Geometry.esriGeometryType.esriGeometryPoint;
			// The shapefile gets the same projected coordinate system that the template test
			// passes to NewAnalysis.
			geomDef.SpatialReference = new ESRI.ArcGIS.Geometry.SpatialReferenceEnvironmentClass().CreateProjectedCoordinateSystem(32610);
			ESRI.ArcGIS.Geodatabase.IFieldEdit shape = new ESRI.ArcGIS.Geodatabase.FieldClass();
			shape.Name_2 = "Shape";
			shape.Type_2 = ESRI.ArcGIS.Geodatabase.esriFieldType.esriFieldTypeGeometry;
			shape.GeometryDef_2 = geomDef;
			fields.AddField(shape);
			ESRI.ArcGIS.Geodatabase.IFeatureClass fc = ws.CreateFeatureClass(sName, fields, null, null, ESRI.ArcGIS.Geodatabase.esriFeatureType.esriFTSimple, "Shape", "");
			ESRI.ArcGIS.Geometry.PointClass pt = new ESRI.ArcGIS.Geometry.PointClass();
			// One point stored at (5, 5) makes the feature count of 1 that the Add Data test
			// asserts.
			pt.PutCoords(5, 5);
			ESRI.ArcGIS.Geodatabase.IFeature f = fc.CreateFeature();
			f.Shape = pt;
			f.Store();
		}

		/// <summary>
		/// The template wizard saves the analysis's components into a template file, and loads
		/// them from it into another analysis (whose map gives the coordinate system: the template
		/// of an analysis without layers holds no map).
		/// </summary>
		[Fact]
		public void TemplateWizardSavesATemplateThatLoadsIntoAnotherAnalysis()
		{
			using (HostedSession host = new HostedSession())
			{
				ICVAnalysis analysis = host.NewAnalysis(false);
				analysis.Assumptions.NewAssumption("Rate", ecv_RangeType.Continuous);
				analysis.Indicators.NewIndicator("Doubled", "", "", "", "[Assumption:Rate] * 2");
				string sFile = Path.Combine(host.Folder, "Town.sctem");
				host.When<TemplateConfigurationWizard>(w =>
				{
					HostedSession.Field<TextBox>(w, "txtName").Text = "Town";
					HostedSession.Click(w, "btnLoadAll");
					host.When<Form>(save =>
					{
						// The save dialog's path box is found as the first plain ComboBox that
						// accepts typing. The exact type check skips combo box subclasses.
						AllControls(save).OfType<ComboBox>().First(c => c.DropDownStyle == ComboBoxStyle.DropDown && c.GetType() == typeof(ComboBox)).Text = sFile;
						AllControls(save).OfType<Button>().First(b => b.Text == "Save").PerformClick();
					});
					HostedSession.Click(w, "btnFinish");
				});
				using (TemplateConfigurationWizard wizard = new TemplateConfigurationWizard(analysis, host.Extension))
				{
					wizard.Mode = ecv_TemplateMode.SaveTemplate;
					// In SaveTemplate mode, Template names the analysis whose components
					// btnLoadAll selects before btnFinish writes the file.
					wizard.Template = analysis;
					wizard.ShowDialog(host.FormsManager.AppWindow);
				}
				Assert.Empty(host.Unexpected);
				Assert.True(File.Exists(sFile));

				// The target is a blank analysis created with an explicit coordinate system, so
				// the template it loads does not need to carry one.
				ICVAnalysis target = host.Extension.NewAnalysis(ecv_NewAnalysisMethod.NewBlank, Path.Combine(host.Folder, "Other") + @"\", "Other", "", "Today", "", true, new ESRI.ArcGIS.Geometry.SpatialReferenceEnvironmentClass().CreateProjectedCoordinateSystem(32610), "", ecv_SaveAnalysis.NoAction);
				host.When<TemplateConfigurationWizard>(w =>
				{
					HostedSession.Click(w, "btnLoadAll");
					HostedSession.Click(w, "btnFinish");
				});
				using (TemplateConfigurationWizard wizard = new TemplateConfigurationWizard(target, host.Extension))
				{
					wizard.Mode = ecv_TemplateMode.LoadTemplate;
					// LoadTemplate must succeed before the dialog opens. btnLoadAll then takes
					// every component in the file, and btnFinish adds them to the target.
					Assert.True(wizard.LoadTemplate(sFile));
					wizard.ShowDialog(host.FormsManager.AppWindow);
				}
				Assert.Empty(host.Unexpected);
				Assert.True(target.Assumptions.Contains("Rate"));
				Assert.Contains("Rate", target.Indicators["Doubled"].FormulaString);
			}
		}
	}
}
