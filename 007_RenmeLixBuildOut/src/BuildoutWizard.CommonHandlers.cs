/*
 * Holds the build-out wizard's shared handlers. The finish, back, cancel, save and help buttons
 * close the dialog or redirect navigation, and the numeric, spatial and visual check boxes keep
 * one another consistent. Every page change, whether from the wizard or from a sidebar link, ends
 * in ShowCurrentPage, which runs the page's own show routine, bolds the matching link and records
 * the help topic that the help button later opens. Import copies values from a user-chosen table
 * into the land-use rules in _landUseRules. Static helpers return the allowable values, value type
 * and display label for a property key.
 */
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Windows.Forms;

using ESRI.ArcGIS.ArcMapUI;
using ESRI.ArcGIS.Catalog;
using ESRI.ArcGIS.CatalogUI;
using ESRI.ArcGIS.Framework;
using ESRI.ArcGIS.Geodatabase;
using ESRI.ArcGIS.Geometry;

using ActiproSoftware.Wizard;

using RenmeLix.Analysis;
using RenmeLix.BasicUI;
using RenmeLix.Utility;
using RenmeLix.BuildOut.Properties;


namespace RenmeLix.BuildOut
{
    public partial class BuildoutWizard : System.Windows.Forms.Form, IBuildOutPropertiesPage
    {
        #region UI Methods
        /// <summary>
        /// Builds the plain-text summary of the numeric build-out setup in four parts: the land-use
        /// layer and attribute, the constraint layers, the existing-building layers, and the road
        /// layers used by the rules. _landUseLayer must already be set, because its members are
        /// read without a check.
        /// </summary>
        private string CreateBuildoutReport()
        {
            string ReportString = null;
            bool AnyRoadsLayers = false;

            ReportString = "*** Numeric Buildout Parameters ***" + Environment.NewLine;
            ReportString += "Land Use Layer: " + this._landUseLayer.LayerName + Environment.NewLine;
            ReportString += "Land Use Attribute: " + this._landUseLayer.DesignationAttribute + Environment.NewLine;

            // An empty list still produces a line, so the report always says explicitly whether
            // constraints or buildings were chosen.
            if (this._constraintLayers.Count == 0)
            {
                ReportString += "No Constraint Layers" + Environment.NewLine;
            }
            else
            {
                ReportString += "Constraint Layers: " + Environment.NewLine;
                foreach (BuildOutLayerParameter cpParam in this._constraintLayers)
                {
                    ReportString += "\t" + cpParam.LayerName + Environment.NewLine;

                }
            }
            if (this._buildingsLayers.Count == 0)
            {
                ReportString += "No Existing Buildings" + Environment.NewLine;
            }
            else
            {
                ReportString += "Existing Buildings Layers: " + Environment.NewLine;
                foreach (BuildOutLayerParameter bpParam in this._buildingsLayers)
                {
                    ReportString += "\t" + bpParam.LayerName + Environment.NewLine;                    
                }
            }

            // This first pass only decides whether the road heading is needed, so it stops at the
            // first rule that follows roads with a roads layer set.
            foreach (LandUseParameter lupParam in this._landUseRules)
            {
                if ((lupParam.SpatialLayoutPattern == ecv_BuildOutSpatialLayoutPatterns.FOLLOW_ROADS) &&
                    (lupParam.SpatialLayoutRoadsLayer != null))
                {
                    AnyRoadsLayers = true;
                    break;
                }
            }

            // The second pass prints one line per qualifying rule, not per distinct layer. For
            // example, two FOLLOW_ROADS rules that share layer Roads print "Roads" twice.
            if (AnyRoadsLayers)
            {
                ReportString +=  Environment.NewLine;
                ReportString += "Road Layers: " + Environment.NewLine;
                foreach (LandUseParameter lup in this._landUseRules)
                {
                    if ((lup.SpatialLayoutPattern == ecv_BuildOutSpatialLayoutPatterns.FOLLOW_ROADS) &&
                         lup.SpatialLayoutRoadsLayer != null)
                    ReportString += "\t" + lup.SpatialLayoutRoadsLayer.LayerName + Environment.NewLine;
                }
            }
            // The result is never null, because the first assignment gives it the header text.
            return ReportString;                      
        }

        /// <summary>
        /// Back from the finish page returns to the end of the last phase that was chosen, not to
        /// the previous page. Spatial is tested first, so with both boxes checked it goes to the
        /// end-of-spatial page. Setting e.Cancel stops the wizard's own back move so the explicit
        /// page choice wins. With neither box checked, the default back behaviour runs.
        /// </summary>
        private void wzdFinish_BackButtonClick(object sender, ActiproSoftware.Wizard.WizardPageCancelEventArgs e)
        {
            if (chkSpatial.Checked == true)
            {
                e.Cancel = true;
                wzdBuildout.SelectedPage = wzdEndOfSpatial;                
            }
            else if (chkNumeric.Checked == true)
            {
                e.Cancel = true;
                wzdBuildout.SelectedPage = wzdEndOfNumeric;                
            }
        }

        /// <summary>
        /// Finishes the wizard and records which phases to run. When results from an earlier run
        /// exist, OverwriteBuildOutForm first asks for confirmation and may return a changed
        /// scenario name. Declining leaves result false, so the wizard stays open with nothing
        /// changed.
        /// </summary>
        private void wzdFinish_FinishButtonClick(object sender, System.EventArgs e)
        {
            bool result = true;

            if (this._hasNumericResults || this._hasSpatialResults)
            {
                owboForm = new OverwriteBuildOutForm();
                owboForm.ScenarioName = this._scenarioName;
                owboForm.Document = this._mxDoc;
                if (owboForm.ShowDialog(this) == DialogResult.OK)
                {
                    this._scenarioName = owboForm.ScenarioName;
                    // The confirmation form is disposed on both the accept and the decline path,
                    // and the scenario name is read before disposal.
                    owboForm.Dispose();
                }
                else
                {
                    owboForm.Dispose();
                    result = false;
                }
            }

            if(result == true)
            {
                // With mixed FAR unchecked, every rule's mixed-use flag is cleared, so settings
                // made while it was on do not reach the run.
                if(this.chkMixedFAR.Checked == false)
                {
                    this.ClearAllMixedUses();
                }

                // The level is reset to None before the flags are OR-ed in, so nothing carries
                // over from an earlier finish. For example, numeric and visual checked gives
                // Numeric | Visual.
                this._executionLevel = ecv_BuildOutExecution.None;
                if(this.chkNumeric.Checked == true)
                {
                    this._executionLevel = this._executionLevel | ecv_BuildOutExecution.Numeric;
                }
                if(this.chkSpatial.Checked == true)
                {
                    this._executionLevel = this._executionLevel | ecv_BuildOutExecution.Spatial;
                }
                if(this.chkVisual.Checked == true)
                {
                    this._executionLevel = this._executionLevel | ecv_BuildOutExecution.Visual;
                }

                // The build-out setup form is shown before this dialog hides, unless it is already
                // visible.
                if(this.Analysis.Application.FormsManager.IsFormVisible(ecv_Form.BuildOutSetup) == false)
                {
                    this.Analysis.Application.FormsManager.ShowForm(ecv_Form.BuildOutSetup);
                }
                // Hide, not Close, is used, so the form object and its settings stay in memory
                // after the OK result is set.
                this.DialogResult = DialogResult.OK;
                this.Hide();
            }
        }

        /// <summary>
        /// Without numeric results, the spatial phase cannot run unless numeric runs too, so
        /// unchecking numeric also unchecks spatial. That assignment raises
        /// chkSpatial_CheckedChanged, which may in turn uncheck visual when there are no spatial
        /// results.
        /// </summary>
        private void chkNumeric_CheckedChanged(object sender, System.EventArgs e)
        {
            if(this.chkNumeric.Checked == false && this._hasNumericResults == false)
            {
                this.chkSpatial.Checked = false;
            }
            this.EnableFinish();
        }

        /// <summary>
        /// Keeps the phase dependencies in both directions. Checking spatial without numeric
        /// results forces numeric on. Unchecking spatial without spatial results forces visual off.
        /// Each forced change raises the other box's handler, and the chain ends because
        /// CheckedChanged fires only when the value actually changes. For example, with no results
        /// at all, checking visual checks spatial, which checks numeric.
        /// </summary>
        private void chkSpatial_CheckedChanged(object sender, System.EventArgs e)
        {
            if(this.chkSpatial.Checked == true)
            {
                if(this._hasNumericResults == false)
                {
                    this.chkNumeric.Checked = true;
                }
            }
            else
            {
                if(this._hasSpatialResults == false)
                {
                    this.chkVisual.Checked = false;
                }
            }
            this.EnableFinish();
        }

        /// <summary>
        /// Visual needs spatial output, so with no spatial results checking visual also checks
        /// spatial, which may in turn check numeric.
        /// </summary>
        private void chkVisual_CheckedChanged(object sender, System.EventArgs e)
        {
            if(this.chkVisual.Checked == true && this._hasSpatialResults == false)
            {
                this.chkSpatial.Checked = true;
            }
            this.EnableFinish();
        }

        /// <summary>
        /// Finish is enabled exactly when at least one phase is checked. Every check-box handler
        /// ends here, so the button follows the final state after any chained changes.
        /// </summary>
        private void EnableFinish()
        {
            if(this.chkNumeric.Checked == true ||
                this.chkSpatial.Checked == true ||
                this.chkVisual.Checked == true)
            {
                this.wzdFinish.FinishButtonEnabled = WizardButtonEnabledDefault.True;
            }
            else
            {
                this.wzdFinish.FinishButtonEnabled = WizardButtonEnabledDefault.False;
            }
        }

        /// <summary>
        /// Every page change, whether from the Next and Back buttons or from a sidebar link, passes
        /// through here to refresh the page.
        /// </summary>
        private void wzdBuildout_AfterPageSelect(object sender, System.EventArgs e)
        {
            this.ShowCurrentPage();
        }

        /// <summary>
        /// Cancel only sets the Cancel result and hides the form. No rule or phase setting is
        /// changed here.
        /// </summary>
        private void wzdBuildout_CancelButtonClick(object sender, System.EventArgs e)
        {
            this.DialogResult = DialogResult.Cancel;
            this.Hide();
        }

        /// <summary>
        /// A non-empty help path takes priority. ShowCurrentPage clears the path for the pages that
        /// use a numeric topic ID, so the ID is used only then.
        /// </summary>
        private void btnHelp_Click(object sender, System.EventArgs e)
        {
            if(string.IsNullOrEmpty(this._helpTopic) == true)
            {
                this.OnHelp(this._helpTopicID);
            }
            else
            {
                this.OnHelp(this._helpTopic);
            }
        }

        /// <summary>
        /// Saves the setup without running it and closes with Abort, which the caller can tell
        /// apart from OK and Cancel. On the mixed-use page the uses are trimmed first. On the
        /// density page a failed CheckDensityRules returns early, so the wizard stays open.
        /// </summary>
        private void btnSave_Click(object sender, System.EventArgs e)
        {
            if(this.wzdBuildout.SelectedPage == this.wzdMixedUse)
            {
                this.TrimUses();
            }
            else if (this.wzdBuildout.SelectedPage == this.wzdDensityRules)
            {
                if (CheckDensityRules()==false)
                    return;
            }
            // The mixed-use flags are cleared here as in the finish path, so a saved setup never
            // keeps them while mixed FAR is unchecked.
            if(this.chkMixedFAR.Checked == false)
            {
                this.ClearAllMixedUses();
            }

            this.DialogResult = DialogResult.Abort;
            this.Hide();
        }

        /// <summary>
        /// Passes the clicked menu item's text to the current unit callback. Nothing happens when
        /// no callback is set. The sender must be a MenuItem for the cast to succeed.
        /// </summary>
        private void AUMenuItem_Click(object sender, System.EventArgs e)
        {
            if(this._unitCallback != null)
            {
                string myText = ((MenuItem)sender).Text;
                this._unitCallback(myText);
            }
        }

        /// <summary>
        /// Same behaviour as the area-unit menu, kept as a separate handler for the linear-unit
        /// menu items.
        /// </summary>
        private void LUMenuItem_Click(object sender, System.EventArgs e)
        {
           if (this._unitCallback != null)
            {
                string myText = ((MenuItem)sender).Text;
                this._unitCallback(myText);
            }
        }

        /// <summary>
        /// Switches the wizard into advanced mode. It reveals the advanced controls, replaces the
        /// density grid's last column with a non-residential measurement drop-down, adds two
        /// attribute columns to the building-layer grid, and moves the sidebar links down to make
        /// room. There is no way back: the button and the switch link are hidden here.
        /// </summary>
        private void btnAdvanced_Click(object sender, System.EventArgs e)
        {
            _isAdvanced = true;
            this.llbSwitchToAdvanced.Visible = false;
            this.btnAdvanced.Visible = false;
            this.lblIDAttribute.Visible = true;
            this.cboIDField.Visible = true;
            this.btnNumericUseAttrs.Visible = true;
            this.chkMixedFAR.Visible = true;
            this.lnkMixedFAR.Visible = true;
            this.btnImport.Visible = true;
            this.btnFAREstimator.Visible = true;
            this.lblAdvancedInfo2.Visible = true;
            this.btnSpatialUseAttributes.Visible = true;
            this.lblAdvancedInfo4.Visible = true;
            this.btnVisualUseAttributes.Visible = true;
            this.btnImportVisual.Visible = true;
            this.lblAdvancedInfo5.Visible = true;
            this.lblAdvancedInfo.Text = Resources.str_lblAdvancedInfo;
            this.lblAdvancedInfo7.Text = "";
            // add non-res units in advanced mode
            DataGridTableStyle densStyle = grdDensity.TableStyles[0];
            // The three choices are the non-residential measurement values offered in advanced
            // mode. Widths are scaled by _expand so columns keep their proportions at other
            // display scales.
            BODataGridComboBoxColumn nrdCol = new BODataGridComboBoxColumn(new object[] { "Floor Area (sq feet)", "Floor Area (sq meters)", "FAR" });
            nrdCol.MappingName = "NonResidentialMeasurement";
            nrdCol.HeaderText = "NRD Measurement";
            nrdCol.Width = (int)(89*_expand);
            // The grid's last column is removed and replaced by the drop-down. This assumes the
            // table style has at least one column and that the last one is the column being
            // replaced; running this step twice would remove the drop-down added the first time.
            densStyle.GridColumnStyles.RemoveAt(densStyle.GridColumnStyles.Count - 1);
            densStyle.GridColumnStyles.Add(nrdCol);
            this.lblValueOrAttr.Visible = true;
            this.lblValueOrAttr2.Visible = true;
            this.lblBuildingFAUnits.Visible = true;
            this.btnBuildingFAUnit.Visible = true;
            DataGridTableStyle bldgStyle = grdBuildingLayers.TableStyles[0];
            ((BODataGridStaticColumn)bldgStyle.GridColumnStyles["LayerName"]).Width = (int)(105*_expand);
            BODataGridLayerParamAttributeCbxColumn bdgCombo = new BODataGridLayerParamAttributeCbxColumn();
            bdgCombo.DropDownStyle = ComboBoxStyle.DropDown;
            // The mapping name binds the column to the member of that exact spelling on the bound
            // objects, so it cannot be changed on its own.
            bdgCombo.MappingName = "DwelllingUnitsAttribute";
            bdgCombo.HeaderText = "Dwelling Units Attribute";
            bdgCombo.Width = Convert.ToInt32(80 * _expand);
            bldgStyle.GridColumnStyles.Add(bdgCombo);
            BODataGridLayerParamAttributeCbxColumn bdgCombo2 = new BODataGridLayerParamAttributeCbxColumn();
            bdgCombo2.DropDownStyle = ComboBoxStyle.DropDown;
            bdgCombo2.MappingName = "FloorAreaAttribute";
            bdgCombo2.HeaderText = "Floor Area Attribute";
            bdgCombo2.Width = Convert.ToInt32(80 * _expand);
            bldgStyle.GridColumnStyles.Add(bdgCombo2);
            this.lnkSelectMixedUse.Visible = true;
            this.lnkMixedUse.Visible = true;
            // The two mixed-use links made visible above sit higher in the list, so every link
            // below moves down two slots. For example, with spacing s the efficiency link moves
            // 2s.
            this.lnkMixedUsePercent.Top += (2 * PAGE_LINK_Y_SPACING);
            this.lnkEfficiency.Top += (2 * PAGE_LINK_Y_SPACING);
            this.lnkBuildingInformation.Visible = true;
            // The building-information link adds a third slot, so the links from constraints down
            // to spatial layout move 3s.
            this.lnkConstraintsToDevelopment.Top += (3 * PAGE_LINK_Y_SPACING);
            this.lnkExistingBuildings.Top += (3 * PAGE_LINK_Y_SPACING);
            this.lnkEndNumericPhase.Top += (3 * PAGE_LINK_Y_SPACING);
            this.lblSpatialBuildOut.Top += (3 * PAGE_LINK_Y_SPACING);
            this.lnkSpatialLayout.Top += (3 * PAGE_LINK_Y_SPACING);
            this.lnkSpatialBuildings.Visible = true;
            // The spatial-buildings link adds a fourth slot, so the remaining links move 4s in
            // total.
            this.lnkEndSpatialPhase.Top += (4 * PAGE_LINK_Y_SPACING);
            this.lnkVisualBuildOut.Top += (4 * PAGE_LINK_Y_SPACING);
            this.lnkFinish.Top += (4 * PAGE_LINK_Y_SPACING);
        }

        /// <summary>
        /// Each sidebar link only selects its page. AfterPageSelect then runs ShowCurrentPage,
        /// which shows the page, bolds this link and sets the help topic.
        /// </summary>
        private void lnkWelcome_LinkClicked(object sender, System.Windows.Forms.LinkLabelLinkClickedEventArgs e)
        {
            this.wzdBuildout.SelectedPage = this.wzdBegin;
        }

        private void lnkLandUseLayer_LinkClicked(object sender, System.Windows.Forms.LinkLabelLinkClickedEventArgs e)
        {
            this.wzdBuildout.SelectedPage = this.wzdLandUseLayer;
        }

        private void lnkDensityRules_LinkClicked(object sender, System.Windows.Forms.LinkLabelLinkClickedEventArgs e)
        {
            this.wzdBuildout.SelectedPage = this.wzdDensityRules;
        }

        private void lnkSelectMixedUse_LinkClicked(object sender, System.Windows.Forms.LinkLabelLinkClickedEventArgs e)
        {
            this.wzdBuildout.SelectedPage = this.wzdSelectMixedUse;
        }

        private void lnkMixedUse_LinkClicked(object sender, System.Windows.Forms.LinkLabelLinkClickedEventArgs e)
        {
            this.wzdBuildout.SelectedPage = this.wzdMixedUse;
        }

        private void lnkMixedUsePercent_LinkClicked(object sender, System.Windows.Forms.LinkLabelLinkClickedEventArgs e)
        {
            this.wzdBuildout.SelectedPage = this.wzdMixedUsePercent;
        }

        private void lnkEfficiency_LinkClicked(object sender, System.Windows.Forms.LinkLabelLinkClickedEventArgs e)
        {
            this.wzdBuildout.SelectedPage = this.wzdEfficiency;
        }

        private void lnkBuildingInformation_LinkClicked(object sender, System.Windows.Forms.LinkLabelLinkClickedEventArgs e)
        {
            this.wzdBuildout.SelectedPage = this.wzdBuildingInfo;
        }

        private void lnkConstraintsToDevelopment_LinkClicked(object sender, System.Windows.Forms.LinkLabelLinkClickedEventArgs e)
        {
            this.wzdBuildout.SelectedPage = this.wzdConstraints;
        }

        private void lnkExistingBuildings_LinkClicked(object sender, System.Windows.Forms.LinkLabelLinkClickedEventArgs e)
        {
            this.wzdBuildout.SelectedPage = this.wzdExistingBuildings;
        }

        private void lnkEndNumericPhase_LinkClicked(object sender, System.Windows.Forms.LinkLabelLinkClickedEventArgs e)
        {
            this.wzdBuildout.SelectedPage = this.wzdEndOfNumeric;
        }

        private void lnkSpatialLayout_LinkClicked(object sender, System.Windows.Forms.LinkLabelLinkClickedEventArgs e)
        {
            this.wzdBuildout.SelectedPage = this.wzdLayout;
        }

        private void lnkSpatialBuildings_LinkClicked(object sender, System.Windows.Forms.LinkLabelLinkClickedEventArgs e)
        {
            this.wzdBuildout.SelectedPage = this.wzdSpatialBuildings;
        }

        private void lnkEndSpatialPhase_LinkClicked(object sender, System.Windows.Forms.LinkLabelLinkClickedEventArgs e)
        {
            this.wzdBuildout.SelectedPage = this.wzdEndOfSpatial;
        }

        private void lnkVisualBuildOut_LinkClicked(object sender, System.Windows.Forms.LinkLabelLinkClickedEventArgs e)
        {
            this.wzdBuildout.SelectedPage = this.wzdVisual;
        }

        private void lnkFinish_LinkClicked(object sender, System.Windows.Forms.LinkLabelLinkClickedEventArgs e)
        {
            this.wzdBuildout.SelectedPage = this.wzdFinish;
        }

        /// <summary>
        /// Toggles a check-box cell with a single click. Only the grid's first table style is
        /// consulted, and only a hit on a cell whose column style is a DataGridBoolColumn is
        /// flipped.
        /// </summary>
        private void datagrid_MouseUp(object sender, MouseEventArgs e)
        {
            DataGrid dg = sender as DataGrid;
            if (dg == null) return;
            DataGrid.HitTestInfo ht = dg.HitTest(e.X, e.Y);  
            try
            {
                DataGridTableStyle ts = null;
                if (dg.TableStyles.Count == 0 )
                    return;
                ts = dg.TableStyles[0]; 
                // The column-count test keeps the style lookup within range when the hit column
                // has no matching style.
                if (ht.Type == DataGrid.HitTestType.Cell && 
                    ts.GridColumnStyles.Count > ht.Column && 
                    ts.GridColumnStyles[ht.Column] is DataGridBoolColumn)
                    dg[ht.Row, ht.Column] = !(bool)dg[ht.Row, ht.Column];
            }
            catch (Exception) { }
        }
        
        #endregion

        #region Private Methods

        /// <summary>
        /// Only the MixedUseBuildings flag is cleared. Each rule's MixedUseBuildingUses text is
        /// left unchanged.
        /// </summary>
        private void ClearAllMixedUses()
        {
            foreach(LandUseParameter lupParam in this._landUseRules)
            {
                lupParam.MixedUseBuildings = false;
            }
        }

        /// <summary>
        /// Imports rule values from a table chosen in the ImportTable dialog. Each mapped parameter
        /// is first resolved to a field index. Every row is then read, matched to a land-use rule
        /// by its land-use value, and its non-null mapped values are copied into that rule. Rows
        /// with no matching rule are skipped. When several rows share a land-use value, later rows
        /// overwrite the values from earlier ones.
        /// </summary>
        private void Import(ecv_BuildOutStartPage StartPage)
        {
            ImportTable importSetup = new ImportTable();
            importSetup.Map = this._map;
            importSetup.StartPage = StartPage;
            importSetup.LandUseRules = this._landUseRules;
            if(importSetup.ShowDialog(this) == DialogResult.OK)
            {
                ITable table = null;
                int mapping = 0;
                int landUseIndex = 0;
                int residentialMeasurementIndex = -1;
                int residentialDensityValueIndex = -1;
                int nonResidentialMeasurementIndex = -1;
                int nonResidentialDensityValueIndex = -1;
                int dwellingUnitsPerBldgIndex = -1;
                int efficiencyPctIndex = -1;
                int mixedUseBldgUsesIndex = -1;
                int floorsPerBldgIndex = -1;
                int bldgFootprintAreaIndex = -1;
                int spatialLayoutPatternIndex = -1;
                int minBldgSepIndex = -1;
                int roadsLayerIndex = -1;
                int roadSetbackDistanceIndex = -1;
                int dddModelPathIndex = -1;
                int resUsePctIndex = -1, nonResUsePctIndex = -1;
                IQueryFilter queryFilter = null;
                ICursor cursor = null;
                IRow row = null;
                string landUseValue = null;
                LandUseParameter lupParam = null;
                residentialMeasurementIndex = -1;
                residentialDensityValueIndex = -1;
                nonResidentialMeasurementIndex = -1;
                nonResidentialDensityValueIndex = -1;
                dwellingUnitsPerBldgIndex = -1;
                mixedUseBldgUsesIndex = -1;
                floorsPerBldgIndex = -1;
                bldgFootprintAreaIndex = -1;
                spatialLayoutPatternIndex = -1;
                resUsePctIndex = -1;
                nonResUsePctIndex = -1;
                efficiencyPctIndex = -1;
                table = importSetup.Table;
                // The land-use field's index is the key column for every row. The dialog supplies
                // the field name.
                landUseIndex = table.FindField(importSetup.LandUseField);
                // FindField returns -1 for a field that is not in the table. That mapping is then
                // skipped and its index stays -1, which later means "not imported". If two
                // mappings name the same parameter, the last one wins.
                foreach(ParameterFieldMap fieldMap in importSetup.Fields)
                {
                    mapping = table.FindField(fieldMap.ToField);
                    if(mapping >= 0)
                    {
                        switch(fieldMap.FromParam)
                        {
                            case ecv_BuildOutValueType.DUMeasurement:
                                residentialMeasurementIndex = mapping;
                                break;

                            case ecv_BuildOutValueType.DUPerBuilding:
                                dwellingUnitsPerBldgIndex = mapping;
                                break;

                            case ecv_BuildOutValueType.DUQuantity:
                                residentialDensityValueIndex = mapping;
                                break;

                            case ecv_BuildOutValueType.EfficiencyPct:
                                efficiencyPctIndex = mapping;
                                break;

                            case ecv_BuildOutValueType.FAMeasurement:
                                nonResidentialMeasurementIndex = mapping;
                                break;

                            case ecv_BuildOutValueType.FAQuantity:
                                nonResidentialDensityValueIndex = mapping;
                                break;

                            case ecv_BuildOutValueType.FootprintArea:
                                bldgFootprintAreaIndex = mapping;
                                break;

                            case ecv_BuildOutValueType.FootprintFloors:
                                floorsPerBldgIndex = mapping;
                                break;

                            case ecv_BuildOutValueType.LayoutPattern:
                                spatialLayoutPatternIndex = mapping;
                                break;

                            case ecv_BuildOutValueType.MinimumSeparation:
                                minBldgSepIndex = mapping;
                                break;

                            case ecv_BuildOutValueType.ModelFile:
                                dddModelPathIndex = mapping;
                                break;

                            case ecv_BuildOutValueType.RoadLayer:
                                roadsLayerIndex = mapping;
                                break;

                            case ecv_BuildOutValueType.RoadSetback:
                                roadSetbackDistanceIndex = mapping;
                                break;

                            case ecv_BuildOutValueType.ResidentialPct:
                                resUsePctIndex = mapping;
                                break;

                            case ecv_BuildOutValueType.NonResidentialPct:
                                nonResUsePctIndex = mapping;
                                break;

                            case ecv_BuildOutValueType.MixedUseBldgUses:
                                mixedUseBldgUsesIndex = mapping;
                                break;
                        }
                    }
                }
                // An empty where clause with all fields returns every row and column. The
                // recycling cursor reuses one row object, so each row's values are read before
                // NextRow is called again.
                queryFilter = new QueryFilterClass();
                queryFilter.WhereClause = "";
                queryFilter.SubFields = "*";
                cursor = table.Search(queryFilter, true);
                row = cursor.NextRow();
                while(row != null)
                {
                    // Rules are looked up by the string form of the key value. For example, a
                    // numeric code 12 is matched as "12".
                    landUseValue = row.get_Value(landUseIndex).ToString();
                    lupParam = this.GetLandUseRule(landUseValue);
                    if(lupParam != null)
                    {
                        // Each value is copied only when its field is mapped and the cell is not
                        // null, so a null cell keeps the rule's current value.
                        if(residentialMeasurementIndex != -1 && !Convert.IsDBNull(row.get_Value(residentialMeasurementIndex)))
                        {
                            lupParam.ResidentialMeasurement = row.get_Value(residentialMeasurementIndex).ToString();
                        }
                        if(residentialDensityValueIndex != -1 && !Convert.IsDBNull(row.get_Value(residentialDensityValueIndex)))
                        {
                            lupParam.ResidentialDensityValue = Convert.ToDouble(row.get_Value(residentialDensityValueIndex));
                        }
                        if(efficiencyPctIndex != -1 && !Convert.IsDBNull(row.get_Value(efficiencyPctIndex)))
                        {
                            lupParam.CompositeBuildoutEfficiencyPercent = Convert.ToDouble(row.get_Value(efficiencyPctIndex));
                        }
                        if(nonResidentialMeasurementIndex != -1 && !Convert.IsDBNull(row.get_Value(nonResidentialMeasurementIndex)))
                        {
                            lupParam.NonResidentialMeasurement = row.get_Value(nonResidentialMeasurementIndex).ToString();
                        }
                        if(nonResidentialDensityValueIndex != -1 && !Convert.IsDBNull(row.get_Value(nonResidentialDensityValueIndex)))
                        {
                            lupParam.NonResidentialDensityValue = Convert.ToDouble(row.get_Value(nonResidentialDensityValueIndex));
                        }
                        if(dwellingUnitsPerBldgIndex != -1 && !Convert.IsDBNull(row.get_Value(dwellingUnitsPerBldgIndex)))
                        {
                            // Convert.ToInt32 rounds fractional values to the nearest integer, and
                            // ties go to the even one. For example, 2.5 becomes 2 and 3.5 becomes
                            // 4.
                            lupParam.DwellingUnitsPerBuilding = Convert.ToInt32(row.get_Value(dwellingUnitsPerBldgIndex));
                        }
                        if(bldgFootprintAreaIndex != -1 && !Convert.IsDBNull(row.get_Value(bldgFootprintAreaIndex)))
                        {
                            lupParam.BuildingFootprintArea = Convert.ToDouble(row.get_Value(bldgFootprintAreaIndex));
                        }
                        if(floorsPerBldgIndex != -1 && !Convert.IsDBNull(row.get_Value(floorsPerBldgIndex)))
                        {
                            lupParam.FloorsPerBuilding = Convert.ToInt32(row.get_Value(floorsPerBldgIndex));
                        }
                        if(spatialLayoutPatternIndex != -1 && !Convert.IsDBNull(row.get_Value(spatialLayoutPatternIndex)))
                        {
                            // A small-integer field is taken as the layout pattern's numeric enum
                            // value. Any other field type is passed as text to the pattern's
                            // string property.
                            if(row.Fields.get_Field(spatialLayoutPatternIndex).Type == esriFieldType.esriFieldTypeSmallInteger)
                            {
                                lupParam.SpatialLayoutPattern = (ecv_BuildOutSpatialLayoutPatterns)Convert.ToInt32(row.get_Value(spatialLayoutPatternIndex));
                            }
                            else
                            {
                                lupParam.SpatialLayoutPatternString = row.get_Value(spatialLayoutPatternIndex).ToString();
                            }
                        }
                        if(minBldgSepIndex != -1 && !Convert.IsDBNull(row.get_Value(minBldgSepIndex)))
                        {
                            lupParam.MinimumBuildingSeparation = Convert.ToDouble(row.get_Value(minBldgSepIndex));
                        }
                        if(dddModelPathIndex != -1 && !Convert.IsDBNull(row.get_Value(dddModelPathIndex)))
                        {
                            lupParam.DDDModelPaths = row.get_Value(dddModelPathIndex).ToString();
                        }
                        if (resUsePctIndex != -1 && !Convert.IsDBNull(row.get_Value(resUsePctIndex)))
                        {
                            lupParam.ResidentialUsePercent = Convert.ToDouble(row.get_Value(resUsePctIndex));
                        }
                        if (nonResUsePctIndex != -1 && !Convert.IsDBNull(row.get_Value(nonResUsePctIndex)))
                        {
                            lupParam.NonResidentialUsePercent = Convert.ToDouble(row.get_Value(nonResUsePctIndex));
                        }
                        if(mixedUseBldgUsesIndex != -1 && !Convert.IsDBNull(row.get_Value(mixedUseBldgUsesIndex)))
                        {
                            // An empty string turns mixed use off for the rule. A non-empty one
                            // turns it on and stores the text as the list of uses.
                            string mixedUses = Convert.ToString(row.get_Value(mixedUseBldgUsesIndex));
                            if (mixedUses != null && mixedUses!= String.Empty)
                            {
                                lupParam.MixedUseBuildings = true;
                                lupParam.MixedUseBuildingUses = mixedUses;
                            }
                            else
                            {
                                lupParam.MixedUseBuildings = false;
                            }
                        }
                        // The roads layer is resolved by name through FindRoadLayer. When no layer
                        // matches, the pattern falls back to RANDOM, so an unresolved name does
                        // not leave the rule following roads. This step runs after the pattern
                        // import above, so the fallback overrides an imported FOLLOW_ROADS on the
                        // same row.
                        if(roadsLayerIndex != -1 && !Convert.IsDBNull(row.get_Value(roadsLayerIndex)))
                        {
                            lupParam.SpatialLayoutRoadsLayer = this.FindRoadLayer(row.get_Value(roadsLayerIndex).ToString());
                            if(lupParam.SpatialLayoutRoadsLayer == null)
                            {
                                lupParam.SpatialLayoutPattern = ecv_BuildOutSpatialLayoutPatterns.RANDOM;
                            }
                        }
                        if(roadSetbackDistanceIndex != -1 && !Convert.IsDBNull(row.get_Value(roadSetbackDistanceIndex)))
                        {
                            lupParam.SpatialLayoutRoadSetbackDistance = Convert.ToDouble(row.get_Value(roadSetbackDistanceIndex));
                        }
                    }
                    row = cursor.NextRow();
                }
            }
        }

        /// <summary>
        /// Replaces the combo box's contents with the collection's items, in the order the
        /// collection enumerates them.
        /// </summary>
        private void ListItems(ComboBox combo, System.Collections.ICollection items)
        {
            combo.Items.Clear();
            foreach(object myObj in items)
            {
                combo.Items.Add(myObj);
            }
        }

        /// <summary>
        /// Moves the bold highlight from the previously current sidebar link to the given one. A
        /// new Font is built from the existing one, so only the style changes. The argument must
        /// not be null.
        /// </summary>
        private void SetCurrentLink(LinkLabel currentLink)
        {
            if(_currentLink != null)
            {
                _currentLink.Font = new Font(_currentLink.Font, FontStyle.Regular);
            }
            _currentLink = currentLink;
            _currentLink.Font = new Font(_currentLink.Font, FontStyle.Bold);
        }

        /// <summary>
        /// Refreshes the wizard for the selected page. It does nothing until the form is loaded, so
        /// page selections made during setup do not run page logic. The rest adjusts the buttons
        /// and then runs the one branch that matches the page.
        /// </summary>
        private void ShowCurrentPage()
        {
            if (_isLoaded == false)
            {
                return;
            }
            // Save is hidden on the welcome page and shown on every other page.
            if(this.wzdBuildout.SelectedPage == this.wzdBegin)
            {
                this.btnSave.Visible = false;
            }
            else
            {
                this.btnSave.Visible = true;
            }
            // On the finish page the Finish button is widened from 75 to 100 and Enter triggers
            // Finish. On all other pages Enter triggers Next.
            if(wzdBuildout.SelectedPage == wzdFinish)
            {
                wzdBuildout.FinishButtonWidth = 100;
                wzdBuildout.FormAcceptButton = WizardAcceptButtonDefault.Finish;
            }
            else
            {
                wzdBuildout.FinishButtonWidth = 75;
                wzdBuildout.FormAcceptButton = WizardAcceptButtonDefault.Next;
            }

            // Each branch runs the page's show routine, bolds its link and sets the help target.
            // The welcome and end-of-numeric pages clear the path and set a numeric ID. All other
            // branches leave the ID as it was, which does not matter while the path is non-empty.
            if(wzdBuildout.SelectedPage == wzdBegin)
            {
                this.Begin_Show();
                this.SetCurrentLink(lnkWelcome);
                _helpTopic = "";
                _helpTopicID = 614;
            }
            else if(wzdBuildout.SelectedPage == wzdLandUseLayer)
            {
                this.LandUseLayer_Show();
                this.SetCurrentLink(lnkLandUseLayer);
                _helpTopic = "Build-Out\\Setting_up_a_build-out_analysis\\Setting_up_a_numeric_build-out_analysis\\Setting_up_a_numeric_build-out_analysis.htm";
            }
            else if(wzdBuildout.SelectedPage == wzdDensityRules)
            {
                this.DensityRules_Show();
                this.SetCurrentLink(lnkDensityRules);
                _helpTopic = "Build-Out\\Setting_up_a_build-out_analysis\\Setting_up_a_numeric_build-out_analysis\\setting_up_density_rules.htm";
            }
            else if(wzdBuildout.SelectedPage == wzdMixedUse)
            {
                this.MixedUse_Show();
                this.SetCurrentLink(lnkMixedUse);
                _helpTopic = "Build-Out\\Setting_up_a_build-out_analysis\\Setting_up_a_numeric_build-out_analysis\\Specifying_mixed-use_designations.htm";
            }
            else if (wzdBuildout.SelectedPage == wzdMixedUsePercent)
            {
                this.MixedUsePercent_Show();
                this.SetCurrentLink(lnkMixedUsePercent);
                _helpTopic = "Build-Out\\Setting_up_a_build-out_analysis\\Setting_up_a_numeric_build-out_analysis\\Specifying_mixed-use_designations.htm";
            }
            else if(wzdBuildout.SelectedPage == wzdEfficiency)
            {
                Efficiency_Show();
                this.SetCurrentLink(lnkEfficiency);
                _helpTopic = "Build-Out\\Setting_up_a_build-out_analysis\\Setting_up_a_numeric_build-out_analysis\\Using_efficiency_factors.htm";
            }
            else if(wzdBuildout.SelectedPage == this.wzdBuildingInfo)
            {
                this.BuildingInfo_Show();
                this.SetCurrentLink(lnkBuildingInformation);
                _helpTopic = "Build-Out\\Setting_up_a_build-out_analysis\\Setting_up_a_numeric_build-out_analysis\\Entering_building_information.htm";
            }
            else if(wzdBuildout.SelectedPage == wzdSelectMixedUse)
            {
                this.SelectMixedUse_Show();
                this.SetCurrentLink(lnkSelectMixedUse);
                _helpTopic = "Build-Out\\Setting_up_a_build-out_analysis\\Setting_up_a_numeric_build-out_analysis\\Specifying_mixed-use_designations.htm";
            }
            else if(wzdBuildout.SelectedPage == wzdConstraints)
            {
                this.Constraints_Show();
                this.SetCurrentLink(lnkConstraintsToDevelopment);
                _helpTopic = "Build-Out\\Setting_up_a_build-out_analysis\\Setting_up_a_numeric_build-out_analysis\\Specifying_constraints_to_development.htm";
            }
            else if(wzdBuildout.SelectedPage == this.wzdExistingBuildings)
            {
                this.ExistingBuildings_Show();
                this.SetCurrentLink(this.lnkExistingBuildings);
                _helpTopic = "Build-Out\\Setting_up_a_build-out_analysis\\Setting_up_a_numeric_build-out_analysis\\specifying_layers_with_existing_buildings.htm";
            }
            else if(wzdBuildout.SelectedPage == this.wzdEndOfNumeric)
            {
                this.EndOfNumeric_Show();
                this.SetCurrentLink(lnkEndNumericPhase);
                _helpTopic = "";
                _helpTopicID = 613;
            }
            else if(wzdBuildout.SelectedPage == this.wzdLayout)
            {
                this.Layout_Show();
                this.SetCurrentLink(lnkSpatialLayout);
                _helpTopic = "Build-Out\\Setting_up_a_build-out_analysis\\Setting_up_a_spatial_build-out_analysis\\Setting_up_a_spatial_build-out_analysis.htm";
            }
            else if(wzdBuildout.SelectedPage == this.wzdSpatialBuildings)
            {
                this.SpatialBuildings_Show();
                this.SetCurrentLink(lnkSpatialBuildings);
                _helpTopic = "Build-Out\\Setting_up_a_build-out_analysis\\Setting_up_a_spatial_build-out_analysis\\Spatial_Buildings.htm";
            }
            else if(wzdBuildout.SelectedPage == this.wzdEndOfSpatial)
            {
                this.EndOfSpatial_Show();
                this.SetCurrentLink(this.lnkEndSpatialPhase);
                _helpTopic = "Build-Out\\working_with_the_build-out_wizard\\working_with_the_build-out_wizard.htm";
            }
            else if(wzdBuildout.SelectedPage == this.wzdVisual)
            {
                this.Visual_Show();
                this.SetCurrentLink(lnkVisualBuildOut);
                _helpTopic = "Build-Out\\Setting_up_a_build-out_analysis\\Setting_up_a_visual_build-out_analysis\\setting_up_a_visual_build-out_analysis.htm";
            }
            else if(wzdBuildout.SelectedPage == this.wzdFinish)
            {
                this.Finish_Show();
                this.SetCurrentLink(lnkFinish);
                _helpTopic = "Build-Out\\working_with_the_build-out_wizard\\Running_a_build-out_analysis.htm";
            }
        }
        #endregion
        /// <summary>
        /// Both overloads pass the topic to CVHtmlHelper.DisplayTopic. The int overload is used
        /// when no help path is set, and the string overload takes the relative help page path.
        /// </summary>
        private void OnHelp(int iTopic)
        {
            CVHtmlHelper.DisplayTopic(iTopic);
        }
        private void OnHelp(string sPage)
        {

            CVHtmlHelper.DisplayTopic(sPage);
        }

        /// <summary>
        /// Sets the grid's current row to the row of its current cell. It does nothing without a
        /// data source, and any exception from the assignment is ignored, leaving the grid as it
        /// was.
        /// </summary>
        private void FixGrid(DataGrid grd)
        {
            if (grd.DataSource == null) return;
            try
            {
                grd.CurrentRowIndex = grd.CurrentCell.RowNumber;
            }
            catch (Exception) { }
        }

        #region strings for static properties

        /// <summary>
        /// Returns the fixed choices for a property key. The arrays are cloned, so callers can
        /// change what they get without touching the shared static lists. The value keys
        /// MinLotSize, MinSeparationDist and Setback have no fixed list and return null, as do
        /// unknown keys.
        /// </summary>
        public static object[] GetAllowableValues(string key)
        {
            switch(key)
            {
                case "BldgFootprintUnits":
                    return (string[]) _areaUnitMenuOptions.Clone() ;
                case "MinSeparationDistUnits":
                case "SetbackUnits":
                    return (string[]) _linearUnitMenuOptions.Clone();
                case "MinLotSizeUnits":
                    // Clone returns object, so the cast restores the array's element type before
                    // it is returned as object[].
                    return (ICVUnit[]) _minLotUnitsOptions.Clone();
                case "FloorAreaUnits":
                    return (ICVUnit[]) _faUnitOptions.Clone();
                case "ResidentialDensityUnits":
                    return (string[]) LandUseParameter.ResidentialMeasurementOptions.Clone();
                case "MinLotSize":
                case "MinSeparationDist":
                case "Setback":
                default:
                    return null;
            }
        }

        /// <summary>
        /// Gives the value type for a property key. The unit keys are strings, and the three value
        /// keys are doubles. Unknown keys default to string.
        /// </summary>
        public static System.Type GetAllowableType(string key)
        {
            switch (key)
            {
                case "BldgFootprintUnits":
                case "MinSeparationDistUnits":
                case "SetbackUnits":
                case "MinLotSizeUnits":
                case "FloorAreaUnits":
                case "ResidentialDensityUnits":
                    return typeof(string);
                case "MinLotSize":
                case "MinSeparationDist":
                case "Setback":
                    return typeof(double);
                default:
                    return typeof(string);
            }
        }

        /// <summary>
        /// Gives the display label for a property key from the resources. An unknown key returns
        /// the key itself; for example, "Width" comes back as "Width".
        /// </summary>
        public static string GetPropertyLabel(string key)
        {
            string label = key;
            switch (key)
            {
                case "BldgFootprintUnits":
                    label = Resources.str_propLbl_BldgFtPrntUnits;
                    break;
                case "MinSeparationDistUnits":
                    label = Resources.str_propLbl_MinSepUnits;
                    break;
                case "SetbackUnits":
                    label = Resources.str_propLbl_SetbackUnits;
                    break;
                case "MinLotSizeUnits":
                    label = Resources.str_propLbl_MinLotUnits;
                    break;
                case "FloorAreaUnits":
                    label = Resources.str_propLbl_FAOutputUnits;
                    break;
                case "MinLotSize":
                    label = Resources.str_propLbl_MinLotSize;
                    break;
                case "MinSeparationDist":
                    label = Resources.str_propLbl_MinSep;
                    break;
                case "Setback":
                    label = Resources.str_propLbl_Setback;
                    break;
                case "ResidentialDensityUnits":
                    label = Resources.str_proplbl_RDUnits;
                    break;
                default:
                    label = key;
                    break;
            }
            return label;
        }
        #endregion
    }
}
