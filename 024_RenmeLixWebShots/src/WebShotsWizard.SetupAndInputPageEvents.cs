/*
 * Sets up and wires the WebShots wizard form. Initialize fills the pages' captions, control text,
 * button images and tooltips from WSResourceLoader, then creates the shared data object, the
 * format table, the column sorters and the tooltip timer. OnLoad attaches the two DataGrid table
 * styles, checks the map units, populates the controls and sets help. Navigation is coordinated
 * through flags: the Next and Back click handlers set _bNewPage and _bNavigateForward,
 * BeforePageSelect processes the page being left only when _bNewPage is set, and AfterPageSelect
 * moves focus to the matching wizard button. The remaining handlers sort, reorder and move list
 * view items and keep tooltips in step with the pointer and the selection.
 */
namespace RenmeLix.WebShots
{
	using System;
    using System.Collections;
	using System.ComponentModel;
	using System.Drawing;
    using System.Drawing.Imaging;
    using System.IO;
	using System.Windows.Forms;

	using RenmeLix.Utility;
    using RenmeLix.Analysis;
    using RenmeLix.AnalysisUI;
    using RenmeLix.BasicUI;
    using RenmeLix.Extensions;
    using RenmeLix.Map;
    using RenmeLix.Maps;
    using RenmeLix.Scenarios;

    using ESRI.ArcGIS.Carto;
    using ESRI.ArcGIS.esriSystem;
    using ESRI.ArcGIS.Display;
    using ESRI.ArcGIS.Framework;
    using ESRI.ArcGIS.Geometry;

    /// <summary>
	/// Wizard for managing the WebShots.
	/// </summary>
	public partial class WebShotsWizard : System.Windows.Forms.Form
	{
        /// <summary>
        /// Runs the setup of the form in a fixed order: general look first, then each page's
        /// localized text, then the data objects, sorters and timer. Everything sits in one try
        /// block, so a failure at any step skips every later step, including creation of
        /// _WebShotsData and the hookup of the FormClosed handler.
        /// </summary>
        private void Initialize()
        {
            try
            {
                #region General Setup

                // Set the form's icon per request.

                this.Icon = WSResourceLoader.LoadIcon("CV.ico");
                this.BackColor = WSResourceLoader.GetColor("formbg");
                // The wizard control takes the form's colour just loaded, so both share one
                // resource colour.
                this.wzdWebShots.BackColor = this.BackColor;

                // Set the various buttons.

                btnHelp.Image = WSResourceLoader.LoadBitmap("Web_Images.Help-16.gif");
                this.tooltipWebShots.SetToolTip(this.btnHelp, WSResourceLoader.LoadString("tip_btnHelp"));

                // Addd WebShots logo.

                pctIcon.Image = WSResourceLoader.LoadBitmap("images.GlobeCamera_B-32.gif");
                // Raises the logo above its sibling controls; AfterPageSelect repeats this on
                // every page change.
                pctIcon.BringToFront();

                // Setup header image on wizard.

                wzdWebShots.HeaderImage = WSResourceLoader.LoadBitmap("images.45x45_new.gif");

                // Repair color issue with images on the panels.

                foreach (Control cPanel in this.Controls)
                {
                    // Only the form's direct children are tested, so controls nested inside
                    // panels, group boxes or wizard pages are not reached by this loop; only
                    // top-level track bars, radio buttons, labels, check boxes and group boxes
                    // become transparent.
                    if (cPanel is TrackBar || cPanel is RadioButton || cPanel is Label || cPanel is CheckBox || cPanel is GroupBox)
                    {
                        cPanel.BackColor = Color.Transparent;
                    }
                }

                #endregion

                #region Page 0-Welcome Setup

                // Localize the page intro text on the various wizard pages.

                wzdWelcomePage.PageCaption = WSResourceLoader.LoadString("title_p0_Caption");
                wzdWelcomePage.PageDescription = WSResourceLoader.LoadString("title_p0_Description");
                wzdWelcomePage.PageTitleBarText = WSResourceLoader.LoadString("title_p0_TitleBar");

                // Localize the page content.

                lblWelcomeImage.Image = WSResourceLoader.LoadBitmap("images.Information_16.gif");
                lblWelcomeWarningImage.Image = WSResourceLoader.LoadBitmap("images.Exclamation-16.gif");

                // LoadControlText receives a key prefix and the controls whose text it sets;
                // several pages below call it with their own prefix, such as str_p1_ or str_p13_.
                this.LoadControlText("str_p0_", new object[] {
                    this.lblWelcomeDescription,
                    this.lblWelcomeWarning});

                #endregion

                #region Page 1-Select Scenarios Setup

                // Localize the page intro text on the various wizard pages.

                this.wzdChooseScenarios.PageCaption = WSResourceLoader.LoadString("title_p1_Caption");
                this.wzdChooseScenarios.PageTitleBarText = WSResourceLoader.LoadString("title_p1_TitleBar");

                // Localize the page content.

                this.chSelectScenario.Text = WSResourceLoader.LoadString("str_p1_chSelectScenario");

                this.LoadControlText("str_p1_", new object[] {
                    this.lblChooseScenarios
                    });

                #endregion

                #region Page 2-Select Assumptions Setup

                // Localize the page intro text on the various wizard pages.

                this.wzdChooseAssumptions.PageCaption = WSResourceLoader.LoadString("title_p2_Caption");
                this.wzdChooseAssumptions.PageTitleBarText = WSResourceLoader.LoadString("title_p2_TitleBar");

                // Localize the page content.

                this.chSelectAssumption.Text = WSResourceLoader.LoadString("str_p2_chSelectAssumption");

                this.LoadControlText("str_p2_", new object[] {
                    this.lblChooseAssumptions1,
                    this.lblChooseAssumptions2
                    });

                #endregion

                #region Page 3-Select Affected Components Setup

                // Localize the page intro text on the various wizard pages.

                this.wzdAffectedComponents.PageCaption = WSResourceLoader.LoadString("title_p3_Caption");
                this.wzdAffectedComponents.PageDescription = WSResourceLoader.LoadString("title_p3_Description");
                this.wzdAffectedComponents.PageTitleBarText = WSResourceLoader.LoadString("title_p3_TitleBar");

                // Localize the page content.

                this.chElementCategory.Text = WSResourceLoader.LoadString("str_p3_chElementCategory");
                this.chElementName.Text = WSResourceLoader.LoadString("str_p3_chElementName");
                this.chElementType.Text = WSResourceLoader.LoadString("str_p3_chElementType");

                // The check box is localized through the same page prefix as the two labels.
                this.LoadControlText("str_p3_", new object[] {
                    this.lblAffectedComponents,
                    this.lblReturnToPreviousPage,
                    this.chkbxIncludeAffected});

                #endregion

                #region Page 4-Set Assumption Values Setup

                // Localize the page intro text on the various wizard pages.

                this.wzdSetValues.PageCaption = WSResourceLoader.LoadString("title_p4_Caption");
                this.wzdSetValues.PageDescription = WSResourceLoader.LoadString("title_p4_Description");
                this.wzdSetValues.PageTitleBarText = WSResourceLoader.LoadString("title_p4_TitleBar");

                // Set the button images.

                this.btnShiftRight.Image = WSResourceLoader.LoadBitmap("images.ArrowRight-16.gif");
                // These four buttons act on the value lists of this page: right adds a filtered
                // value, left removes one, and up and down reorder lstvwUseValues (see the
                // btnShift handlers near the end).
                this.btnShiftLeft.Image = WSResourceLoader.LoadBitmap("images.ArrowLeft-16.gif");
                this.btnShiftUp.Image = WSResourceLoader.LoadBitmap("images.ArrowUp-16.gif");
                this.btnShiftDown.Image = WSResourceLoader.LoadBitmap("images.ArrowDown-16.gif");
                this.tooltipWebShots.SetToolTip(this.btnShiftRight, WSResourceLoader.LoadString("tip_btnShiftRight"));
                this.tooltipWebShots.SetToolTip(this.btnShiftLeft, WSResourceLoader.LoadString("tip_btnShiftLeft"));
                this.tooltipWebShots.SetToolTip(this.btnShiftUp, WSResourceLoader.LoadString("tip_btnShiftUp"));
                this.tooltipWebShots.SetToolTip(this.btnShiftDown, WSResourceLoader.LoadString("tip_btnShiftDown"));

                // Localize the page content.

                this.LoadControlText("str_p4_", new object[] {
                    this.lblFormat,
                    this.lblDefault,
                    this.lblMin,
                    this.lblMax,
                    this.lblUnits,
                    this.grpbxAssumptionProps,
                    this.lblDecimals,
                    this.lblAssumption,
                    this.grpbxDiscreteValues,
                    this.lblDiscreteValues,
                    this.lblAvailableValues,
                    this.lblWebShotValues,
                    this.grpbxScenarioValues                    
                });

                #endregion

                #region Page 5-Select WebShots Setup

                // Localize the page intro text on the various wizard pages.

                this.wzdChooseWebShots.PageCaption = WSResourceLoader.LoadString("title_p5_Caption");
                this.wzdChooseWebShots.PageDescription = WSResourceLoader.LoadString("title_p5_Description");
                this.wzdChooseWebShots.PageTitleBarText = WSResourceLoader.LoadString("title_p5_TitleBar");

                // Localize the page content.

                this.LoadControlText("str_p5_", new object[] {
                    this.lblExplore,
                    this.lblExploreDesc,
                    this.lblSlideShow,
                    this.lblSlideShowDesc
                });

                #endregion

                #region Page 6-Set WebShots Order Setup

                // Localize the page intro text on the various wizard pages.

                this.wzdSlideShowOrder.PageCaption = WSResourceLoader.LoadString("title_p6_Caption");
                this.wzdSlideShowOrder.PageDescription = WSResourceLoader.LoadString("title_p6_Description");
                this.wzdSlideShowOrder.PageTitleBarText = WSResourceLoader.LoadString("title_p6_TitleBar");

                // Set the button images.

                this.btnShowOrderUp.Image = WSResourceLoader.LoadBitmap("images.ArrowUp-16.gif");
                // Pages 6 to 9 reuse the same arrow images for their up and down buttons.
                this.btnShowOrderDown.Image = WSResourceLoader.LoadBitmap("images.ArrowDown-16.gif");
                this.tooltipWebShots.SetToolTip(this.btnShowOrderUp, WSResourceLoader.LoadString("tip_btnShowOrderUp"));
                this.tooltipWebShots.SetToolTip(this.btnShowOrderDown, WSResourceLoader.LoadString("tip_btnShowOrderDown"));

                // Localize the site column headers.

                this.chScenario.Text = WSResourceLoader.LoadString("str_p6_chScenario");
                this.chAssumption.Text = WSResourceLoader.LoadString("str_p6_chAssumption");
                this.chSetting.Text = WSResourceLoader.LoadString("str_p6_chSetting");

                // Localize the slideshow title textbox and label.

                this.LoadControlText("str_p6_", new object[] {
                    this.lblSlideShowTitle,
                    this.lblArrowInstructions
                });

                #endregion

                #region Page 7-Report Assumptions Setup

                // Localize the page intro text on the various wizard pages.

                this.wzdReportAssumptions.PageCaption = WSResourceLoader.LoadString("title_p7_Caption");
                this.wzdReportAssumptions.PageDescription = WSResourceLoader.LoadString("title_p7_Description");
                this.wzdReportAssumptions.PageTitleBarText = WSResourceLoader.LoadString("title_p7_TitleBar");

                // Set the button images.

                this.btnAssumptionUp.Image = WSResourceLoader.LoadBitmap("images.ArrowUp-16.gif");
                this.btnAssumptionDown.Image = WSResourceLoader.LoadBitmap("images.ArrowDown-16.gif");
                this.btnAssumptionPromote.Image = WSResourceLoader.LoadBitmap("images.PromoteCheck-16.gif");
                this.tooltipWebShots.SetToolTip(this.btnAssumptionUp, WSResourceLoader.LoadString("tip_btnAssumptionUp"));
                this.tooltipWebShots.SetToolTip(this.btnAssumptionDown, WSResourceLoader.LoadString("tip_btnAssumptionDown"));
                this.tooltipWebShots.SetToolTip(this.btnAssumptionPromote, WSResourceLoader.LoadString("tip_btnAssumptionPromote"));

                // Localize the assumption column headers.

                this.chAssumptionName.Text = WSResourceLoader.LoadString("str_p7_chAssumptionName");
                this.chAssumptionCategory.Text = WSResourceLoader.LoadString("str_p7_chAssumptionCategory");

                // Localize the header assigned to the Report Assumptions rich text box.

                this.rtbAssumptionsOut.Text = "";
                // Text is cleared before the resource string is assigned as RTF; RichTextBox.Rtf
                // throws ArgumentException for text that is not valid RTF, which would land in the
                // catch below and skip the rest of Initialize.
                this.rtbAssumptionsOut.Rtf = WSResourceLoader.LoadString("str_p7_rtbAssumptionsOut");

                #endregion

                #region Page 8-Report Inidicators Setup

                // Localize the page intro text on the various wizard pages.

                this.wzdReportIndicators.PageCaption = WSResourceLoader.LoadString("title_p8_Caption");
                this.wzdReportIndicators.PageDescription = WSResourceLoader.LoadString("title_p8_Description");
                this.wzdReportIndicators.PageTitleBarText = WSResourceLoader.LoadString("title_p8_TitleBar");

                // Set the button images.

                this.btnIndicatorUp.Image = WSResourceLoader.LoadBitmap("images.ArrowUp-16.gif");
                this.btnIndicatorDown.Image = WSResourceLoader.LoadBitmap("images.ArrowDown-16.gif");
                this.btnIndicatorPromote.Image = WSResourceLoader.LoadBitmap("images.PromoteCheck-16.gif");
                this.tooltipWebShots.SetToolTip(this.btnIndicatorUp, WSResourceLoader.LoadString("tip_btnIndicatorUp"));
                this.tooltipWebShots.SetToolTip(this.btnIndicatorDown, WSResourceLoader.LoadString("tip_btnIndicatorDown"));
                this.tooltipWebShots.SetToolTip(this.btnIndicatorPromote, WSResourceLoader.LoadString("tip_btnIndicatorPromote"));

                // Localize the indicator column headers.

                this.chIndicatorName.Text = WSResourceLoader.LoadString("str_p8_chIndicatorName");
                this.chIndicatorCategory.Text = WSResourceLoader.LoadString("str_p8_chIndicatorCategory");

                // Localize the header assigned to the Report Indicators rich text box.

                this.LoadControlText("str_p8_", new object[] {
                    this.lblIndicatorsOut
                });

                #endregion

                #region Page 9-Report Charts Setup

                // Localize the page intro text on the various wizard pages.

                this.wzdReportCharts.PageCaption = WSResourceLoader.LoadString("title_p9_Caption");
                this.wzdReportCharts.PageDescription = WSResourceLoader.LoadString("title_p9_Description");
                this.wzdReportCharts.PageTitleBarText = WSResourceLoader.LoadString("title_p9_TitleBar");

                // Set the button images.

                this.btnChartUp.Image = WSResourceLoader.LoadBitmap("images.ArrowUp-16.gif");
                this.btnChartDown.Image = WSResourceLoader.LoadBitmap("images.ArrowDown-16.gif");
                this.btnChartPromote.Image = WSResourceLoader.LoadBitmap("images.PromoteCheck-16.gif");
                // The chart up and down buttons share the tooltip strings of the assumption
                // buttons; only the promote button has a chart-specific key.
                this.tooltipWebShots.SetToolTip(this.btnChartUp, WSResourceLoader.LoadString("tip_btnAssumptionUp"));
                this.tooltipWebShots.SetToolTip(this.btnChartDown, WSResourceLoader.LoadString("tip_btnAssumptionDown"));
                this.tooltipWebShots.SetToolTip(this.btnChartPromote, WSResourceLoader.LoadString("tip_btnChartPromote"));

                // Localize the chart column headers.

                this.chChartName.Text = WSResourceLoader.LoadString("str_p9_chChartName");

                // Localize the header assigned to the Report Charts rich text box.

                this.LoadControlText("str_p9_", new object[] {
                    this.lblChartsOut
                });

                #endregion

                #region Page 10-Descriptions Setup

                // Localize the page intro text on the various wizard pages.

                this.wzdDescriptions.PageCaption = WSResourceLoader.LoadString("title_p10_Caption");
                this.wzdDescriptions.PageDescription = WSResourceLoader.LoadString("title_p10_Description");
                this.wzdDescriptions.PageTitleBarText = WSResourceLoader.LoadString("title_p10_TitleBar");

                // Set the tab column backcolors.

                foreach (TabPage tabPage in this.tabDescriptions.TabPages)
                {
                    // Only the tab pages of tabDescriptions get the system control colour.
                    tabPage.BackColor = System.Drawing.SystemColors.Control;
                }

                #endregion

                #region Page 12-Link to Reports Setup

                // Localize the page intro text on the various wizard pages.

                this.wzdLink2Reports.PageCaption = WSResourceLoader.LoadString("title_p12_Caption");
                this.wzdLink2Reports.PageDescription = WSResourceLoader.LoadString("title_p12_Description");
                this.wzdLink2Reports.PageTitleBarText = WSResourceLoader.LoadString("title_p12_TitleBar");

                // Set the button image.

                this.btnBrowseReportsFolder.Image = WSResourceLoader.LoadBitmap("images.FolderReports-16.gif");

                // Localize the column headers.

                this.chReport.Text = WSResourceLoader.LoadString("str_p12_chReport");
                this.chDirectory.Text = WSResourceLoader.LoadString("str_p12_chDirectory");

                // Set the button's tooltip.

                this.tooltipWebShots.SetToolTip(this.btnBrowseReportsFolder, WSResourceLoader.LoadString("tip_btnBrowseReportsFolder"));

                // Localize the controls.

                this.LoadControlText("str_p12_", new object[]{
                    this.rdoNoReportsLink,
                    this.rdoReportsLink,
                    this.lblLinkToReports,
                    this.lblBrowseReportsFolder});

                #endregion

                #region Page 14-Create WebShots Setup (Part 1)

                // The finish page takes its caption, description and title bar from the title_p13
                // keys, the same page number as the str_p13_ text loaded below.
                this.wzdFinishPage.PageCaption = WSResourceLoader.LoadString("title_p13_Caption");
                this.wzdFinishPage.PageDescription = WSResourceLoader.LoadString("title_p13_Description");
                this.wzdFinishPage.PageTitleBarText = WSResourceLoader.LoadString("title_p13_TitleBar");

                #endregion

                #region Initialize Settings From Settings File

                #region Page 13-Create WebShots Setup (Part 2)

                // Default logo if no new settings are being imported.

                this.chkAddGraphic.Checked = false;
                // Calling the handler directly with null sender and args brings the logo controls
                // into line with the unchecked state; the handler therefore must not rely on its
                // arguments.
                this.chkAddGraphic_CheckedChanged(null, null);

                // The author, title, date option, logo and open-after-build controls of the final
                // page all share the str_p13_ prefix.
                this.LoadControlText("str_p13_", new object[] {
                    this.lblWebShotsAuthor,
                    this.lblWebShotsTitle,
                    this.chkbxIncludeDateTime,
                    this.btnSelectLogo,
                    this.txtbxLogoTitle,
                    this.grpbxLogo,
                    this.chkAddGraphic,
                    this.lblLogoTitle,
                    this.lblLogoURL,
                    this.txtbxLogoURL,
                    this.chkbxOpenWebShots,
                    this.lblMapQuality
                    });

                #endregion

                #endregion

                // Initialize the WebShots top level settings.

                _WebShotsData = new WebShotsData(this);

                // Add the predefined text assumption ys names and types to the helper hashtable.

                _htAssumptionFormat.Add(ecv_RangeType.Continuous, _sNUMBER);
                // Together with the Continuous entry above, this maps each range type to its
                // display text. Hashtable.Add throws ArgumentException on a duplicate key, so
                // running Initialize a second time on the same form would fail here and skip
                // everything after it.
                _htAssumptionFormat.Add(ecv_RangeType.ChoiceString, _sLISTOFTEXT);
                _htAssumptionFormat.Add(ecv_RangeType.ChoiceNumber, _sLISTOFNUMBERS);
                _htAssumptionFormat.Add(ecv_RangeType.ChoiceBoolean, _sYESNO);

                // Initialize misc objects.

                _ColumnSorter_WSScenarios = new ColumnSorter(lstvwChooseScenarios.Columns.Count);
                // Each sorter is sized from its list's column count, so these lines need the
                // designer columns to exist already. The sorter built from lstvwSlideShow is also
                // the one used for column clicks on lstvwAffectedComponents.
                _ColumnSorter_WSAssumptions = new ColumnSorter(lstvwChooseAssumptions.Columns.Count);
                _ColumnSorter_SlideShow = new ColumnSorter(lstvwSlideShow.Columns.Count);
                _ColumnSorter_Assumptions = new ColumnSorter(lstvwAssumptionsOut.Columns.Count);
                _ColumnSorter_Indicators = new ColumnSorter(lstvwIndicatorsOut.Columns.Count);
                _ColumnSorter_Charts = new ColumnSorter(lstvwChartsOut.Columns.Count);

                // Setup the timer to stop display of tooltips after a specified amount of time.

                _ToolTipTimer = new System.Timers.Timer();
                // When it fires, the handler clears the scenario grid's tooltip. With a 6000 ms
                // interval and AutoReset false it fires once per Start, six seconds after the
                // call; nothing in Initialize starts it.
                _ToolTipTimer.Elapsed += new System.Timers.ElapsedEventHandler(_ToolTipTimer_Elapsed);
                _ToolTipTimer.Interval = 6000;
                _ToolTipTimer.AutoReset = false;

                // Set the Cancel/Run Now Button Appropriately

                btnRunNow.Visible = _WebShotsTool.SettingsInitialized;

                // Attached as the last step, so if an earlier step threw, the logo bitmap is not
                // released on close.
                this.FormClosed += new FormClosedEventHandler(WebShotsWizard_FormClosed);
  
            }
            catch (Exception ex)
            {
                // Reports the failure with a localized message; the form stays open in whatever
                // state it had reached.
                CVError.ShowError(this, WSResourceLoader.LoadString("err_Initialize"), ex);
            }
        }

        #region Form Events

        /// <summary>
        /// Releases the logo bitmap held by picLogo when the form closes and clears the reference,
        /// so the PictureBox no longer points at a disposed image. Any exception is swallowed, so
        /// closing always completes.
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
            catch (Exception) { }

        }

        #endregion

        /// <summary>
        /// Builds the style for dgScenarioValues with two columns: the scenario name (width 145)
        /// and its WebShot default (width 215). The order matters because
        /// dgScenarioValues_MouseMove addresses them as columns 0 and 1, and the column objects are
        /// kept in fields so that handler can read their label tables. The grid uses the style only
        /// when its bound list name matches ScenarioValueCollection. On an exception it shows a
        /// message and returns null.
        /// </summary>
        private System.Windows.Forms.DataGridTableStyle CreateScenarioValueTableStyle()
        {
            try
            {
                this._colItem_Scenario = new DataGridLabelNameColumn(this);
                this._colItem_Scenario.MappingName = "ScenarioName";
                this._colItem_Scenario.HeaderText = "Scenario";
                this._colItem_Scenario.Width = Convert.ToInt32(145);

                // Create the default value discrete column.

                this._colItem_ScenarioDefaults = new DataGridSetDefaultsColumn(_FormsMgr);
                this._colItem_ScenarioDefaults.MappingName = "DefaultValueString";
                this._colItem_ScenarioDefaults.HeaderText = "WebShot Default Value";
                this._colItem_ScenarioDefaults.Width = Convert.ToInt32(215);

                return new System.Windows.Forms.DataGridTableStyle
                {
                    RowHeadersVisible = false,
                    GridColumnStyles = 
					{
                        this._colItem_Scenario,
                        this._colItem_ScenarioDefaults
					},
                    AllowSorting = true,
                    GridLineStyle = DataGridLineStyle.Solid,
                    GridLineColor = Color.Gray,
                    MappingName = "ScenarioValueCollection"
                };

            }
            catch (Exception ex)
            {
                CVError.ShowError(this, WSResourceLoader.LoadString("err_CreateScenarioValueTableStyle"), ex);
            }
            return null;
        }

        /// <summary>
        /// Builds the six-column style for dgChooseWebShots, bound by the name WebShotsCollection:
        /// three label columns kept in fields, two check box columns for Slide Show and Explore,
        /// and a description column that is given the forms manager, this form and the shared
        /// tooltip. It has no try block, so an exception reaches its caller, OnLoad, whose catch
        /// reports it.
        /// </summary>
        private System.Windows.Forms.DataGridTableStyle CreateWebShotTableStyle()
        {
            // Local assignments.

            _colWebShot_Scenario = new DataGridLabelNameColumn(this);
            _colWebShot_Scenario.MappingName = "ScenarioName";
            _colWebShot_Scenario.HeaderText = "Scenario";
            _colWebShot_Scenario.Width = 95;

            _colWebShot_Assumption = new DataGridLabelNameColumn(this);
            _colWebShot_Assumption.MappingName = "AssumptionName";
            _colWebShot_Assumption.HeaderText = "Assumption";
            _colWebShot_Assumption.Width = 110;

            _colWebShot_Setting = new DataGridLabelNameColumn(this);
            _colWebShot_Setting.MappingName = "SettingString";
            _colWebShot_Setting.HeaderText = "Setting";
            _colWebShot_Setting.Width = 55;

            System.Windows.Forms.DataGridBoolColumn colWebSHot_SlideShow = new DataGridBoolColumn();
            colWebSHot_SlideShow.MappingName = "SlideShow";
            colWebSHot_SlideShow.HeaderText = "Slide Show";
            colWebSHot_SlideShow.Width = 65;
            // With AllowNull false the check box has only two states, so a click toggles between
            // checked and unchecked with no indeterminate step.
            colWebSHot_SlideShow.AllowNull = false;

            System.Windows.Forms.DataGridBoolColumn colWebSHot_Explore = new DataGridBoolColumn();
            colWebSHot_Explore.MappingName = "Explore";
            colWebSHot_Explore.HeaderText = "Explore";
            colWebSHot_Explore.Width = 50;
            colWebSHot_Explore.AllowNull = false;

            // The description column receives the shared tooltip component, so it can show text
            // through the same tooltip as the rest of the form.
            DataGridDescriptionColumn colWebShot_Description = new DataGridDescriptionColumn(_FormsMgr, this, this.tooltipWebShots);
            colWebShot_Description.MappingName = "Description";
            colWebShot_Description.HeaderText = "Description";
            colWebShot_Description.Width = 110;

            return new System.Windows.Forms.DataGridTableStyle
            {
                RowHeadersVisible = false,
                GridColumnStyles = 
					{
                        this._colWebShot_Scenario,
                        this._colWebShot_Assumption,
                        this._colWebShot_Setting,
                        colWebSHot_SlideShow,
                        colWebSHot_Explore,
                        colWebShot_Description
					},
                AllowSorting = true,
                GridLineStyle = DataGridLineStyle.Solid,
                GridLineColor = Color.Gray,
                MappingName = "WebShotsCollection"
            };
        }
        
        #region Event Handlers

        #region Form Events

        /// <summary>
        /// Grids get their table styles first, because a DataGrid chooses a style by MappingName
        /// when its data is bound; then the map units are checked, the controls populated and help
        /// set. _bHasLoaded becomes true only when all of these steps finish without an exception.
        /// </summary>
        protected override void OnLoad(EventArgs e)
        {
            try
            {
                // Add the custom grid columns to the grids.
                this.dgChooseWebShots.TableStyles.Add(CreateWebShotTableStyle());
                this.dgScenarioValues.TableStyles.Add(CreateScenarioValueTableStyle());

                #region Test Map Units

                // When TestMapUnits returns false the user is told and Close is called, but the
                // method carries on through PopulateControls, SetHelp and the _bHasLoaded
                // assignment.
                if (TestMapUnits() == false)
                {
                    // CreateString receives Environment.NewLine as the only element of its string
                    // array, alongside the message key; the title comes from a separate key.
                    RenmeLix.BasicUI.MessageBox.Show(this, WSResourceLoader.CreateString(@"msg_msg_IncompatibleMapUnits", new string[] { Environment.NewLine }), WSResourceLoader.LoadString(@"msg_title_IncompatibleMapUnits"), System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Exclamation, System.Windows.Forms.MessageBoxDefaultButton.Button1, null, 0, true);
                    this.Close();
                }

                #endregion

                // Populate the WebShots controls.

                PopulateControls();

                // Set the help.

                SetHelp();

                _bHasLoaded = true;
            }
            catch (Exception ex)
            {
                CVError.ShowError(this, WSResourceLoader.LoadString("err_Onload"), ex);
            }
        }

        #endregion
                
        #region btnHelp Events

        private void btnHelp_Click(object sender, System.EventArgs e)
        {
            // Opens help for whatever topic _HelpTopic holds at the moment of the click.
            OnHelp(_HelpTopic);
        }

        #endregion  
      
        #region btnSaveExit Events

        /// <summary>
        /// Saves the settings without building any WebShots, hides the shared progress bar and
        /// closes; unlike the finish path it leaves DialogResult unset.
        /// </summary>
        private void btnSaveExit_Click(object sender, System.EventArgs e)
        {
            // Reset the new values in the specified assumption.

            SaveAnalysisSettings();

            RenmeLix.BasicUI.ProgressBar.HideProgressBar();

            // Close the form.

            this.Close();
        }

        #endregion
           
        #region WebShotsWizard Events
        
        /// <summary>
        /// Runs after each page change. On the finish page focus goes to the wizard's Finish
        /// button; otherwise it goes to Next after forward navigation or Back after backward
        /// navigation. Buttons are found by Name among the wizard's direct child controls, and if
        /// none matches, focus stays where it is.
        /// </summary>
        private void wzdWebShots_AfterPageSelect(object sender, System.EventArgs e)
        {
            this.pctIcon.BringToFront();

            if (this.wzdWebShots.SelectedPage == wzdFinishPage)
            {
                foreach (Control ctrl in wzdWebShots.Controls)
                {
                    if (ctrl.Name == @"finishButton")
                    {
                        ctrl.Focus();
                        break;
                    }
                }
                // Records that the finish page has been reached; nothing in this handler sets it
                // back to false.
                _finishDisplayed = true;
            }
            else
            {
                // _bNavigateForward is set by the Next and Back click handlers just before the
                // page change.
                if (_bNavigateForward == true)
                {
                    foreach (Control ctrl in wzdWebShots.Controls)
                    {
                        if (ctrl.Name == @"nextButton")
                        {
                            ctrl.Focus();
                            break;
                        }
                    }
                }
                else
                {
                    foreach (Control ctrl in wzdWebShots.Controls)
                    {
                        if (ctrl.Name == @"backButton")
                        {
                            ctrl.Focus();
                            break;
                        }
                    }
                }
            }

            // Set the help message for the form.

            SetHelp();
        }

        /// <summary>
        /// Page processing runs only for page changes that follow a Next or Back click, because
        /// only those handlers set _bNewPage. The flag is cleared afterwards, so a page change by
        /// any other route skips ProcessCurrentWizardPage. If that method throws, the clearing line
        /// is not reached and the flag stays set. The cancellable event args are passed on to it.
        /// </summary>
        private void wzdWebShots_BeforePageSelect(object sender, ActiproSoftware.Wizard.WizardPageCancelEventArgs e)
        {
            if (_bNewPage == true)
            {
                ProcessCurrentWizardPage(e);
            }
            _bNewPage = false;
        }

        /// <summary>
        /// Reads the page 14 inputs, validates them, saves the settings and builds the WebShots.
        /// Only when ProcessWebShots returns true is the output opened (if requested), the progress
        /// bar hidden and the form closed with DialogResult OK. If validation fails nothing else
        /// runs and the wizard stays on its page; if processing fails the form is shown again.
        /// </summary>
        private void wzdWebShots_FinishButtonClick(object sender, EventArgs e)
        {
            // Populate user entered values.

            ExtractData_Page14();

            // Valid these settings before saving.

            if (this.ValidatePage_14_Finish() == true)
            {
                // Reset the new values in the specified assumption.

                SaveAnalysisSettings();

                // If successful.

                if (ProcessWebShots() == true)
                {
                    // Open WebShots if appropriate.

                    if (_WebShotsData.OpenWebShots == true)
                    {
                        // Create WebShot path.

                        string sWebShotPath = null;

                        // The start page lies in a subfolder named after the title. Example:
                        // folder Out and title Demo give Out\Demo\index.htm on Windows, since
                        // Path.Combine inserts the directory separator between parts.
                        sWebShotPath = Path.Combine(
                            Path.Combine(
                                _WebShotsData.WebShotsFolder,
                                _WebShotsData.WebShotsTitle),
                            @"index.htm");

                        // Open the WebShots.

                        System.Diagnostics.Process myProcess = new System.Diagnostics.Process();
                        // The page path is handed to IExplore.exe as its whole argument string. An
                        // exception from Start leaves this handler before the progress bar is
                        // hidden and the form is closed.
                        myProcess.StartInfo.FileName = @"IExplore.exe";
                        myProcess.StartInfo.Arguments = sWebShotPath;
                        myProcess.Start();
                    }

                    RenmeLix.BasicUI.ProgressBar.HideProgressBar();

                    // Close the form.

                    this.DialogResult = DialogResult.OK;
                    this.Close();
                }
                else
                {
                    // Keeps the form visible and open, with DialogResult left unset.
                    this.Show();
                }
            }
        }

        /// <summary>
        /// Sets the flags that the following page change reads: _bNewPage for BeforePageSelect and
        /// _bNavigateForward for the button focus in AfterPageSelect. _autoAddDefaultUseValues is
        /// set to true here as well.
        /// </summary>
        private void wzdWebShots_NextButtonClick(object sender, ActiproSoftware.Wizard.WizardPageCancelEventArgs e)
        {
            _autoAddDefaultUseValues = true;
            _bNewPage = true;
            _bNavigateForward = true;
        }

        /// <summary>
        /// Mirrors the Next handler; the only difference is the direction flag, which makes
        /// AfterPageSelect focus the Back button.
        /// </summary>
        private void wzdWebShots_BackButtonClick(object sender, ActiproSoftware.Wizard.WizardPageCancelEventArgs e)
        {
            _autoAddDefaultUseValues = true;
            _bNewPage = true;
            _bNavigateForward = false;
        }

        #endregion

        #region _ToolTipTimer Events

        private void _ToolTipTimer_Elapsed(object sender, System.Timers.ElapsedEventArgs e)
        {
            // An empty string removes the tooltip text from the scenario grid once the timer has
            // run out.
            this.tooltipWebShots.SetToolTip(this.dgScenarioValues, "");
        }
  
        #endregion

        #region lstvwChooseScenarios Events

        private void lstvwChooseScenarios_ColumnClick(object sender, System.Windows.Forms.ColumnClickEventArgs e)
        {
            // The sorter hands back a comparer for the clicked column index, and SortListView
            // orders the list with it.
            SortListView(lstvwChooseScenarios, _ColumnSorter_WSScenarios.GetComparer(e.Column));
        }

        private void lstvwChooseScenarios_ItemCheck(object sender, ItemCheckEventArgs e)
        {
            // Both selection lists route check changes through the shared ListViewCheck with the
            // sender and the pending check event.
            ListViewCheck((ListView)sender, e);
        }

        private void lstvwChooseScenarios_Leave(object sender, EventArgs e)
        {
            // Leaving the list clears its tooltip, so the text no longer appears after focus moves
            // on.
            this.tooltipWebShots.SetToolTip(this.lstvwChooseScenarios, "");
        }

        private void lstvwChooseScenarios_SelectedIndexChanged(object sender, EventArgs e)
        {
            // The tooltip follows the selection through the shared SetListViewToolTip.
            SetListViewToolTip((ListView)sender);
        }
  
        #endregion
        
        #region lstvwChooseAssumptions Events

        private void lstvwChooseAssumptions_ColumnClick(object sender, System.Windows.Forms.ColumnClickEventArgs e)
        {
            // Same sorting scheme as the scenario list, using the assumption list's own sorter.
            SortListView(lstvwChooseAssumptions, _ColumnSorter_WSAssumptions.GetComparer(e.Column));
        }

        private void lstvwChooseAssumptions_ItemCheck(object sender, ItemCheckEventArgs e)
        {
            ListViewCheck((ListView)sender, e);
        }

        private void lstvwChooseAssumptions_Leave(object sender, EventArgs e)
        {
            this.tooltipWebShots.SetToolTip(this.lstvwChooseAssumptions, "");
        }

        private void lstvwChooseAssumptions_SelectedIndexChanged(object sender, EventArgs e)
        {
            SetListViewToolTip((ListView)sender);
        }
  
        #endregion

        #region lstvwAffectedComponents Events

        private void lstvwAffectedComponents_ColumnClick(object sender, System.Windows.Forms.ColumnClickEventArgs e)
        {
            // The comparer comes from _ColumnSorter_SlideShow, so this list shares that sorter
            // with lstvwSlideShow.
            SortListView(this.lstvwAffectedComponents, _ColumnSorter_SlideShow.GetComparer(e.Column));
        }

        /// <summary>
        /// Shows the Tag of the single selected item as the list's tooltip; with no selection or
        /// several selected items the tooltip is cleared. Convert.ToString turns a null Tag into an
        /// empty string, which clears it as well.
        /// </summary>
        private void lstvwAffectedComponents_SelectedIndexChanged(object sender, EventArgs e)
        {
            ListViewItem item = null;

            if (this.lstvwAffectedComponents.SelectedItems.Count == 1)
            {
                item = this.lstvwAffectedComponents.SelectedItems[0] as ListViewItem;

                this.tooltipWebShots.SetToolTip(this.lstvwAffectedComponents, System.Convert.ToString(item.Tag));
            }
            else
            {
                this.tooltipWebShots.SetToolTip(this.lstvwAffectedComponents, "");
            }
        }

        #endregion
        
        #region btnShiftDown Events

        /// <summary>
        /// Moves the selected value one place down by removing it and reinserting it at its old
        /// index plus one. Example: A, B, C with B at index 1 become A, C after the removal and A,
        /// C, B after inserting at 2. A selection is required, since SelectedItems[0] throws when
        /// nothing is selected, and the item must not be last, since its insert index would then
        /// exceed the shortened count and Insert would throw.
        /// </summary>
        private void btnShiftDown_Click(object sender, System.EventArgs e)
        {
            System.Windows.Forms.ListViewItem item = this.lstvwUseValues.SelectedItems[0];
            int iIndex = item.Index;
            this.lstvwUseValues.Items.Remove(item);
            this.lstvwUseValues.Items.Insert(iIndex + 1, item);
            // Removing the item drops its selection, so it is selected again; ResetUpDownButtons
            // then updates the shift buttons for the new position.
            item.Selected = true;
            ResetUpDownButtons();
        }

        #endregion

        #region btnShiftLeft Events

        private void btnShiftLeft_Click(object sender, System.EventArgs e)
        {
            // Takes the selected value back out of the WebShot list through RemoveOption.
            RemoveOption();
        }

        #endregion

        #region btnShiftRight Events

        private void btnShiftRight_Click(object sender, System.EventArgs e)
        {
            //Filter value options by condition.
            FilterNewValues();

            // Filtering runs before the add, the same sequence the Right arrow key triggers in
            // lstvwNewValues.
            AddOption();
        }

        #endregion

        #region btnShiftUp Events

        /// <summary>
        /// Moves the selected value one place up by reinserting it at its old index minus one.
        /// Example: A, B, C with C at index 2 become A, B and then A, C, B after inserting at 1.
        /// The first item cannot move, since an index of -1 makes Insert throw.
        /// </summary>
        private void btnShiftUp_Click(object sender, System.EventArgs e)
        {
            System.Windows.Forms.ListViewItem item = this.lstvwUseValues.SelectedItems[0];
            int iIndex = item.Index;
            this.lstvwUseValues.Items.Remove(item);
            this.lstvwUseValues.Items.Insert(iIndex - 1, item);
            item.Selected = true;
            ResetUpDownButtons();
        }

        #endregion
                     
        #region dgScenarioValues Events

        private void dgScenarioValues_Leave(object sender, EventArgs e)
        {
            // Redraws the grid when focus leaves it, so cell contents are repainted with their
            // current values.
            this.dgScenarioValues.Refresh();
        }

        /// <summary>
        /// Keeps the scenario grid's tooltip in step with the cell under the pointer. The position
        /// comes from Control.MousePosition converted to grid coordinates rather than from the
        /// event args. The tooltip shows the cell text only when it differs from the matching entry
        /// in a column's label table; otherwise, and outside data cells, it is cleared. Errors are
        /// reported through CVError.
        /// </summary>
        private void dgScenarioValues_MouseMove(object sender, MouseEventArgs e)
        {
            try
            {
                // Get the current mouse position.

                System.Drawing.Point mousePos = this.dgScenarioValues.PointToClient(System.Windows.Forms.Control.MousePosition);

                // Extract the current HitTest from the datagrid.

                DataGrid.HitTestInfo ht = this.dgScenarioValues.HitTest(mousePos);

                // Extraxt a reference to the datagrid's row enumerator object.

                BindingManagerBase dgBindingEnum = this.BindingContext[this.dgScenarioValues.DataSource, this.dgScenarioValues.DataMember];

                // Localize usage variables.

                System.Collections.Hashtable htLabelNames = null;
                string sLabeledValue = null;
                string sUnlabeledValue = null;

                // Localize the datagrid columns.

                int colItem_Scenario = 0;
                // These indexes match the column order set in CreateScenarioValueTableStyle:
                // scenario name first, default value second. The hit row is also checked against
                // the binding manager's count, so rows beyond the bound list, such as the grid's
                // empty new row, only clear the tooltip.
                int colItem_Default = 1;

                // If the mouse is hovering over a cell.

                if (ht.Row < dgBindingEnum.Count && ht.Type == DataGrid.HitTestType.Cell)
                {
                    // For the name column the cell text is looked up in that column's LabelNames
                    // table, and Convert.ToString turns a missing key into an empty string.
                    // Example: a cell Base with LabelNames[Base] equal to Base matches and clears
                    // the tooltip, while a missing entry gives an empty string, differs, and shows
                    // Base.
                    if (ht.Column == colItem_Scenario)
                    {
                        // Retrieve the list of label/value pairings.

                        htLabelNames = this._colItem_Scenario.LabelNames;

                        // Retrieve the values for this cell from the datagrid.

                        sLabeledValue = Convert.ToString(this.dgScenarioValues[ht.Row, ht.Column]);

                        // Check to see if the value is really a label.

                        if (sLabeledValue != Convert.ToString(htLabelNames[sLabeledValue]))
                        {
                            // If so, display the tool tip.

                            this.tooltipWebShots.SetToolTip(this.dgScenarioValues, sLabeledValue);
                        }
                        else
                        {
                            // Otherwise, remove the tool tip.

                            this.tooltipWebShots.SetToolTip(this.dgScenarioValues, "");
                        }
                    }
                    else if (ht.Column == colItem_Default)
                    {
                        // Retrieve the list of label/value pairings.

                        htLabelNames = this._colItem_ScenarioDefaults.ScenarioLabels;

                        // Retrieve the values for this cell from the datagrid.

                        sLabeledValue = Convert.ToString(this.dgScenarioValues[ht.Row, ht.Column]);
                        // For the default column the label table is keyed by the scenario name in
                        // column 0 of the same row, and the default cell's text is compared
                        // against the value stored for that scenario.
                        sUnlabeledValue = Convert.ToString(htLabelNames[Convert.ToString(this.dgScenarioValues[ht.Row, colItem_Scenario])]);

                        // Check to see if the value is really a label.

                        if (sLabeledValue != sUnlabeledValue)
                        {
                            // If so, display the tool tip.

                            this.tooltipWebShots.SetToolTip(this.dgScenarioValues, sLabeledValue);
                        }
                        else
                        {
                            // Otherwise, remove the tool tip.

                            this.tooltipWebShots.SetToolTip(this.dgScenarioValues, "");
                        }
                    }
                }
                else
                {
                    // Otherwise, remove the tool tip.

                    this.tooltipWebShots.SetToolTip(this.dgScenarioValues, "");
                }
            }
            catch (Exception ex)
            {
                CVError.ShowError(this, WSResourceLoader.LoadString("err_dgScenarioValues_MouseMove"), ex);
            }
        }

        #endregion

        #region lblUnitsVal Events

        private void lblUnitsVal_MouseEnter(object sender, System.EventArgs e)
        {
            // The units label shows its own text as a tooltip while the pointer is over it;
            // MouseLeave clears it.
            this.tooltipWebShots.SetToolTip(this.lblUnitsVal, this.lblUnitsVal.Text);
        }

        private void lblUnitsVal_MouseLeave(object sender, System.EventArgs e)
        {
            this.tooltipWebShots.SetToolTip(this.lblUnitsVal, "");
        }

        #endregion
                           
        #region lstvwNewValues Events

        /// <summary>
        /// Colours follow the enabled state: control background with dark grey text when disabled,
        /// and the normal window colours when enabled again.
        /// </summary>
        private void lstvwNewValues_EnabledChanged(object sender, System.EventArgs e)
        {
            if (this.lstvwNewValues.Enabled == false)
            {
                this.lstvwNewValues.BackColor = Color.FromKnownColor(KnownColor.Control);
                this.lstvwNewValues.ForeColor = Color.FromKnownColor(KnownColor.ControlDark);
            }
            else
            {
                this.lstvwNewValues.BackColor = Color.FromKnownColor(KnownColor.Window);
                this.lstvwNewValues.ForeColor = Color.FromKnownColor(KnownColor.WindowText);
            }
        }

        /// <summary>
        /// Tab sends focus straight to btnShiftRight instead of following the tab order, and the
        /// Right arrow filters and adds just like clicking that button. Setting Handled keeps the
        /// list view from also acting on these keys.
        /// </summary>
        private void lstvwNewValues_KeyDown(object sender, System.Windows.Forms.KeyEventArgs e)
        {
            switch (e.KeyCode)
            {
                case System.Windows.Forms.Keys.Tab:
                    btnShiftRight.Focus();
                    e.Handled = true;
                    break;
                case System.Windows.Forms.Keys.Right:
                    FilterNewValues();
                    AddOption();
                    e.Handled = true;
                    break;
            }
        }

        private void lstvwNewValues_Leave(object sender, EventArgs e)
        {
            this.tooltipWebShots.SetToolTip((ListView)sender, "");
        }

        private void lstvwNewValues_SelectedIndexChanged(object sender, EventArgs e)
        {
            // The add button is enabled only while at least one available value is selected.
            if (this.lstvwNewValues.SelectedItems.Count > 0)
            {
                this.btnShiftRight.Enabled = true;
            }
            else
            {
                this.btnShiftRight.Enabled = false;
            }

            // The tooltip then follows the selection through the shared SetListViewToolTip.
            SetListViewToolTip((ListView)sender);
        }

        #endregion
        
        #region lstvwUseValues Events

        /// <summary>
        /// The Left arrow removes the selected value, except for yes/no (ChoiceBoolean)
        /// assumptions, where the key leaves the list unchanged. The check reads through
        /// _WebShotsData.WSAssumptions.CurrentWSAssumption, so a current assumption must be set
        /// while this list has focus.
        /// </summary>
        private void lstvwUseValues_KeyDown(object sender, System.Windows.Forms.KeyEventArgs e)
        {

            // If this is not a yes/no assumption.

            if (_WebShotsData.WSAssumptions.CurrentWSAssumption.Assumption.Range.Type != ecv_RangeType.ChoiceBoolean)
            {
                switch (e.KeyCode)
                {
                    case System.Windows.Forms.Keys.Left:
                        RemoveOption();
                        e.Handled = true;
                        break;
                }
            }

        }

        private void lstvwUseValues_Leave(object sender, EventArgs e)
        {
            // Leaving the list clears its tooltip, as for the other lists.
            this.tooltipWebShots.SetToolTip((ListView)sender, "");
        }
        #endregion

        #endregion

    }

}
