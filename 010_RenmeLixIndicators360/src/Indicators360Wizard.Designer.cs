using System.Drawing;
using System.Windows.Forms;
using ActiproSoftware.Wizard;

namespace RenmeLix.Indicators360
{
    public partial class Indicators360Wizard
    {
        private System.ComponentModel.IContainer components = null;

        private Wizard wzdIndicators360;
        private WizardPage wzdWelcomePage;
        private WizardPage wzdSelectIndicatorsPage;
        private WizardPage wzdDataSourcesPage;
        private WizardPage wzdFinishPage;
        private WizardPage wzdDeleteFinishPage;

        private RadioButton rdCreateNewIndicator;
        private RadioButton rdModifyIndicator;
        private RadioButton rdDeleteIndicator;
        private TextBox txtNew360Indicator;
        private ComboBox cmbModifyIndicator;
        private ComboBox cmbDeleteIndicator;
        private PictureBox pct360ILogo;
        private LinkLabel lnkGettingStarted;
        private LinkLabel lnkWhatAre360Indicators;

        private ComboBox cmbFilters;
        private CheckBox chkSelectAll;
        private DataGridView dgIndicators;
        private DataGridViewCheckBoxColumn CheckboxColumn;
        private DataGridViewImageColumn IndicatorInfoColumn;
        private DataGridViewTextBoxColumn IndicatorNameColumn;
        private DataGridView dgRequiredData;
        private DataGridViewTextBoxColumn RequiredLayersColumn;
        private DataGridViewTextBoxColumn SharedLayerColumn;
        private LinkLabel lnkWhichIndicators;
        private Label lblDistanceTitle;
        private Panel pnlDistance;
        private RadioButton rdStraightLine;
        private RadioButton rdNetwork;
        private LinkLabel lnkStraightLineNetwork;
        private PictureBox pctNetworkInfo;
        private Label lblNetworkSearchDistance;
        private TextBox txtNetworkSearchDistance;
        private Label lblNetworkSearchTolerance;
        private TextBox txtNetworkSearchTolerance;
        private Panel pnlUnits;
        private RadioButton rdEnglish;
        private RadioButton rdMetric;

        private DataGridView dgDataSources;
        private DataGridViewImageColumn ConfirmationColumn;
        private DataGridViewTextBoxColumn DataNeededColumn;
        private DataGridViewComboBoxColumn DataSourceColumn;
        private DataGridViewImageColumn InfoColumn;
        private DataGridViewTextBoxColumn ReadyToExecute;
        private DataGridView dgAttributes;
        private DataGridViewTextBoxColumn AttributeDataNeededColumn;
        private DataGridViewComboBoxColumn AttributeDataSourceColumn;
        private TextBox txtHelpMessage;
        private LinkLabel lnkAboutAttributes;
        private LinkLabel lnk01Values;
        private LinkLabel lnkAboutParcelAttributes;
        private LinkLabel lnkPba;
        private LinkLabel lnkAdditionalConstraints;
        private LinkLabel lnkAmenities;
        private LinkLabel lnkBicycleRoutes;
        private LinkLabel lnkCityCenter;
        private LinkLabel lnkFloodplain;
        private LinkLabel lnkHazards;
        private LinkLabel lnkIntersections;
        private LinkLabel lnkNetworkDataset;
        private LinkLabel lnkOpenSpace;
        private LinkLabel lnkParcels;
        private LinkLabel lnkParcelsBoundingArea;
        private LinkLabel lnkParkingLots;
        private LinkLabel lnkParks;
        private LinkLabel lnkPoi;
        private LinkLabel lnkSchools;
        private LinkLabel lnkSidewalks;
        private LinkLabel lnkSlopes;
        private LinkLabel lnkStreets;
        private LinkLabel lnkTransitStops;

        private Label lblLandUsesTitle;
        private DataGridView dgLandUses;
        private DataGridViewTextBoxColumn LandUseColumn;
        private DataGridViewComboBoxColumn Indicator360LandUseColumn;
        private LinkLabel lnk360LandUses;
        private CheckBox chAddCharts;
        private CheckBox chResetAssumptions;

        private RadioButton rdDeleteAllNo;
        private RadioButton rdDeleteAllYes;
        private LinkLabel lnkDeleteIndicators;

        private PictureBox pctBreadCrumbs;
        private Button btnSave;

        #region Windows Form Designer generated code

        private void InitializeComponent()
        {
            this.components = new System.ComponentModel.Container();
            this.wzdIndicators360 = new Wizard();
            this.wzdWelcomePage = new WizardPage();
            this.wzdSelectIndicatorsPage = new WizardPage();
            this.wzdDataSourcesPage = new WizardPage();
            this.wzdFinishPage = new WizardPage();
            this.wzdDeleteFinishPage = new WizardPage();
            this.pctBreadCrumbs = new PictureBox();
            this.btnSave = new Button();
            this.SuspendLayout();

            //
            // wzdWelcomePage
            //
            this.wzdWelcomePage.PageCaption = "Welcome to the 360 Indicators Wizard";
            this.wzdWelcomePage.PageDescription = "Create a new set of 360 Indicators, or modify or delete a set of this analysis.";
            this.wzdWelcomePage.PageTitleBarText = "360 Indicators Wizard";
            this.rdCreateNewIndicator = new RadioButton { Text = "Create a new set of 360 Indicators named:", Location = new Point(20, 90), AutoSize = true, Checked = true };
            this.txtNew360Indicator = new TextBox { Location = new Point(40, 114), Width = 300 };
            this.rdModifyIndicator = new RadioButton { Text = "Modify the set:", Location = new Point(20, 150), AutoSize = true, Enabled = false };
            this.cmbModifyIndicator = new ComboBox { Location = new Point(40, 174), Width = 300, DropDownStyle = ComboBoxStyle.DropDownList };
            this.rdDeleteIndicator = new RadioButton { Text = "Delete the set:", Location = new Point(20, 210), AutoSize = true, Enabled = false };
            this.cmbDeleteIndicator = new ComboBox { Location = new Point(40, 234), Width = 300, DropDownStyle = ComboBoxStyle.DropDownList };
            this.pct360ILogo = new PictureBox { Location = new Point(560, 4), Size = new Size(80, 60), Visible = false };
            this.lnkWhatAre360Indicators = new LinkLabel { Text = "What are 360 Indicators?", Location = new Point(20, 280), AutoSize = true };
            this.lnkGettingStarted = new LinkLabel { Text = "Getting started", Location = new Point(20, 304), AutoSize = true };
            this.rdCreateNewIndicator.CheckedChanged += new System.EventHandler(this.rdWelcomeChoice_CheckedChanged);
            this.rdModifyIndicator.CheckedChanged += new System.EventHandler(this.rdWelcomeChoice_CheckedChanged);
            this.rdDeleteIndicator.CheckedChanged += new System.EventHandler(this.rdWelcomeChoice_CheckedChanged);
            this.txtNew360Indicator.TextChanged += new System.EventHandler(this.rdWelcomeChoice_CheckedChanged);
            this.cmbModifyIndicator.SelectedValueChanged += new System.EventHandler(this.cmbModifyIndicator_SelectedValueChanged);
            this.cmbDeleteIndicator.SelectedValueChanged += new System.EventHandler(this.cmbDeleteIndicator_SelectedValueChanged);
            this.lnkWhatAre360Indicators.LinkClicked += new LinkLabelLinkClickedEventHandler(this.lnkWhatAre360Indicators_LinkClicked);
            this.lnkGettingStarted.LinkClicked += new LinkLabelLinkClickedEventHandler(this.lnkGettingStarted_LinkClicked);
            this.wzdWelcomePage.Controls.AddRange(new Control[] { this.rdCreateNewIndicator, this.txtNew360Indicator, this.rdModifyIndicator,
                this.cmbModifyIndicator, this.rdDeleteIndicator, this.cmbDeleteIndicator, this.pct360ILogo, this.lnkWhatAre360Indicators, this.lnkGettingStarted });
            this.wzdWelcomePage.NextButtonClick += new WizardPageCancelEventHandler(this.wzdWelcomePage_NextButtonClick);

            //
            // wzdSelectIndicatorsPage
            //
            this.wzdSelectIndicatorsPage.PageCaption = "Select Indicators";
            this.wzdSelectIndicatorsPage.PageDescription = "Check the indicators to compute; the data each one needs is listed on the right.";
            this.cmbFilters = new ComboBox { Location = new Point(12, 80), Width = 200, DropDownStyle = ComboBoxStyle.DropDownList };
            this.chkSelectAll = new CheckBox { Text = "Select all", Location = new Point(230, 82), AutoSize = true };
            this.CheckboxColumn = new DataGridViewCheckBoxColumn { Name = "CheckboxColumn", HeaderText = "", Width = 24 };
            this.IndicatorInfoColumn = new DataGridViewImageColumn { Name = "IndicatorInfoColumn", HeaderText = "", Width = 24 };
            this.IndicatorInfoColumn.DefaultCellStyle.NullValue = null;
            this.IndicatorNameColumn = new DataGridViewTextBoxColumn { Name = "IndicatorNameColumn", HeaderText = "Indicator", ReadOnly = true };
            this.dgIndicators = NewGrid(new Point(12, 108), new Size(320, 250), this.CheckboxColumn, this.IndicatorInfoColumn, this.IndicatorNameColumn);
            this.RequiredLayersColumn = new DataGridViewTextBoxColumn { Name = "RequiredLayersColumn", HeaderText = "Required data", ReadOnly = true };
            this.SharedLayerColumn = new DataGridViewTextBoxColumn { Name = "SharedLayerColumn", HeaderText = "Used by", ReadOnly = true };
            this.dgRequiredData = NewGrid(new Point(344, 108), new Size(300, 250), this.RequiredLayersColumn, this.SharedLayerColumn);
            this.lnkWhichIndicators = new LinkLabel { Text = "Which indicators should I choose?", Location = new Point(344, 82), AutoSize = true };
            this.lblDistanceTitle = new Label { Text = "Distance:", Location = new Point(12, 370), AutoSize = true, Enabled = false };
            this.rdStraightLine = new RadioButton { Text = "Straight line", Location = new Point(0, 0), AutoSize = true, Checked = true, Enabled = false };
            this.rdNetwork = new RadioButton { Text = "Network", Location = new Point(110, 0), AutoSize = true, Enabled = false };
            this.pnlDistance = new Panel { Location = new Point(80, 366), Size = new Size(200, 24) };
            this.pnlDistance.Controls.AddRange(new Control[] { this.rdStraightLine, this.rdNetwork });
            this.pctNetworkInfo = new PictureBox { Location = new Point(284, 368), Size = new Size(16, 16), Enabled = false };
            this.lnkStraightLineNetwork = new LinkLabel { Text = "Straight line or network?", Location = new Point(306, 370), AutoSize = true, Enabled = false };
            this.lblNetworkSearchDistance = new Label { Text = "Network cutoff distance:", Location = new Point(12, 398), AutoSize = true, Enabled = false };
            this.txtNetworkSearchDistance = new TextBox { Text = "5000", Location = new Point(160, 395), Width = 70, Enabled = false };
            this.lblNetworkSearchTolerance = new Label { Text = "Search tolerance:", Location = new Point(250, 398), AutoSize = true, Enabled = false };
            this.txtNetworkSearchTolerance = new TextBox { Text = "500", Location = new Point(360, 395), Width = 70, Enabled = false };
            this.rdEnglish = new RadioButton { Text = "English units", Location = new Point(0, 0), AutoSize = true };
            this.rdMetric = new RadioButton { Text = "Metric units", Location = new Point(120, 0), AutoSize = true };
            this.pnlUnits = new Panel { Location = new Point(440, 366), Size = new Size(230, 24) };
            this.pnlUnits.Controls.AddRange(new Control[] { this.rdEnglish, this.rdMetric });
            this.cmbFilters.SelectedIndexChanged += new System.EventHandler(this.cmbFilters_SelectedIndexChanged);
            this.chkSelectAll.CheckedChanged += new System.EventHandler(this.chkSelectAll_CheckedChanged);
            this.dgIndicators.CellContentClick += new DataGridViewCellEventHandler(this.dgIndicators_CellContentClick);
            this.lnkWhichIndicators.LinkClicked += new LinkLabelLinkClickedEventHandler(this.lnkWhichIndicators_LinkClicked);
            this.rdNetwork.CheckedChanged += new System.EventHandler(this.rdNetwork_CheckedChanged);
            this.lnkStraightLineNetwork.LinkClicked += new LinkLabelLinkClickedEventHandler(this.lnkStraightLineNetwork_LinkClicked);
            this.rdEnglish.CheckedChanged += new System.EventHandler(this.rdUnits_CheckedChanged);
            this.rdMetric.CheckedChanged += new System.EventHandler(this.rdUnits_CheckedChanged);
            this.wzdSelectIndicatorsPage.Controls.AddRange(new Control[] { this.cmbFilters, this.chkSelectAll, this.dgIndicators, this.dgRequiredData,
                this.lnkWhichIndicators, this.lblDistanceTitle, this.pnlDistance, this.pctNetworkInfo, this.lnkStraightLineNetwork,
                this.lblNetworkSearchDistance, this.txtNetworkSearchDistance, this.lblNetworkSearchTolerance, this.txtNetworkSearchTolerance, this.pnlUnits });

            //
            // wzdDataSourcesPage
            //
            this.wzdDataSourcesPage.PageCaption = "Select Data";
            this.wzdDataSourcesPage.PageDescription = "Choose a layer of the map for each required data and the fields that hold its attributes.";
            this.ConfirmationColumn = new DataGridViewImageColumn { Name = "ConfirmationColumn", HeaderText = "", Width = 24 };
            this.ConfirmationColumn.DefaultCellStyle.NullValue = null;
            this.DataNeededColumn = new DataGridViewTextBoxColumn { Name = "DataNeededColumn", HeaderText = "Data needed", ReadOnly = true };
            this.DataSourceColumn = new DataGridViewComboBoxColumn { Name = "DataSourceColumn", HeaderText = "Layer", CellTemplate = new ListComboBoxCell() };
            this.InfoColumn = new DataGridViewImageColumn { Name = "InfoColumn", HeaderText = "", Width = 24 };
            this.InfoColumn.DefaultCellStyle.NullValue = null;
            this.ReadyToExecute = new DataGridViewTextBoxColumn { Name = "ReadyToExecute", Visible = false };
            this.dgDataSources = NewGrid(new Point(12, 80), new Size(360, 280), this.ConfirmationColumn, this.DataNeededColumn, this.DataSourceColumn, this.InfoColumn, this.ReadyToExecute);
            this.AttributeDataNeededColumn = new DataGridViewTextBoxColumn { Name = "AttributeDataNeededColumn", HeaderText = "Attribute needed", ReadOnly = true };
            this.AttributeDataSourceColumn = new DataGridViewComboBoxColumn { Name = "AttributeDataSourceColumn", HeaderText = "Field", CellTemplate = new ListComboBoxCell() };
            this.dgAttributes = NewGrid(new Point(384, 80), new Size(280, 200), this.AttributeDataNeededColumn, this.AttributeDataSourceColumn);
            this.txtHelpMessage = new TextBox { Location = new Point(384, 290), Size = new Size(280, 70), Multiline = true, ReadOnly = true, Visible = false };
            this.lnkAboutAttributes = new LinkLabel { Text = "About attributes", Location = new Point(12, 370), AutoSize = true };
            this.dgDataSources.CellClick += new DataGridViewCellEventHandler(this.dgDataSources_CellClick);
            this.dgDataSources.EditingControlShowing += new DataGridViewEditingControlShowingEventHandler(this.dgDataSources_EditingControlShowing);
            this.dgAttributes.CellClick += new DataGridViewCellEventHandler(this.dgAttributes_CellClick);
            this.dgAttributes.EditingControlShowing += new DataGridViewEditingControlShowingEventHandler(this.dgAttributes_EditingControlShowing);
            this.lnkAboutAttributes.LinkClicked += new LinkLabelLinkClickedEventHandler(this.lnkAboutAttributes_LinkClicked);
            this.wzdDataSourcesPage.Controls.AddRange(new Control[] { this.dgDataSources, this.dgAttributes, this.txtHelpMessage, this.lnkAboutAttributes });
            this.lnk01Values = NewHelpLink(this.wzdDataSourcesPage, "About 0/1 values", 384, 366, this.lnk01Values_LinkClicked);
            this.lnkAboutParcelAttributes = NewHelpLink(this.wzdDataSourcesPage, "About parcel attributes", 384, 386, this.lnkAboutParcelAttributes_LinkClicked);
            this.lnkPba = NewHelpLink(this.wzdDataSourcesPage, "About the parcels bounding area", 384, 366, this.lnkPba_LinkClicked);
            this.lnkAdditionalConstraints = NewHelpLink(this.wzdDataSourcesPage, "About the additional constraints layer", 140, 370, this.lnkAdditionalConstraints_LinkClicked);
            this.lnkAmenities = NewHelpLink(this.wzdDataSourcesPage, "About the amenities layer", 140, 370, this.lnkAmenities_LinkClicked);
            this.lnkBicycleRoutes = NewHelpLink(this.wzdDataSourcesPage, "About the bicycle routes layer", 140, 370, this.lnkBicycleRoutes_LinkClicked);
            this.lnkCityCenter = NewHelpLink(this.wzdDataSourcesPage, "About the city center layer", 140, 370, this.lnkCityCenter_LinkClicked);
            this.lnkFloodplain = NewHelpLink(this.wzdDataSourcesPage, "About the floodplain layer", 140, 370, this.lnkFloodplain_LinkClicked);
            this.lnkHazards = NewHelpLink(this.wzdDataSourcesPage, "About the hazards and risks layer", 140, 370, this.lnkHazards_LinkClicked);
            this.lnkIntersections = NewHelpLink(this.wzdDataSourcesPage, "About the intersections layer", 140, 370, this.lnkIntersections_LinkClicked);
            this.lnkNetworkDataset = NewHelpLink(this.wzdDataSourcesPage, "About the network dataset", 140, 370, this.lnkNetworkDataset_LinkClicked);
            this.lnkOpenSpace = NewHelpLink(this.wzdDataSourcesPage, "About the open space layer", 140, 370, this.lnkOpenSpace_LinkClicked);
            this.lnkParcels = NewHelpLink(this.wzdDataSourcesPage, "About the parcels layer", 140, 370, this.lnkParcels_LinkClicked);
            this.lnkParcelsBoundingArea = NewHelpLink(this.wzdDataSourcesPage, "About the parcels bounding area layer", 140, 370, this.lnkParcelsBoundingArea_LinkClicked);
            this.lnkParkingLots = NewHelpLink(this.wzdDataSourcesPage, "About the parking lots layer", 140, 370, this.lnkParkingLots_LinkClicked);
            this.lnkParks = NewHelpLink(this.wzdDataSourcesPage, "About the parks layer", 140, 370, this.lnkParks_LinkClicked);
            this.lnkPoi = NewHelpLink(this.wzdDataSourcesPage, "About the points of interest layer", 140, 370, this.lnkPoi_LinkClicked);
            this.lnkSchools = NewHelpLink(this.wzdDataSourcesPage, "About the schools layer", 140, 370, this.lnkSchools_LinkClicked);
            this.lnkSidewalks = NewHelpLink(this.wzdDataSourcesPage, "About the sidewalks layer", 140, 370, this.lnkSidewalks_LinkClicked);
            this.lnkSlopes = NewHelpLink(this.wzdDataSourcesPage, "About the slopes layer", 140, 370, this.lnkSlopes_LinkClicked);
            this.lnkStreets = NewHelpLink(this.wzdDataSourcesPage, "About the streets layer", 140, 370, this.lnkStreets_LinkClicked);
            this.lnkTransitStops = NewHelpLink(this.wzdDataSourcesPage, "About the transit stops layer", 140, 370, this.lnkTransitStops_LinkClicked);

            //
            // wzdFinishPage
            //
            this.wzdFinishPage.PageCaption = "Land Uses";
            this.wzdFinishPage.PageDescription = "Match each land use of the parcels to a 360 Indicators land use, then click Finish.";
            this.lblLandUsesTitle = new Label { Text = "Land uses of the parcels:", Location = new Point(12, 80), AutoSize = true };
            this.LandUseColumn = new DataGridViewTextBoxColumn { Name = "LandUseColumn", HeaderText = "Land use", ReadOnly = true };
            this.Indicator360LandUseColumn = new DataGridViewComboBoxColumn { Name = "Indicator360LandUseColumn", HeaderText = "360 Indicators land use", CellTemplate = new ListComboBoxCell() };
            this.dgLandUses = NewGrid(new Point(12, 100), new Size(500, 250), this.LandUseColumn, this.Indicator360LandUseColumn);
            this.lnk360LandUses = new LinkLabel { Text = "About 360 Indicators land uses", Location = new Point(12, 356), AutoSize = true };
            this.chAddCharts = new CheckBox { Text = "Add a chart for each indicator", Location = new Point(12, 380), AutoSize = true, Checked = true };
            this.chResetAssumptions = new CheckBox { Text = "Reset the assumptions to their defaults", Location = new Point(260, 380), AutoSize = true };
            this.dgLandUses.EditingControlShowing += new DataGridViewEditingControlShowingEventHandler(this.dgLandUses_EditingControlShowing);
            this.lnk360LandUses.LinkClicked += new LinkLabelLinkClickedEventHandler(this.lnk360LandUses_LinkClicked);
            this.wzdFinishPage.Controls.AddRange(new Control[] { this.lblLandUsesTitle, this.dgLandUses, this.lnk360LandUses, this.chAddCharts, this.chResetAssumptions });
            this.wzdFinishPage.FinishButtonClick += new System.EventHandler(this.wzdFinishPage_FinishButtonClick);
            this.wzdFinishPage.NextButtonEnabled = WizardButtonEnabledDefault.False;
            this.wzdFinishPage.FinishButtonEnabled = WizardButtonEnabledDefault.True;

            //
            // wzdDeleteFinishPage
            //
            this.wzdDeleteFinishPage.PageCaption = "Delete 360 Indicators";
            this.wzdDeleteFinishPage.PageDescription = "Choose what to delete, then click Finish.";
            this.rdDeleteAllNo = new RadioButton { Text = "Delete only the chosen set (its category, indicators and charts)", Location = new Point(20, 90), AutoSize = true, Checked = true };
            this.rdDeleteAllYes = new RadioButton { Text = "Delete every 360 Indicators set with the shared indicators, assumptions and attributes", Location = new Point(20, 120), AutoSize = true };
            this.lnkDeleteIndicators = new LinkLabel { Text = "About deleting 360 Indicators", Location = new Point(20, 160), AutoSize = true };
            this.lnkDeleteIndicators.LinkClicked += new LinkLabelLinkClickedEventHandler(this.lnkDeleteIndicators_LinkClicked);
            this.wzdDeleteFinishPage.Controls.AddRange(new Control[] { this.rdDeleteAllNo, this.rdDeleteAllYes, this.lnkDeleteIndicators });
            this.wzdDeleteFinishPage.BackButtonClick += new WizardPageCancelEventHandler(this.wzdDeleteFinishPage_BackButtonClick);
            this.wzdDeleteFinishPage.FinishButtonClick += new System.EventHandler(this.wzdDeleteFinishPage_FinishButtonClick);
            this.wzdDeleteFinishPage.NextButtonEnabled = WizardButtonEnabledDefault.False;
            this.wzdDeleteFinishPage.FinishButtonEnabled = WizardButtonEnabledDefault.True;

            //
            // wzdIndicators360
            //
            this.wzdIndicators360.Dock = DockStyle.Fill;
            this.wzdIndicators360.Pages.AddRange(new WizardPage[] { this.wzdWelcomePage, this.wzdSelectIndicatorsPage, this.wzdDataSourcesPage, this.wzdFinishPage, this.wzdDeleteFinishPage });
            this.wzdIndicators360.AfterPageSelect += new System.EventHandler(this.wzdIndicators360_AfterPageSelect);
            this.wzdIndicators360.CancelButtonClick += new System.EventHandler(this.wzdIndicators360_CancelButtonClick);
            //
            // pctBreadCrumbs, btnSave
            //
            this.pctBreadCrumbs.Location = new Point(12, 4);
            this.pctBreadCrumbs.Size = new Size(300, 20);
            this.btnSave.Text = "Save";
            this.btnSave.Location = new Point(12, 486);
            this.btnSave.Size = new Size(75, 23);
            this.btnSave.Click += new System.EventHandler(this.btnSave_Click);
            //
            // Indicators360Wizard
            //
            this.ClientSize = new Size(690, 520);
            this.Controls.Add(this.btnSave);
            this.Controls.Add(this.pctBreadCrumbs);
            this.Controls.Add(this.wzdIndicators360);
            this.btnSave.BringToFront();
            this.FormBorderStyle = FormBorderStyle.FixedDialog;
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.Name = "Indicators360Wizard";
            this.StartPosition = FormStartPosition.CenterParent;
            this.Text = "360 Indicators Wizard";
            this.ResumeLayout(false);
        }

        private static DataGridView NewGrid(Point location, Size size, params DataGridViewColumn[] columns)
        {
            DataGridView grid = new DataGridView();
            grid.Location = location;
            grid.Size = size;
            grid.AllowUserToAddRows = false;
            grid.AllowUserToDeleteRows = false;
            grid.RowHeadersVisible = false;
            grid.EditMode = DataGridViewEditMode.EditOnEnter;
            grid.Columns.AddRange(columns);
            return grid;
        }

        private static LinkLabel NewHelpLink(WizardPage page, string text, int x, int y, LinkLabelLinkClickedEventHandler clicked)
        {
            LinkLabel link = new LinkLabel { Text = text, Location = new Point(x, y), AutoSize = true, Visible = false };
            link.LinkClicked += clicked;
            page.Controls.Add(link);
            return link;
        }

        #endregion
    }
}
