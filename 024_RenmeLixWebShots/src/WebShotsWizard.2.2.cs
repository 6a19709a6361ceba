/*
 * Part of the WebShotsWizard form: it fills every wizard page with captions, images and tooltips
 * from WSResourceLoader, builds the DataGrid table styles, and handles wizard navigation and list
 * events. Initialize prepares resources, the WebShotsData object, the range-type lookup, the
 * column sorters and a one-shot tooltip timer. OnLoad then attaches the two table styles, checks
 * map units and populates the controls. The Next and Back click handlers set flags that
 * BeforePageSelect reads to process the page being left, and that AfterPageSelect reads to choose
 * which navigation button gets focus. Finish pulls and validates the last page, saves settings,
 * runs processing and can open the generated index page.
 */
#region using
using System;
using System.Drawing;
using System.ComponentModel;
using System.Windows.Forms;
using System.Resources;
using System.IO;
using System.Diagnostics;
using System.Timers;

using ActiproSoftware.Wizard;
using RenmeLix.BasicUI;
using RenmeLix.Analysis;
using RenmeLix.AnalysisUI;
using RenmeLix.WebShots;
#endregion

namespace RenmeLix.WebShots
{
	public partial class WebShotsWizard : System.Windows.Forms.Form
	{
		#region Methods - private

		/// <summary>
		/// Fills page by page, from the welcome page through the finish page, and everything runs
		/// inside one try block. If any resource load or setup step throws, the error is reported
		/// once and every later step is skipped, including creating _WebShotsData and the sorters.
		/// </summary>
		private void Initialize()
		{
			try
			{
                this.Icon = WSResourceLoader.LoadIcon("CV.ico");
                this.BackColor = WSResourceLoader.GetColor("formbg");
                // The wizard control takes the form's background colour so its pages match the
                // form.
                this.wzdWebShots.BackColor = this.BackColor;

				btnHelp.Image = WSResourceLoader.LoadBitmap("Web_Images.Help-16.gif");
				tooltipWebShots.SetToolTip(btnHelp, WSResourceLoader.LoadString("tip_btnHelp"));

				pctIcon.Image   = WSResourceLoader.LoadBitmap("images.GlobeCamera_B-32.gif");
				pctIcon.BringToFront();

				wzdWebShots.HeaderImage = WSResourceLoader.LoadBitmap("images.45x45_new.gif");

				// Only the form's direct children are visited. Controls nested inside wizard pages
				// or group boxes keep their own BackColor.
				foreach(Control ctl in Controls)
				{
                    if (ctl is TrackBar ||
                        ctl is RadioButton ||
                        ctl is Label ||
                        ctl is CheckBox ||
                        ctl is GroupBox)
                    {
                        ctl.BackColor = System.Drawing.Color.Transparent;
                    }
                }

				// initialize welcome page (p0)
				wzdWelcomePage.PageCaption = WSResourceLoader.LoadString("title_p0_Caption");
				wzdWelcomePage.PageDescription = WSResourceLoader.LoadString("title_p0_Description");
				wzdWelcomePage.PageTitleBarText = WSResourceLoader.LoadString("title_p0_TitleBar");	

				lblWelcomeImage.Image = WSResourceLoader.LoadBitmap("images.Information_16.gif");
				lblWelcomeWarningImage.Image = WSResourceLoader.LoadBitmap("images.Exclamation-16.gif"); 

				// Each page gathers the controls whose text is loaded, and passes them with a key
				// prefix that matches the page's other string keys, e.g. str_p0_ for the welcome
				// page.
				object[] objWelcomePage = new Object[2]{lblWelcomeDescription, lblWelcomeWarning};
				LoadControlText("str_p0_", objWelcomePage);
					
				// initialize the choose scenarios page (p1)
				wzdChooseScenarios.PageCaption = WSResourceLoader.LoadString("title_p1_Caption");
				wzdChooseScenarios.PageTitleBarText = WSResourceLoader.LoadString("title_p1_TitleBar");
				this.chSelectScenario.Text = WSResourceLoader.LoadString("str_p1_chSelectScenario");

				object[] objP1 = new object[1] {lblChooseScenarios};
				LoadControlText("str_p1_", objP1);
				
				// initialize the choose assumptions page (p2)
				wzdChooseAssumptions.PageCaption = WSResourceLoader.LoadString("title_p2_Caption");
				wzdChooseAssumptions.PageTitleBarText = WSResourceLoader.LoadString("title_p2_TitleBar");
				chSelectAssumption.Text = WSResourceLoader.LoadString("str_p2_chSelectAssumption");

				object[] objP2 = new object[2] {lblChooseAssumptions1, lblChooseAssumptions2};
				LoadControlText("str_p2_", objP2);
				
				// initialize the affected components page (p3)
				wzdAffectedComponents.PageCaption = WSResourceLoader.LoadString("title_p3_Caption");
				wzdAffectedComponents.PageDescription = WSResourceLoader.LoadString("title_p3_Description");
				wzdAffectedComponents.PageTitleBarText = WSResourceLoader.LoadString("title_p3_TitleBar");		
				chElementCategory.Text = WSResourceLoader.LoadString("str_p3_chElementCategory");
				chElementName.Text = WSResourceLoader.LoadString("str_p3_chElementName");
				chElementType.Text = WSResourceLoader.LoadString("str_p3_chElementType");

				object[] objP3 = new object[3] {lblAffectedComponents, 
													lblReturnToPreviousPage,
													chkbxIncludeAffected};
				LoadControlText("str_p3_", objP3);
				
				// initialize the assumption values page (p4)
				wzdSetValues.PageCaption = WSResourceLoader.LoadString("title_p4_Caption");
				wzdSetValues.PageDescription = WSResourceLoader.LoadString("title_p4_Description");
				wzdSetValues.PageTitleBarText = WSResourceLoader.LoadString("title_p4_TitleBar");

				btnShiftRight.Image = WSResourceLoader.LoadBitmap("images.ArrowRight-16.gif");
				btnShiftLeft.Image = WSResourceLoader.LoadBitmap("images.ArrowLeft-16.gif");
				btnShiftUp.Image = WSResourceLoader.LoadBitmap("images.ArrowUp-16.gif");
				btnShiftDown.Image = WSResourceLoader.LoadBitmap("images.ArrowDown-16.gif"); 
				tooltipWebShots.SetToolTip(btnShiftRight, WSResourceLoader.LoadString("tip_btnShiftRight"));
				tooltipWebShots.SetToolTip(btnShiftLeft, WSResourceLoader.LoadString("tip_btnShiftLeft"));
				tooltipWebShots.SetToolTip(btnShiftUp, WSResourceLoader.LoadString("tip_btnShiftUp"));
				tooltipWebShots.SetToolTip(btnShiftDown, WSResourceLoader.LoadString("tip_btnShiftDown"));
	
				object[] objP4= new object[13]{lblFormat, 
												   lblDefault, 
												   lblMin,
												   lblMax, 
												   lblUnits,
												   grpbxAssumptionProps,
												   lblDecimals,
												   lblAssumption,
												   grpbxDiscreteValues,
												   lblDiscreteValues,
												   lblAvailableValues,
												   lblWebShotValues,
												   grpbxScenarioValues	};
				LoadControlText("str_p4_", objP4);	
			
				// initialize the choose web shots page (p5)
				wzdChooseWebShots.PageCaption = WSResourceLoader.LoadString("title_p5_Caption");
				wzdChooseWebShots.PageDescription = WSResourceLoader.LoadString("title_p5_Description");
				wzdChooseWebShots.PageTitleBarText = WSResourceLoader.LoadString("title_p5_TitleBar");

				object[] objP5 = new object[4]{lblExplore,
												   lblExploreDesc,
												   lblSlideShow,
												   lblSlideShowDesc};
				LoadControlText("str_p5_", objP5);	

				// initialize the custom show page (p6)
				wzdSlideShowOrder.PageCaption = WSResourceLoader.LoadString("title_p6_Caption");
				wzdSlideShowOrder.PageDescription = WSResourceLoader.LoadString("title_p6_Description");
				wzdSlideShowOrder.PageTitleBarText = WSResourceLoader.LoadString("title_p6_TitleBar");

				btnShowOrderUp.Image = WSResourceLoader.LoadBitmap("images.ArrowUp-16.gif");					
				btnShowOrderDown.Image = WSResourceLoader.LoadBitmap("images.ArrowDown-16.gif");				
				tooltipWebShots.SetToolTip(btnShowOrderUp, WSResourceLoader.LoadString("tip_btnShowOrderUp"));
				tooltipWebShots.SetToolTip(btnShowOrderDown, WSResourceLoader.LoadString("tip_btnShowOrderDown"));

				chScenario.Text = WSResourceLoader.LoadString("str_p6_chScenario");
				chAssumption.Text = WSResourceLoader.LoadString("str_p6_chAssumption");
				chSetting.Text = WSResourceLoader.LoadString("str_p6_chSetting");

				object[] objP6 = new object[2] {lblSlideShowTitle, lblArrowInstructions};
				LoadControlText("str_p6_", objP6);

				// initialize the report Assumptions page (p7)
				wzdReportAssumptions.PageCaption = WSResourceLoader.LoadString("title_p7_Caption");
				wzdReportAssumptions.PageDescription = WSResourceLoader.LoadString("title_p7_Description");
				wzdReportAssumptions.PageTitleBarText = WSResourceLoader.LoadString("title_p7_TitleBar");

				btnAssumptionUp.Image = WSResourceLoader.LoadBitmap("images.ArrowUp-16.gif");					
				btnAssumptionDown.Image = WSResourceLoader.LoadBitmap("images.ArrowDown-16.gif");			
				btnAssumptionPromote.Image = WSResourceLoader.LoadBitmap("images.PromoteCheck-16.gif");					

				tooltipWebShots.SetToolTip(btnAssumptionUp, WSResourceLoader.LoadString("tip_btnAssumptionUp"));
				tooltipWebShots.SetToolTip(btnAssumptionDown, WSResourceLoader.LoadString("tip_btnAssumptionDown"));
				tooltipWebShots.SetToolTip(btnAssumptionPromote, WSResourceLoader.LoadString("tip_btnAssumptionPromote"));

				chAssumptionName.Text = WSResourceLoader.LoadString("str_p7_chAssumptionName");
				chAssumptionCategory.Text = WSResourceLoader.LoadString("str_p7_chAssumptionCategory");

				rtbAssumptionsOut.Text = "";
				rtbAssumptionsOut.Rtf = WSResourceLoader.LoadString("str_p7_rtbAssumptionsOut");
				
				// initialize the report Indicators page (p8)
				wzdReportIndicators.PageCaption = WSResourceLoader.LoadString("title_p8_Caption");
				wzdReportIndicators.PageDescription = WSResourceLoader.LoadString("title_p8_Description");
				wzdReportIndicators.PageTitleBarText = WSResourceLoader.LoadString("title_p8_TitleBar");

				btnIndicatorUp.Image = WSResourceLoader.LoadBitmap("images.ArrowUp-16.gif");					
				btnIndicatorDown.Image = WSResourceLoader.LoadBitmap("images.ArrowDown-16.gif");			
				btnIndicatorPromote.Image = WSResourceLoader.LoadBitmap("images.PromoteCheck-16.gif");					

				tooltipWebShots.SetToolTip(btnIndicatorUp, WSResourceLoader.LoadString("tip_btnIndicatorUp"));
				tooltipWebShots.SetToolTip(btnIndicatorDown, WSResourceLoader.LoadString("tip_btnIndicatorDown"));
				tooltipWebShots.SetToolTip(btnIndicatorPromote, WSResourceLoader.LoadString("tip_btnIndicatorPromote"));

				chIndicatorName.Text = WSResourceLoader.LoadString("str_p8_chIndicatorName");
				chIndicatorCategory.Text = WSResourceLoader.LoadString("str_p8_chIndicatorCategory");

				object[] objP8 = new Object[]{lblIndicatorsOut};
				LoadControlText("str_p8_", objP8);
				
				// initialize the report Charts page (p9)
				wzdReportCharts.PageCaption = WSResourceLoader.LoadString("title_p9_Caption");
				wzdReportCharts.PageDescription = WSResourceLoader.LoadString("title_p9_Description");
				wzdReportCharts.PageTitleBarText = WSResourceLoader.LoadString("title_p9_TitleBar");

				btnChartUp.Image = WSResourceLoader.LoadBitmap("images.ArrowUp-16.gif");					
				btnChartDown.Image = WSResourceLoader.LoadBitmap("images.ArrowDown-16.gif");			
				btnChartPromote.Image = WSResourceLoader.LoadBitmap("images.PromoteCheck-16.gif");					

				tooltipWebShots.SetToolTip(btnChartUp, WSResourceLoader.LoadString("tip_btnAssumptionUp"));
				tooltipWebShots.SetToolTip(btnChartDown, WSResourceLoader.LoadString("tip_btnAssumptionDown"));
				tooltipWebShots.SetToolTip(btnChartPromote, WSResourceLoader.LoadString("tip_btnChartPromote"));

				chChartName.Text = WSResourceLoader.LoadString("str_p9_chChartName");

				object[] objP9 = new Object[]{lblChartsOut};
				LoadControlText("str_p9_", objP9);
				
				// initialize the descriptions wizard page (p10)
				wzdDescriptions.PageCaption = WSResourceLoader.LoadString("title_p10_Caption");	
				wzdDescriptions.PageDescription = WSResourceLoader.LoadString("title_p10_Description");
				wzdDescriptions.PageTitleBarText = WSResourceLoader.LoadString("title_p10_TitleBar");

				// Tab pages take the system control colour rather than the form's background
				// colour.
				foreach(TabPage pg in tabDescriptions.TabPages)
				{
					pg.BackColor  = System.Drawing.SystemColors.Control;
				}

				// initialize the link to reports wizard page (p12)
				wzdLink2Reports.PageCaption = WSResourceLoader.LoadString("title_p12_Caption");
				wzdLink2Reports.PageDescription = WSResourceLoader.LoadString("title_p12_Description");
				wzdLink2Reports.PageTitleBarText = WSResourceLoader.LoadString("title_p12_TitleBar");

				btnBrowseReportsFolder.Image = WSResourceLoader.LoadBitmap("images.FolderReports-16.gif");

				chReport.Text = WSResourceLoader.LoadString("str_p12_chReport");
				chDirectory.Text = WSResourceLoader.LoadString("str_p12_chDirectory");

				tooltipWebShots.SetToolTip(btnBrowseReportsFolder, WSResourceLoader.LoadString("tip_btnBrowseReportsFolder"));

				object[] objP12 = new Object[]{rdoNoReportsLink, 
												   rdoReportsLink,
												   lblLinkToReports,
												   lblBrowseReportsFolder };

				LoadControlText("str_p12_", objP12);
								
				// initialize the finish wizard page (p13)
				wzdFinishPage.PageCaption = WSResourceLoader.LoadString("title_p13_Caption");	
				wzdFinishPage.PageDescription = WSResourceLoader.LoadString("title_p13_Description");
				wzdFinishPage.PageTitleBarText = WSResourceLoader.LoadString("title_p13_TitleBar");
				// Unchecks the graphic option, then calls its handler directly with null sender
				// and args. Whatever the handler does for the unchecked state therefore takes
				// effect before the user touches the checkbox, so the handler must accept null
				// arguments.
				chkAddGraphic.Checked = false;
				chkAddGraphic_CheckedChanged(null, null);

				object[] objFinish = new Object[]{lblWebShotsAuthor,
													  lblWebShotsTitle, 
													  chkbxIncludeDateTime,
													  btnSelectLogo,
													  txtbxLogoTitle,
													  grpbxLogo,
													  chkAddGraphic,
													  lblLogoTitle,
													  lblLogoURL,
													  txtbxLogoURL,
													  chkbxOpenWebShots,
													  lblMapQuality
												  };
				LoadControlText("str_p13_", objFinish);
				
				// initialize the data object and hash tables, and register events

				_WebShotsData = new WebShotsData(this);

				// Maps each of the four range types to its format label. The keys are range types
				// and the values are the format strings.
				_htAssumptionFormat.Add(ecv_RangeType.eRANGE_RANGE_OF_INTEGERS, _sNUMBER);
				_htAssumptionFormat.Add(ecv_RangeType.eRANGE_LIST_OF_TEXT, _sLISTOFTEXT);
				_htAssumptionFormat.Add(ecv_RangeType.eRANGE_LIST_OF_NUMBERS, _sLISTOFNUMBERS);
				_htAssumptionFormat.Add(ecv_RangeType.eRANGE_YES_NO, _sYESNO);
	
				// Each sorter is sized by its list view's current column count, so the columns
				// must already exist (they are added by the designer code) when this runs.
				_ColumnSorter_WSScenarios = new ColumnSorter(lstvwChooseScenarios.Columns.Count);
				_ColumnSorter_WSAssumptions = new ColumnSorter(lstvwChooseAssumptions.Columns.Count);
				_ColumnSorter_SlideShow = new ColumnSorter(lstvwSlideShow.Columns.Count);
				_ColumnSorter_Assumptions = new ColumnSorter(lstvwAssumptionsOut.Columns.Count);
				_ColumnSorter_Indicators = new ColumnSorter(lstvwIndicatorsOut.Columns.Count);
				_ColumnSorter_Charts = new ColumnSorter(lstvwChartsOut.Columns.Count);

				// A System.Timers.Timer raises Elapsed on a worker thread, not the UI thread; that
				// is why its handler marshals back with BeginInvoke.
				this._ToolTipTimer = new System.Timers.Timer();

				this._ToolTipTimer.Elapsed += new System.Timers.ElapsedEventHandler(_ToolTipTimer_Elapsed);
				// 6000 ms is six seconds. With AutoReset false the timer fires once per Start and
				// then stops until it is started again.
				this._ToolTipTimer.Interval = 6000;
				this._ToolTipTimer.AutoReset = false;

				// Run Now is shown only when the tool reports its settings as initialized; the
				// flag is read once here, not updated later.
				this.btnRunNow.Visible = _WebShotsTool.SettingsInitialized;

				this.FormClosed += new FormClosedEventHandler(WebShotsWizard_FormClosed);
			}
			catch(Exception ex)
			{
				CVError.ShowError(this, WSResourceLoader.LoadString("err_Initialize"), ex);
			}	
		}

		/// <summary>
		/// Disposes the logo bitmap so its GDI handle is freed when the form closes. The reference
		/// is set to null so the PictureBox never holds a disposed image, and any exception is
		/// ignored so closing goes on.
		/// </summary>
		private void WebShotsWizard_FormClosed(object sender, FormClosedEventArgs e)
		{
			try
			{
				if (picLogo.Image != null) 
				{
					picLogo.Image.Dispose(); 
					picLogo.Image = null; 
				}
			}
			catch(Exception)
			{ }
		}

		/// <summary>
		/// Builds the grid style for scenario values: a scenario name column 145 px wide and a
		/// default-value column 215 px wide. The column objects are kept in fields so other code
		/// can reach them. On error it reports the failure and returns null.
		/// </summary>
		private System.Windows.Forms.DataGridTableStyle CreateScenarioValueTableStyle ()
		{
			try
			{
				// initialize the scenarioValues col and creat default col style 
			
				this._colItem_Scenario = new DataGridLabelNameColumn(this);
				this._colItem_Scenario.MappingName = "ScenarioName";
				this._colItem_Scenario.HeaderText = "Scenario";
				this._colItem_Scenario.Width = Convert.ToInt32(145);
	
				this._colItem_ScenarioDefaults = new DataGridSetDefaultsColumn(this._FormsMgr);
				this._colItem_ScenarioDefaults.MappingName = "DefaultValueString";
				this._colItem_ScenarioDefaults.HeaderText = "WebShot Default Value";
				this._colItem_ScenarioDefaults.Width = Convert.ToInt32(215);

				DataGridTableStyle sn_TableStyle = new DataGridTableStyle();
				sn_TableStyle.RowHeadersVisible = false;
				sn_TableStyle.GridColumnStyles.Add(_colItem_Scenario);
				sn_TableStyle.GridColumnStyles.Add(_colItem_ScenarioDefaults);
				sn_TableStyle.AllowSorting = true;
				sn_TableStyle.GridLineStyle = DataGridLineStyle.Solid;
				sn_TableStyle.GridLineColor = Color.Gray;

				// The DataGrid applies a table style only when this MappingName matches the name
				// it reports for the bound list, so this string must agree with the data source.
				sn_TableStyle.MappingName = "ScenarioValueCollection";

				return sn_TableStyle;
			}
			catch(System.Exception ex)
			{
				CVError.ShowError(this, WSResourceLoader.LoadString("err_CreateScenarioValueTableStyle"), ex);
				return null;
			}
		}

		/// <summary>
		/// Builds the six-column grid style for web shots: scenario 95, assumption 110, setting 55,
		/// slide show 65, explore 50 and description 110, for 485 px in total. There is no try
		/// block here, so exceptions reach OnLoad's handler.
		/// </summary>
		private System.Windows.Forms.DataGridTableStyle CreateWebShotTableStyle ()
		{
			// initialize the webshots col and creat default col style 
			this._colWebShot_Scenario = new DataGridLabelNameColumn(this);
			this._colWebShot_Scenario.MappingName = "ScenarioName";
			this._colWebShot_Scenario.HeaderText = "Scenario";
			this._colWebShot_Scenario.Width = 95;

			this._colWebShot_Assumption = new DataGridLabelNameColumn(this);
			this._colWebShot_Assumption.MappingName = "AssumptionName";
			this._colWebShot_Assumption.HeaderText = "Assumption";
			this._colWebShot_Assumption.Width = 110;

			this._colWebShot_Setting = new DataGridLabelNameColumn(this);
			this._colWebShot_Setting.MappingName = "SettingString";
			this._colWebShot_Setting.HeaderText = "Setting";
			this._colWebShot_Setting.Width = 55;

			DataGridBoolColumn shotSlideShowCol = new DataGridBoolColumn();
			shotSlideShowCol.MappingName = "SlideShow";
			shotSlideShowCol.HeaderText = "Slide Show";
			shotSlideShowCol.Width = 65;
			// With AllowNull false the check box toggles only between true and false, with no
			// indeterminate third state.
			shotSlideShowCol.AllowNull = false;

			DataGridBoolColumn shotExploreCol = new DataGridBoolColumn();
			shotExploreCol.MappingName = "Explore";
			shotExploreCol.HeaderText = "Explore";
			shotExploreCol.Width  = 50;
			shotExploreCol.AllowNull = false;

			// The description column gets the forms manager, this form and the shared tooltip, so
			// it can work with the form's tooltip.
			DataGridDescriptionColumn shotDescriptionCol = new DataGridDescriptionColumn(this._FormsMgr, this, this.tooltipWebShots);
			shotDescriptionCol.MappingName = "Description";
			shotDescriptionCol.HeaderText = "Description";
			shotDescriptionCol.Width = 110;

			DataGridTableStyle ws_TableStyle = new DataGridTableStyle();
			ws_TableStyle.RowHeadersVisible = false;

			ws_TableStyle.GridColumnStyles.Add(this._colWebShot_Scenario);
			ws_TableStyle.GridColumnStyles.Add(this._colWebShot_Assumption);
			ws_TableStyle.GridColumnStyles.Add(this._colWebShot_Setting);
			ws_TableStyle.GridColumnStyles.Add(shotSlideShowCol);
			ws_TableStyle.GridColumnStyles.Add(shotExploreCol);
			ws_TableStyle.GridColumnStyles.Add(shotDescriptionCol);
			ws_TableStyle.AllowSorting = true;
			ws_TableStyle.GridLineStyle = DataGridLineStyle.Solid;
			ws_TableStyle.GridLineColor = Color.Gray;

			// Must match the bound web-shots list's name for the DataGrid to use this style.
			ws_TableStyle.MappingName = "WebShotsCollection";

			return ws_TableStyle;
		}
		#endregion // Private Methods

		#region Properties - public 

		/// <summary>
		/// Read-only access to the analysis this wizard works on; there is no setter.
		/// </summary>
		public RenmeLix.Analysis.ICVAnalysis Analysis
		{
			get { return _Analysis; }
		}

		#endregion // Properties

		#region Event Handling

		/// <summary>
		/// Replaces the base OnLoad without calling it. Table styles are added before
		/// PopulateControls so they are in place when the grids get their data.
		/// </summary>
		protected override void OnLoad(System.EventArgs e)
		{
			try
			{
				this.dgChooseWebShots.TableStyles.Add(CreateWebShotTableStyle()); 
				this.dgScenarioValues.TableStyles.Add(CreateScenarioValueTableStyle());
	
				// If the map units test fails, a warning is shown and Close is requested. The
				// method still goes on to populate controls and set _bHasLoaded, because Close
				// does not end this call.
				if (!TestMapUnits())
				{
					RenmeLix.BasicUI.MessageBox.Show(this, WSResourceLoader.CreateString("msg_msg_IncompatibleMapUnits", System.Environment.NewLine), WSResourceLoader.LoadString("msg_title_IncompatibleMapUnits"), System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Warning, System.Windows.Forms.MessageBoxDefaultButton.Button1);
					this.Close();
				}

				PopulateControls();
				SetHelp();
				// Set only after every step above has completed without throwing.
				_bHasLoaded = true;
			}
			catch(Exception ex)
			{
				CVError.ShowError(this, WSResourceLoader.LoadString("err_Onload"), ex);
			}
		}
		
		/// <summary>
		/// Opens help for _HelpTopic, which SetHelp refreshes on load and after each page change.
		/// </summary>
		private void btnHelp_Click(object sender, System.EventArgs e)
		{
			OnHelp(_HelpTopic);
		}
		
		/// <summary>
		/// Saves the analysis settings and closes without running the finish steps; any progress
		/// bar shown while saving is hidden first.
		/// </summary>
		private void btnSaveExit_Click(object sender, System.EventArgs e)
		{
			SaveAnalysisSettings();
			RenmeLix.BasicUI.ProgressBar.HideProgressBar();
			this.Close();	
		}
		
		/// <summary>
		/// Runs after each page change. It raises the header icon again, because the new page can
		/// cover it, and moves focus to the right navigation button.
		/// </summary>
		private void wzdWebShots_AfterPageSelect(object sender, System.EventArgs e)
		{
			this.pctIcon.BringToFront();
			// next button is in focus by default, but not on last page -- finish button should
			// steal the focus from the last page
			if (this.wzdWebShots.SelectedPage == this.wzdFinishPage)
			{
				// The navigation buttons are found by control name among the wizard's direct
				// children. If no name matches, focus is left where it was.
				foreach (Control ctl in this.wzdWebShots.Controls)
				{
					if (ctl.Name == "finishButton")
					{
						ctl.Focus();
						break;
					}
				}

				// Records that the user has reached the finish page at least once; the flag is not
				// reset here.
				_finishDisplayed = true;
				
			}
			else if (_bNavigateForward)
			{
				foreach (Control ctl in this.wzdWebShots.Controls)
				{
					if (ctl.Name == "nextButton")
					{
						ctl.Focus();
						break;
					}
				}
			}
			else
			{
				foreach (Control ctl in this.wzdWebShots.Controls)
				{
					if (ctl.Name == "backButton")
					{
						ctl.Focus();
						break;
					}
				}
			}
			
			SetHelp();
		}
		
		/// <summary>
		/// The page being left is processed only when a Next or Back click set _bNewPage just
		/// before. The flag is then cleared, so a page change that does not come from those buttons
		/// skips processing. The cancel args are passed on so processing can stop the move.
		/// </summary>
		private void wzdWebShots_BeforePageSelect(object sender, WizardPageCancelEventArgs e)
		{
			if (_bNewPage)
			{
				ProcessCurrentWizardPage(e);
			}
		
			_bNewPage = false;
			
		}

		/// <summary>
		/// If validation fails, nothing more runs and the wizard stays on the finish page. If
		/// validation passes, settings are saved before processing runs, so they are kept even when
		/// processing fails.
		/// </summary>
		private void wzdWebShots_FinishButtonClick(object sender, System.EventArgs e)
		{
			bool	bRetVal = false;

			// get data from last page (p13)
			ExtractData_Page14();

			// validates page(p13) and if required info absent will keep the user on the finish page
			bRetVal = ValidatePage_14_Finish();

			if (bRetVal)
			{
				SaveAnalysisSettings();
				if(ProcessWebShots())
				{
					if(_WebShotsData.OpenWebShots)
					{
						string sWebShotFolder = null;
						string sIndexPage = null;

						// The index page is the title folder inside the output folder, e.g. folder
						// C:\Out and title Trip give C:\Out\Trip\index.htm.
						sWebShotFolder = Path.Combine(_WebShotsData.WebShotsFolder, _WebShotsData.WebShotsTitle);
						sIndexPage = Path.Combine(sWebShotFolder, "index.htm");
						// Process.Start looks up IExplore.exe by name and passes the index path as
						// its argument.
						Process.Start( "IExplore.exe", sIndexPage );
					}
					RenmeLix.BasicUI.ProgressBar.HideProgressBar();

					// DialogResult is set before Close so a caller using ShowDialog receives OK.
					DialogResult = DialogResult.OK;
					Close();
				}
				else
				{
					// When processing fails, the form is shown again and stays open so the user
					// can change settings.
					base.Show();	
					return;
				}
			}
		}
		
		/// <summary>
		/// Next and Back set the same flags except the direction. BeforePageSelect, which runs
		/// after this, relies on _bNewPage being true here.
		/// </summary>
		private void wzdWebShots_NextButtonClick(object sender, ActiproSoftware.Wizard.WizardPageCancelEventArgs e)
		{
			_autoAddDefaultUseValues = true;
			_bNewPage = true;
			_bNavigateForward = true;
		}

		private void wzdWebShots_BackButtonClick(object sender, WizardPageCancelEventArgs e)
		{
			_autoAddDefaultUseValues = true;
			_bNewPage = true;
			_bNavigateForward = false;
		}

		/// <summary>
		/// Runs on a timer thread. BeginInvoke posts the tooltip reset to the UI thread, which owns
		/// the control, and does not wait for it to finish.
		/// </summary>
		private void _ToolTipTimer_Elapsed(object sender, System.Timers.ElapsedEventArgs e)
		{
			this.BeginInvoke(new MethodInvoker(delegate { tooltipWebShots.SetToolTip(dgScenarioValues, ""); }));
		}

		/// <summary>
		/// Sorts by the clicked column, using the comparer the sorter returns for that column
		/// index.
		/// </summary>
		private void lstvwChooseScenarios_ColumnClick(object sender, System.Windows.Forms.ColumnClickEventArgs e)
		{
			SortListView(lstvwChooseScenarios, _ColumnSorter_WSScenarios.GetComparer(e.Column));
		}

		/// <summary>
		/// Both scenario and assumption lists share the ListViewCheck logic and pass themselves as
		/// the list.
		/// </summary>
		private void lstvwChooseScenarios_ItemCheck(object sender, System.Windows.Forms.ItemCheckEventArgs e)
		{
			ListViewCheck((ListView) sender, e);
		}

        /// <summary>
        /// Clears the tooltip when focus leaves, so the text for the last selection does not linger
        /// over the list.
        /// </summary>
        private void lstvwChooseScenarios_Leave(object sender, EventArgs e)
        {
            tooltipWebShots.SetToolTip(this.lstvwChooseScenarios, "");
        }

		private void lstvwChooseScenarios_SelectedIndexChanged(object sender, System.EventArgs e)
		{
			SetListViewToolTip((ListView) sender);
		}

		private void lstvwChooseAssumptions_ColumnClick(object sender, System.Windows.Forms.ColumnClickEventArgs e)
		{
			SortListView(lstvwChooseAssumptions, _ColumnSorter_WSAssumptions.GetComparer(e.Column));
		}

		private void lstvwChooseAssumptions_ItemCheck(object sender, System.Windows.Forms.ItemCheckEventArgs e)
		{
			ListViewCheck((ListView) sender, e);
		}

        private void lstvwChooseAssumptions_Leave(object sender, EventArgs e)
        {
            tooltipWebShots.SetToolTip(this.lstvwChooseAssumptions, "");
        }

        private void lstvwChooseAssumptions_SelectedIndexChanged(object sender, EventArgs e)
        {
            SetListViewToolTip((ListView) sender);
        }

        #region Page 4

        private void lstvwAffectedComponents_ColumnClick(object sender, System.Windows.Forms.ColumnClickEventArgs e)
		{
			// This list takes its comparer from _ColumnSorter_SlideShow, which was sized by
			// lstvwSlideShow's column count.
			SortListView(lstvwAffectedComponents, _ColumnSorter_SlideShow.GetComparer(e.Column));
		}

		/// <summary>
		/// With exactly one item selected, the tooltip shows that item's Tag as text.
		/// Convert.ToString turns a null Tag into an empty string. With no selection or several
		/// selections the tooltip is cleared.
		/// </summary>
		private void lstvwAffectedComponents_SelectedIndexChanged(object sender, System.EventArgs e)
		{
			ListViewItem  lvItem;

			if(lstvwAffectedComponents.SelectedItems.Count == 1)
			{
				lvItem = lstvwAffectedComponents.SelectedItems[0];
				tooltipWebShots.SetToolTip(lstvwAffectedComponents, Convert.ToString(lvItem.Tag));			
			}
			else
			{
				tooltipWebShots.SetToolTip(lstvwAffectedComponents, "");
			}
		}

		/// <summary>
		/// Moves the selected value one place down by removing it and reinserting it at its old
		/// index plus one. For A,B,C with B selected, removing B gives A,C, and inserting at 2
		/// gives A,C,B. It relies on one item being selected and not being the last, otherwise the
		/// index lookup or the Insert is out of range.
		/// </summary>
		private void btnShiftDown_Click(object sender, System.EventArgs e)
		{
			ListViewItem  lvItem = lstvwUseValues.SelectedItems[0];
			int iIndex = lvItem.Index;
			lstvwUseValues.Items.Remove(lvItem);
			lstvwUseValues.Items.Insert(iIndex+1, lvItem); 
			// Selection is set again on the moved item, so it stays highlighted and a second click
			// keeps moving it.
			lvItem.Selected = true;
			ResetUpDownButtons();
		}

		private void btnShiftLeft_Click(object sender, System.EventArgs e)
		{
			RemoveOption();
		}

		private void btnShiftRight_Click(object sender, System.EventArgs e)
		{
			FilterNewValues();
			AddOption();
		}

		/// <summary>
		/// Moves the selected value one place up. For A,B,C with B selected, removing B gives A,C,
		/// and inserting at 0 gives B,A,C. The first item cannot move, since its index minus one is
		/// -1.
		/// </summary>
		private void btnShiftUp_Click(object sender, System.EventArgs e)
		{
			ListViewItem  lvItem = lstvwUseValues.SelectedItems[0];
			int iIndex = lvItem.Index;
			lstvwUseValues.Items.Remove(lvItem);
			lstvwUseValues.Items.Insert(iIndex-1, lvItem); 
			lvItem.Selected = true;
			ResetUpDownButtons();
		}
		#endregion

		private void dgScenarioValues_Leave(object sender, EventArgs e)
		{
			this.dgScenarioValues.Refresh();
		}

		#endregion // Event Handling
	}
}
