/*
 * Sets up the common-impacts wizard form and handles its first pages. Initialize fills the unit
 * combos, loads images, and loads each page's caption and control text from resource keys grouped
 * by page (p0 to p9). It also creates the formula parser and the error collector. OnLoad builds
 * the DataGrid styles for the points-of-interest and sensitive-lands grids, seeds _htCommonImpacts
 * with one flag per impact, and sets hard-coded defaults. It then lets LoadDefaultSettings and
 * ApplySavedSettings override those defaults. The index page's Next handler copies the list-view
 * checks back into _htCommonImpacts, and those flags decide which later pages are enabled.
 */
using System;
using System.IO;
using System.Drawing;
using System.ComponentModel;
using System.Windows.Forms;
using RenmeLix.BasicUI;
using RenmeLix.Utility;
using RenmeLix.Analysis;
using ESRI.ArcGIS.Carto;
using ESRI.ArcGIS.Geometry;
using ESRI.ArcGIS.esriSystem;
using System.Timers;
using MessageBox = RenmeLix.BasicUI.MessageBox;

namespace RenmeLix.CommonImpacts {
    using MessageBoxButtons = RenmeLix.BasicUI.MessageBoxButtons;
    using MessageBoxIcon = RenmeLix.BasicUI.MessageBoxIcon;
	public partial class CommonImpactsWizard : System.Windows.Forms.Form {
		/// <summary>
		/// Any exception is reported through CVError and ends the rest of the setup, so a failure
		/// partway leaves every later page without its text.
		/// </summary>
		private void Initialize() {
			try {
				this.Icon = CIResourceLoader.LoadIcon("CV.ico");

				// Clone gives each combo its own copy of the option array; the option objects
				// themselves are shared with the fields.
				cboFloorAreaUnits.Items.AddRange(_faUnitsOptions.Clone() as object[]);
				cboPOI_Units.Items.AddRange(_poiUnitsOptions.Clone() as object[]);
				cboCurrencyUnits.Items.AddRange(_currencyUnitsOptions.Clone() as object[]);
				// The first currency option is only a starting point: OnLoad sets
				// _sDEFAULTCURRENCYUNITS, and LoadDefaultSettings may replace that with the
				// configured currency.
				cboCurrencyUnits.SelectedIndex = 0;

				this.BackColor = CIResourceLoader.GetColor("formbg");

				wzdCImpacts.BackColor = this.BackColor;

				wzdCImpacts.HeaderImage = CIResourceLoader.LoadBitmap("45x45_new.gif") as Image;

				btnHelp.Image = CIResourceLoader.LoadBitmap("Help-16.gif") as Image;

				// These offsets are the same values that wzdCImpacts_AfterPageSelect reapplies on
				// every page change.
				wzdCImpacts.PageCaptionOffset = 50;
				wzdCImpacts.PageDescriptionOffset = 66;
				pctReport.Image = CIResourceLoader.LoadBitmap("CommonImpactsWizard-32.gif") as Image;
				pctReport.Visible = true;
				pctReport.BringToFront();

				wzdIndexPage.PageCaption = CIResourceLoader.LoadString("title_p0_Caption");
				wzdIndexPage.PageDescription = CIResourceLoader.LoadString("title_p0_Description");
				wzdIndexPage.PageTitleBarText = CIResourceLoader.LoadString("title_p0_TitleBar");
				chStandardImpact.Text = CIResourceLoader.LoadString("str_p0_chStandardImpact");
				chCustomImpact.Text = CIResourceLoader.LoadString("str_p0_chCustomImpact");
				Control[] ctrlsP0 = new Control[]{
					(Control)lblTitlePrompt,
					(Control)grpbxStandardImpacts,
					(Control)lblStandardImpacts,
					(Control)grpbxCustomImpacts,
					(Control)lblCustomImpacts
				};
				// Each page's listed controls go to LoadControlText with that page's key prefix,
				// str_p0_ for the index page, str_p1_ for buildings, and so on.
				LoadControlText("str_p0_", ctrlsP0);

				// Each custom-impact item's tooltip text is stored in its Tag and keyed by
				// position: item 0 reads str_p0_lstvwCustomImpacts_0 and item 1 reads
				// str_p0_lstvwCustomImpacts_1. Reordering the list therefore changes which text
				// each item gets.
				for (int i = 0; i <= (lstvwCustomImpacts.Items.Count-1); i++) {
					lstvwCustomImpacts.Items[i].Tag = CIResourceLoader.LoadString("str_p0_lstvwCustomImpacts_" + i.ToString());
				}

				wzdBuildings.PageCaption = CIResourceLoader.LoadString("title_p1_Caption");
				wzdBuildings.PageDescription = CIResourceLoader.LoadString("title_p1_Description");
				wzdBuildings.PageTitleBarText = CIResourceLoader.LoadString("title_p1_TitleBar");
				Control[] ctrlsP1 = new Control[]{
					(Control)lblBuildingsLayer,
					(Control)lblField_DwellingUnits,
					(Control)lblField_FloorArea,
					(Control)grpbxFields_Buildings,
					(Control)lblFloorAreaUnits,
					(Control)lblFields_Buildings
				};
				LoadControlText("str_p1_", ctrlsP1);

				wzdSensitiveLands.PageCaption = CIResourceLoader.LoadString("title_p2_Caption");
				wzdSensitiveLands.PageDescription = CIResourceLoader.LoadString("title_p2_Description");
				wzdSensitiveLands.PageTitleBarText = CIResourceLoader.LoadString("title_p2_TitleBar");
				Control[] ctrlsP2 = new Control[]{
					(Control)grpbxOverlap,
					(Control)rdoUseExistingLayer,
					(Control)rdoBuildingsLayer,
					(Control)grpbxSensitiveLands,
					(Control)lblSensitiveLands
				};
				LoadControlText("str_p2_", ctrlsP2);

				wzdPointsOfInterest.PageCaption = CIResourceLoader.LoadString("title_p3_Caption");
				wzdPointsOfInterest.PageDescription = CIResourceLoader.LoadString("title_p3_Description");
				wzdPointsOfInterest.PageTitleBarText = CIResourceLoader.LoadString("title_p3_TitleBar");

				wzdTaxes.PageCaption = CIResourceLoader.LoadString("title_p4_Caption");
				wzdTaxes.PageDescription = CIResourceLoader.LoadString("title_p4_Description");
				wzdTaxes.PageTitleBarText = CIResourceLoader.LoadString("title_p4_TitleBar");
				// The add order fixes the index of each choice: 0 is the assumption, 1 the
				// indicator and 2 the attribute.
				cboResPropertyValue.Items.Add(CIResourceLoader.LoadString("str_p4_cboItemAssumption"));
				cboResPropertyValue.Items.Add(CIResourceLoader.LoadString("str_p4_cboItemIndicator"));
				cboResPropertyValue.Items.Add(CIResourceLoader.LoadString("str_p4_cboItemAttribute"));
				Control[] ctrlsP4 = new Control[]{
					(Control)lblResMillageRate1,
					(Control)grpbxCommercialTax,
					(Control)lnkMill,
					(Control)lblComSFootRate1,
					(Control)lblComSFootRate2,
					(Control)grpbxResidentialTax,
					(Control)lblResMillageRate1,
					(Control)lblResPropertyValue1,
					(Control)lblResPropertyValue2,
					(Control)chkbxResTaxes,
					(Control)chkbxComTaxes,
					(Control)lblCurrencyUnits,
					(Control)lblResMillageRate2
				};
				LoadControlText("str_p4_", ctrlsP4);

				wzdReportInfo.PageCaption = CIResourceLoader.LoadString("title_p5_Caption");
				// The description template receives one argument: the analysis name plus the
				// localized report label. OnLoad uses the same string as the default report name.
				wzdReportInfo.PageDescription = CIResourceLoader.CreateString(
					"title_p5_Description", 
					new string[]{Analysis.Name + " " + CIResourceLoader.LoadString("str_report_CommonImpacts")});
				wzdReportInfo.PageTitleBarText = CIResourceLoader.LoadString("title_p5_TitleBar");
				Control[] ctrlsP5 = new Control[]{
					(Control)lblModifyReport,
					(Control)rdoModifyReport_Yes,
					(Control)rdoModifyReport_No
				};
				LoadControlText("str_p5_", ctrlsP5);

				wzdReportDesc.PageCaption = CIResourceLoader.LoadString("title_p6_Caption");
				wzdReportDesc.PageDescription = CIResourceLoader.LoadString("title_p6_Description");
				wzdReportDesc.PageTitleBarText = CIResourceLoader.LoadString("title_p6_TitleBar");
				// The report pages supply their own list of controls to label through
				// ControlsToLabel, instead of listing them here.
				Control[] ctrlsP6 = wzdReportDesc.ControlsToLabel;
				LoadControlText("str_p6_", ctrlsP6);

				wzdReportListAlerts.PageCaption = CIResourceLoader.LoadString("title_p7_Caption");
				wzdReportListAlerts.PageDescription = CIResourceLoader.LoadString("title_p7_Description");
				wzdReportListAlerts.PageTitleBarText = CIResourceLoader.LoadString("title_p7_TitleBar");
				Control[] ctrlsP7 = wzdReportListAlerts.ControlsToLabel;
				LoadControlText("str_p7_", ctrlsP7);

				wzdReportFormat.PageCaption = CIResourceLoader.LoadString("title_p8_Caption");
				wzdReportFormat.PageDescription = CIResourceLoader.LoadString("title_p8_Description");
				wzdReportFormat.PageTitleBarText = CIResourceLoader.LoadString("title_p8_TitleBar");
				// The report-format page gets the forms manager and the analysis path, and preview
				// is turned off.
				wzdReportFormat.CanPreview = false;
				wzdReportFormat.FormsManager = _FormsMgr;
				wzdReportFormat.AnalysisPath = _Analysis.Path;
				Control[] ctrlsP8 = wzdReportFormat.ControlsToLabel;
				LoadControlText("str_p8_", ctrlsP8);
				// Report-name edits made on the format page are routed to
				// txtReportName_TextChanged.
				wzdReportFormat.OnReportNameChanged += new EventHandler(txtReportName_TextChanged);

				wzdSummary.PageCaption = CIResourceLoader.LoadString("title_p9_Caption");
				wzdSummary.PageDescription = CIResourceLoader.LoadString("title_p9_Description");
				wzdSummary.PageTitleBarText = CIResourceLoader.LoadString("title_p9_TitleBar");
				Control[] ctrlsP9 = new Control[]{
					(Control)chkbxOpenAssumptions,
					(Control)chkbxOpenCharts,
					(Control)chkbxRetainChartSettings,
					(Control)chkbxOpenReport
				};
				LoadControlText("str_p9_", ctrlsP9);
				chAssumptions.Text = CIResourceLoader.LoadString("str_p9_chAssumptions");
				chCharts.Text = CIResourceLoader.LoadString("str_p9_chCharts");

				// With AutoReset false, the 6-second timer raises Elapsed once for each Start.
				_ToolTipTimer.Elapsed += new ElapsedEventHandler(_ToolTipTimer_Elapsed);
				_ToolTipTimer.Interval = 6000;
				_ToolTipTimer.AutoReset = false;

				// The parser and the error collector come from the analysis's formula engine and
				// are created once for this form.
				_Parser = _Analysis.FormulaEngine.CreateFormulaParser();
				_Errors = _Analysis.FormulaEngine.CreateErrorCollector();
			}
			catch(Exception e) {
				CVError.ShowError(this, "Error loading Suitability Wizard", e);
			}
		}

		/// <summary>
		/// Without a forms manager the method returns at once and leaves _compConfig unchanged.
		/// Otherwise it copies the stored common-impacts settings into the controls and the
		/// sensitive-lands items, then gets or creates the component configuration.
		/// </summary>
		private void LoadDefaultSettings() {
			if(_FormsMgr == null) {
				return;
			}

			try {
				CommonImpactsConfigurationManager ciConfigSettings;
				ICVConfigCollection configCollection = _FormsMgr.Extension.ConfigurationSettingsCollection;
				if (configCollection != null) {
					ciConfigSettings = (CommonImpactsConfigurationManager) configCollection.GetItem(typeof(CommonImpactsConfigurationManager));
					if(ciConfigSettings != null) {
						string unitsName = ciConfigSettings.POIUnits;
						// SetComboDefault selects only a value already in the list; otherwise the
						// combo keeps the default that OnLoad set.
						this.SetComboDefault(unitsName, this.cboPOI_Units);

						unitsName = ciConfigSettings.CurrencyUnits;
						// Currency differs from the other units: an unlisted configured value is
						// still written as free text, so a custom currency label survives.
						if(!this.SetComboDefault(unitsName, this.cboCurrencyUnits)) {
							this.cboCurrencyUnits.Text = unitsName;
						}

						unitsName = ciConfigSettings.FloorAreaUnits;
						this.SetComboDefault(unitsName, this.cboFloorAreaUnits);

						unitsName = ciConfigSettings.SensitiveLandsUnits;
						// Units are applied only when the grid's units column offers them. Setting
						// CILayerItem.DefaultUnits, a static member, also covers items created
						// later.
						ICVUnit units = GetConfigSensitiveLandsUnits(unitsName);
						if(units != null) {
							if(this._colLyrs_SLand != null && this._colLyrs_SLand.Count > 0) {
								foreach(CILayerItem layerItem in this._colLyrs_SLand) {
									layerItem.Units = units;
								}
							}
							CILayerItem.DefaultUnits = units.Name;
						}

						double buffDist;
						string sBuff = ciConfigSettings.SensitiveLandsProximity;
						// The proximity is stored as text and parsed with the current culture. For
						// example, "500" sets every item's Buffer and the default buffer to 500,
						// while an empty or non-numeric value leaves them unchanged.
						if(!string.IsNullOrEmpty(sBuff) && double.TryParse(sBuff, out buffDist)) {
							if(this._colLyrs_SLand != null && this._colLyrs_SLand.Count > 0) {
								foreach(CILayerItem layerItem in this._colLyrs_SLand) {
									layerItem.Buffer = buffDist;
								}
							}
							CILayerItem.DefaultBuffer = buffDist;
						}
					}

					// _compConfig is read only when the collection exists; without a collection,
					// the null check below decides whether to create one.
					_compConfig = (CIComponentsConfigurationManager) configCollection.GetItem(typeof(CIComponentsConfigurationManager));
				}
				if(_compConfig == null) {
					// A missing component configuration is created, initialized, and added to the
					// collection, and the collection is flagged as modified.
					_compConfig = (CIComponentsConfigurationManager) CVConfigurationManager.CreateInitialConfigSettings(typeof(CIComponentsConfigurationManager));
					_compConfig.InitializeComponentSettings();
					if(configCollection != null) {
						configCollection.Add(_compConfig);
						configCollection.ItemModified = true;
					}
				}
				else if(_compConfig.AssumptionProperties.Count == 0 || _compConfig.ComponentDescriptions.Count == 0) {
					// A stored configuration with no assumption properties or no component
					// descriptions is re-initialized in place.
					_compConfig.InitializeComponentSettings();
				}
			}
			catch(Exception e) {
				// The last argument passes the exception's stack trace to this project's
				// MessageBox.
				MessageBox.Show(this, CIResourceLoader.LoadString("err_LoadConfig"), "Error Reading Configuration", MessageBoxButtons.OK, MessageBoxIcon.Error, MessageBoxDefaultButton.Button1, e.StackTrace);
			}

		}

		/// <summary>
		/// Items.Contains compares by equality, so the value must match an item exactly. With
		/// string items, "Feet" does not match "feet". An empty or null value always returns false.
		/// </summary>
		private bool SetComboDefault(string value, ComboBox cmbBox) {
			if(!string.IsNullOrEmpty(value) && cmbBox.Items.Contains(value)) {
				cmbBox.SelectedItem = value;
				return true;
			}
			return false;
		}

		/// <summary>
		/// Looks the name up in CVUnits.Instance, then finds the first DataGridBufferUnitsColumn of
		/// the grid's first table style. The unit is returned only if that column's combo lists it.
		/// Any exception, such as the grid having no table style yet, yields null. This is why
		/// OnLoad adds the table styles before LoadDefaultSettings runs.
		/// </summary>
		private ICVUnit GetConfigSensitiveLandsUnits(string units) {
			try {
				DataGridTableStyle tblStyle = dgSensitiveLands.TableStyles[0];

				DataGridBufferUnitsColumn unitsCol = null;

				ICVUnit unit = CVUnits.Instance[units];
				if(unit == null) {
					return null;
				}

				foreach(DataGridColumnStyle colStyle in tblStyle.GridColumnStyles) {
					if(colStyle is DataGridBufferUnitsColumn) {
						unitsCol = colStyle as DataGridBufferUnitsColumn;
						break;
					}
				}
				if(unitsCol != null && unitsCol.ComboBox.Items.Contains(unit)) {
					return unit;
				}
				return null;
			}
			catch {
				return null;
			}
		}

		/// <summary>
		/// Its three columns bind to the Checked, ItemName and ItemWhereClause properties of the
		/// bound items. The where-clause column gets the forms manager and the wizard's tooltip.
		/// </summary>
		private DataGridTableStyle CreatePOITableStyle() {
			DataGridBoolColumn colChecked = new DataGridBoolColumn();
			colChecked.MappingName = "Checked";
			colChecked.HeaderText = "";
			colChecked.Width = 20;
			colChecked.AllowNull = false;

			DataGridLayerNameColumn colLayerName = new DataGridLayerNameColumn();
			colLayerName.MappingName = "ItemName";
			colLayerName.HeaderText = "Layer";
			colLayerName.Width = 151;

			DataGridWhereClauseColumn colWhereClause = new DataGridWhereClauseColumn(_FormsMgr, tooltipCommonImpactsWizard);
			colWhereClause.MappingName = "ItemWhereClause";
			colWhereClause.HeaderText = "Where Condition";
			colWhereClause.Width = 115;

			// Both grid styles use the mapping name "CommonImpactsCollection", which must match
			// the bound list's name for the DataGrid to apply them.
			DataGridTableStyle tblStylePOIs = new DataGridTableStyle();
			tblStylePOIs.MappingName = "CommonImpactsCollection";
			tblStylePOIs.RowHeadersVisible = false;
			tblStylePOIs.GridColumnStyles.Add(colChecked);
			tblStylePOIs.GridColumnStyles.Add(colLayerName);
			tblStylePOIs.GridColumnStyles.Add(colWhereClause);
			tblStylePOIs.AllowSorting = true;
			tblStylePOIs.GridLineStyle = DataGridLineStyle.Solid;
			tblStylePOIs.GridLineColor = Color.Gray;

			return tblStylePOIs;
		}

		/// <summary>
		/// Uses the same first three columns as the points-of-interest style, plus Proximity
		/// (Buffer) and Units. The Units column is the one GetConfigSensitiveLandsUnits searches.
		/// </summary>
		private DataGridTableStyle CreateSLandTableStyle() {
			DataGridSLandBoolColumn colChecked = new DataGridSLandBoolColumn();
			colChecked.MappingName = "Checked";
			colChecked.HeaderText = "";
			colChecked.Width = 20;
			colChecked.AllowNull = false;

			DataGridLayerNameColumn colLayerName = new DataGridLayerNameColumn();
			colLayerName.MappingName = "ItemName";
			colLayerName.HeaderText = "Layer";
			colLayerName.Width = 150;

			DataGridWhereClauseColumn colWhereClause = new DataGridWhereClauseColumn(_FormsMgr, tooltipCommonImpactsWizard);
			colWhereClause.MappingName = "ItemWhereClause";
			colWhereClause.HeaderText = "Where Condition";
			colWhereClause.Width = 115;

			DataGridBufferColumn colBuffer = new DataGridBufferColumn();
			colBuffer.MappingName = "Buffer";
			colBuffer.HeaderText = "Proximity";
			colBuffer.Width = 76;

			// The units column gets its own copy of the sensitive-lands unit options.
			DataGridBufferUnitsColumn colBufferUnits = new DataGridBufferUnitsColumn(_sensLandsUnitsOptions.Clone() as object[]);
			colBufferUnits.MappingName = "Units";
			colBufferUnits.HeaderText = "Units";
			colBufferUnits.Width = 75;

			DataGridTableStyle tblStyleSLand = new DataGridTableStyle();
			tblStyleSLand.MappingName = "CommonImpactsCollection";
			tblStyleSLand.RowHeadersVisible = false;
			tblStyleSLand.ColumnHeadersVisible = true;
			tblStyleSLand.GridColumnStyles.Add(colChecked);
			tblStyleSLand.GridColumnStyles.Add(colLayerName);
			tblStyleSLand.GridColumnStyles.Add(colWhereClause);
			tblStyleSLand.GridColumnStyles.Add(colBuffer);
			tblStyleSLand.GridColumnStyles.Add(colBufferUnits);
			tblStyleSLand.AllowSorting = true;
			tblStyleSLand.GridLineStyle = DataGridLineStyle.Solid;
			tblStyleSLand.GridLineColor = Color.Gray;

			return tblStyleSLand;
		}

		private ICVAnalysis Analysis { get { return _Analysis; } }

		internal string BuildingsLayer {
			get { return this._BuildingsLayer; }
			// Besides storing the name, the setter pushes it into every sensitive-lands layer
			// item, but only while "use existing layer" is checked. wzdCImpacts_AfterPageSelect
			// covers the other choice.
			set {
				this._BuildingsLayer = value;
				if(rdoUseExistingLayer.Checked) {
					foreach(CILayerItem itemLayer in this._colLyrs_SLand) {
						itemLayer.BuildingsLayer = this._BuildingsLayer;
					}
				}
			}
		}

		private void btnHelp_Click(object sender, System.EventArgs e) {
			OnHelp(_HelpTopic);
		}

		/// <summary>
		/// The order matters: the table styles come first because GetConfigSensitiveLandsUnits
		/// reads them, then the impact flags, layers and hard-coded defaults. LoadDefaultSettings
		/// and ApplySavedSettings run last so their values win. _bHasLoaded is set only when every
		/// step succeeded.
		/// </summary>
		protected override void OnLoad(System.EventArgs e) {
			try {
				dgPointsOfInterest.TableStyles.Add(CreatePOITableStyle());
				dgSensitiveLands.TableStyles.Add(CreateSLandTableStyle());

				foreach (ListViewItem item in lstvwStandardImpacts.Items) {
					string impactName = item.Text;

					// "Auto Emissions" is not a key itself; it expands into four pollutant keys,
					// all true, and its own check box is left as it is. Hashtable.Add throws on a
					// duplicate key, so two items with the same text send OnLoad to its catch.
					if(impactName == "Auto Emissions") {
						_htCommonImpacts.Add(_sSTANDARD_POLLUTION_CO, true);
						_htCommonImpacts.Add(_sSTANDARD_POLLUTION_CO2, true);
						_htCommonImpacts.Add(_sSTANDARD_POLLUTION_HYDROCARBON, true);
						_htCommonImpacts.Add(_sSTANDARD_POLLUTION_NO, true);
					}
					else {
						_htCommonImpacts.Add(item.Text, true);
						item.Checked = Convert.ToBoolean(_htCommonImpacts[item.Text]);
					}
				}

				// Custom impacts start false and unchecked, while standard ones start true and
				// checked.
				foreach (ListViewItem item in lstvwCustomImpacts.Items) {
					_htCommonImpacts.Add(item.Text, false);
					item.Checked = Convert.ToBoolean(_htCommonImpacts[item.Text]);
				}

				SetStartingLayers();
				// Fields are filled only when SetStartingLayers left a non-empty buildings layer.
				if(BuildingsLayer != "") SetStartingFields();

				cboFloorAreaUnits.Text = _sFLOORAREAUNITS_FEET;

				rdoUseExistingLayer.Checked = true;
				// The buildings-layer option is enabled only when cboBldgsLayer has entries. The
				// combo's enabled state copies rdoBuildingsLayer.Checked at this moment.
				if(cboBldgsLayer.Items.Count > 0) {
					rdoBuildingsLayer.Enabled = true;
				}
				else {
					rdoBuildingsLayer.Enabled = false;
				}
				cboBldgsLayer.Enabled = rdoBuildingsLayer.Checked;
				
				cboPOI_Units.Text = _sDEFAULTUNITS;
				// The points-of-interest units follow the base scenario map's units; for example,
				// a map in meters gives "meters". Feet gives _sDEFAULTUNITS, and any unit not
				// listed leaves _sMAPUNITS as it was.
				switch (((IMap)Analysis.Scenarios.BaseScenario.Map).MapUnits) {
					case esriUnits.esriFeet:
						_sMAPUNITS = _sDEFAULTUNITS;
						break;
					case esriUnits.esriKilometers:
						_sMAPUNITS = "kilometers";
						break;
					case esriUnits.esriMeters:
						_sMAPUNITS = "meters";
						break;
					case esriUnits.esriMiles:
						_sMAPUNITS = "miles";
						break;
					case esriUnits.esriYards:
						_sMAPUNITS = "yards";
						break;
				}
				if(_sMAPUNITS != "") cboPOI_Units.Text = _sMAPUNITS;

				cboCurrencyUnits.Text = _sDEFAULTCURRENCYUNITS;
				chkbxResTaxes.Checked = true;
				chkbxComTaxes.Checked = true;
				pnlComSFootRate.Enabled = chkbxComTaxes.Checked;

				rdoModifyReport_No.Checked = true;

				wzdReportDesc.IncludeAnalysisDescription = true;
				wzdReportDesc.AnalysisDescription = Analysis.Description;
				wzdReportDesc.IncludeScenarioDescriptions = true;

				wzdReportListAlerts.IncludeAlerts = true;
				wzdReportListAlerts.IncludeTriggeredAlerts = true;

				wzdReportFormat.IncludeTOC = true;
				wzdReportFormat.IncludeGlossaryLinks = true;
				wzdReportFormat.ReportName = Analysis.Name + " " + CIResourceLoader.LoadString("str_report_CommonImpacts");
				wzdReportFormat.ReportSummary = CIResourceLoader.LoadString("str_report_ReportSummary");

				// The retain-chart-settings box is shown only when ReviewCICharts returns true,
				// but it is checked either way.
				chkbxRetainChartSettings.Visible = ReviewCICharts();
				chkbxRetainChartSettings.Checked = true;
				chkbxOpenReport.Checked = false;

				LoadDefaultSettings();
				ApplySavedSettings();

				_bHasLoaded = true;
				SetHelp();
			}
			catch(Exception err) {
				CVError.ShowError(this, CIResourceLoader.LoadString("err_OnLoad"), err);
			}
		}

		private void wzdCImpacts_AfterPageSelect(object sender, System.EventArgs e) {
			// On entering the sensitive-lands page, each layer item gets the buildings layer. With
			// "use existing layer" that is the BuildingsLayer property; otherwise it is the text
			// of the ObjectComboItem selected in cboBldgsLayer. Refresh makes the grid show the
			// new values.
			if(wzdCImpacts.SelectedPage == wzdSensitiveLands) {
				if(rdoUseExistingLayer.Checked) {
					foreach(CILayerItem itemLayer in this._colLyrs_SLand) {
						itemLayer.BuildingsLayer = this.BuildingsLayer;
					}
				}
				else {
					foreach(CILayerItem itemLayer in this._colLyrs_SLand) {
						itemLayer.BuildingsLayer = ((ObjectComboItem)this.cboBldgsLayer.SelectedItem).Text;
					}
				}
				dgSensitiveLands.Refresh();
			}

			// All four branches set the same offsets; they differ only in the header image and in
			// whether Next stays in the tab order.
			if(wzdCImpacts.SelectedPage.Name != "") {
				if(wzdCImpacts.SelectedPage.Name == wzdReportDesc.Name || wzdCImpacts.SelectedPage.Name == wzdReportListAlerts.Name || wzdCImpacts.SelectedPage.Name == wzdReportFormat.Name) {
					wzdCImpacts.PageCaptionOffset = 50;
					wzdCImpacts.PageDescriptionOffset = 66;
					pctReport.Image = CIResourceLoader.LoadBitmap("Reports-32.gif") as Image;
					pctReport.Visible = true;
					pctReport.BringToFront();
					wzdCImpacts.NextButtonTabStop = true;
				}
				else if(wzdCImpacts.SelectedPage.Name == wzdReportInfo.Name) {
					wzdCImpacts.PageCaptionOffset = 50;
					wzdCImpacts.PageDescriptionOffset = 66;
					pctReport.Image = CIResourceLoader.LoadBitmap("Information-32.gif") as Image;
					pctReport.Visible = true;
					pctReport.BringToFront();
					wzdCImpacts.NextButtonTabStop = true;
				}
				else if(wzdCImpacts.SelectedPage.Name == wzdSummary.Name) {
					wzdCImpacts.PageCaptionOffset = 50;
					wzdCImpacts.PageDescriptionOffset = 66;
					pctReport.Image = CIResourceLoader.LoadBitmap("CommonImpactsWizard-32.gif") as Image;
					pctReport.Visible = true;
					pctReport.BringToFront();
					wzdCImpacts.NextButtonTabStop = false;
					// On the summary page, focus goes to the child control named "finishButton",
					// which is found by name among the wizard's controls.
					foreach(Control control in wzdCImpacts.Controls) {
						if(control.Name == "finishButton") {
							control.Focus();
						}
					}
				}
				else {
					wzdCImpacts.PageCaptionOffset = 50;
					wzdCImpacts.PageDescriptionOffset = 66;
					pctReport.Image = CIResourceLoader.LoadBitmap("CommonImpactsWizard-32.gif") as Image;
					pctReport.Visible = true;
					pctReport.BringToFront();
					wzdCImpacts.NextButtonTabStop = true;
				}
			}

			SetHelp();
		}

		private void wzdCImpacts_FinishButtonClick(object sender, System.EventArgs e) {
			try {
				// The report folder is Analysis.Path\Reports\ReportName, for example
				// A\Reports\Site Common Impacts. If it exists, answering No leaves the wizard open
				// and processes nothing.
				if(Directory.Exists(Path.Combine(Path.Combine(Analysis.Path, "Reports"), wzdReportFormat.ReportName))) {
					if(MessageBox.Show(this, CVResourceLoader.CreateString("msg_reportexists", new string[]{wzdReportFormat.ReportName}),
						CVResourceLoader.LoadString("title_createreport"), MessageBoxButtons.YesNo, MessageBoxIcon.Question,
						MessageBoxDefaultButton.Button1, null, 400, true) == DialogResult.No) {
						return;
					}
				}
				this.ProcessCommonImpacts();
			}
			catch(Exception err) {
				CVError.ShowError(this, CIResourceLoader.LoadString("err_wzdCImpacts_FinishButtonClick"), err);
			}

		}

		private void wzdCImpacts_CancelButtonClick(object sender, System.EventArgs e) {
		}

		private void lstvwCustomImpacts_ItemCheck(object sender, System.Windows.Forms.ItemCheckEventArgs e) {
			ListViewCheck(lstvwCustomImpacts, e);
		}

		/// <summary>
		/// The tooltip shows the Tag text from Initialize only when exactly one item is selected,
		/// and is cleared otherwise.
		/// </summary>
		private void lstvwCustomImpacts_SelectedIndexChanged(object sender, System.EventArgs e) {
			ListViewItem oItem = null;
			if(lstvwCustomImpacts.SelectedItems.Count == 1) {
				oItem = lstvwCustomImpacts.SelectedItems[0];
				tooltipCommonImpactsWizard.SetToolTip(lstvwCustomImpacts, Convert.ToString(oItem.Tag));
			}
			else {
				tooltipCommonImpactsWizard.SetToolTip(lstvwCustomImpacts, "");
			}
		}

		private void lstvwStandardImpacts_ItemCheck(object sender, System.Windows.Forms.ItemCheckEventArgs e) {
			ListViewCheck(lstvwStandardImpacts, e);
		}

		/// <summary>
		/// Copies every check into _htCommonImpacts before deciding whether to leave the page. Auto
		/// Emissions sets the four pollutant keys. Vehicle Trips / Day is forced true only when
		/// Auto Emissions was checked earlier in the list; otherwise it stores its own check under
		/// its text.
		/// </summary>
		private void wzdIndexPage_NextButtonClick(System.Object sender, ActiproSoftware.Wizard.WizardPageCancelEventArgs e) {
			try {
				bool bCheck = false;
				bool bAutoEmissions = false;

				foreach(ListViewItem item in lstvwStandardImpacts.Items) {
					if(item.Checked) bCheck = true;
					string impactName = item.Text;
					if(impactName == "Auto Emissions") {
						_htCommonImpacts[_sSTANDARD_POLLUTION_CO] = item.Checked;
						_htCommonImpacts[_sSTANDARD_POLLUTION_CO2] = item.Checked;
						_htCommonImpacts[_sSTANDARD_POLLUTION_HYDROCARBON] = item.Checked;
						_htCommonImpacts[_sSTANDARD_POLLUTION_NO] = item.Checked;
						if(item.Checked) bAutoEmissions = true;
					}
					else if(item.Text == "Vehicle Trips / Day" & bAutoEmissions) {
						_htCommonImpacts[_sSTANDARD_VEHICLETRIPS] = true;
					}
					else {
						_htCommonImpacts[item.Text] = item.Checked;
					}
				}

				foreach(ListViewItem item in lstvwCustomImpacts.Items) {
					if(item.Checked) bCheck = true;
					_htCommonImpacts[item.Text] = item.Checked;
				}

				// If nothing is checked, the user is asked, and any answer other than Yes cancels
				// the move. The page enables below still run either way.
				if(!bCheck) {
					if (MessageBox.Show(
						this,
						CIResourceLoader.CreateString("msg_msg_NoImpacts", new string[]{Environment.NewLine}),
						CIResourceLoader.LoadString("msg_title_NoImpacts"),
						MessageBoxButtons.YesNo,
						MessageBoxIcon.Information,
						MessageBoxDefaultButton.Button1,
						null,
						0,
						true) != DialogResult.Yes) {
						e.Cancel = true;
					}
				}

				// Convert.ToBoolean returns false for a missing key, so an impact absent from the
				// table disables its page.
				wzdPointsOfInterest.Enabled = Convert.ToBoolean(_htCommonImpacts[_sCUSTOM_POINTSOFINTEREST]);
				wzdSensitiveLands.Enabled = Convert.ToBoolean(_htCommonImpacts[_sCUSTOM_SENSITIVELANDS]);
				wzdTaxes.Enabled = Convert.ToBoolean(_htCommonImpacts[_sCUSTOM_TAXREVENUE]);
			}
			catch(Exception err) {
				CVError.ShowError(this, CIResourceLoader.LoadString("err_wzdIndexPage_NextButtonClick"), err);
			}
		}

		private void cboBuildingsLayer_SelectedIndexChanged(object sender, System.EventArgs e) {
			try {
				// Blank text is ignored. A real name goes through the BuildingsLayer setter, which
				// may update the sensitive-lands items, and then SetStartingFields refills the
				// field combos.
				if(cboBuildingsLayer.Text != null && cboBuildingsLayer.Text.Trim() != "") {
					BuildingsLayer = cboBuildingsLayer.Text;
					SetStartingFields();
				}
			}
			catch(Exception err) {
				CVError.ShowError(this, CIResourceLoader.LoadString("err_cboBuildingsLayer_SelectedIndexChanged"), err);
			}
		}

		private void cboField_FloorArea_SelectedIndexChanged(object sender, System.EventArgs e) {
			AssignFloorAreaUnits();
		}

		/// <summary>
		/// A change to the floor-area units recomputes the rate through SetFloorAreaRate.
		/// </summary>
		private void cboFloorAreaUnits_LogValue(object sender, System.EventArgs e) {
			SetFloorAreaRate();
		}

		private void BuildingComboEdit(object sender, System.EventArgs e) {
			VerifyBuildingComboEdit((ComboBox)sender);
		}

		private void BuildingComboEntry(object sender, System.EventArgs e) {
			ComboBox cboSender = null;
			cboSender = (ComboBox) sender;

			VerifyBuildingComboEdit((ComboBox)sender);

			// Text naming an attribute of the buildings layer becomes the combo's tooltip, and
			// _sNONE is left as it is. Any other text is treated as a number.
			if(Analysis.Layers[BuildingsLayer].Attributes.Contains(cboSender.Text)) {
				tooltipCommonImpactsWizard.SetToolTip(cboSender, cboSender.Text);
			}
			else if(cboSender.Text != _sNONE) {
				if(cboSender.Text.Trim().Length > 0) {
					// A lone "-", a negative value or blank text becomes "0" with no item
					// selected. The "-" and negative cases return before AssignFloorAreaUnits; the
					// blank case still reaches it.
					if(cboSender.Text.Trim() == "-") {
						cboSender.SelectedIndex = -1;
						cboSender.Text = "0";
						return;
					}
					else if(Convert.ToDouble(cboSender.Text) < 0) {
						cboSender.SelectedIndex = -1;
						cboSender.Text = "0";
						return;
					}
					else {
						// The Convert round trip normalizes the number in the current culture; for
						// example, "007.50" becomes "7.5".
						cboSender.Text = Convert.ToString(Convert.ToDouble(cboSender.Text));
					}
				}
				else {
					cboSender.SelectedIndex = -1;
					cboSender.Text = "0";
				}
			}
			AssignFloorAreaUnits();
		}
	}
}
