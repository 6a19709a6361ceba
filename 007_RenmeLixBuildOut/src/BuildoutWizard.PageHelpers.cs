/*
 * Sets up and drives the build-out wizard's pages and the rules and layers they edit. Initialize
 * gives every grid DPI-scaled column styles and fills the unit menus, then the Load handler binds
 * the layer lists, removes already-chosen layers from the candidates and opens the begin page.
 * Only the grid of the page about to open is bound to its list, and BeforePageSelect unbinds the
 * rest, so Rebind refreshes a layer grid only while it is visible. The land-use layer page reads
 * the distinct codes of the chosen field and makes the rule list match them, one rule per code.
 * Later pages commit the grid's pending edit with CommitGrid before they read the rules, and
 * several Next handlers cancel the default step and choose the next page themselves.
 */
using System;
using System.Collections;
using System.Drawing;
using System.Windows.Forms;
using ActiproSoftware.Wizard;
using ESRI.ArcGIS.Geodatabase;
using RenmeLix.Analysis;
using RenmeLix.BuildOut.Properties;
using MessageBox = RenmeLix.BasicUI.MessageBox;

namespace RenmeLix.BuildOut
{
    // The wizard's lost helpers: setup of its grids and menus, the pages' Show methods and the
    // handlers of the controls the designer code wires up.
    public partial class BuildoutWizard
    {
        /// <summary>The longest land-use code the build-out tables hold.</summary>
        private const int MAX_USECODE_LENGTH = 50;

        private void Initialize()
        {
            // Scale factor from the screen's horizontal DPI against the 96-DPI baseline: at 144
            // DPI it is 1.5, so a 90-pixel column becomes 135. It must be set before any column is
            // built, since every width goes through W.
            using (Graphics g = CreateGraphics())
                _expand = g.DpiX / 96.0;
            this.Icon = BOResourceLoader.LoadIcon("CV.ico");
            // Every unit string becomes a menu item; all area items share one click handler and
            // all linear items share the other.
            foreach (string sUnit in _areaUnitMenuOptions)
                AreaUnitMenu.MenuItems.Add(new MenuItem(sUnit, new EventHandler(AUMenuItem_Click)));
            foreach (string sUnit in _linearUnitMenuOptions)
                LinearUnitMenu.MenuItems.Add(new MenuItem(sUnit, new EventHandler(LUMenuItem_Click)));

            // A WinForms DataGrid uses a table style only when the style's MappingName matches the
            // bound list's name, so these styles apply once the grid is bound to the rule list.
            // Each column's MappingName names a property of the rule objects, and the columns
            // appear in the order given.
            grdDensity.TableStyles.Add(RulesStyle(
                StaticCol("UseCode", "Land Use", 90),
                TextCol("ResidentialDensityValue", "Residential Density", 80),
                new BODataGridComboBoxColumn(LandUseParameter.ResidentialMeasurementOptions) { MappingName = "ResidentialMeasurement", HeaderText = "RD Measurement", Width = W(120) },
                TextCol("NonResidentialDensityValue", "Non-Res. Density", 80),
                StaticCol("NonResidentialMeasurement", "NRD Measurement", 89)));
            grdSelectMixedUse.TableStyles.Add(RulesStyle(
                StaticCol("UseCode", "Land Use", 150),
                new DataGridBoolColumn() { MappingName = "MixedUseBuildings", HeaderText = "Mixed-Use Buildings", Width = W(120), AllowNull = false }));
            // Unlike the other rule grids, this style is renamed to the mixed-use list's name,
            // because grdMixedUse is bound to one rule's MixedUses, not to the rule list.
            DataGridTableStyle muStyle = RulesStyle(
                StaticCol("UseCode", "Use", 120),
                TextCol("UsePercent", "Percent of Building", 110),
                TextCol("DwellingUnitsFloorArea", "Floor Area per DU", 110));
            muStyle.MappingName = "MixedUseBuildingCollection";
            grdMixedUse.TableStyles.Add(muStyle);
            grdMUPercent.TableStyles.Add(RulesStyle(
                StaticCol("UseCode", "Land Use", 90),
                TextCol("ResidentialUsePercent", Resources.str_ResidentialFrac, 90),
                StaticCol("ResidentialMeasurementString", "Residential Density", 120),
                TextCol("NonResidentialUsePercent", Resources.str_NonResidentialFrac, 90),
                StaticCol("NonResidentialMeasurementString", "Non-Res. Density", 120)));
            grdEfficiency.TableStyles.Add(RulesStyle(
                StaticCol("UseCode", "Land Use", 150),
                TextCol("CompositeBuildoutEfficiencyPercent", Resources.str_Efficiency, 120)));
            grdBuildingInfo.TableStyles.Add(RulesStyle(
                StaticCol("UseCode", "Land Use", 120),
                TextCol("DwellingUnitsPerBuilding", "DU per Building", 100),
                TextCol("FloorsPerBuilding", "Floors", 70),
                TextCol("BuildingFootprintArea", "Footprint Area", 100)));
            // The layout drop-down offers four resource strings, one per pattern. The roads
            // drop-down lists the roads-layer candidates by their LayerName.
            grdLayout.TableStyles.Add(RulesStyle(
                StaticCol("UseCode", "Land Use", 90),
                new BODataGridComboBoxColumn(new object[] { Resources.str_random, Resources.str_grid, Resources.str_followroads, Resources.str_none }) { MappingName = "SpatialLayoutPatternString", HeaderText = "Layout", Width = W(90) },
                TextCol("MinimumBuildingSeparation", "Separation", 80),
                new BODataGridComboBoxColumn(_roadsLayerCandidates, "LayerName") { MappingName = "SpatialLayoutRoadsLayer", HeaderText = "Roads Layer", Width = W(120) },
                TextCol("SpatialLayoutRoadSetbackDistance", "Road Setback", 80)));
            grdSpatialBuildings.TableStyles.Add(RulesStyle(
                StaticCol("UseCode", "Land Use", 120),
                new BODataGridComboBoxColumn(new object[] { Resources.str_points, Resources.str_footprints }) { MappingName = "SpatialBuildingTypeString", HeaderText = "Buildings as", Width = W(100) },
                TextCol("BuildingFootprintArea", "Footprint Area", 100)));
            grdModels.TableStyles.Add(RulesStyle(
                StaticCol("UseCode", "Land Use", 120),
                TextCol("DDDModelPaths", "3D Models", 400)));

            // The two layer grids show layer collections, not rules, so their styles are renamed
            // to those collections' names.
            DataGridTableStyle conStyle = RulesStyle(
                StaticCol("LayerName", "Layer", 150),
                new DataGridBoolColumn() { MappingName = "AllowDensityTransfer", HeaderText = "Density Transfer", Width = W(100), AllowNull = false });
            conStyle.MappingName = "ConstraintLayersCollection";
            grdConstraintLayers.TableStyles.Add(conStyle);
            DataGridTableStyle bldgStyle = RulesStyle(StaticCol("LayerName", "Layer", 200));
            bldgStyle.MappingName = "BuildingLayersCollection";
            grdBuildingLayers.TableStyles.Add(bldgStyle);
        }

        /// <summary>
        /// Truncates after scaling: with _expand at 1.25, a width of 89 becomes 111 (111.25 cut to
        /// 111).
        /// </summary>
        private int W(int iWidth)
        {
            return (int)(iWidth * _expand);
        }

        /// <summary>
        /// Every style starts mapped to the rule list's name, with row headers hidden; callers
        /// rename it when the grid shows another list. Sorting is off so grid rows stay in list
        /// order, which the FAR and model handlers rely on when they use CurrentRowIndex as an
        /// index into _landUseRules.
        /// </summary>
        private DataGridTableStyle RulesStyle(params DataGridColumnStyle[] columns)
        {
            DataGridTableStyle ts = new DataGridTableStyle();
            ts.MappingName = "LandUseRulesCollection";
            ts.AllowSorting = false;
            ts.RowHeadersVisible = false;
            ts.GridColumnStyles.AddRange(columns);
            return ts;
        }

        private BODataGridStaticColumn StaticCol(string sMapping, string sHeader, int iWidth)
        {
            return new BODataGridStaticColumn() { MappingName = sMapping, HeaderText = sHeader, Width = W(iWidth) };
        }

        private BODataGridTextBoxColumn TextCol(string sMapping, string sHeader, int iWidth)
        {
            return new BODataGridTextBoxColumn() { MappingName = sMapping, HeaderText = sHeader, Width = W(iWidth) };
        }

        /// <summary>
        /// Once the command has handed in the layers, rules and settings: binds the lists and grids
        /// to them and shows the first page.
        /// </summary>
        private void BuildoutWizard_Load(object sender, EventArgs e)
        {
            // The available-layer lists are bound directly to the candidate collections and show
            // each layer by LayerName.
            lstAvailableConstraintLayers.DataSource = _constraintLayerCandidates;
            lstAvailableConstraintLayers.DisplayMember = "LayerName";
            lstAvailableBuildingLayers.DataSource = _buildingsLayerCandidates;
            lstAvailableBuildingLayers.DisplayMember = "LayerName";
            // chosen layers are no candidates
            foreach (BuildOutLayerParameter lp in _constraintLayers)
                RemoveCandidate(_constraintLayerCandidates, lp);
            foreach (BuildOutLayerParameter lp in _buildingsLayers)
                RemoveCandidate(_buildingsLayerCandidates, lp);
            // the layer grids show a layer moved into them at once
            _constraintLayers.ListChanged += delegate { Rebind(grdConstraintLayers, _constraintLayers); };
            // Rebind does nothing while a grid is unbound, so layer changes made while another
            // page is open only show once BeforePageSelect binds that grid again.
            _buildingsLayers.ListChanged += delegate { Rebind(grdBuildingLayers, _buildingsLayers); };
            // Runs before the first page is shown. With no rules yet, every listed link is
            // disabled.
            EnablePageLinks();
            _isLoaded = true;
            wzdBuildout.SelectedPage = wzdBegin;
            ShowCurrentPage();
        }

        /// <summary>
        /// The rules and layers are shown by the grid of the page that opens; the grids of the other
        /// pages let go of them, so a rule or layer added or removed moves no hidden grid.
        /// </summary>
        private void wzdBuildout_BeforePageSelect(object sender, WizardPageCancelEventArgs e)
        {
            // The two arrays are parallel: the page at index i owns the grid at index i, so a page
            // added to one must go into the other at the same position. grdMixedUse is not in
            // them, because MixedUse_Show binds it itself.
            WizardPage[] pages = { wzdDensityRules, wzdSelectMixedUse, wzdMixedUsePercent, wzdEfficiency, wzdBuildingInfo, wzdLayout, wzdSpatialBuildings, wzdVisual, wzdConstraints, wzdExistingBuildings };
            DataGrid[] grids = { grdDensity, grdSelectMixedUse, grdMUPercent, grdEfficiency, grdBuildingInfo, grdLayout, grdSpatialBuildings, grdModels, grdConstraintLayers, grdBuildingLayers };
            for (int i = 0; i < pages.Length; i++)
            {
                // The opening page's grid gets its list: the two layer grids get their layer
                // collections and every other grid gets the rules. An empty data member binds the
                // list itself.
                if (pages[i] == e.Page)
                    grids[i].SetDataBinding((grids[i] == grdConstraintLayers) ? (object)_constraintLayers : (grids[i] == grdBuildingLayers) ? (object)_buildingsLayers : _landUseRules, "");
                else if (grids[i].DataSource != null)
                    grids[i].SetDataBinding(null, "");
            }
        }

        /// <summary>
        /// Unbinding before binding the same list again makes the grid read the list afresh. An
        /// unbound grid is left unbound.
        /// </summary>
        private static void Rebind(DataGrid grd, object list)
        {
            if (grd.DataSource == null)
                return;
            grd.SetDataBinding(null, "");
            grd.SetDataBinding(list, "");
        }

        /// <summary>
        /// Matches by LayerID, so a candidate is dropped when it is the same layer by ID even if it
        /// is a different object; every candidate with that ID goes. It loops over an ArrayList
        /// copy because removing from a collection while enumerating it breaks the enumeration.
        /// </summary>
        private static void RemoveCandidate(LayerParameterCollection candidates, BuildOutLayerParameter chosen)
        {
            foreach (BuildOutLayerParameter lp in new ArrayList(candidates))
                if (lp.LayerID == chosen.LayerID) candidates.Remove(lp);
        }

        private void EnablePageLinks()
        {
            // With rules present, updatePageLinks sets the links; with none, every link in the
            // list below is turned off.
            if (_landUseRules.Count > 0)
            {
                updatePageLinks();
                return;
            }
            foreach (LinkLabel link in new LinkLabel[] { lnkDensityRules, lnkSelectMixedUse, lnkMixedUse, lnkMixedUsePercent, lnkEfficiency, lnkBuildingInformation, lnkConstraintsToDevelopment, lnkExistingBuildings, lnkEndNumericPhase, lnkSpatialLayout, lnkSpatialBuildings, lnkEndSpatialPhase, lnkVisualBuildOut, lnkFinish })
                link.Enabled = false;
        }

        /// <summary>
        /// Lets go of the map document (the command sets Document to null before it disposes the form).
        /// </summary>
        private void ClearDocument()
        {
            _mxDoc = null;
            _map = null;
        }

        #region Begin page

        private void Begin_Show()
        {
            // Spatial needs rules plus numeric results, visual needs rules plus spatial results,
            // and finish needs rules only. Without a land-use layer all three stay off even if
            // rules exist.
            bool bHasRules = (_landUseLayer != null && _landUseRules.Count > 0);
            btnSpatial.Enabled = bHasRules && _hasNumericResults;
            btnVisual.Enabled = bHasRules && _hasSpatialResults;
            btnFinish.Enabled = bHasRules;
        }

        private void btnNumeric_Click(object sender, EventArgs e)
        {
            _startPage = ecv_BuildOutStartPage.Numeric;
            wzdBuildout.SelectedPage = wzdLandUseLayer;
        }

        private void btnSpatial_Click(object sender, EventArgs e)
        {
            _startPage = ecv_BuildOutStartPage.Spatial;
            // Starting at the spatial phase unchecks the numeric option; starting at the visual
            // phase below unchecks both numeric and spatial.
            chkNumeric.Checked = false;
            wzdBuildout.SelectedPage = wzdLayout;
        }

        private void btnVisual_Click(object sender, EventArgs e)
        {
            _startPage = ecv_BuildOutStartPage.Visual;
            chkNumeric.Checked = false;
            chkSpatial.Checked = false;
            wzdBuildout.SelectedPage = wzdVisual;
        }

        private void btnFinish_Click(object sender, EventArgs e)
        {
            wzdBuildout.SelectedPage = wzdFinish;
        }

        private void lnkMoreBuildoutInfo_LinkClicked(object sender, LinkLabelLinkClickedEventArgs e)
        {
            OnHelp(@"Build-Out\About_build_out.htm");
        }

        #endregion

        #region Land-use layer page

        private void LandUseLayer_Show()
        {
            _startPage = ecv_BuildOutStartPage.Numeric;
            // Refills the combo only when it is empty or its count differs from the candidates'
            // count, so coming back to this page keeps the user's current choice.
            if (cboLandUseLayer.Items.Count == _landUseLayerCandidates.Count && cboLandUseLayer.Items.Count > 0)
                return;
            cboLandUseLayer.Items.Clear();
            foreach (InputLayerParameter lp in _landUseLayerCandidates)
                cboLandUseLayer.Items.Add(lp);
            // Reselects the layer taken earlier if it is still a candidate, else the first one.
            // After Clear the index is -1, so either selection raises SelectedIndexChanged, which
            // fills the field combos.
            if (_landUseLayer != null && cboLandUseLayer.Items.Contains(_landUseLayer))
                cboLandUseLayer.SelectedItem = _landUseLayer;
            else if (cboLandUseLayer.Items.Count > 0)
                cboLandUseLayer.SelectedIndex = 0;
        }

        private void cboLandUseLayer_SelectedIndexChanged(object sender, EventArgs e)
        {
            InputLayerParameter lp = (InputLayerParameter)cboLandUseLayer.SelectedItem;
            // Only string, short-integer and integer fields are offered. The ID combo is filled by
            // the same call with an extra true argument.
            esriFieldType[] codeTypes = { esriFieldType.esriFieldTypeString, esriFieldType.esriFieldTypeSmallInteger, esriFieldType.esriFieldTypeInteger };
            ListItems(cboLandUseField, lp.GetAttributes(codeTypes, ecv_FieldNameType.FIELD_NAME));
            ListItems(cboIDField, lp.GetAttributes(codeTypes, ecv_FieldNameType.FIELD_NAME, true));
            // The layer's stored designation attribute wins if it is among the fields, else the
            // first field is taken. The ID field is selected only when its stored name (null read
            // as empty) is listed; otherwise this handler leaves the ID selection alone.
            if (!string.IsNullOrEmpty(lp.DesignationAttribute) && cboLandUseField.Items.Contains(lp.DesignationAttribute))
                cboLandUseField.SelectedItem = lp.DesignationAttribute;
            else if (cboLandUseField.Items.Count > 0)
                cboLandUseField.SelectedIndex = 0;
            if (cboIDField.Items.Contains(lp.IDAttribute ?? ""))
                cboIDField.SelectedItem = lp.IDAttribute ?? "";
        }

        private void cboLandUseField_SelectedIndexChanged(object sender, EventArgs e)
        {
            lstDesPreview.Items.Clear();
            foreach (string sCode in GetDesignations())
                lstDesPreview.Items.Add(sCode);
        }

        /// <summary>The distinct values of the chosen designation field, sorted.</summary>
        private ArrayList GetDesignations()
        {
            ArrayList codes = new ArrayList();
            InputLayerParameter lp = (InputLayerParameter)cboLandUseLayer.SelectedItem;
            if (lp == null || cboLandUseField.SelectedItem == null)
                return codes;
            // Visits every feature. Null values count as empty, codes that are empty or only
            // whitespace are skipped, and each code is added once. Padded codes are kept as they
            // are, so "A" and "A " are two codes. Values are compared as strings, so an integer
            // field gives text and sorts alphabetically: "10" comes before "9".
            IFeatureClass fc = lp.FeatureLayer.FeatureClass;
            int iField = fc.FindField(Convert.ToString(cboLandUseField.SelectedItem));
            // The recycling cursor may reuse one feature object for every row; each value is
            // turned into a string at once, so no earlier feature is kept.
            IFeatureCursor cursor = fc.Search(null, true);
            IFeature feature = cursor.NextFeature();
            while (feature != null)
            {
                object oValue = feature.get_Value(iField);
                string sCode = Convert.IsDBNull(oValue) ? "" : Convert.ToString(oValue);
                if (sCode.Trim().Length > 0 && !codes.Contains(sCode))
                    codes.Add(sCode);
                feature = cursor.NextFeature();
            }
            codes.Sort();
            return codes;
        }

        /// <summary>
        /// Takes the chosen layer and field and makes one rule per designation of the layer: new
        /// designations get default rules, rules of designations the layer doesn't hold are dropped.
        /// </summary>
        private void wzdLandUseLayer_NextButtonClick(object sender, WizardPageCancelEventArgs e)
        {
            if (cboLandUseLayer.SelectedItem == null || cboLandUseField.SelectedItem == null)
            {
                MessageBox.Show(this, "Choose a land-use layer and its land-use attribute.", this.Text, System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Exclamation);
                e.Cancel = true;
                return;
            }
            // Every code is checked before anything changes, so a too-long code leaves the layer,
            // its fields and the rules as they were.
            ArrayList codes = GetDesignations();
            foreach (string sCode in codes)
            {
                if (sCode.Length > MAX_USECODE_LENGTH)
                {
                    MessageBox.Show(this, BOResourceLoader.CreateString(Resources.msg_LandUseTooLong, new string[] { sCode, MAX_USECODE_LENGTH.ToString() }), this.Text, System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Exclamation);
                    e.Cancel = true;
                    return;
                }
            }
            // Writes the choice onto the layer parameter itself. Convert.ToString turns an
            // unselected ID field into an empty string.
            _landUseLayer = (InputLayerParameter)cboLandUseLayer.SelectedItem;
            _landUseLayer.DesignationAttribute = Convert.ToString(cboLandUseField.SelectedItem);
            _landUseLayer.IDAttribute = Convert.ToString(cboIDField.SelectedItem);
            // Removal runs over a copy of the list. Rules whose code is still present keep their
            // settings, and only new codes get a default rule with the code as its description.
            // Example: rules A and B with codes B and C leave B unchanged, drop A and add C.
            foreach (LandUseParameter rule in new ArrayList(_landUseRules))
                if (!codes.Contains(rule.UseCode)) _landUseRules.Remove(rule);
            foreach (string sCode in codes)
                if (GetLandUseRule(sCode) == null) _landUseRules.Add(new LandUseParameter(sCode) { UseDescription = sCode });
            updatePageLinks();
        }

        #endregion

        #region Density rules page

        private void DensityRules_Show()
        {
            FixGrid(grdDensity);
        }

        /// <summary>
        /// Densities and percentages are never below zero; a rule that has one is named and the page stays.
        /// </summary>
        private bool CheckDensityRules()
        {
            // Commits the cell being edited first, so a negative value still in the editor is
            // checked too. Stops at the first rule with a negative residential or non-residential
            // density; zero passes.
            CommitGrid(grdDensity);
            foreach (LandUseParameter rule in _landUseRules)
            {
                if (rule.ResidentialDensityValue < 0 || rule.NonResidentialDensityValue < 0)
                {
                    MessageBox.Show(this, "The densities of land use '" + rule.UseCode + "' can't be less than 0.", this.Text, System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Exclamation);
                    return false;
                }
            }
            return true;
        }

        private void wzdDensityRules_NextButtonClick(object sender, WizardPageCancelEventArgs e)
        {
            // Cancels the wizard's own step in every case and picks the page itself, so a failed
            // check keeps the user here. With mixed FAR unchecked, mixed uses are cleared first,
            // then HasMixedUseRules decides between the percent page and the efficiency page.
            e.Cancel = true;
            if (!CheckDensityRules())
                return;
            if (chkMixedFAR.Checked)
                wzdBuildout.SelectedPage = wzdSelectMixedUse;
            else
            {
                ClearAllMixedUses();
                wzdBuildout.SelectedPage = HasMixedUseRules() ? wzdMixedUsePercent : wzdEfficiency;
            }
        }

        private void btnImport_Click(object sender, EventArgs e)
        {
            Import(ecv_BuildOutStartPage.Numeric);
            grdDensity.Refresh();
        }

        private void btnFAREstimator_Click(object sender, EventArgs e)
        {
            using (FARCalculator far = new FARCalculator())
            {
                far.LandUseRules = _landUseRules;
                // The current rule is passed only when the grid row is a valid rule index; row and
                // rule line up because the grid shows the rules unsorted. The dialog gets the same
                // rule list, so the grid is refreshed after it closes.
                if (grdDensity.CurrentRowIndex >= 0 && grdDensity.CurrentRowIndex < _landUseRules.Count)
                    far.CurrentRule = _landUseRules[grdDensity.CurrentRowIndex];
                far.ShowDialog(this);
            }
            grdDensity.Refresh();
        }

        private void btnNumericUseAttrs_Click(object sender, EventArgs e)
        {
            AdvancedOptions advOpt = new AdvancedOptions();
            advOpt.LandUseLayer = _landUseLayer;
            advOpt.ValueSources = _valueSources;
            // Offers the dialog the numeric-phase values: density measures and quantities,
            // residential and non-residential percents, efficiency, and the per-building values.
            advOpt.Values = ecv_BuildOutValueType.DUMeasurement | ecv_BuildOutValueType.DUQuantity | ecv_BuildOutValueType.FAMeasurement | ecv_BuildOutValueType.FAQuantity | ecv_BuildOutValueType.ResidentialPct | ecv_BuildOutValueType.NonResidentialPct | ecv_BuildOutValueType.EfficiencyPct | ecv_BuildOutValueType.DUPerBuilding | ecv_BuildOutValueType.FootprintArea | ecv_BuildOutValueType.FootprintFloors;
            advOpt.ShowDialog(this);
            grdDensity.Refresh();
        }

        private void lnkEstimateFAR_LinkClicked(object sender, LinkLabelLinkClickedEventArgs e)
        {
            OnHelp(@"Build-Out\Setting_up_a_build-out_analysis\Setting_up_a_numeric_build-out_analysis\setting_up_density_rules.htm");
        }

        private void lnkMixedFAR_LinkClicked(object sender, LinkLabelLinkClickedEventArgs e)
        {
            OnHelp(@"Build-Out\Setting_up_a_build-out_analysis\Setting_up_a_numeric_build-out_analysis\Specifying_mixed-use_designations.htm");
        }

        private void lnkWhatDataIsRequired_LinkClicked(object sender, LinkLabelLinkClickedEventArgs e)
        {
            OnHelp(@"Build-Out\Setting_up_a_build-out_analysis\Setting_up_a_numeric_build-out_analysis\Setting_up_a_numeric_build-out_analysis.htm");
        }

        #endregion

        #region Mixed-use pages

        private void SelectMixedUse_Show()
        {
            FixGrid(grdSelectMixedUse);
        }

        private void wzdSelectMixedUse_NextButtonClick(object sender, WizardPageCancelEventArgs e)
        {
            // Commits the checkbox edit before GetNextMURule is asked, with null, for a mixed-use
            // rule. If it returns one, that rule's uses are edited next; otherwise the page is
            // chosen as on the density page.
            e.Cancel = true;
            CommitGrid(grdSelectMixedUse);
            _currentMURule = GetNextMURule(null);
            if (_currentMURule != null)
                wzdBuildout.SelectedPage = wzdMixedUse;
            else
                wzdBuildout.SelectedPage = HasMixedUseRules() ? wzdMixedUsePercent : wzdEfficiency;
        }

        /// <summary>
        /// The uses of the current mixed-use land use: one row per other land use, with its share
        /// of the building.
        /// </summary>
        private void MixedUse_Show()
        {
            // With no current rule, takes whatever GetNextMURule returns for null. If that is also
            // null, the page is left as it was.
            if (_currentMURule == null)
                _currentMURule = GetNextMURule(null);
            if (_currentMURule == null)
                return;
            // Each land-use rule not yet among the current rule's uses is appended with two zero
            // values, the current land use included. The UseCode check keeps repeat visits from
            // adding a use twice, and TrimUses later drops those left at 0 percent.
            foreach (LandUseParameter rule in _landUseRules)
            {
                bool bListed = false;
                foreach (MixedUseBuildingParameter mu in _currentMURule.MixedUses)
                    if (mu.UseCode == rule.UseCode) bListed = true;
                if (!bListed)
                    _currentMURule.MixedUses.Add(new MixedUseBuildingParameter(rule.UseCode, 0, 0));
            }
            lblMixedUseLU.Text = _currentMURule.UseCode;
            // The floor-area unit label comes from the first use; with no uses the label keeps its
            // old text.
            if (_currentMURule.MixedUses.Count > 0)
                lblFloorAreaUnit.Text = _currentMURule.MixedUses[0].DUFloorAreaUnits.PluralName;
            // Bound here because this grid is not among the pages' grids that BeforePageSelect
            // binds.
            grdMixedUse.SetDataBinding(_currentMURule.MixedUses, "");
            FixGrid(grdMixedUse);
            SetMixedUsesPercentTotal();
        }

        /// <summary>Uses left at 0 percent are not part of the building.</summary>
        private void TrimUses()
        {
            if (_currentMURule == null)
                return;
            // Commits only while the grid is bound, then removes every use at 0 percent or below,
            // looping over a copy so removal is allowed.
            if (grdMixedUse.DataSource != null)
                CommitGrid(grdMixedUse);
            foreach (MixedUseBuildingParameter mu in new ArrayList(_currentMURule.MixedUses))
                if (mu.UsePercent <= 0) _currentMURule.MixedUses.Remove(mu);
        }

        private void SetMixedUsesPercentTotal()
        {
            // Without a current rule the label keeps its old text.
            if (_currentMURule != null)
                lblTotalPercent.Text = _currentMURule.MixedUsesPercentTotal.ToString() + " %";
        }

        #endregion

        #region Spatial pages

        private void wzdLayout_NextButtonClick(object sender, WizardPageCancelEventArgs e)
        {
            // VerifyRandomTries runs on every Next. Outside advanced mode the default step is
            // cancelled and the wizard goes straight to the end-of-spatial page; otherwise the
            // normal next page follows.
            VerifyRandomTries();
            if (!_isAdvanced)
            {
                e.Cancel = true;
                wzdBuildout.SelectedPage = wzdEndOfSpatial;
            }
        }

        /// <summary>
        /// Double-click on a land use opens the model browser; its chosen models become the land
        /// use's models.
        /// </summary>
        private void grdModels_DoubleClick(object sender, EventArgs e)
        {
            int iRow = grdModels.CurrentRowIndex;
            // The row index is used as the rule index, which holds because the grid shows
            // _landUseRules unsorted. Rows outside the rule list do nothing.
            if (iRow < 0 || iRow >= _landUseRules.Count)
                return;
            using (ModelBrowser browser = new ModelBrowser())
            {
                browser.ModelPath = _ModelPath;
                // Only OK with at least one model replaces the paths, joined with semicolons:
                // models a and b become "a;b". The browser's last folder is kept for the next
                // opening. Cancel or an empty choice keeps the old paths.
                if (browser.ShowDialog(this) == DialogResult.OK && browser.ModelFiles.Length > 0)
                {
                    _landUseRules[iRow].DDDModelPaths = string.Join(";", browser.ModelFiles);
                    _ModelPath = browser.ModelPath;
                    grdModels.Refresh();
                }
            }
        }

        #endregion

        /// <summary>Ends the edit of the grid's current cell, keeping what was typed.</summary>
        private static void CommitGrid(DataGrid grd)
        {
            // Does nothing when the grid is unbound, has no table style or has no current row. The
            // current column is looked up in the first table style and ignored if past its column
            // count. EndEdit with false keeps the typed value instead of abandoning it.
            if (grd.DataSource == null || grd.TableStyles.Count == 0 || grd.CurrentRowIndex < 0)
                return;
            GridColumnStylesCollection cols = grd.TableStyles[0].GridColumnStyles;
            if (grd.CurrentCell.ColumnNumber < cols.Count)
                grd.EndEdit(cols[grd.CurrentCell.ColumnNumber], grd.CurrentRowIndex, false);
        }

        /// <summary>The rule of a land-use code, or null.</summary>
        private LandUseParameter GetLandUseRule(string sUseCode)
        {
            // Exact, case-sensitive match on the code; the first matching rule wins.
            foreach (LandUseParameter rule in _landUseRules)
                if (rule.UseCode == sUseCode) return rule;
            return null;
        }

        /// <summary>The roads layer of the given name, or null.</summary>
        private BuildOutLayerParameter FindRoadLayer(string sLayerName)
        {
            // Case-insensitive name match against the roads candidates; the first match is
            // returned.
            foreach (BuildOutLayerParameter lp in _roadsLayerCandidates)
                if (string.Compare(lp.LayerName, sLayerName, true) == 0) return lp;
            return null;
        }
    }
}
