/*
 * Handles the build-out wizard's page events, from the mixed-use pages through efficiency,
 * building information, constraints, existing buildings, the end of the numeric phase, spatial
 * layout, spatial buildings and visual models, to the finish summary. Most Back and Next handlers
 * cancel the wizard's own page move and set wzdBuildout.SelectedPage directly, so the route
 * depends on _isAdvanced, _startPage and which land-use rules use mixed-use buildings. The *_Show
 * methods fill a page's controls from _landUseRules, and several read the first rule as
 * representative of all of them. Each unit button stores in _unitCallback the method that applies
 * the chosen unit before it opens a unit menu. Unit choices are written straight into the shared
 * rules, layer lists and static fields.
 */
using System;
using System.Collections;
using System.ComponentModel;
using System.Data;
using System.Drawing;
using System.Windows.Forms;
using System.Drawing.Printing;

using ESRI.ArcGIS.Carto;
using ESRI.ArcGIS.Display;
using ESRI.ArcGIS.Geometry;
using ESRI.ArcGIS.Geodatabase;
using ESRI.ArcGIS.Framework;
using ESRI.ArcGIS.ArcMapUI;
using ESRI.ArcGIS.ADF.CATIDs;

using RenmeLix.Utility;
using RenmeLix.Analysis;
using RenmeLix.AnalysisUI;
using RenmeLix.BasicUI;
using Microsoft.VisualBasic;
using ActiproSoftware.Wizard;
using MessageBox = RenmeLix.BasicUI.MessageBox;
using MessageBoxButtons = System.Windows.Forms.MessageBoxButtons;
using MessageBoxIcon = System.Windows.Forms.MessageBoxIcon;

namespace RenmeLix.BuildOut
{
  public partial class BuildoutWizard : System.Windows.Forms.Form, IBuildOutPropertiesPage
  {
    #region Mixed-use-related handlers

    /// <summary>
    /// Steps backwards through the rules that have MixedUseBuildings set, one rule per press. The
    /// wizard's move is cancelled so the same page is redrawn for the earlier rule, and the
    /// selection page is shown only once no earlier rule is left.
    /// </summary>
    private void wzdMixedUse_BackButtonClick(object sender, WizardPageCancelEventArgs e)
    {
        // TrimUses runs before _currentMURule moves, so it runs while the rule just edited is
        // still current.
        TrimUses();
        ((System.ComponentModel.CancelEventArgs)(e)).Cancel = true;

        _currentMURule = GetPrevMURule(_currentMURule);
        if(_currentMURule == null)
        {
            grdMixedUse.DataSource = null;
            wzdBuildout.SelectedPage = wzdSelectMixedUse;
        }
        else
            MixedUse_Show();

    }

    /// <summary>
    /// Mirrors the Back handler going forwards. After the last mixed-use rule it goes to the
    /// mixed-use percent page when HasMixedUseRules finds a rule with both densities set, and
    /// otherwise goes to the efficiency page.
    /// </summary>
    private void wzdMixedUse_NextButtonClick(object sender, WizardPageCancelEventArgs e)
    {
        TrimUses();
        ((System.ComponentModel.CancelEventArgs)(e)).Cancel = true;

        _currentMURule = GetNextMURule(_currentMURule);
        if (_currentMURule == null)
        {
            grdMixedUse.DataSource = null;
            if (HasMixedUseRules())
                wzdBuildout.SelectedPage = wzdMixedUsePercent;
            else
                wzdBuildout.SelectedPage = wzdEfficiency;
        }
        else
            MixedUse_Show();
    }

    /// <summary>
    /// Linear search forward from the rule after the given one. A null rule starts at index 0
    /// through i = -1 then i++. For example, with rules [A (no mixed use), B (mixed), C (mixed)],
    /// null gives B, B gives C and C gives null.
    /// </summary>
    private LandUseParameter GetNextMURule(LandUseParameter rule)
    {
        int i = 0;
        if (rule == null)
            i = -1;
        else
            i = _landUseRules.IndexOf(rule);
        i++;

        for (; i < _landUseRules.Count; i++)
        {
            rule = (LandUseParameter)_landUseRules[i];
            if (rule.MixedUseBuildings)
                return rule;
        }
        return null;
    }

    /// <summary>
    /// Backward counterpart of GetNextMURule. A null rule starts at the last index, so
    /// GetPrevMURule(null) gives the last mixed-use rule, and for [A, B (mixed), C (mixed)] C gives
    /// B and B gives null.
    /// </summary>
    private LandUseParameter GetPrevMURule(LandUseParameter rule)
    {
        int i = 0;
        if (rule == null)
            i = _landUseRules.Count;
        else
            i = _landUseRules.IndexOf(rule);
        i--;

        for (; i >= 0; i--)
        {
            rule = (LandUseParameter)_landUseRules[i];
            if (rule.MixedUseBuildings)
                return rule;
        }
        return null;
    }

    private void btnMixedUseUnit_Click(object sender, System.EventArgs e)
    {
        // The callback is stored before the menu opens, so the unit chosen in the shared area menu
        // is applied to the mixed-use rule.
        _unitCallback = new UnitCallbackDelegate(MixedUseUnitCallback);
        AreaUnitMenu.Show(lblFloorAreaUnit, new Point(0, lblFloorAreaUnit.Height));
    }

    /// <summary>
    /// Only the uses of the rule currently shown take the new floor-area unit. Other mixed-use
    /// rules keep their own unit until they are shown and changed.
    /// </summary>
    private void MixedUseUnitCallback(string sUnit)
    {
        lblFloorAreaUnit.Text = sUnit;
        if (_currentMURule != null)
        {
            foreach (MixedUseBuildingParameter parameter in _currentMURule.MixedUses)
              parameter.DUFloorAreaUnits = RenmeLix.Analysis.CVUnits.Instance[sUnit];
        }
    }

    private void grdMixedUse_CurrentCellChanged(object sender, System.EventArgs e)
    {
        SetMixedUsesPercentTotal();
    }

    /// <summary>
    /// Columns 1 and 3 of the first table style are locked and show an override value while the
    /// default option is checked. The casts depend on those positions holding
    /// BODataGridTextBoxColumn styles.
    /// </summary>
    private void updateMupColumnStyles()
    {
        DataGridTableStyle tableStyle = grdMUPercent.TableStyles[0];

        BODataGridTextBoxColumn boStyleR = (BODataGridTextBoxColumn)tableStyle.GridColumnStyles[1];
        BODataGridTextBoxColumn boStyleN = (BODataGridTextBoxColumn)tableStyle.GridColumnStyles[3];

        boStyleR.ReadOnly = this.rdoMupDefault.Checked;
        boStyleR.ShowOverrideValue = this.rdoMupDefault.Checked;
        boStyleN.ReadOnly = this.rdoMupDefault.Checked;
        boStyleN.ShowOverrideValue = this.rdoMupDefault.Checked;

        // The default option writes 100 into both percentages of every bound rule, so the stored
        // data matches what the grid shows and the values are not only an overlay.
        if (this.rdoMupDefault.Checked)
        {
            foreach (LandUseParameter luRule in (LandUseRulesCollection)grdMUPercent.DataSource)
            {
                luRule.ResidentialUsePercent = 100;
                luRule.NonResidentialUsePercent = 100;
            }
            boStyleR.OverrideValue = "100";
            boStyleN.OverrideValue = "100";
        }
        else
        {
            boStyleR.OverrideValue = null;
            boStyleN.OverrideValue = null;
       }
        grdMUPercent.Refresh();
    }

    /// <summary>
    /// Only enables links and never disables them. lnkMixedFAR is enabled when chkMixedFAR is
    /// checked, and lnkMixedUse only when it is unchecked and some rule has mixed use.
    /// </summary>
    private void updatePageLinks()
    {
      if (this.chkMixedFAR.Checked)
        this.lnkMixedFAR.Enabled = true;
      else if (HasMixedUseRules())
        this.lnkMixedUse.Enabled = true;
      this.lnkDensityRules.Enabled = true;
      this.lnkEfficiency.Enabled = true;
      this.lnkBuildingInformation.Enabled = true;
      this.lnkConstraintsToDevelopment.Enabled = true;
      this.lnkExistingBuildings.Enabled = true;
      this.lnkEndNumericPhase.Enabled = true;
      this.lnkSpatialLayout.Enabled = true;
      this.lnkSpatialBuildings.Enabled = true;
      this.lnkEndSpatialPhase.Enabled = true;
      this.lnkVisualBuildOut.Enabled = true;
      this.lnkFinish.Enabled = true;
    }

    /// <summary>
    /// CheckedChanged fires when this button is checked and also when it is unchecked, so the
    /// column styles are recalculated in both directions.
    /// </summary>
    private void rdoMupDefault_CheckedChanged(object sender, System.EventArgs e)
    {
        lblMixedUsePercentInfo.Visible = false;
        updateMupColumnStyles();
    }

    private void rdoMupSmallerPercentages_CheckedChanged(object sender, System.EventArgs e)
    {
        lblMixedUsePercentInfo.Visible = true;
    }

    /// <summary>
    /// The test must stay the same as the one in MixedUsePercent_Show: a rule counts only when both
    /// density types are not NONE and both values are above zero.
    /// </summary>
    private bool HasMixedUseRules()
    {
        foreach (LandUseParameter luRule in _landUseRules)
        {
            if (luRule.ResidentialDensityType != ecv_BuildOutDensityTypes.NONE &&
              luRule.ResidentialDensityValue > 0 &&
              luRule.NonResidentialDensityType != ecv_BuildOutDensityTypes.NONE &&
              luRule.NonResidentialDensityValue > 0)
            {
                return true;
            }
        }
        return false;
    }

    /// <summary>
    /// Builds a fresh collection holding only the rules that pass the mixed-use test. Any of those
    /// rules with a percent other than 100 switches the page to the smaller-percentages option, and
    /// nothing here sets the default option back to checked.
    /// </summary>
    private void MixedUsePercent_Show()
    {
        LandUseRulesCollection luRules = new LandUseRulesCollection();
        lnkMixedUsePercent.Enabled = true;
        foreach (LandUseParameter luRule in _landUseRules)
        {
            if (luRule.ResidentialDensityType != ecv_BuildOutDensityTypes.NONE &&
              luRule.ResidentialDensityValue > 0 &&
              luRule.NonResidentialDensityType != ecv_BuildOutDensityTypes.NONE &&
              luRule.NonResidentialDensityValue > 0)
            {
                luRules.Add(luRule);
                if (luRule.NonResidentialUsePercent != 100 || luRule.ResidentialUsePercent != 100)
                {
                    rdoMupDefault.Checked = false;
                    rdoMupSmallerPercentages.Checked = !rdoMupDefault.Checked;
                }
            }
        }
        // With no qualifying rules the page is skipped in favour of the efficiency page.
        if (luRules.Count == 0)
            wzdBuildout.SelectedPage = wzdEfficiency;
        else
        {
            grdMUPercent.SetDataBinding(luRules, "");
            FixGrid(grdMUPercent);
        }
        updateMupColumnStyles();
    }

    /// <summary>
    /// Going back from the percent page returns to the last mixed-use rule, or to the density rules
    /// page when no rule has mixed-use buildings.
    /// </summary>
    private void wzdMixedUsePercent_BackButtonClick(object sender, WizardPageCancelEventArgs e)
    {
        ((System.ComponentModel.CancelEventArgs)(e)).Cancel = true;

        _currentMURule = GetPrevMURule(null);
        if (_currentMURule == null)
            wzdBuildout.SelectedPage = wzdDensityRules;
        else
            wzdBuildout.SelectedPage = wzdMixedUse;
    }

    #endregion

    #region Efficiency Page

    /// <summary>
    /// Reads the flag from the first rule only, so _landUseRules must hold at least one rule or the
    /// index throws.
    /// </summary>
    private void Efficiency_Show()
    {
        LandUseParameter luRule = null;

        FixGrid(grdEfficiency);

        luRule = (LandUseParameter)_landUseRules[0];
        rdoAssumeEff100.Checked = luRule.CompositeBuildoutEfficiencyUsed ? false : true;
        rdoEnterEffData.Checked = rdoAssumeEff100.Checked ? false : true;
        EnableGrid(rdoAssumeEff100.Checked ? false : true);
    }

    private void rdoAssumeEff100_CheckedChanged(object sender, System.EventArgs e)
    {
        // The guard limits writes to the rules to times when the efficiency page is the selected
        // page.
        if (wzdBuildout.SelectedPage == wzdEfficiency)
        {
            EnableGrid(rdoAssumeEff100.Checked ? false : true);
            foreach (LandUseParameter luRule in _landUseRules)
            {
                // Every rule gets the same flag, which keeps the first-rule reading in
                // Efficiency_Show representative.
                luRule.CompositeBuildoutEfficiencyUsed = (rdoAssumeEff100.Checked ? false : true);
            }
        }
    }

    /// <summary>
    /// When the grid is disabled, the efficiency column shows the override "100" instead of each
    /// rule's stored percent, matching the assume-100% option.
    /// </summary>
    private void EnableGrid(bool bEnable)
    {
        DataGridTableStyle tableStyle = null;

        tableStyle = grdEfficiency.TableStyles["LandUseRulesCollection"];
        BODataGridTextBoxColumn col = (BODataGridTextBoxColumn)tableStyle.GridColumnStyles["CompositeBuildoutEfficiencyPercent"];
        if (bEnable)
            col.OverrideValue = null;
        else
            col.OverrideValue = "100";
        grdEfficiency.Enabled = bEnable;
    }

    /// <summary>
    /// Uses the same routing as Back on the percent page, except that rules with mixed use go to
    /// the percent page first.
    /// </summary>
    private void wzdEfficiency_BackButtonClick(object sender, WizardPageCancelEventArgs e)
    {
        ((System.ComponentModel.CancelEventArgs)(e)).Cancel = true;
        if (HasMixedUseRules())
            wzdBuildout.SelectedPage = wzdMixedUsePercent;
        else
        {
            _currentMURule = GetPrevMURule(null);
            if (_currentMURule == null)
                wzdBuildout.SelectedPage = wzdDensityRules;
            else
                wzdBuildout.SelectedPage = wzdMixedUse;
        }
        // The grid is re-enabled on leaving, and Efficiency_Show calls EnableGrid again on return.
        grdEfficiency.Enabled = true;
    }

    private void wzdEfficiency_NextButtonClick(object sender, WizardPageCancelEventArgs e)
    {
        grdEfficiency.Enabled = true;
        // In non-advanced mode the next page is always the constraints page. In advanced mode the
        // wizard's own Next order is left to run.
        if (!_isAdvanced)
        {
            ((System.ComponentModel.CancelEventArgs)(e)).Cancel = true;
            wzdBuildout.SelectedPage = wzdConstraints;
        }
    }

    private void lnkEfficiencyValues_LinkClicked(object sender, LinkLabelLinkClickedEventArgs e)
    {
      OnHelp(@"Build-Out\Setting_up_a_build-out_analysis\Setting_up_a_numeric_build-out_analysis\Using_efficiency_factors.htm");
    }

    #endregion

    #region Building Info Page

    private void BuildingInfo_Show()
    {
        LandUseParameter luRule = null;
        
        FixGrid(grdBuildingInfo);

        // Every rule shares one footprint unit through FootprintAreaUnitCallback, so the first
        // rule's unit names it for all of them.
        luRule = (LandUseParameter)_landUseRules[0];
        lblFootprintAreaUnit.Text = luRule.BuildingFootprintUnits.PluralName;
    }

    private void lnkBuildingInfo_LinkClicked(object sender, LinkLabelLinkClickedEventArgs e)
    {
      OnHelp(@"Build-Out\Setting_up_a_build-out_analysis\Setting_up_a_numeric_build-out_analysis\Entering_building_information.htm");
    }

    private void btnSelectFAUnit_Click(object sender, System.EventArgs e)
    {
        _unitCallback = new UnitCallbackDelegate(FootprintAreaUnitCallback);
        AreaUnitMenu.Show(lblFootprintAreaUnit, new Point(0, lblFootprintAreaUnit.Height));
    }

    /// <summary>
    /// Sets the same BuildingFootprintUnits property as SpatialFootprintUnitCallback, so a change
    /// on either page shows on the other.
    /// </summary>
    private void FootprintAreaUnitCallback(string sUnit)
    {
        lblFootprintAreaUnit.Text = sUnit;
        foreach (LandUseParameter luRule in _landUseRules)
         luRule.BuildingFootprintUnits = RenmeLix.Analysis.CVUnits.Instance[sUnit];
    }

    #endregion

    #region Constraints page

    private void Constraints_Show()
    {
        FixGrid(grdConstraintLayers);

        EnableConstraintsButtons();

        // The combo is filled once from the static option list, and later visits reuse those
        // items.
        if (cboMinLotUnits.Items.Count == 0)
        {
            foreach (RenmeLix.Analysis.ICVUnit unit in _minLotUnitsOptions)
                cboMinLotUnits.Items.Add(unit);
        }
        // If _minLotUnit is not one of the combo's items, the combo and the text box keep whatever
        // they showed before.
        if (cboMinLotUnits.Items.Contains(_minLotUnit))
        {
            cboMinLotUnits.SelectedItem = _minLotUnit;
            txtMinLotSize.Text = _minLotSize.ToString();
        }

        chkUseMinLotSize.Checked = _useMinLotSize;
    }

    /// <summary>
    /// Add needs a selected candidate in the list, and Remove needs at least one chosen constraint
    /// layer.
    /// </summary>
    private void EnableConstraintsButtons()
    {
        if (lstAvailableConstraintLayers.SelectedIndex >= 0)
            btnAddConstraint.Enabled = true;
        else
            btnAddConstraint.Enabled = false;
        if (_constraintLayers.Count == 0)
            btnRemoveConstraint.Enabled = false;
        else
            btnRemoveConstraint.Enabled = true;
    }

    private void lnkDensityTransfer_LinkClicked(object sender, LinkLabelLinkClickedEventArgs e)
    {
      OnHelp(@"Build-Out\Setting_up_a_build-out_analysis\Setting_up_a_numeric_build-out_analysis\setting_up_density_rules.htm");
    }

    private void lnkRoadPlacement_LinkClicked(object sender, LinkLabelLinkClickedEventArgs e)
    {
      OnHelp(@"Build-Out\Setting_up_a_build-out_analysis\Setting_up_a_numeric_build-out_analysis\Specifying_constraints_to_development.htm");
    }

    #region Constraint layer transfer

    private void btnAddConstraint_Click(object sender, System.EventArgs e)
    {
        // Enumerates a copied ArrayList of the selection, so the loop works over a fixed set while
        // candidates are removed.
        foreach(BuildOutLayerParameter bop in new ArrayList(lstAvailableConstraintLayers.SelectedItems))
        {
            // Only the feature layer carries over into the new ConstraintLayerParameter.
            _constraintLayers.Add(new ConstraintLayerParameter(bop.FeatureLayer));
            _constraintLayerCandidates.Remove(bop);
        }
        EnableConstraintsButtons();
    }

    private void btnRemoveConstraint_Click(object sender, System.EventArgs e)
    {
        int i = 0;
        ArrayList aList = new ArrayList();
        // First pass collects the rows to remove, so indices do not shift while the loop is still
        // reading them. A row counts if it is selected or is the grid's current row.
        for (i = 0; i < _constraintLayers.Count; i++)
        {
            // An exception from a single row is swallowed, and that row is simply not removed.
            try
            {
                if (grdConstraintLayers.IsSelected(i) || i == grdConstraintLayers.CurrentRowIndex)
                    aList.Add(_constraintLayers[i]);
            }
            catch (Exception)
            {
            }
        }
        foreach (BuildOutLayerParameter  lp in aList)
        {
            _constraintLayers.Remove(lp);
            // A removed layer goes back to the candidates as a new BuildOutLayerParameter built
            // from its feature layer.
            _constraintLayerCandidates.Add(new BuildOutLayerParameter(lp.FeatureLayer));
        }
        EnableConstraintsButtons();
    }

    private void lstAvailableConstraintLayers_SelectedIndexChanged(object sender, System.EventArgs e)
    {
        EnableConstraintsButtons();
    }

    #endregion

    #region Constraint layer grid handlers

    private void grdConstraintLayers_CurrentCellChanged(object sender, System.EventArgs e)
    {
        // A click in column 0 selects the whole row, so btnRemoveConstraint_Click sees it through
        // IsSelected.
        if (grdConstraintLayers.CurrentCell.ColumnNumber == 0)
        {
            this.grdConstraintLayers.Select( this.grdConstraintLayers.CurrentRowIndex);
            EnableConstraintsButtons();
        }
    }

    private void grdConstraintLayers_Click(object sender, System.EventArgs e)
    {
        DataGrid.HitTestInfo hi = null;
        // The hit test uses the cursor position converted to grid coordinates, because Click
        // carries no location.
        hi = grdConstraintLayers.HitTest(grdConstraintLayers.PointToClient(System.Windows.Forms.Control.MousePosition));
        if (hi.Type == DataGrid.HitTestType.Cell && hi.Column == 0)
        {
            grdConstraintLayers.Select(hi.Row);
            EnableConstraintsButtons();
        }
    }

    #endregion

    #region Handlers for minimum-lot-size UI

    private void cboMinLotUnit_SelectedIndexChanged(object sender, System.EventArgs e)
    {
        // Writes the static field, so the choice is shared by every wizard instance and survives
        // into the next one.
        _minLotUnit = (RenmeLix.Analysis.ICVUnit)cboMinLotUnits.SelectedItem;
    }

    private void chkUseMinLotSize_CheckedChanged(object sender, System.EventArgs e)
    {
        _useMinLotSize = chkUseMinLotSize.Checked;
        txtMinLotSize.Enabled = _useMinLotSize;
        cboMinLotUnits.Enabled = _useMinLotSize;
    }

    #endregion

    #region Constraints wizard page handlers

    private void wzdConstraints_NextButtonClick(object sender, WizardPageCancelEventArgs e)
    {
        // The text is parsed only while the minimum lot size is in use. A parse failure keeps the
        // page open with an error and leaves _minLotSize unchanged.
        if (_useMinLotSize)
        {
            try
            {
                _minLotSize = double.Parse(txtMinLotSize.Text);
            }
            catch (Exception)
            {
                MessageBox.Show(this, "Please enter a valid number for minimum lot size.", "Build-Out Wizard", MessageBoxButtons.OK, MessageBoxIcon.Error);
                ((System.ComponentModel.CancelEventArgs)(e)).Cancel = true;
            }
        }
    }

    private void wzdConstraints_BackButtonClick(object sender, WizardPageCancelEventArgs e)
    {
        if (_useMinLotSize)
        {
            try
            {
                _minLotSize = double.Parse(txtMinLotSize.Text);
            }
            catch (Exception)
            {
                // OK in this prompt keeps the user on the page to fix the number, and Cancel lets
                // the move go ahead with _minLotSize unchanged.
                if (MessageBox.Show(this, "Please enter a valid number for minimum lot size.", "Build-Out Wizard", MessageBoxButtons.OKCancel, MessageBoxIcon.Error) == DialogResult.OK)
                    ((System.ComponentModel.CancelEventArgs)(e)).Cancel = true;
            }
        }
        // In non-advanced mode Back skips straight to the efficiency page.
        if (!_isAdvanced)
        {
            ((System.ComponentModel.CancelEventArgs)(e)).Cancel = true;
            wzdBuildout.SelectedPage = wzdEfficiency;
        }
    }

    #endregion

    #endregion

    #region Existing buildings page

    private void ExistingBuildings_Show()
    {
        FixGrid(grdBuildingLayers);

        // When building layers exist, the first layer's floor-area unit names them all. Otherwise
        // the first rule's footprint unit is shown.
        if (_buildingsLayers.Count > 0)
        {
            BuildingLayerParameter blParm = null;
            blParm = (BuildingLayerParameter)_buildingsLayers[0];
            lblBuildingFAUnits.Text = blParm.FloorAreaUnits.PluralName;
        }
        else
        {
            LandUseParameter luRule = null;
            luRule = (LandUseParameter)_landUseRules[0];
            lblBuildingFAUnits.Text = luRule.BuildingFootprintUnits.PluralName;
        }
        EnableBuildingsButtons();
    }

    #region Existing buildings layer buttons

    private void btnAddComLayer_Click(object sender, System.EventArgs e)
    {
        BuildingLayerParameter blp = null;
        foreach (BuildOutLayerParameter bop in new ArrayList(lstAvailableBuildingLayers.SelectedItems))
        {
            blp = new BuildingLayerParameter(bop.FeatureLayer);
            // Each new layer takes the unit last chosen through BuildingFAUnitCallback.
            blp.FloorAreaUnits = this._FAUnit;  // insert fld units
            _buildingsLayers.Add(blp);
            _buildingsLayerCandidates.Remove(bop);
        }
        EnableBuildingsButtons();
    }

    private void btnRemoveComLayer_Click(object sender, System.EventArgs e)
    {
        int i = 0;
        ArrayList aList = new ArrayList();
        for (i = 0; i < _buildingsLayers.Count; i++)
        {
            try
            {
                if (grdBuildingLayers.IsSelected(i) || i == grdBuildingLayers.CurrentRowIndex)
                    aList.Add(_buildingsLayers[i]);
            }
            catch (Exception)
            {
            }
        }
        // Removed layers return to the candidates as new BuildingLayerParameter objects that hold
        // only the feature layer.
        foreach (BuildOutLayerParameter lp in aList)
        {
            _buildingsLayers.Remove(lp);
            _buildingsLayerCandidates.Add(new BuildingLayerParameter(lp.FeatureLayer));
        }
        EnableBuildingsButtons();
    }

    private void EnableBuildingsButtons()
    {
        if (lstAvailableBuildingLayers.SelectedIndex >= 0)
            btnAddComLayer.Enabled = true;
        else
            btnAddComLayer.Enabled = false;
        if (_buildingsLayers.Count == 0)
            btnRemoveComLayer.Enabled = false;
        else
            btnRemoveComLayer.Enabled = true;
    }

    private void btnBuildingFAUnit_Click(object sender, System.EventArgs e)
    {
        _unitCallback = new UnitCallbackDelegate(BuildingFAUnitCallback);
        AreaUnitMenu.Show(lblBuildingFAUnits, new Point(0, lblBuildingFAUnits.Height));
    }

    private void BuildingFAUnitCallback(string sUnit)
    {
        lblBuildingFAUnits.Text = sUnit;
        // _FAUnit is kept so that layers added later get the same unit as the ones already listed.
        _FAUnit = RenmeLix.Analysis.CVUnits.Instance[sUnit];
        foreach (BuildingLayerParameter bp in _buildingsLayers)
            bp.FloorAreaUnits = _FAUnit;
    }

    #endregion

    #region handlers from existing buildings grid

    private void lstAvailableBuildingLayers_SelectedIndexChanged(object sender, System.EventArgs e)
    {
        EnableBuildingsButtons();
    }

    private void grdBuildingLayers_CurrentCellChanged(object sender, System.EventArgs e)
    {
        if (grdBuildingLayers.CurrentCell.ColumnNumber == 0)
        {
            this.grdBuildingLayers.Select(this.grdBuildingLayers.CurrentRowIndex);
            EnableBuildingsButtons();
        }
    }

    private void grdBuildingLayers_Click(object sender, System.EventArgs e)
    {
        DataGrid.HitTestInfo hi = null;
        hi = grdBuildingLayers.HitTest(grdBuildingLayers.PointToClient(System.Windows.Forms.Control.MousePosition));
        if (hi.Type == DataGrid.HitTestType.Cell && hi.Column == 0)
        {
            grdBuildingLayers.Select(hi.Row);
            EnableBuildingsButtons();
        }
    }

    #endregion

    #endregion

    #region End of Numeric wizard page handlers

    private void EndOfNumeric_Show()
    {
        // Fills the output floor-area combo once. The stored static unit is selected only when it
        // is one of the items.
        if (cboFAUnits.Items.Count == 0)
        {
            foreach (RenmeLix.Analysis.ICVUnit unit in _faUnitOptions)
                cboFAUnits.Items.Add(unit);
        }
        if (cboFAUnits.Items.Contains(_outputFAUnit))
            cboFAUnits.SelectedItem = _outputFAUnit;
        chkNumeric.Checked = true;
    }

    #region bottom links

    private void lnkBackSaveExitCancel2_LinkClicked(object sender, LinkLabelLinkClickedEventArgs e)
    {
      OnHelp(@"Build-Out\working_with_the_build-out_wizard\working_with_the_build-out_wizard.htm");
    }

    #endregion

    private void cboFAUnits_SelectedIndexChanged(object sender, System.EventArgs e)
    {
        _outputFAUnit = (RenmeLix.Analysis.ICVUnit)cboFAUnits.SelectedItem;
    }

    private void btnEndNumericDoSpatial_Click(object sender, System.EventArgs e)
  {
      wzdBuildout.SelectedPage = wzdLayout;
  }

    /// <summary>
    /// Finishing straight after the numeric phase clears the spatial and visual checks, so those
    /// phases are recorded as not done.
    /// </summary>
    private void btnEndNumericFinish_Click(object sender, System.EventArgs e)
    {
        wzdBuildout.SelectedPage = wzdFinish;
        chkVisual.Checked = false;
        chkSpatial.Checked = false;
    }
    #endregion

    #region Spatial Layout wizard page handlers

    /// <summary>
    /// Resets the spatial values of every rule, then refreshes the unit labels from the first rule
    /// as Layout_Show does.
    /// </summary>
    private void btnApplySpatialLayoutDefaults_Click(object sender, System.EventArgs e)
    {
        int i;
        LandUseParameter luRule;
        for (i = 0; i < _landUseRules.Count; i++)
        {
            luRule = _landUseRules[i];
            luRule.ResetSpatialValues();
        }
        grdLayout.Refresh();

        luRule = _landUseRules[0];
        lblMinSepUnit.Text = luRule.MinimumBuildingSeparationUnits.PluralName;
        lblRoadSetbackUnit.Text = luRule.SpatialLayoutRoadSetbackUnits.PluralName;
  }

    private void Layout_Show()
  {
        FixGrid(grdLayout);

        // The import button appears only in advanced mode when the wizard started at the spatial
        // phase.
        if (_isAdvanced && _startPage == ecv_BuildOutStartPage.Spatial)
            btnImportSpatial.Visible = true;
        else
            btnImportSpatial.Visible = false;

        EnableSpatialColumns();
        grdLayout.Refresh();

        LandUseParameter luRule = _landUseRules[0];
        lblMinSepUnit.Text = luRule.MinimumBuildingSeparationUnits.PluralName;
        lblRoadSetbackUnit.Text = luRule.SpatialLayoutRoadSetbackUnits.PluralName;
  }

    /// <summary>
    /// For each value source of a spatial type, the matching grid column is looked up by name and
    /// made read-only when its value comes from the land-use layer. For example, RoadSetback with
    /// GetFromLULayer true locks SpatialLayoutRoadSetbackDistance. Every other value type leaves
    /// tableStyle null and is skipped.
    /// </summary>
    private void EnableSpatialColumns()
    {
        DataGridTableStyle tableStyle = null;
        DataGridColumnStyle col = null;

        foreach (ValueParameter vp in _valueSources)
        {
            switch (vp.ValueType)
            {
                // spatial layout values:
                case ecv_BuildOutValueType.MinimumSeparation:
                case ecv_BuildOutValueType.LayoutPattern:
                case ecv_BuildOutValueType.RoadSetback:
                {
                    tableStyle = grdLayout.TableStyles["LandUseRulesCollection"];
                }
                break;

                default:
                  tableStyle = null;
                  break;
            }

            if (tableStyle != null)
            {
                switch (vp.ValueType)
                {
                    case ecv_BuildOutValueType.MinimumSeparation:
                        col = tableStyle.GridColumnStyles["MinimumBuildingSeparation"];
                        break;
                    case ecv_BuildOutValueType.LayoutPattern:
                        col = tableStyle.GridColumnStyles["SpatialLayoutPatternString"];
                        break;
                    case ecv_BuildOutValueType.RoadSetback:
                        col = tableStyle.GridColumnStyles["SpatialLayoutRoadSetbackDistance"];
                        break;
                    default:
                        col = null;
                        break;
                }
                if (col != null)
                    col.ReadOnly = vp.GetFromLULayer;
            }
        }
    }

    private void lnkRandomGridFollowRoad_LinkClicked(object sender, LinkLabelLinkClickedEventArgs e)
    {
      OnHelp(@"Build-Out\Setting_up_a_build-out_analysis\Setting_up_a_spatial_build-out_analysis\choosing_a_layout_pattern.htm");
    }

    #region units-related

    private void btnMinSepUnit_Click(object sender, EventArgs e)
    {
        _unitCallback = new UnitCallbackDelegate(MinSepUnitCallback);
        LinearUnitMenu.Show(lblMinSepUnit, new Point(0, lblMinSepUnit.Height));
    }

    private void MinSepUnitCallback(string sUnit)
    {
        lblMinSepUnit.Text = sUnit;
        foreach (LandUseParameter luRule in _landUseRules)
         luRule.MinimumBuildingSeparationUnits = RenmeLix.Analysis.CVUnits.Instance[sUnit];
    }

    private void SetSameRoadLayer()
    {
        SetSameRoadLayer(null);
    }

    /// <summary>
    /// With no layer given, the first rule that has a roads layer supplies it. If none has one, no
    /// rule changes.
    /// </summary>
    private void SetSameRoadLayer(BuildOutLayerParameter layer)
    {
        // if no layer passed, find a non-null layer
        if (layer == null)
        {
            foreach (LandUseParameter luRule in _landUseRules)
            {
                if (luRule.SpatialLayoutRoadsLayer != null)
                {
                    layer = luRule.SpatialLayoutRoadsLayer;
                    break;  // foreach
                }
            }
        }
        // if one is found, set it in all the rules
        if (layer != null)
        {
            foreach (LandUseParameter luRule in _landUseRules)
            {
                luRule.SpatialLayoutRoadsLayer = layer;
            }
        }
    }

    #endregion
    
    #region secondary road layer handlers

    private void chkSameRoadLayer_CheckedChanged(object sender, System.EventArgs e)
    {
        // Unchecking does nothing, so each rule keeps the layer it had.
        if (chkSameRoadLayer.Checked)
        {
            SetSameRoadLayer();
            grdLayout.Refresh();
        }
    }

    #endregion

    #region grid handlers

    private void grdLayout_Validated(object sender, System.EventArgs e)
    {
        // _iOldRow and _iOldColumn name the cell last left, so an edit in the road layer column
        // spreads to all rules once the edit is committed.
        if (_iOldRow >= 0 && _iOldColumn == 3)  // road layer column
        {
            try
            {
                if (chkSameRoadLayer.Checked)
                {
                    LandUseParameter luRule = null;
                    luRule = (LandUseParameter)_landUseRules[_iOldRow];
                    SetSameRoadLayer(luRule.SpatialLayoutRoadsLayer);
                    grdLayout.Refresh();
                }
            }
            catch (Exception)
            {
            }
        }
    }

    private void grdLayout_CurrentCellChanged(object sender, System.EventArgs e)
    {
        LandUseParameter luRule = null;
        // Spreads the road layer from the cell just left before the stored row and column are
        // overwritten below. The order matters, because the new cell must not be read as the
        // edited one.
        if (_iOldRow >= 0 && _iOldColumn == 3)  // road layer column
        {
            try
            {
                if (chkSameRoadLayer.Checked)
                {
                    luRule = (LandUseParameter)_landUseRules[_iOldRow];
                    SetSameRoadLayer(luRule.SpatialLayoutRoadsLayer);
                    grdLayout.Refresh();
                }
            }
            catch (Exception)
            {
            }
        }
        // Remembered for the next cell change and for grdLayout_Validated.
        _iOldRow = grdLayout.CurrentCell.RowNumber;
        _iOldColumn = grdLayout.CurrentCell.ColumnNumber;
    }

    #endregion

    private void btnRoadSetbackUnit_Click(object sender, EventArgs e)
    {
        _unitCallback = new UnitCallbackDelegate(RoadSetbackUnitCallback);
        LinearUnitMenu.Show(lblRoadSetbackUnit, new Point(0, lblRoadSetbackUnit.Height));
    }

    private void RoadSetbackUnitCallback(string sUnit)
    {
        lblRoadSetbackUnit.Text = sUnit;
        foreach (LandUseParameter luRule in _landUseRules)
         luRule.SpatialLayoutRoadSetbackUnits = RenmeLix.Analysis.CVUnits.Instance[sUnit];
    }

    private void btnImportSpatial_Click(object sender, System.EventArgs e)
    {
        Import(ecv_BuildOutStartPage.Spatial);
        grdLayout.Refresh();
    }

    private void btnSpatialUseAttributes_Click(object sender, EventArgs e)
    {
        AdvancedOptions advOpt = new AdvancedOptions();
        advOpt.LandUseLayer = _landUseLayer;
        advOpt.ValueSources = _valueSources;
        // The flag combination limits the dialog to the three spatial value types. After OK, the
        // column locks are worked out again from the updated sources.
        advOpt.Values = (ecv_BuildOutValueType)(ecv_BuildOutValueType.MinimumSeparation | ecv_BuildOutValueType.LayoutPattern | ecv_BuildOutValueType.RoadSetback);
        if (advOpt.ShowDialog(this) == DialogResult.OK)
        {
            EnableSpatialColumns();
            grdLayout.Refresh();
        }
    }

    private void wzdLayout_BackButtonClick(object sender, WizardPageCancelEventArgs e)
    {
        // When the wizard started at the spatial phase, Back goes to the begin page instead of the
        // numeric pages.
        if (_startPage == ecv_BuildOutStartPage.Spatial)
        {
            ((System.ComponentModel.CancelEventArgs)(e)).Cancel = true;
            wzdBuildout.SelectedPage = wzdBegin;
        }
    }
  #endregion

    #region Spatial Buildings wizard page handlers

    private void SpatialBuildings_Show()
    {
        FixGrid(grdSpatialBuildings);
        LandUseParameter luRule = null;
        luRule = (LandUseParameter)_landUseRules[0];
        lblSpatialFootprintUnit.Text = luRule.BuildingFootprintUnits.PluralName;
    }

    private void btnSpatialFootprintUnit_Click(object sender, System.EventArgs e)
    {
        _unitCallback = new UnitCallbackDelegate(SpatialFootprintUnitCallback);
        AreaUnitMenu.Show(lblSpatialFootprintUnit, new Point(0, lblSpatialFootprintUnit.Height));
    }

    /// <summary>
    /// Updates the same footprint unit as the numeric building information page.
    /// </summary>
    private void SpatialFootprintUnitCallback(string unit)
    {
        lblSpatialFootprintUnit.Text = unit;
        foreach (LandUseParameter luRule in _landUseRules)
         luRule.BuildingFootprintUnits = RenmeLix.Analysis.CVUnits.Instance[unit];
    }

    #endregion

    #region End of Spatial wizard page handlers

    private void EndOfSpatial_Show()
    {
        chkSpatial.Checked = true;
    }

    private void cboFootprintOutputUnits_SelectedIndexChanged(object sender, System.EventArgs e)
    {
    }

    private void btnEndSpatialFinish_Click(object sender, System.EventArgs e)
    {
        wzdBuildout.SelectedPage = wzdFinish;
    }

    private void btnEndSpatialVisual_Click(object sender, System.EventArgs e)
    {
        wzdBuildout.SelectedPage = wzdVisual;
    }

    #endregion

    #region Visual wizard page handlers

    #region handlers from number-of-tries box and slider control

    private void txtRandomTries_Validating(object sender, System.ComponentModel.CancelEventArgs e)
    {
        VerifyRandomTries();
    }

    private void trkRandomTries_ValueChanged(object sender, System.EventArgs e)
    {
        // The slider drives the text box, and VerifyRandomTries drives the slider in turn.
        txtRandomTries.Text = trkRandomTries.Value.ToString();
    }

    private void txtRandomTries_LostFocus(object sender, System.EventArgs e)
    {
        VerifyRandomTries();
    }

    /// <summary>
    /// Keeps the text box and slider in step. Text that is not numeric is replaced by the slider
    /// value, and numbers are clamped to 1..100, so "250" becomes 100 and "0" becomes 1. A value
    /// such as "2.5" passes IsNumeric but fails int.Parse, so it ends up reset to the slider value.
    /// </summary>
    private void VerifyRandomTries()
    {
        if (!Information.IsNumeric(txtRandomTries.Text))
        {
            txtRandomTries.Text = trkRandomTries.Value.ToString();
            return;
        }
        try
        {
            int i = int.Parse(txtRandomTries.Text);
            if (i < 1)
                i = 1;
            if (i > 100)
                i = 100;
            trkRandomTries.Value = i;
        }
        catch (Exception)
        {
        }
        // Always copies the slider value back, so the text box shows exactly what was accepted.
        txtRandomTries.Text = trkRandomTries.Value.ToString();
    }

    #endregion

    #region visual buildout using models page

    private void Visual_Show()
    {
        FixGrid(grdModels);

        // The import button appears only in advanced mode when the wizard started at the visual
        // phase.
        if (_isAdvanced && _startPage == ecv_BuildOutStartPage.Visual)
            btnImportVisual.Visible = true;
        else
            btnImportVisual.Visible = false;
        EnableVisualColumns();
        grdModels.Refresh();

        chkVisual.Checked = true;
    }

    private void EnableVisualColumns()
    {
        // Only a ModelFile source matters. Its column is read-only when the model path comes from
        // the land-use layer.
        foreach (ValueParameter vp in _valueSources)
        {
            switch (vp.ValueType)
            {
                case ecv_BuildOutValueType.ModelFile:
                    grdModels.TableStyles["LandUseRulesCollection"].GridColumnStyles["DDDModelPaths"].ReadOnly = vp.GetFromLULayer;
                    grdModels.Invalidate();
                    break;
            }
        }
    }

    private void btnVisualUseAttributes_Click(object sender, EventArgs e)
    {
        AdvancedOptions advOpt = new AdvancedOptions();
        advOpt.LandUseLayer = _landUseLayer;
        advOpt.ValueSources = _valueSources;
        // Limits the advanced-options dialog to the model file value. After OK, the column lock is
        // worked out again.
        advOpt.Values = ecv_BuildOutValueType.ModelFile;
        if (advOpt.ShowDialog(this) == DialogResult.OK)
        {
            EnableVisualColumns();
            grdModels.Refresh();
        }
    }

    private void btnImportVisual_Click(object sender, System.EventArgs e)
    {
        Import(ecv_BuildOutStartPage.Visual);
        grdModels.Refresh();
    }

    private void wzdVisual_BackButtonClick(object sender, WizardPageCancelEventArgs e)
    {
        // When the wizard started at the visual phase, Back goes to the begin page.
        if (_startPage == ecv_BuildOutStartPage.Visual)
        {
            ((System.ComponentModel.CancelEventArgs)(e)).Cancel = true;
            wzdBuildout.SelectedPage = wzdBegin;
        }
    }

    #endregion

    #endregion

    #region Finish wizard page handlers

    private void Finish_Show()
    {
        // The summary is rebuilt each time the finish page is shown, so it reflects the latest
        // edits.
        txtSummary.Text = CreateBuildoutReport();
    }

    #endregion
  }
}
