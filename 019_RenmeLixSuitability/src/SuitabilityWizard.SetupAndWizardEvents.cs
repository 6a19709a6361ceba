/*
 * Builds and drives the suitability wizard form. Initialize loads icons, colours and resource text
 * for every page. OnLoad sorts the analysis layers into the layer combo boxes, chooses defaults
 * and returns to the last measure when it can still be found. The start page's Next handler acts
 * on the New, Edit or Delete choice: it sets SuitabilityLayer and SuitabilityName, reloads the
 * factor list only when the target has changed, and then moves straight to the summary or delete
 * page. The factor-page handlers keep a separate where-clause backup for each factor method.
 * Shared flags such as _bIgnoreSetComboList, _bToggleModeReady, _bSetSummaryPage and _WizardMode
 * control which handlers act and in what order.
 */
using System;
using System.Drawing;
using System.Collections;
using System.Windows.Forms;

using ESRI.ArcGIS.Geodatabase;

using RenmeLix.Analysis;
using RenmeLix.AnalysisUI;
using RenmeLix.BasicUI;
using RenmeLix.Utility;

namespace RenmeLix.Suitability
{
	/// <summary>
	/// Suitability Wizard.
	/// </summary>
	public partial class SuitabilityWizard : System.Windows.Forms.Form
	{
		/// <summary>
		/// Applies images, resource strings, tooltips and the proximity-type list to all wizard
		/// pages. Any failure stops the remaining setup, but the error is shown and the form still
		/// opens with whatever text was already set.
		/// </summary>
		private void Initialize()
		{
			try
			{
				// load icons
				this.Icon = SResourceLoader.LoadIcon("CV.ico");
				this.BackColor = SResourceLoader.GetColor("formbg");
				// Gives the wizard control the form's background colour so the two look like one
				// surface.
				this.wzdSuitability.BackColor = this.BackColor;

				pctIcon.Image = SResourceLoader.LoadBitmap("SuitabilityWizard4.gif");
				// Raises the icon above the wizard control. AfterPageSelect raises it again after
				// every page change.
				pctIcon.BringToFront();
				wzdSuitability.HeaderImage = SResourceLoader.LoadBitmap("45x45.gif");

				btnNewFactor.Image = SResourceLoader.LoadBitmap("New-16.gif");
				btnDupFactor.Image = SResourceLoader.LoadBitmap("Duplicate-16.gif");
				btnEditFactor.Image = SResourceLoader.LoadBitmap("Properties-16.gif");
				btnDeleteFactor.Image = SResourceLoader.LoadBitmap("Delete-16.gif");
				btnHelp.Image = SResourceLoader.LoadBitmap("Help-16.gif");

				// WIZARD TEXT
				Text = SResourceLoader.LoadString("title_Suitability");
				tooltipSuitabilityWizard.SetToolTip(btnHelp, SResourceLoader.LoadString("tip_p0_btnHelp"));

				// Set Page One
				wzdStart.PageCaption = SResourceLoader.LoadString("title_p1_Caption");
				// Passes Environment.NewLine as an argument to the resource string, so the start
				// page description can hold line breaks.
				wzdStart.PageDescription = SResourceLoader.CreateString("title_p1_Description", Environment.NewLine);
				wzdStart.PageTitleBarText = SResourceLoader.LoadString("title_p1_TitleBar");

				Control[] controls = new Control[] {lblSuitabilityName, lblEditSuitabilityField, lblEditSuitabilityLayer,
															 lblNewSuitabilityLayer, rdoEditSuitability, rdoNewSuitability, rdoDelSuitability,
															 lblDelSuitabilityLayer, lblDelSuitabilityField};
				// Each group of controls is handed to LoadControlText together with its page
				// prefix (str_p1_, str_p2_ and so on).
				LoadControlText("str_p1_", controls);

				// Set Page Two
				wzdFactors_New.PageCaption = SResourceLoader.LoadString("title_p2_Caption");
				wzdFactors_New.PageDescription = SResourceLoader.LoadString("title_p2_Description");
				wzdFactors_New.PageTitleBarText = SResourceLoader.LoadString("title_p2_TitleBar");

				btnWhereCondition_Add.Text = SResourceLoader.LoadString("btn_p2_btnWhereCondition_Add");
				btnWhereCondition_Edit.Text = SResourceLoader.LoadString("btn_p2_btnWhereCondition_Edit");
				btnWhereCondition_Delete.Text = SResourceLoader.LoadString("btn_p2_btnWhereCondition_Delete");
				lblWhereCondition.Text = SResourceLoader.LoadString("str_p2_lblWhereCondition_1");

				Control[] controls2 = new Control[] {lblNewFactor, lblFactorName1, grpbxFactorValueChoice, rdoFactor_Proximity,
														   rdoFactor_Overlap, rdoFactor_GridValue, rdoFactor_FromAttribute, lblWhereCondition,
															 lblFactor_OverlapLayer,	lblFactor_OverlapRule1, lblFactor_OverlapRule2, lblFactor_OverlapRule3,
															 lblFactor_FromAttributeField, lblFactor_GridValueLayer, lblFactor_ProximityRule1,
															 lblFactor_ProximityRule2, lblFactor_GridValueRule1, lblFactor_GridValueRule2,
															 lblFactor_GridValueRule3, lblFactor_FromFieldRule1, lblFactor_FromFieldRule2,
															 lblFactor_FromFieldRule3, grpbxWhereCondition, lblFactor_ProxType, lblFactor_ProxLayer,
															 lblFactor_ProxMaxDist, lblFactor_ProxTargetAtt, lblFactor_ProxDistance, lblFactor_Requirement,
															 lblFactor_Requirement2};
				LoadControlText("str_p2_", controls2);

				// find and set the link text
				string sSearchText = "Prox";
				// The link runs from the first "Prox" to the end of the label. For example, a
				// 30-character label with "Prox" at index 10 gives LinkArea(10, 20).
				int iStart = lblFactor_ProxType.Text.IndexOf(sSearchText);
				System.Windows.Forms.LinkArea objLinkArea = new System.Windows.Forms.LinkArea(iStart, lblFactor_ProxType.Text.Length - iStart);
				lblFactor_ProxType.LinkArea = objLinkArea;

				Control[] controls3 = new Control[] {rdoFactor_Proximity, rdoFactor_Overlap, rdoFactor_GridValue, rdoFactor_FromAttribute};
				// GetCurrentFactorMethod compares and returns these tags, so the four radio tags
				// must stay distinct.
				LoadControlTags("str_tags_", controls3);

				// Clearing first leaves exactly these six proximity variants.
				// GetCurrentFactorMethod reads the selected item's value through
				// ComboItem.GetSelectedValue.
				cboFactor_ProxType.Items.Clear();
				cboFactor_ProxType.Items.Add(new ComboItem("Proximity", "Distance to Nearest Feature"));
				cboFactor_ProxType.Items.Add(new ComboItem("Proximity Sum", "Sum of Nearby Attribute"));
				cboFactor_ProxType.Items.Add(new ComboItem("Proximity Average", "Average of Nearby Attribute"));
				cboFactor_ProxType.Items.Add(new ComboItem("Weighted Proximity Sum", "Distance Weighted Sum"));
				cboFactor_ProxType.Items.Add(new ComboItem("Weighted Proximity Average", "Distance Weighted Average"));
				cboFactor_ProxType.Items.Add(new ComboItem("Proximity Count", "Number of Nearby Features"));

				// Set Page Four
				wzdFactors_VariableWeighting.PageCaption = SResourceLoader.LoadString("title_p4_Caption");
				wzdFactors_VariableWeighting.PageDescription = SResourceLoader.LoadString("title_p4_Description");
				wzdFactors_VariableWeighting.PageTitleBarText = SResourceLoader.LoadString("title_p4_TitleBar");

				Control[] controls4 = new Control[] {lblVariableWeighting, lblVariableWeightingDescription,
														 rdoWeightVariable_Yes, rdoWeightVariable_No, rdoCreateAssum_Yes, rdoCreateAssum_No};
				LoadControlText("str_p4_", controls4);

				// Set Page Five
				wzdFactorSummary.PageCaption = SResourceLoader.LoadString("title_p5_Caption");
				wzdFactorSummary.PageDescription = SResourceLoader.LoadString("title_p5_Description");
				wzdFactorSummary.PageTitleBarText = SResourceLoader.LoadString("title_p5_TitleBar");

				tooltipSuitabilityWizard.SetToolTip(btnNewFactor, SResourceLoader.LoadString("tip_p5_btnNewFactor"));
				tooltipSuitabilityWizard.SetToolTip(btnDupFactor, SResourceLoader.LoadString("tip_p5_btnDupFactor"));
				tooltipSuitabilityWizard.SetToolTip(btnEditFactor, SResourceLoader.LoadString("tip_p5_btnEditFactor"));
				tooltipSuitabilityWizard.SetToolTip(btnDeleteFactor, SResourceLoader.LoadString("tip_p5_btnDeleteFactor"));

				Control[] controls5 = new Control[] {lblSuitabilitySummary, lblSummary_Instruction, chkbxRunNow,
																chkbxRunAfterInputChange, chkCreateAttributeIndex};
				LoadControlText("str_p5_", controls5);
				chName.Text = SResourceLoader.LoadString("str_p5_chName");
				chFormula.Text = SResourceLoader.LoadString("str_p5_chFormula");
				chTargetLayer.Text = SResourceLoader.LoadString("str_p5_chTargetLayer");
				chWeighted.Text = SResourceLoader.LoadString("str_p5_chWeighted");
				chRequired.Text = SResourceLoader.LoadString("str_p5_chRequired");

				// Hooks the summary page's Back button in code rather than in the designer.
				wzdFactorSummary.BackButtonClick += new ActiproSoftware.Wizard.WizardPageCancelEventHandler(wzdFactorSummary_BackButtonClick);

				// Set Page Six
				wzdDeleteSuitability.PageDescription = SResourceLoader.LoadString("title_p6_Description");

				Control[] controls6 = new Control[] {lblDeleteSuitability};
				LoadControlText("str_p6_", controls6);
				chElementName.Text = SResourceLoader.LoadString("str_p6_chElementName");
				chElementType.Text = SResourceLoader.LoadString("str_p6_chElementType");
				chElementCategory.Text = SResourceLoader.LoadString("str_p6_chElementCategory");

			}
			catch (Exception e)
			{
				CVError.ShowError(this, "Error loading Suitability Wizard", e);
			}
		}

		#region Properties

		/// <summary>
		/// Name of the layer the suitability is built on. The start page's Next handler uses it to
		/// look up the layer's geometry type, and the where-condition editor uses it as the host
		/// layer.
		/// </summary>
		private string SuitabilityLayer
		{
			get
			{
				return _sSuitabilityLayer;
			}
			set
			{
				_sSuitabilityLayer = value;
			}
		}

		private string SuitabilityName
		{
			get
			{
				return _sSuitabilityName ;
			}
			set
			{
				_sSuitabilityName = value;
			}
		}

		/// <summary>
		/// CurrentEditName and CurrentEditLayer are compared with the chosen name and layer on the
		/// start page to decide whether the factor list must be cleared or reloaded. OnLoad sets
		/// both to empty.
		/// </summary>
		private string CurrentEditName
		{
			get
			{
				return _sCurrentEditName ;
			}
			set
			{
				_sCurrentEditName = value;
			}
		}

		private string CurrentEditLayer
		{
			get
			{
				return _sCurrentEditLayer ;
			}
			set
			{
				_sCurrentEditLayer = value;
			}
		}

		#endregion

		private void btnHelp_Click(object sender, System.EventArgs e)
		{
			OnHelp(_HelpTopic);
		}

		#region Form Settings

		protected override void OnLoad(EventArgs e)
		{
			// Every valid layer is sorted into one of three lists: feature classes, dynamic
			// feature classes, or rasters.
			ArrayList alPolygonLayers = new ArrayList();
			ArrayList alIndicatorLayers = new ArrayList();
			System.Collections.ICollection alFieldLayers = null;
			ArrayList alGridLayers = new ArrayList();
			ICVLayer pCurrentLayer = null;

			try
			{
				// Raised so cboNewSuitabilityLayer_SelectedIndexChanged returns at once while the
				// combo boxes are filled. It is lowered again before the default selections are
				// made.
				this._bIgnoreSetComboList = true;

				// Find feature layers (and the dynamic ones among them) and grid layers
				foreach (ICVLayer pLayer in Analysis.Layers)
				{
					// Invalid layers and any source type other than feature class or raster are
					// left out of every list.
					if (pLayer.IsValid)
					{
						if (pLayer.SourceType == ecv_DatasetType.FeatureClass)
						{
							alPolygonLayers.Add(pLayer);
							// A dynamic feature layer goes into both lists: it can be a proximity
							// source and a target for a new suitability.
							if (pLayer.IsDynamic)
							{
								alIndicatorLayers.Add(pLayer);
							}
						}
						else if (pLayer.SourceType == ecv_DatasetType.Raster)
						{
							alGridLayers.Add(pLayer);
						}
					}
				}

				ListComponents(alPolygonLayers, cboFactor_ProxLayer);
				ListComponents(alIndicatorLayers, cboNewSuitabilityLayer);

				// With no existing suitability attributes, Edit and Delete are disabled and their
				// combo boxes stay empty.
				if (_SuitabilityTool.Attributes.Count < 1)
				{
					rdoEditSuitability.Enabled = false;
					rdoDelSuitability.Enabled = false;
				}
				else
				{
					rdoEditSuitability.Enabled = true;
					rdoDelSuitability.Enabled = true;

					alFieldLayers = GetFieldLayers();

					ListComponents(alFieldLayers, cboEditSuitabilityLayer);
					ListComponents(alFieldLayers, cboDelSuitabilityLayer);

					if (cboEditSuitabilityLayer.Items.Count > 0)
					{
						cboEditSuitabilityLayer.SelectedIndex = 0;
					}

					if (cboDelSuitabilityLayer.Items.Count > 0)
					{
						cboDelSuitabilityLayer.SelectedIndex = 0;
					}

					// The flag is lowered only for these two field-list refreshes and raised again
					// right after, so the rest of the list building stays suppressed.
					this._bIgnoreSetComboList = false;

					UpdateFieldComboBox(cboEditSuitabilityLayer, cboEditSuitabilityField);
					UpdateFieldComboBox(cboDelSuitabilityLayer, cboDelSuitabilityField);

					this._bIgnoreSetComboList = true;
				}

				// The grid-value factor method is offered only when the analysis has at least one
				// raster layer.
				if (alGridLayers.Count > 0)
				{
					rdoFactor_GridValue.Enabled = true;
					ListComponents(alGridLayers, cboFactor_GridValueLayer);
				}
				else
				{
					rdoFactor_GridValue.Enabled = false;
				}

				// From here on, selection changes run their handlers. Choosing the first dynamic
				// layer therefore sets SuitabilityLayer through
				// cboNewSuitabilityLayer_SelectedIndexChanged.
				this._bIgnoreSetComboList = false;

				if (cboNewSuitabilityLayer.Items.Count > 0)
				{
					cboNewSuitabilityLayer.SelectedIndex = 0;
				}

				if (cboDelSuitabilityField.Items.Count > 0)
				{
					cboDelSuitabilityField.SelectedIndex = 0;
				}

				// New is the default mode. _bToggleModeReady is set only further down, so
				// ToggleMode_CreateEdit does nothing until the radio state is settled.
				rdoNewSuitability.Checked = true;

				// Default to creating a suitability on the first dynamic layer in the analysis
				if (cboNewSuitabilityLayer.SelectedItem != null)
				{
					pCurrentLayer = (ICVLayer)((ComboItem)cboNewSuitabilityLayer.SelectedItem).Value;
				}
				this._WizardMode = "New";
				if (pCurrentLayer != null)
				{
					SuitabilityLayer = pCurrentLayer.Name;
				}

				// Set Analysis values
				if (_SuitabilityTool.LastMeasure != null)
				{
					bool bFound = false;

					// find and set layer
					foreach (ComboItem layerItem in this.cboEditSuitabilityLayer.Items)
					{
						if (layerItem.Text == _SuitabilityTool.LastMeasure.Layer.Name)
						{
							this.cboEditSuitabilityLayer.SelectedItem = layerItem;
							bFound = true;
							break;
						}
					}

					if (bFound)
					{
						// The measure search runs only when its layer was found. A missing layer
						// leaves bFound false and the wizard stays in New mode.
						bFound = false;

						// find and set measure
						foreach (ComboItem measureItem in this.cboEditSuitabilityField.Items)
						{
							if (measureItem.Text == _SuitabilityTool.LastMeasure.Name)
							{
								this.cboEditSuitabilityField.SelectedItem = measureItem;
								bFound = true;
								break;
							}
						}
					}
					
					// set "Edit" radio button
					if (bFound)
					{
						this.rdoEditSuitability.Checked = true;
					}
					else
					{
						// reset the layer/measures necessarily pointing to the one found previously
						if (cboEditSuitabilityLayer.Items.Count > 0)
						{
							cboEditSuitabilityLayer.SelectedIndex = 0;
						}

						if (cboEditSuitabilityField.Items.Count > 0)
						{
							cboEditSuitabilityField.SelectedIndex = 0;
						}
					}
				}
				
				// Only the panel of the checked mode accepts input.
				pnlNewSuitability.Enabled = rdoNewSuitability.Checked;
				pnlEditSuitability.Enabled = rdoEditSuitability.Checked;
				pnlDelSuitability.Enabled = rdoDelSuitability.Checked;

				// The default measure name goes through GetValidSuitabilityName. The same call
				// runs again when the target layer or the mode changes.
				txtbxNewSuitabilityField.Text = GetValidSuitabilityName(SResourceLoader.LoadString("str_DefaultMeasureName"));

				SuitabilityName = txtbxNewSuitabilityField.Text;

				// Lets BeforePageSelect act. Before this point it skips its work.
				this._bWizardLoaded = true;
				this._bSetSummaryPage = false;

				this.Visible = true;

				this._sEditName = "";

				_bToggleModeReady = true;

				CurrentEditLayer = "";
				CurrentEditName = "";
				this._bIsPolygonLayer = false;

				// Refreshes the help topic for the current page. AfterPageSelect calls SetHelp
				// again on every page change.
				SetHelp();

				// Preload the CreateAttributeIndex with the setting from the suitability tool.
				chkCreateAttributeIndex.Checked = _SuitabilityTool.AutomaticallyIndexAttributes;

				// The proximity settings panel is shown only while the proximity method is
				// checked.
				pnlFactor_ProxSettings.Visible = rdoFactor_Proximity.Checked;
			}
			catch (Exception ex)
			{
				CVError.ShowError(this, SResourceLoader.LoadString("err_LoadSuitabilityWizard"), ex);
			}
		}

		#endregion

		#region Wizard Methods

		/// <summary>
		/// Dispatches on the selected page's Name string. A page renamed in the designer no longer
		/// matches its case and falls to the default case.
		/// </summary>
		private void wzdSuitability_AfterPageSelect(object sender, EventArgs e)
		{
			try
			{
				string sCurrentPage = this.wzdSuitability.SelectedPage.Name;
				switch (sCurrentPage)
				{
					case "wzdStart":
					{
						// Coming back to the start page restores the radio button of the mode
						// chosen when Next was last pressed.
						switch (_WizardMode)
						{
							case "New":
								rdoNewSuitability.Checked = true;
								break;

							case "Edit":
								rdoEditSuitability.Checked = true;
								break;

							case "Delete":
								rdoDelSuitability.Checked = true;
								break;
						}
						
						// Finds the wizard's Next button by its control name and focuses it. If no
						// child has that name, nothing gets focus.
						foreach (Control oControl in this.wzdSuitability.Controls)
						{
							if (oControl.Name == "nextButton")
							{
								oControl.Focus();
								break;
							}
						}

						break;
					}

					case "wzdFactors_New":
					{
						// The designer starts Back and Next (the delete page's Finish too) off on
						// this page and the ones below; the wizard's own setting, made once the
						// page shows, turns them on.
						this.wzdSuitability.BackButtonEnabled = true;
						this.wzdSuitability.NextButtonEnabled = true;
						this.txtbxFactorName.Focus();
						break;
					}

					case "wzdFactors_VariableWeighting":
					{
						this.wzdSuitability.NextButtonEnabled = true;
						// A required factor gets no variable weighting, so No is forced.
						// _bSetSummaryPage is set so that showSummary rebuilds the summary through
						// InitializeFactorSummary.
						if (this.rdoFactor_Requirement.Checked)
						{
							this.rdoWeightVariable_No.Checked = true;
						
							_bSetSummaryPage = true;

							showSummary();
						}
						else
						{
							// Otherwise focus goes to the first checked radio button found on the
							// weighting page.
							foreach (Control oControl in this.wzdFactors_VariableWeighting.Controls)
							{
								if (oControl is RadioButton)
								{
									if (((RadioButton)oControl).Checked)
									{
										oControl.Focus();
										break;
									}
								}
							}
						}

						break;
					}

					case "wzdFactorSummary":
					{
						// The summary page turns Back on itself. showSummary then decides whether
						// Finish is allowed.
						this.wzdSuitability.BackButtonEnabled = true;
						showSummary();
						break;
					}

					case "wzdDeleteSuitability":
					{
						this.wzdSuitability.BackButtonEnabled = true;
						// Finish is enabled here because this page completes the delete path.
						this.wzdSuitability.FinishButtonEnabled = true;
						foreach (Control oControl in this.wzdSuitability.Controls)
						{
							if (oControl.Name == "finishButton")
							{
								oControl.Focus();
								break;
							}
						}

						break;
					}

					default:
					{
						// Any page not named above puts focus on the New radio button.
						this.rdoNewSuitability.Focus();
						break;
					}
				} // end switch ( current page )

				this.pctIcon.BringToFront();

				SetHelp();
			}
			catch (Exception ex)
			{
				CVError.ShowError(this, SResourceLoader.LoadString("err_wzdSuitability_AfterPageSelect"), ex);
			}
		}

		/// <summary>
		/// When _bSetSummaryPage is set, InitializeFactorSummary handles the page. Otherwise Finish
		/// and both run checkboxes follow the factor count; for example, an empty list disables all
		/// three.
		/// </summary>
		private void showSummary()
		{
			if (this._bSetSummaryPage)
			{
				InitializeFactorSummary();
			}
			else
			{
				if (this.lstvwFactorSummary.Items.Count > 0)
				{
					this.wzdSuitability.FinishButtonEnabled = true;
					this.chkbxRunNow.Enabled = true;
					this.chkbxRunAfterInputChange.Enabled = true;
				}
				else
				{
					wzdSuitability.FinishButtonEnabled = false;
					this.chkbxRunNow.Enabled = false;
					this.chkbxRunAfterInputChange.Enabled = false;
				}
			}
			
			this.btnNewFactor.Focus();
		}

		/// <summary>
		/// Clears the list selection when the selected page is the summary. Nothing happens until
		/// OnLoad has set _bWizardLoaded.
		/// </summary>
		private void wzdSuitability_BeforePageSelect(object sender, ActiproSoftware.Wizard.WizardPageCancelEventArgs e)
		{
			try
			{
				if (_bWizardLoaded)
				{
					string sCurrentPage = this.wzdSuitability.SelectedPage.Name;
					if (sCurrentPage == "wzdFactorSummary")
					{
						this.lstvwFactorSummary.SelectedItems.Clear();
					}
				}
			}
			catch (Exception ex)
			{
				CVError.ShowError(this, SResourceLoader.LoadString("err_wzdSuitability_BeforePageSelect"), ex);
			}
		}

		/// <summary>
		/// Finish on the delete page removes the suitability. Finish on any other page runs the
		/// analysis.
		/// </summary>
		private void wzdSuitability_FinishButtonClick(object sender, System.EventArgs e)
		{
			if (this.wzdSuitability.SelectedPage.Name == this.wzdDeleteSuitability.Name)
			{
				DeleteSuitability();
			}
			else
			{
				RunSuitabilityAnalysis();
			}
		}

		#endregion

		#region Event Handlers

		/// <summary>
		/// A new layer choice refreshes that mode's field combo box with the layer's suitability
		/// fields.
		/// </summary>
		private void cboDelSuitabilityLayer_SelectedIndexChanged(object sender, System.EventArgs e)
		{
			UpdateFieldComboBox(cboDelSuitabilityLayer, cboDelSuitabilityField);
		}

		private void cboEditSuitabilityLayer_SelectedIndexChanged(object sender, System.EventArgs e)
		{
			UpdateFieldComboBox(cboEditSuitabilityLayer, cboEditSuitabilityField);
		}

		/// <summary>
		/// On a change of target layer, the typed name is checked again with
		/// GetValidSuitabilityName against the new layer.
		/// </summary>
		private void cboNewSuitabilityLayer_SelectedIndexChanged(object sender, System.EventArgs e)
		{
			try
			{
				ICVLayer pCurrentLayer = null;

				// Ignore if for some reason we're generating the combo box list.
				if (_bIgnoreSetComboList)
				{
					return;
				}

				pCurrentLayer = (ICVLayer)((ComboItem)cboNewSuitabilityLayer.SelectedItem).Value;

				SuitabilityLayer = pCurrentLayer.Name;

				txtbxNewSuitabilityField.Text = GetValidSuitabilityName(txtbxNewSuitabilityField.Text);
				SuitabilityName = txtbxNewSuitabilityField.Text;
			}
			catch (Exception ex)
			{
				CVError.ShowError(this, SResourceLoader.LoadString("err_cboNewSuitabilityLayer_SelectedIndexChanged"), ex);
			}
		}

		/// <summary>
		/// In delete mode the layer comes from the selected attribute's own Layer, not from a layer
		/// combo box. Every mode switch resets the new-suitability name to the default and drops
		/// any typed name.
		/// </summary>
		private void ToggleMode_CreateEdit(object sender, System.EventArgs e)
		{
			if (_bToggleModeReady)
			{
				if (this.rdoNewSuitability.Checked)
				{
					SuitabilityLayer = this.cboNewSuitabilityLayer.Text;
				}
				else if (this.rdoEditSuitability.Checked)
				{
					SuitabilityLayer = this.cboEditSuitabilityLayer.Text;
				}
				else
				{
					SuitabilityLayer = ((ICVAttribute)((ComboItem)cboDelSuitabilityField.SelectedItem).Value).Layer.Name;
				}

				this.txtbxNewSuitabilityField.Text = GetValidSuitabilityName(SResourceLoader.LoadString("str_DefaultMeasureName"));

				pnlNewSuitability.Enabled = this.rdoNewSuitability.Checked;
				pnlEditSuitability.Enabled = this.rdoEditSuitability.Checked;
				pnlDelSuitability.Enabled = this.rdoDelSuitability.Checked;
			}
		}

		/// <summary>
		/// Each branch sets e.Cancel, so the wizard's own page advance never happens. The handler
		/// picks the next page itself by setting SelectedPage.
		/// </summary>
		private void wzdStart_NextButtonClick(object sender, ActiproSoftware.Wizard.WizardPageCancelEventArgs e)
		{
			try
			{
				if (rdoNewSuitability.Checked)
				{
					e.Cancel = true;

					// If ValidatePageOne fails, the wizard stays on the start page.
					if (ValidatePageOne())
					{
						SuitabilityLayer = cboNewSuitabilityLayer.Text;
						SuitabilityName = txtbxNewSuitabilityField.Text;
						
						// clear the list... if they've changed layers or changed back from an edit
						if ((SuitabilityLayer != CurrentEditLayer)
							||(SuitabilityLayer == CurrentEditLayer && _WizardMode != "New"))
						{
							// kind of slow with larger factor lists but only made if they use the back button and pick another factor

							foreach (ListViewItem oItem in lstvwFactorSummary.Items)
							{
								lstvwFactorSummary.Items.Remove(oItem);
							}

							// A fresh delete list matches the emptied summary.
							_alDeleteList = new ArrayList();
						}
						
						_WizardMode = "New";
						InitializeFactorSummary();
						PopulateFactorControls();

						Text = SResourceLoader.CreateString("title_Suitability2", Text, SuitabilityName, SuitabilityLayer);
						lnkTimeScopeAttribute.Text = SResourceLoader.CreateString("str_p1_lnkTimeScopeAttribute", SuitabilityName);

						// Goes directly to the summary page, skipping the factor pages.
						wzdSuitability.SelectedPage = wzdFactorSummary;
					}
				}
				else if (rdoEditSuitability.Checked)
				{
					_WizardMode = "Edit";

					e.Cancel = true;

					SuitabilityLayer = cboEditSuitabilityLayer.Text;
					SuitabilityName = cboEditSuitabilityField.Text;

					// Factors are reloaded only when the chosen layer or measure differs from the
					// one last loaded, so returning to the same measure keeps the list as it was.
					if ((SuitabilityLayer != CurrentEditLayer) 
						|| (SuitabilityName != CurrentEditName))
					{
						// The wait cursor is shown while the existing factors are loaded into the
						// list.
						WaitCursor.Push();

						foreach (ListViewItem oItem in lstvwFactorSummary.Items)
						{
							lstvwFactorSummary.Items.Remove(oItem);
						}

						_alDeleteList.Clear();

						LoadListViewFactors();

						WaitCursor.Pop();
					}

					InitializeFactorSummary();
					PopulateFactorControls();

					this.Text = SResourceLoader.CreateString("title_Suitability2", this.Text, SuitabilityName, SuitabilityLayer);
					lnkTimeScopeAttribute.Text = SResourceLoader.CreateString("str_p1_lnkTimeScopeAttribute", SuitabilityName);

					this.wzdSuitability.SelectedPage = this.wzdFactorSummary;
				}
				else if (rdoDelSuitability.Checked)
				{
					_WizardMode = "Delete";

					e.Cancel = true;

					// As in ToggleMode_CreateEdit, the layer is taken from the selected attribute
					// itself.
					SuitabilityLayer = ((ICVAttribute)((ComboItem)cboDelSuitabilityField.SelectedItem).Value).Layer.Name;
					SuitabilityName = cboDelSuitabilityField.Text;

					this.Text = SResourceLoader.CreateString("title_Suitability2", this.Text, SuitabilityName, SuitabilityLayer);

					if ((SuitabilityLayer != CurrentEditLayer) 
						|| (SuitabilityName != CurrentEditName))
					{
						foreach (ListViewItem oItem in lstvwFactorSummary.Items)
						{
							lstvwFactorSummary.Items.Remove(oItem);
						}

						_alDeleteList.Clear();

						LoadListViewFactors();
					}
					
					// Fills the delete page with the elements to be removed before that page is
					// shown.
					AssembleDeleteElements();

					wzdDeleteSuitability.PageTitleBarText = SResourceLoader.CreateString("title_p6_Caption", SuitabilityName, SuitabilityLayer);
					// The delete page caption and its title bar show the same text.
					wzdDeleteSuitability.PageCaption = wzdDeleteSuitability.PageTitleBarText;

					this.wzdSuitability.SelectedPage = this.wzdDeleteSuitability;
				}
				else
				{
					// With no mode checked, the wizard stays on the start page.
					e.Cancel = true;
				}

				// Runs after whichever branch was taken. It looks up SuitabilityLayer by name in
				// the analysis and records whether it is a polygon layer; the flag is set again on
				// every Next.
				if (this.Analysis.Layers[SuitabilityLayer].GeometryType == ecv_GeometryType.Polygon)
				{
					this._bIsPolygonLayer = true;
				}
				else
				{
					this._bIsPolygonLayer = false;
				}
			}
			catch (Exception ex)
			{
				CVError.ShowError(this, SResourceLoader.LoadString("err_wzdStart_NextButtonClick"), ex);
			}
		}

		/// <summary>
		/// Opens the where-condition editor. The condition is written against the factor's source
		/// layer: the proximity, overlap or grid combo box, or the suitability layer itself for a
		/// from-attribute factor.
		/// </summary>
		private void btnWhereCondition_Click(object sender, System.EventArgs e)
		{
			EditWhereConditions frmWhereCondition = new EditWhereConditions(_FormsMgr);

			string sBackup = null;

			try
			{
				frmWhereCondition.HostLayerName = SuitabilityLayer;

				if (rdoFactor_Proximity.Checked)
				{
					frmWhereCondition.LayerName = cboFactor_ProxLayer.Text;
				}
				else if (rdoFactor_Overlap.Checked)
				{
					frmWhereCondition.LayerName = cboFactor_OverlapLayer.Text;
				}
				else if (rdoFactor_GridValue.Checked)
				{
					frmWhereCondition.LayerName = cboFactor_GridValueLayer.Text;
				}
				else
				{
					frmWhereCondition.LayerName = SuitabilityLayer;
				}
				
				frmWhereCondition.WhereString = txtbxFactor_WhereClause.Text;
				// Keeps the clause as it was, so it can be put back if the editor is cancelled.
				sBackup = txtbxFactor_WhereClause.Text;

				if (frmWhereCondition.ShowDialog(_FormsMgr.AppWindow) == DialogResult.OK)
				{
					txtbxFactor_WhereClause.Text = frmWhereCondition.WhereString;
					// A clause that is blank after trimming counts as no condition.
					if (txtbxFactor_WhereClause.Text.Trim() != "")
					{
						ShowWhereCondition();
					}
					else
					{
						RemoveWhereCondition();
					}
				}
				else
				{
					txtbxFactor_WhereClause.Text = sBackup;
				}

				// save the where condition for future use.
				if (rdoFactor_Proximity.Checked)
				{
					txtbxFactor_ProxBackup.Text = txtbxFactor_WhereClause.Text;
				}
				else if (rdoFactor_Overlap.Checked)
				{
					txtbxFactor_OverlapBackup.Text = txtbxFactor_WhereClause.Text;
				}
				else if (rdoFactor_FromAttribute.Checked)
				{
					txtbxFactor_FromAttBackup.Text = txtbxFactor_WhereClause.Text;
				}
			}
			catch (Exception ex)
			{
				CVError.ShowError(this, SResourceLoader.LoadString("err_btnWhereCondition_Click"), ex);
			}
		}

		/// <summary>
		/// After RemoveWhereCondition, whatever is left in the clause box becomes the backup for
		/// the current method.
		/// </summary>
		private void btnWhereCondition_Delete_Click(object sender, System.EventArgs e)
		{
			RemoveWhereCondition();

			// save the "where condition"
			if (rdoFactor_Proximity.Checked)
			{
				txtbxFactor_ProxBackup.Text = txtbxFactor_WhereClause.Text;
			}
			else if (rdoFactor_Overlap.Checked)
			{
				txtbxFactor_OverlapBackup.Text = txtbxFactor_WhereClause.Text;
			}
			else if (rdoFactor_FromAttribute.Checked)
			{
				txtbxFactor_FromAttBackup.Text = txtbxFactor_WhereClause.Text;
			}
		}

		/// <summary>
		/// Returns the Tag of the first checked radio button in the factor-method group. Proximity
		/// is replaced by the selected proximity type's value, so it stands for one of the six
		/// variants. Returns "" when none is checked.
		/// </summary>
		private string GetCurrentFactorMethod()
		{
			RadioButton rdo;
			string sMethod = "";

			foreach (Control oControl in grpbxFactorValueChoice.Controls)
			{
				rdo = oControl as RadioButton;
				if (rdo != null)
				{
					if (rdo.Checked)
					{
						if (Convert.ToString(oControl.Tag) == Convert.ToString(rdoFactor_Proximity.Tag))
						{
							sMethod = Convert.ToString(ComboItem.GetSelectedValue(cboFactor_ProxType));
						}
						else
						{
							sMethod = Convert.ToString(oControl.Tag);
						}

						break;
					}
				}
			}

			return sMethod;
		}

		/// <summary>
		/// Switching method restores that method's saved clause. Grid-value and from-attribute
		/// factors get no where condition, so their buttons are disabled and any condition is
		/// removed. The final step shows or hides the condition display based on whether the clause
		/// box is empty.
		/// </summary>
		private void ToggleMode_FactorMethod(object sender, System.EventArgs e)
		{
			SetPageTwoPanels();

			if  (rdoFactor_GridValue.Checked)
			{
				this.btnWhereCondition_Add.Enabled = false;
				this.btnWhereCondition_Delete.Enabled = false;
				this.btnWhereCondition_Edit.Enabled = false;

				RemoveWhereCondition();
			}
			else
			{
				this.btnWhereCondition_Add.Enabled = true;
				this.btnWhereCondition_Delete.Enabled = true;
				this.btnWhereCondition_Edit.Enabled = true;
			}

			// The second requirement label is hidden by default and shown again only for the
			// overlap method.
			lblFactor_Requirement2.Visible = false;

			if (rdoFactor_Proximity.Checked)
			{
				txtbxFactor_WhereClause.Text = txtbxFactor_ProxBackup.Text;
			}

			if (rdoFactor_Overlap.Checked)
			{
				txtbxFactor_WhereClause.Text = txtbxFactor_OverlapBackup.Text;
				lblFactor_Requirement.Text = "(2) Exclude features with ";
				lblFactor_Requirement2.Visible = true;
			}

			if (rdoFactor_FromAttribute.Checked)
			{
				this.btnWhereCondition_Add.Enabled = false;
				this.btnWhereCondition_Delete.Enabled = false;
				this.btnWhereCondition_Edit.Enabled = false;

				RemoveWhereCondition();

				lblFactor_Requirement.Text = "(2) Exclude features with attribute value:";
			}

			if (rdoFactor_GridValue.Checked)
			{
				// Grid-value factors always start with an empty clause.
				this.txtbxFactor_WhereClause.Text = "";
				lblFactor_Requirement.Text = "(2) Exclude features with average grid value:";
			}

			if (txtbxFactor_WhereClause.Text == "")
			{
				RemoveWhereCondition();
			}
			else
			{
				ShowWhereCondition();
			}
		}

		/// <summary>
		/// A change in the requirement choice refreshes the page-two panels and then the proximity
		/// panels.
		/// </summary>
		private void ToggleMode_FactorRequirementMethod(object sender, System.EventArgs e)
		{
			SetPageTwoPanels();

			SetProximityPanels();
		}

		/// <summary>
		/// Index 1 opens a single-selection indicator picker, and index 2 opens an assumption
		/// picker limited to numeric assumptions. Any other index does nothing.
		/// </summary>
		private void GetInputElement(object sender, System.EventArgs e)
		{
			ComboBox cbo = (ComboBox)sender;

			if (cbo.SelectedIndex == 1)
			{
				SelectIndicator frmInputElement = new SelectIndicator(_FormsMgr);
			
				frmInputElement.MultiSelect = false;

				if (frmInputElement.ShowDialog(_FormsMgr.AppWindow) == DialogResult.OK)
				{
					SetElementInfo(frmInputElement.GetElement(),cbo);
				}
			}
			else if (cbo.SelectedIndex == 2)
			{
				SelectAssumption frmAssumption = new SelectAssumption( _FormsMgr );

				frmAssumption.MultiSelect = false;
				frmAssumption.OnlyNumeric = true;

				if (frmAssumption.ShowDialog(_FormsMgr.AppWindow) == DialogResult.OK)
				{
					SetElementInfo(frmAssumption.GetElement(),cbo);
				}
			}
		} // end function: GetInputElement

		/// <summary>
		/// Adds the picked element to the combo box as "[ full name ]" and shows it as the text.
		/// Each pick appends another item.
		/// </summary>
		private void SetElementInfo(ICVElement elem, ComboBox cbo)
		{
			cbo.Items.Add("[ " + elem.FullName + " ]");
			cbo.Text = "[ " + elem.FullName + " ]";
		}

		#endregion
	}
}
