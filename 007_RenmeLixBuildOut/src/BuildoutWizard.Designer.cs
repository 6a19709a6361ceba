using System;
using System.Drawing;
using System.Windows.Forms;
using ActiproSoftware.Wizard;
using RenmeLix.BuildOut.Properties;

namespace RenmeLix.BuildOut
{
    // The wizard's designer code: its pages, grids, links and buttons with the names, texts and
    // handlers the other pieces of the class use; the layout is plain.
    public partial class BuildoutWizard
    {
        private void InitializeComponent()
        {
            this.components = new System.ComponentModel.Container();
            this.ToolTip1 = new ToolTip(this.components);
            this.SuspendLayout();

            // unit menus (filled in Initialize)
            this.AreaUnitMenu = new ContextMenu();
            this.LinearUnitMenu = new ContextMenu();

            // footer: help, save, advanced
            this.footerPanel = new Panel();
            this.footerPanel.Name = "footerPanel";
            this.footerPanel.Dock = DockStyle.Bottom;
            this.footerPanel.Height = 36;
            this.btnHelp = Add(new Button(), footerPanel, "btnHelp", "Help", 8, 6, 75, 23);
            this.btnHelp.Click += new EventHandler(this.btnHelp_Click);
            this.btnSave = Add(new Button(), footerPanel, "btnSave", "Save && Exit", 90, 6, 90, 23);
            this.btnSave.Click += new EventHandler(this.btnSave_Click);
            this.ToolTip1.SetToolTip(this.btnSave, "Save the build-out settings without running it");
            this.btnAdvanced = Add(new Button(), footerPanel, "btnAdvanced", "Advanced", 190, 6, 90, 23);
            this.btnAdvanced.Click += new EventHandler(this.btnAdvanced_Click);
            this.llbSwitchToAdvanced = Add(new Label(), footerPanel, "llbSwitchToAdvanced", Resources.str_lblAdvancedInfoEasy, 288, 4, 500, 28);

            // page links
            this.panel1 = new Panel();
            this.panel1.Name = "panel1";
            this.panel1.Dock = DockStyle.Left;
            this.panel1.Width = 210;
            this.panel1.BackColor = SystemColors.Window;
            this.lnkWelcome = Link("lnkWelcome", "Welcome", 10, this.lnkWelcome_LinkClicked);
            this.lblNumericBuildOut = Add(new Label(), panel1, "lblNumericBuildOut", "Numeric Build-Out", 8, 35, 200, 16);
            this.lblNumericBuildOut.Font = new Font(this.Font, FontStyle.Bold);
            this.lnkLandUseLayer = Link("lnkLandUseLayer", "Land-Use Layer", 55, this.lnkLandUseLayer_LinkClicked);
            this.lnkDensityRules = Link("lnkDensityRules", "Density Rules", 75, this.lnkDensityRules_LinkClicked);
            this.lnkSelectMixedUse = Link("lnkSelectMixedUse", "Mixed-Use Buildings", 95, this.lnkSelectMixedUse_LinkClicked);
            this.lnkMixedUse = Link("lnkMixedUse", "Mixed Uses", 115, this.lnkMixedUse_LinkClicked);
            this.lnkSelectMixedUse.Visible = false;
            this.lnkMixedUse.Visible = false;
            this.lnkMixedUsePercent = Link("lnkMixedUsePercent", "Mixed-Use Percentages", 95, this.lnkMixedUsePercent_LinkClicked);
            this.lnkEfficiency = Link("lnkEfficiency", "Efficiency", 115, this.lnkEfficiency_LinkClicked);
            this.lnkBuildingInformation = Link("lnkBuildingInformation", "Building Information", 175, this.lnkBuildingInformation_LinkClicked);
            this.lnkBuildingInformation.Visible = false;
            this.lnkConstraintsToDevelopment = Link("lnkConstraintsToDevelopment", "Constraints to Development", 135, this.lnkConstraintsToDevelopment_LinkClicked);
            this.lnkExistingBuildings = Link("lnkExistingBuildings", "Existing Buildings", 155, this.lnkExistingBuildings_LinkClicked);
            this.lnkEndNumericPhase = Link("lnkEndNumericPhase", "End of Numeric Phase", 175, this.lnkEndNumericPhase_LinkClicked);
            this.lblSpatialBuildOut = Add(new Label(), panel1, "lblSpatialBuildOut", "Spatial and Visual Build-Out", 8, 200, 200, 16);
            this.lblSpatialBuildOut.Font = new Font(this.Font, FontStyle.Bold);
            this.lnkSpatialLayout = Link("lnkSpatialLayout", "Spatial Layout", 220, this.lnkSpatialLayout_LinkClicked);
            this.lnkSpatialBuildings = Link("lnkSpatialBuildings", "Spatial Buildings", 300, this.lnkSpatialBuildings_LinkClicked);
            this.lnkSpatialBuildings.Visible = false;
            this.lnkEndSpatialPhase = Link("lnkEndSpatialPhase", "End of Spatial Phase", 240, this.lnkEndSpatialPhase_LinkClicked);
            this.lnkVisualBuildOut = Link("lnkVisualBuildOut", "Visual Build-Out", 260, this.lnkVisualBuildOut_LinkClicked);
            this.lnkFinish = Link("lnkFinish", "Finish", 285, this.lnkFinish_LinkClicked);

            // the wizard and its pages
            this.wzdBuildout = new ActiproSoftware.Wizard.Wizard();
            this.wzdBuildout.Name = "wzdBuildout";
            this.wzdBuildout.Dock = DockStyle.Fill;
            this.wzdBuildout.BeforePageSelect += new WizardPageCancelEventHandler(this.wzdBuildout_BeforePageSelect);
            this.wzdBuildout.AfterPageSelect += new EventHandler(this.wzdBuildout_AfterPageSelect);
            this.wzdBuildout.CancelButtonClick += new EventHandler(this.wzdBuildout_CancelButtonClick);

            // Begin
            this.wzdBegin = Page("wzdBegin", Resources.str_wzdBegin_PageCaption, Resources.str_wzdBegin_PageDescription);
            this.pctBuildout = Add(new PictureBox(), wzdBegin, "pctBuildout", null, 8, 8, 64, 64);
            this.lblBuildOutInfo = Add(new Label(), wzdBegin, "lblBuildOutInfo", "Choose where to start:", 80, 8, 480, 20);
            this.btnNumeric = Add(new Button(), wzdBegin, "btnNumeric", "Numeric", 80, 36, 90, 23);
            this.btnNumeric.Click += new EventHandler(this.btnNumeric_Click);
            this.lblNumericInfo = Add(new Label(), wzdBegin, "lblNumericInfo", Resources.str_lblNumericInfo, 180, 36, 400, 40);
            this.btnSpatial = Add(new Button(), wzdBegin, "btnSpatial", "Spatial", 80, 84, 90, 23);
            this.btnSpatial.Click += new EventHandler(this.btnSpatial_Click);
            this.lblSpatialInfo = Add(new Label(), wzdBegin, "lblSpatialInfo", Resources.str_lblSpatialInfo, 180, 84, 400, 40);
            this.btnVisual = Add(new Button(), wzdBegin, "btnVisual", "Visual", 80, 132, 90, 23);
            this.btnVisual.Click += new EventHandler(this.btnVisual_Click);
            this.lblVisualInfo = Add(new Label(), wzdBegin, "lblVisualInfo", Resources.str_lblVisualInfo, 180, 132, 400, 40);
            this.btnFinish = Add(new Button(), wzdBegin, "btnFinish", "Run", 80, 180, 90, 23);
            this.btnFinish.Click += new EventHandler(this.btnFinish_Click);
            this.lblRunInfo = Add(new Label(), wzdBegin, "lblRunInfo", Resources.str_lblRunInfo, 180, 180, 400, 40);
            this.lnkMoreBuildoutInfo = Add(new LinkLabel(), wzdBegin, "lnkMoreBuildoutInfo", Resources.str_lnkMoreBuildoutInfo, 80, 236, 400, 18);
            this.lnkMoreBuildoutInfo.LinkClicked += new LinkLabelLinkClickedEventHandler(this.lnkMoreBuildoutInfo_LinkClicked);

            // Land-use layer
            this.wzdLandUseLayer = Page("wzdLandUseLayer", Resources.str_wzdLandUseLayer_PageCaption, Resources.str_wzdLandUseLayer_PageDescription);
            this.wzdLandUseLayer.NextButtonClick += new WizardPageCancelEventHandler(this.wzdLandUseLayer_NextButtonClick);
            this.lblLandUseLayer = Add(new Label(), wzdLandUseLayer, "lblLandUseLayer", Resources.str_lblLandUseLayer, 8, 10, 150, 16);
            this.cboLandUseLayer = Add(new ComboBox(), wzdLandUseLayer, "cboLandUseLayer", null, 160, 8, 260, 21);
            this.cboLandUseLayer.DropDownStyle = ComboBoxStyle.DropDownList;
            this.cboLandUseLayer.SelectedIndexChanged += new EventHandler(this.cboLandUseLayer_SelectedIndexChanged);
            this.lblLandUseAttribute = Add(new Label(), wzdLandUseLayer, "lblLandUseAttribute", Resources.str_lblLandUseAttribute, 8, 40, 150, 16);
            this.cboLandUseField = Add(new ComboBox(), wzdLandUseLayer, "cboLandUseField", null, 160, 38, 260, 21);
            this.cboLandUseField.DropDownStyle = ComboBoxStyle.DropDownList;
            this.cboLandUseField.SelectedIndexChanged += new EventHandler(this.cboLandUseField_SelectedIndexChanged);
            this.lblIDAttribute = Add(new Label(), wzdLandUseLayer, "lblIDAttribute", Resources.str_lblIDAttribute, 8, 70, 150, 16);
            this.cboIDField = Add(new ComboBox(), wzdLandUseLayer, "cboIDField", null, 160, 68, 260, 21);
            this.cboIDField.DropDownStyle = ComboBoxStyle.DropDownList;
            this.lblIDAttribute.Visible = false;
            this.cboIDField.Visible = false;
            this.pnlSummary = Add(new Panel(), wzdLandUseLayer, "pnlSummary", null, 8, 100, 420, 190);
            this.Label80 = Add(new Label(), pnlSummary, "Label80", "Designations found in the layer:", 0, 0, 300, 16);
            this.lstDesPreview = Add(new ListView(), pnlSummary, "lstDesPreview", null, 0, 20, 300, 160);
            this.lstDesPreview.View = View.Details;
            this.colDesignation = new ColumnHeader();
            this.colDesignation.Text = "Designation";
            this.colDesignation.Width = 270;
            this.lstDesPreview.Columns.Add(this.colDesignation);
            this.lnkWhatDataIsRequired = Add(new LinkLabel(), wzdLandUseLayer, "lnkWhatDataIsRequired", Resources.str_lnkWhatDataIsRequired, 8, 296, 400, 18);
            this.lnkWhatDataIsRequired.LinkClicked += new LinkLabelLinkClickedEventHandler(this.lnkWhatDataIsRequired_LinkClicked);
            this.lnkBackSaveExitCancel = Add(new LinkLabel(), wzdLandUseLayer, "lnkBackSaveExitCancel", Resources.str_lnkBackSaveExitCancel, 8, 316, 400, 18);
            this.lnkBackSaveExitCancel.LinkClicked += new LinkLabelLinkClickedEventHandler(this.lnkBackSaveExitCancel2_LinkClicked);

            // Density rules
            this.wzdDensityRules = Page("wzdDensityRules", "Density Rules", Resources.str_wzdDensityRules_PageDescription);
            this.wzdDensityRules.NextButtonClick += new WizardPageCancelEventHandler(this.wzdDensityRules_NextButtonClick);
            this.lblDensityRulesInfo = Add(new Label(), wzdDensityRules, "lblDensityRulesInfo", Resources.str_lblDensityRulesInfo, 8, 4, 560, 30);
            this.grdDensity = Grid("grdDensity", wzdDensityRules, 8, 36, 560, 200);
            this.lblValueOrAttr = Add(new Label(), wzdDensityRules, "lblValueOrAttr", "* value read from a land-use layer attribute", 8, 240, 300, 16);
            this.lblValueOrAttr.Visible = false;
            this.chkMixedFAR = Add(new CheckBox(), wzdDensityRules, "chkMixedFAR", "Some land uses have mixed-use buildings", 8, 260, 280, 20);
            this.lnkMixedFAR = Add(new LinkLabel(), wzdDensityRules, "lnkMixedFAR", Resources.str_lnkMixedFAR, 290, 262, 200, 18);
            this.lnkMixedFAR.LinkClicked += new LinkLabelLinkClickedEventHandler(this.lnkMixedFAR_LinkClicked);
            this.lnkEstimateFAR = Add(new LinkLabel(), wzdDensityRules, "lnkEstimateFAR", Resources.str_lnkEstimateFAR, 8, 284, 300, 18);
            this.lnkEstimateFAR.LinkClicked += new LinkLabelLinkClickedEventHandler(this.lnkEstimateFAR_LinkClicked);
            this.btnImport = Add(new Button(), wzdDensityRules, "btnImport", "Import...", 8, 308, 90, 23);
            this.btnImport.Click += new EventHandler(this.btnImport_Click);
            this.btnFAREstimator = Add(new Button(), wzdDensityRules, "btnFAREstimator", "FAR Estimator...", 104, 308, 110, 23);
            this.btnFAREstimator.Click += new EventHandler(this.btnFAREstimator_Click);
            this.btnNumericUseAttrs = Add(new Button(), wzdDensityRules, "btnNumericUseAttrs", "Use Attributes...", 220, 308, 110, 23);
            this.btnNumericUseAttrs.Click += new EventHandler(this.btnNumericUseAttrs_Click);
            this.lblAdvancedInfo = Add(new Label(), wzdDensityRules, "lblAdvancedInfo", Resources.str_lblAdvancedInfoEasy, 340, 300, 230, 40);
            this.chkMixedFAR.Visible = this.lnkMixedFAR.Visible = this.btnImport.Visible = this.btnFAREstimator.Visible = this.btnNumericUseAttrs.Visible = false;

            // Mixed-use buildings: which land uses have them
            this.wzdSelectMixedUse = Page("wzdSelectMixedUse", "Mixed-Use Buildings", Resources.str_wzdSelectMixedUse_PageDescription);
            this.wzdSelectMixedUse.NextButtonClick += new WizardPageCancelEventHandler(this.wzdSelectMixedUse_NextButtonClick);
            this.grdSelectMixedUse = Grid("grdSelectMixedUse", wzdSelectMixedUse, 8, 8, 400, 240);
            this.lblAdvancedInfo7 = Add(new Label(), wzdSelectMixedUse, "lblAdvancedInfo7", "", 8, 256, 400, 30);

            // Mixed uses of one land use
            this.wzdMixedUse = Page("wzdMixedUse", "Mixed Uses", Resources.str_wzdMixedUse_PageDescription);
            this.wzdMixedUse.BackButtonClick += new WizardPageCancelEventHandler(this.wzdMixedUse_BackButtonClick);
            this.wzdMixedUse.NextButtonClick += new WizardPageCancelEventHandler(this.wzdMixedUse_NextButtonClick);
            this.Label5 = Add(new Label(), wzdMixedUse, "Label5", "Land use:", 8, 10, 70, 16);
            this.lblMixedUseLU = Add(new Label(), wzdMixedUse, "lblMixedUseLU", "", 80, 10, 300, 16);
            this.grdMixedUse = Grid("grdMixedUse", wzdMixedUse, 8, 32, 460, 200);
            this.grdMixedUse.CurrentCellChanged += new EventHandler(this.grdMixedUse_CurrentCellChanged);
            this.Label6 = Add(new Label(), wzdMixedUse, "Label6", "Total:", 8, 240, 50, 16);
            this.lblTotalPercent = Add(new Label(), wzdMixedUse, "lblTotalPercent", "0 %", 60, 240, 80, 16);
            this.Label7 = Add(new Label(), wzdMixedUse, "Label7", "Dwelling unit floor area in", 8, 266, 160, 16);
            this.lblFloorAreaUnit = Add(new Label(), wzdMixedUse, "lblFloorAreaUnit", "sq. feet", 170, 266, 100, 16);
            this.btnMixedUseUnit = Add(new Button(), wzdMixedUse, "btnMixedUseUnit", "Units...", 280, 262, 75, 23);
            this.btnMixedUseUnit.Click += new EventHandler(this.btnMixedUseUnit_Click);

            // Mixed-use percentages
            this.wzdMixedUsePercent = Page("wzdMixedUsePercent", "Mixed-Use Percentages", Resources.str_wzdMixedUsePercent_PageDescription);
            this.wzdMixedUsePercent.BackButtonClick += new WizardPageCancelEventHandler(this.wzdMixedUsePercent_BackButtonClick);
            this.rdoMupDefault = Add(new RadioButton(), wzdMixedUsePercent, "rdoMupDefault", Resources.str_mixedUsePercentEasy, 8, 6, 540, 20);
            this.rdoMupDefault.Checked = true;
            this.rdoMupDefault.CheckedChanged += new EventHandler(this.rdoMupDefault_CheckedChanged);
            this.rdoMupSmallerPercentages = Add(new RadioButton(), wzdMixedUsePercent, "rdoMupSmallerPercentages", "Use smaller percentages of the densities:", 8, 28, 540, 20);
            this.rdoMupSmallerPercentages.CheckedChanged += new EventHandler(this.rdoMupSmallerPercentages_CheckedChanged);
            this.grdMUPercent = Grid("grdMUPercent", wzdMixedUsePercent, 8, 52, 560, 200);
            this.lblMixedUsePercentInfo = Add(new Label(), wzdMixedUsePercent, "lblMixedUsePercentInfo", Resources.str_lblMixedUsePercentInfo, 8, 258, 560, 30);
            this.lblMixedUsePercentInfo.Visible = false;
            this.lnkMixedUseFloorArea = Add(new LinkLabel(), wzdMixedUsePercent, "lnkMixedUseFloorArea", Resources.str_lnkMixedUseBldgs, 8, 292, 300, 18);
            this.lnkMixedUseFloorArea.LinkClicked += new LinkLabelLinkClickedEventHandler(this.lnkMixedFAR_LinkClicked);

            // Efficiency
            this.wzdEfficiency = Page("wzdEfficiency", "Efficiency", Resources.str_wzdEfficiency_PageDescription);
            this.wzdEfficiency.BackButtonClick += new WizardPageCancelEventHandler(this.wzdEfficiency_BackButtonClick);
            this.wzdEfficiency.NextButtonClick += new WizardPageCancelEventHandler(this.wzdEfficiency_NextButtonClick);
            this.rdoAssumeEff100 = Add(new RadioButton(), wzdEfficiency, "rdoAssumeEff100", Resources.str_rdoAssumeEff100, 8, 6, 540, 20);
            this.rdoAssumeEff100.Checked = true;
            this.rdoAssumeEff100.CheckedChanged += new EventHandler(this.rdoAssumeEff100_CheckedChanged);
            this.rdoEnterEffData = Add(new RadioButton(), wzdEfficiency, "rdoEnterEffData", Resources.str_rdoEnterEffData, 8, 28, 540, 20);
            this.grdEfficiency = Grid("grdEfficiency", wzdEfficiency, 8, 52, 400, 220);
            this.lnkEfficiencyValues = Add(new LinkLabel(), wzdEfficiency, "lnkEfficiencyValues", Resources.str_lnkEfficiencyValues, 8, 280, 300, 18);
            this.lnkEfficiencyValues.LinkClicked += new LinkLabelLinkClickedEventHandler(this.lnkEfficiencyValues_LinkClicked);
            this.lblAdvancedInfo2 = Add(new Label(), wzdEfficiency, "lblAdvancedInfo2", "Efficiencies can also be read from a land-use layer attribute (Use Attributes on the Density Rules page).", 8, 302, 560, 30);
            this.lblAdvancedInfo2.Visible = false;

            // Building information
            this.wzdBuildingInfo = Page("wzdBuildingInfo", "Building Information", Resources.str_wzdBuildingInfo_PageDescription);
            this.lblBuildingFootprintInfo = Add(new Label(), wzdBuildingInfo, "lblBuildingFootprintInfo", Resources.str_lblBuildingFootprintInfo, 8, 4, 560, 30);
            this.grdBuildingInfo = Grid("grdBuildingInfo", wzdBuildingInfo, 8, 36, 560, 210);
            this.Label63 = Add(new Label(), wzdBuildingInfo, "Label63", "Footprint area in", 8, 256, 110, 16);
            this.lblFootprintAreaUnit = Add(new Label(), wzdBuildingInfo, "lblFootprintAreaUnit", "", 120, 256, 100, 16);
            this.btnSelectFAUnit = Add(new Button(), wzdBuildingInfo, "btnSelectFAUnit", "Units...", 224, 252, 75, 23);
            this.btnSelectFAUnit.Click += new EventHandler(this.btnSelectFAUnit_Click);
            this.lnkBuildingInfo = Add(new LinkLabel(), wzdBuildingInfo, "lnkBuildingInfo", Resources.str_lnkBuildingInfo, 8, 284, 300, 18);
            this.lnkBuildingInfo.LinkClicked += new LinkLabelLinkClickedEventHandler(this.lnkBuildingInfo_LinkClicked);
            this.lblAdvancedInfo3 = Add(new Label(), wzdBuildingInfo, "lblAdvancedInfo3", "", 8, 306, 560, 16);

            // Constraints
            this.wzdConstraints = Page("wzdConstraints", "Constraints to Development", Resources.str_wzdConstraints_PageDescription);
            this.wzdConstraints.NextButtonClick += new WizardPageCancelEventHandler(this.wzdConstraints_NextButtonClick);
            this.wzdConstraints.BackButtonClick += new WizardPageCancelEventHandler(this.wzdConstraints_BackButtonClick);
            this.lblConstraintInfo = Add(new Label(), wzdConstraints, "lblConstraintInfo", Resources.str_lblConstraintInfo, 8, 4, 560, 30);
            this.Label10 = Add(new Label(), wzdConstraints, "Label10", "Available layers:", 8, 36, 160, 16);
            this.lstAvailableConstraintLayers = Add(new ListBox(), wzdConstraints, "lstAvailableConstraintLayers", null, 8, 54, 160, 150);
            this.lstAvailableConstraintLayers.SelectionMode = SelectionMode.MultiExtended;
            this.lstAvailableConstraintLayers.SelectedIndexChanged += new EventHandler(this.lstAvailableConstraintLayers_SelectedIndexChanged);
            this.btnAddConstraint = Add(new Button(), wzdConstraints, "btnAddConstraint", ">", 176, 90, 40, 23);
            this.btnAddConstraint.Click += new EventHandler(this.btnAddConstraint_Click);
            this.btnRemoveConstraint = Add(new Button(), wzdConstraints, "btnRemoveConstraint", "<", 176, 120, 40, 23);
            this.btnRemoveConstraint.Click += new EventHandler(this.btnRemoveConstraint_Click);
            this.Label11 = Add(new Label(), wzdConstraints, "Label11", "Constraint layers:", 224, 36, 300, 16);
            this.grdConstraintLayers = Grid("grdConstraintLayers", wzdConstraints, 224, 54, 344, 150);
            this.grdConstraintLayers.CurrentCellChanged += new EventHandler(this.grdConstraintLayers_CurrentCellChanged);
            this.grdConstraintLayers.Click += new EventHandler(this.grdConstraintLayers_Click);
            this.lnkDensityTransfer = Add(new LinkLabel(), wzdConstraints, "lnkDensityTransfer", Resources.str_lnkDensityTransfer, 224, 208, 300, 18);
            this.lnkDensityTransfer.LinkClicked += new LinkLabelLinkClickedEventHandler(this.lnkDensityTransfer_LinkClicked);
            this.grpMinLotSize = Add(new GroupBox(), wzdConstraints, "grpMinLotSize", "Minimum lot size", 8, 232, 400, 74);
            this.chkUseMinLotSize = Add(new CheckBox(), grpMinLotSize, "chkUseMinLotSize", "Leave out polygons smaller than", 8, 20, 380, 20);
            this.chkUseMinLotSize.CheckedChanged += new EventHandler(this.chkUseMinLotSize_CheckedChanged);
            this.txtMinLotSize = Add(new TextBox(), grpMinLotSize, "txtMinLotSize", "0", 26, 44, 100, 20);
            this.txtMinLotSize.Enabled = false;
            this.cboMinLotUnits = Add(new ComboBox(), grpMinLotSize, "cboMinLotUnits", null, 134, 44, 140, 21);
            this.cboMinLotUnits.DropDownStyle = ComboBoxStyle.DropDownList;
            this.cboMinLotUnits.Enabled = false;
            this.cboMinLotUnits.SelectedIndexChanged += new EventHandler(this.cboMinLotUnit_SelectedIndexChanged);
            this.lnkRoadPlacement = Add(new LinkLabel(), wzdConstraints, "lnkRoadPlacement", Resources.str_lnkRoadPlacement, 8, 312, 300, 18);
            this.lnkRoadPlacement.LinkClicked += new LinkLabelLinkClickedEventHandler(this.lnkRoadPlacement_LinkClicked);

            // Existing buildings
            this.wzdExistingBuildings = Page("wzdExistingBuildings", "Existing Buildings", Resources.str_wzdExistingBuildings_PageDescription);
            this.lblExistingBuildingInfo = Add(new Label(), wzdExistingBuildings, "lblExistingBuildingInfo", Resources.str_lblExistingBuildingInfo, 8, 4, 560, 30);
            this.Label14 = Add(new Label(), wzdExistingBuildings, "Label14", "Available layers:", 8, 36, 160, 16);
            this.lstAvailableBuildingLayers = Add(new ListBox(), wzdExistingBuildings, "lstAvailableBuildingLayers", null, 8, 54, 160, 150);
            this.lstAvailableBuildingLayers.SelectionMode = SelectionMode.MultiExtended;
            this.lstAvailableBuildingLayers.SelectedIndexChanged += new EventHandler(this.lstAvailableBuildingLayers_SelectedIndexChanged);
            this.btnAddComLayer = Add(new Button(), wzdExistingBuildings, "btnAddComLayer", ">", 176, 90, 40, 23);
            this.btnAddComLayer.Click += new EventHandler(this.btnAddComLayer_Click);
            this.btnRemoveComLayer = Add(new Button(), wzdExistingBuildings, "btnRemoveComLayer", "<", 176, 120, 40, 23);
            this.btnRemoveComLayer.Click += new EventHandler(this.btnRemoveComLayer_Click);
            this.Label15 = Add(new Label(), wzdExistingBuildings, "Label15", "Layers with existing buildings:", 224, 36, 300, 16);
            this.grdBuildingLayers = Grid("grdBuildingLayers", wzdExistingBuildings, 224, 54, 344, 150);
            this.grdBuildingLayers.CurrentCellChanged += new EventHandler(this.grdBuildingLayers_CurrentCellChanged);
            this.grdBuildingLayers.Click += new EventHandler(this.grdBuildingLayers_Click);
            this.lblValueOrAttr2 = Add(new Label(), wzdExistingBuildings, "lblValueOrAttr2", "Floor area attribute in", 224, 212, 140, 16);
            this.lblBuildingFAUnits = Add(new Label(), wzdExistingBuildings, "lblBuildingFAUnits", "", 366, 212, 100, 16);
            this.btnBuildingFAUnit = Add(new Button(), wzdExistingBuildings, "btnBuildingFAUnit", "Units...", 470, 208, 75, 23);
            this.btnBuildingFAUnit.Click += new EventHandler(this.btnBuildingFAUnit_Click);
            this.lblValueOrAttr2.Visible = this.lblBuildingFAUnits.Visible = this.btnBuildingFAUnit.Visible = false;

            // End of the numeric phase
            this.wzdEndOfNumeric = Page("wzdEndOfNumeric", "End of Numeric Phase", Resources.str_wzdEndOfNumeric_PageDescription);
            this.lblEndNumericInfo = Add(new Label(), wzdEndOfNumeric, "lblEndNumericInfo", Resources.str_lblEndNumericInfo, 8, 4, 560, 30);
            this.lblOutputUnits = Add(new Label(), wzdEndOfNumeric, "lblOutputUnits", Resources.str_lblOutputUnits, 8, 42, 200, 16);
            this.cboFAUnits = Add(new ComboBox(), wzdEndOfNumeric, "cboFAUnits", null, 210, 40, 150, 21);
            this.cboFAUnits.DropDownStyle = ComboBoxStyle.DropDownList;
            this.cboFAUnits.SelectedIndexChanged += new EventHandler(this.cboFAUnits_SelectedIndexChanged);
            this.lblEndNumericSpatial = Add(new Label(), wzdEndOfNumeric, "lblEndNumericSpatial", "What next?", 8, 80, 300, 16);
            this.btnEndNumericDoSpatial = Add(new Button(), wzdEndOfNumeric, "btnEndNumericDoSpatial", "Spatial", 8, 102, 90, 23);
            this.btnEndNumericDoSpatial.Click += new EventHandler(this.btnEndNumericDoSpatial_Click);
            this.label4 = Add(new Label(), wzdEndOfNumeric, "label4", Resources.str_rdoDoSpatial, 106, 106, 460, 30);
            this.btnEndNumericFinish = Add(new Button(), wzdEndOfNumeric, "btnEndNumericFinish", "Finish", 8, 140, 90, 23);
            this.btnEndNumericFinish.Click += new EventHandler(this.btnEndNumericFinish_Click);
            this.label12 = Add(new Label(), wzdEndOfNumeric, "label12", Resources.str_rdoFinalizeNumeric, 106, 144, 460, 30);
            this.lnkBackSaveExitCancel2 = Add(new LinkLabel(), wzdEndOfNumeric, "lnkBackSaveExitCancel2", Resources.str_lnkBackSaveExitCancel, 8, 190, 400, 18);
            this.lnkBackSaveExitCancel2.LinkClicked += new LinkLabelLinkClickedEventHandler(this.lnkBackSaveExitCancel2_LinkClicked);

            // Spatial layout
            this.wzdLayout = Page("wzdLayout", "Spatial Layout", Resources.str_wzdLayout_PageDescription);
            this.wzdLayout.BackButtonClick += new WizardPageCancelEventHandler(this.wzdLayout_BackButtonClick);
            this.wzdLayout.NextButtonClick += new WizardPageCancelEventHandler(this.wzdLayout_NextButtonClick);
            this.grdLayout = Grid("grdLayout", wzdLayout, 8, 8, 560, 170);
            this.grdLayout.CurrentCellChanged += new EventHandler(this.grdLayout_CurrentCellChanged);
            this.grdLayout.Validated += new EventHandler(this.grdLayout_Validated);
            this.chkSameRoadLayer = Add(new CheckBox(), wzdLayout, "chkSameRoadLayer", "Use the same roads layer for all land uses", 8, 182, 300, 20);
            this.chkSameRoadLayer.CheckedChanged += new EventHandler(this.chkSameRoadLayer_CheckedChanged);
            this.btnApplySpatialLayoutDefaults = Add(new Button(), wzdLayout, "btnApplySpatialLayoutDefaults", "Defaults", 470, 180, 98, 23);
            this.btnApplySpatialLayoutDefaults.Click += new EventHandler(this.btnApplySpatialLayoutDefaults_Click);
            this.Label72 = Add(new Label(), wzdLayout, "Label72", "Separation in", 8, 210, 90, 16);
            this.lblMinSepUnit = Add(new Label(), wzdLayout, "lblMinSepUnit", "", 100, 210, 70, 16);
            this.btnMinSepUnit = Add(new Button(), wzdLayout, "btnMinSepUnit", "Units...", 172, 206, 70, 23);
            this.btnMinSepUnit.Click += new EventHandler(this.btnMinSepUnit_Click);
            this.Label73 = Add(new Label(), wzdLayout, "Label73", "Road setback in", 260, 210, 100, 16);
            this.lblRoadSetbackUnit = Add(new Label(), wzdLayout, "lblRoadSetbackUnit", "", 362, 210, 70, 16);
            this.btnRoadSetbackUnit = Add(new Button(), wzdLayout, "btnRoadSetbackUnit", "Units...", 434, 206, 70, 23);
            this.btnRoadSetbackUnit.Click += new EventHandler(this.btnRoadSetbackUnit_Click);
            this.lblRandomTries = Add(new Label(), wzdLayout, "lblRandomTries", Resources.str_lblRandomTriesInfo, 8, 238, 300, 16);
            this.trkRandomTries = Add(new TrackBar(), wzdLayout, "trkRandomTries", null, 8, 256, 240, 30);
            this.trkRandomTries.Minimum = 1;
            this.trkRandomTries.Maximum = 100;
            this.trkRandomTries.TickFrequency = 10;
            this.trkRandomTries.Value = 10;
            this.trkRandomTries.ValueChanged += new EventHandler(this.trkRandomTries_ValueChanged);
            this.txtRandomTries = Add(new TextBox(), wzdLayout, "txtRandomTries", "10", 256, 258, 50, 20);
            this.txtRandomTries.Validating += new System.ComponentModel.CancelEventHandler(this.txtRandomTries_Validating);
            this.txtRandomTries.LostFocus += new EventHandler(this.txtRandomTries_LostFocus);
            this.btnSpatialUseAttributes = Add(new Button(), wzdLayout, "btnSpatialUseAttributes", "Use Attributes...", 330, 256, 110, 23);
            this.btnSpatialUseAttributes.Click += new EventHandler(this.btnSpatialUseAttributes_Click);
            this.btnImportSpatial = Add(new Button(), wzdLayout, "btnImportSpatial", "Import...", 446, 256, 90, 23);
            this.btnImportSpatial.Click += new EventHandler(this.btnImportSpatial_Click);
            this.lblAdvancedInfo4 = Add(new Label(), wzdLayout, "lblAdvancedInfo4", "* value read from a land-use layer attribute", 8, 306, 300, 16);
            this.lnkRandomGridFollowRoad = Add(new LinkLabel(), wzdLayout, "lnkRandomGridFollowRoad", Resources.str_lnkRandomGridFollowRoad, 8, 326, 300, 18);
            this.lnkRandomGridFollowRoad.LinkClicked += new LinkLabelLinkClickedEventHandler(this.lnkRandomGridFollowRoad_LinkClicked);
            this.btnSpatialUseAttributes.Visible = this.btnImportSpatial.Visible = this.lblAdvancedInfo4.Visible = false;

            // Spatial buildings
            this.wzdSpatialBuildings = Page("wzdSpatialBuildings", "Spatial Buildings", "Place buildings as points or as footprints of the given area.");
            this.grdSpatialBuildings = Grid("grdSpatialBuildings", wzdSpatialBuildings, 8, 8, 460, 220);
            this.Label1 = Add(new Label(), wzdSpatialBuildings, "Label1", "Footprint area in", 8, 238, 110, 16);
            this.lblSpatialFootprintUnit = Add(new Label(), wzdSpatialBuildings, "lblSpatialFootprintUnit", "", 120, 238, 100, 16);
            this.btnSpatialFootprintUnit = Add(new Button(), wzdSpatialBuildings, "btnSpatialFootprintUnit", "Units...", 224, 234, 75, 23);
            this.btnSpatialFootprintUnit.Click += new EventHandler(this.btnSpatialFootprintUnit_Click);

            // End of the spatial phase
            this.wzdEndOfSpatial = Page("wzdEndOfSpatial", "End of Spatial Phase", Resources.str_wzdEndOfSpatial_PageDescription);
            this.lblEndSpatialInfo = Add(new Label(), wzdEndOfSpatial, "lblEndSpatialInfo", Resources.str_lblEndSpatialInfo, 8, 4, 560, 30);
            this.btnEndSpatialVisual = Add(new Button(), wzdEndOfSpatial, "btnEndSpatialVisual", "Visual", 8, 44, 90, 23);
            this.btnEndSpatialVisual.Click += new EventHandler(this.btnEndSpatialVisual_Click);
            this.label16 = Add(new Label(), wzdEndOfSpatial, "label16", "Give each building a 3D model.", 106, 48, 460, 30);
            this.btnEndSpatialFinish = Add(new Button(), wzdEndOfSpatial, "btnEndSpatialFinish", "Finish", 8, 82, 90, 23);
            this.btnEndSpatialFinish.Click += new EventHandler(this.btnEndSpatialFinish_Click);
            this.label13 = Add(new Label(), wzdEndOfSpatial, "label13", Resources.str_rdoFinalizeSpatial, 106, 86, 460, 30);

            // Visual build-out
            this.wzdVisual = Page("wzdVisual", "Visual Build-Out", Resources.str_wzdVisual_PageDescription);
            this.wzdVisual.BackButtonClick += new WizardPageCancelEventHandler(this.wzdVisual_BackButtonClick);
            this.grdModels = Grid("grdModels", wzdVisual, 8, 8, 560, 230);
            this.grdModels.DoubleClick += new EventHandler(this.grdModels_DoubleClick);
            this.label9 = Add(new Label(), wzdVisual, "label9", "Double-click a land use to choose its 3D models.", 8, 244, 400, 16);
            this.btnVisualUseAttributes = Add(new Button(), wzdVisual, "btnVisualUseAttributes", "Use Attributes...", 8, 266, 110, 23);
            this.btnVisualUseAttributes.Click += new EventHandler(this.btnVisualUseAttributes_Click);
            this.btnImportVisual = Add(new Button(), wzdVisual, "btnImportVisual", "Import...", 124, 266, 90, 23);
            this.btnImportVisual.Click += new EventHandler(this.btnImportVisual_Click);
            this.lblAdvancedInfo5 = Add(new Label(), wzdVisual, "lblAdvancedInfo5", "* value read from a land-use layer attribute", 8, 296, 300, 16);
            this.btnVisualUseAttributes.Visible = this.btnImportVisual.Visible = this.lblAdvancedInfo5.Visible = false;

            // Finish
            this.wzdFinish = Page("wzdFinish", Resources.str_wzdFinish_PageCaption, Resources.str_wzdFinish_PageDescription);
            this.wzdFinish.BackButtonClick += new WizardPageCancelEventHandler(this.wzdFinish_BackButtonClick);
            this.wzdFinish.FinishButtonClick += new EventHandler(this.wzdFinish_FinishButtonClick);
            this.lblFinishInfo = Add(new Label(), wzdFinish, "lblFinishInfo", Resources.str_lblFinishInfo, 8, 4, 560, 30);
            this.pnlSelectSteps = Add(new Panel(), wzdFinish, "pnlSelectSteps", null, 8, 36, 560, 28);
            this.chkNumeric = Add(new CheckBox(), pnlSelectSteps, "chkNumeric", "Numeric", 0, 4, 100, 20);
            this.chkNumeric.CheckedChanged += new EventHandler(this.chkNumeric_CheckedChanged);
            this.chkSpatial = Add(new CheckBox(), pnlSelectSteps, "chkSpatial", "Spatial", 110, 4, 100, 20);
            this.chkSpatial.CheckedChanged += new EventHandler(this.chkSpatial_CheckedChanged);
            this.chkVisual = Add(new CheckBox(), pnlSelectSteps, "chkVisual", "Visual", 220, 4, 100, 20);
            this.chkVisual.CheckedChanged += new EventHandler(this.chkVisual_CheckedChanged);
            this.lblSummary = Add(new Label(), wzdFinish, "lblSummary", Resources.str_lblSummary, 8, 68, 400, 16);
            this.txtSummary = Add(new TextBox(), wzdFinish, "txtSummary", null, 8, 86, 560, 170);
            this.txtSummary.Multiline = true;
            this.txtSummary.ReadOnly = true;
            this.txtSummary.ScrollBars = ScrollBars.Vertical;
            this.pnlReport = Add(new Panel(), wzdFinish, "pnlReport", null, 8, 262, 560, 40);
            this.pctReportInfo = Add(new PictureBox(), pnlReport, "pctReportInfo", null, 0, 0, 32, 32);
            this.lblReportInfo = Add(new Label(), pnlReport, "lblReportInfo", Resources.str_lblReportInfo, 40, 0, 520, 36);
            this.lblAdvancedInfo6 = Add(new Label(), wzdFinish, "lblAdvancedInfo6", "", 8, 306, 560, 16);

            this.wzdBuildout.Pages.AddRange(new WizardPage[] {
                this.wzdBegin, this.wzdLandUseLayer, this.wzdDensityRules, this.wzdSelectMixedUse, this.wzdMixedUse,
                this.wzdMixedUsePercent, this.wzdEfficiency, this.wzdBuildingInfo, this.wzdConstraints,
                this.wzdExistingBuildings, this.wzdEndOfNumeric, this.wzdLayout, this.wzdSpatialBuildings,
                this.wzdEndOfSpatial, this.wzdVisual, this.wzdFinish });

            // BuildoutWizard
            this.ClientSize = new Size(900, 560);
            this.Controls.Add(this.wzdBuildout);
            this.Controls.Add(this.panel1);
            this.Controls.Add(this.footerPanel);
            this.FormBorderStyle = FormBorderStyle.FixedDialog;
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.ShowInTaskbar = false;
            this.StartPosition = FormStartPosition.CenterParent;
            this.Name = "BuildoutWizard";
            this.Text = "Build-Out Wizard";
            this.Load += new EventHandler(this.BuildoutWizard_Load);
            this.ResumeLayout(false);
        }

        private static T Add<T>(T control, Control parent, string sName, string sText, int x, int y, int w, int h) where T : Control
        {
            control.Name = sName;
            if (sText != null) control.Text = sText;
            control.SetBounds(x, y, w, h);
            parent.Controls.Add(control);
            return control;
        }

        private LinkLabel Link(string sName, string sText, int y, LinkLabelLinkClickedEventHandler handler)
        {
            LinkLabel link = Add(new LinkLabel(), this.panel1, sName, sText, 16, y, 192, 18);
            link.LinkClicked += handler;
            return link;
        }

        private static WizardPage Page(string sName, string sCaption, string sDescription)
        {
            WizardPage page = new WizardPage();
            page.Name = sName;
            page.PageCaption = sCaption;
            page.PageDescription = sDescription;
            // the wizard's own Help button is the footer's
            page.HelpButtonVisible = false;
            return page;
        }

        private DataGrid Grid(string sName, Control parent, int x, int y, int w, int h)
        {
            DataGrid grd = Add(new DataGrid(), parent, sName, null, x, y, w, h);
            grd.CaptionVisible = false;
            grd.DataMember = "";
            grd.HeaderForeColor = SystemColors.ControlText;
            grd.MouseUp += new MouseEventHandler(this.datagrid_MouseUp);
            return grd;
        }
    }
}
