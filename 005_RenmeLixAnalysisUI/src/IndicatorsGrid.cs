/*
 * Shows the indicators of the current analysis in a grid inside a tool window, with filters by
 * category, by linked assumption and by charted state, and buttons to create, duplicate, edit,
 * delete and chart indicators. The constructor takes the analysis from the forms manager, builds
 * the grid, then subscribes to grid events and to the analysis's component events. Those
 * subscriptions keep the grid, both filter combos and a cached list of assumptions linked to
 * indicators in step with edits made anywhere. The lists are filled and the saved filter applied
 * on first activation, and again whenever another analysis is loaded. The public static methods
 * open the edit, duplicate, delete and chart dialogs and need no open grid.
 */
using System;
using System.Windows.Forms;
using System.Drawing;
using System.Collections;
using System.ComponentModel;
using RenmeLix.Utility;
using RenmeLix.Analysis;
using RenmeLix.BasicUI;
using ESRI.ArcGIS.Framework;
using MessageBox = RenmeLix.BasicUI.MessageBox;
using MessageBoxButtons = System.Windows.Forms.MessageBoxButtons;
using MessageBoxIcon = System.Windows.Forms.MessageBoxIcon;

namespace RenmeLix.AnalysisUI
{
	/// <summary>
	/// Indicators Grid
	/// </summary>
	public class IndicatorsGrid : Form
	{
		/// <summary>
		/// Created in the constructor before InitializeComponent, docked into pnlGrid by
		/// Initialize, and set to null in Dispose, which is why the handlers check it for null.
		/// </summary>
		private CVDataGridView					_Grid;

		/// <summary>
		/// Becomes true once OnActivated has loaded the lists and applied the filter. The
		/// AnalysisLoaded handler resets it so the next activation reloads everything.
		/// </summary>
		private bool							_bActivated;

		private ICVAnalysis						_Analysis;
		/// <summary>
		/// Every method reads the analysis through this property, so all of them see whatever
		/// _Analysis currently holds, including after the AnalysisLoaded handler swaps it.
		/// </summary>
		private ICVAnalysis Analysis
		{
			get
			{ return _Analysis; }
		}
		
		
		/// <summary>
		/// Source of the AnalysisLoaded event.
		/// </summary>
		private ICVApplication					_Extension;
		/// <summary>
		/// Supplies the owner window handle, the AppWindow used as dialog parent, and the
		/// AnalysisClosed event.
		/// </summary>
		private ICVFormsManager					_FormsMgr;
		
		/// <summary>
		/// While true, Filter does not write the category choice into the saved window state.
		/// </summary>
		private bool							_bIgnoreCatChange;
		/// <summary>
		/// While true, Filter does not write the assumption choice into the saved window state.
		/// PopulateAssumptions sets it only while it rebuilds the combo.
		/// </summary>
		private bool							_bIgnoreAsmpChange;
		/// <summary>
		/// The indicator reported by the latest ComponentAdded. ComponentChanged compares against
		/// it to decide whether to re-sort, then clears it.
		/// </summary>
		private ICVIndicator						_lastAddedIndicator;
		/// <summary>
		/// Assumptions that have indicator dependents, used as the item source for the assumption
		/// filter combo. Initialize creates it, and the analysis event handlers rebuild it or patch
		/// it.
		/// </summary>
		private System.Collections.Generic.IList<ICVAnalysisComponent>	_linkedAssumptions;

		/// <summary>
		/// formsmgr is dereferenced at once, and Initialize reads Analysis.Indicators,
		/// Analysis.Name and the owner handle, so neither the manager nor its analysis may be null
		/// here. _Grid must exist before Initialize configures it.
		/// </summary>
		public IndicatorsGrid(ICVFormsManager formsmgr)
		{
            _Analysis = formsmgr.Analysis;
            _Extension = formsmgr.Extension;
			_FormsMgr = formsmgr;

			_Grid = new CVDataGridView();

			InitializeComponent();

			Initialize();

			if(_Grid != null) 
			{
				// Selection changes refresh the button states, double-click opens the editor,
				// count changes update the status bar, and Delete/Backspace delete the selection.
				_Grid.SelectionChanged += new EventHandler(_Grid_SelectionChanged);
				_Grid.ItemDoubleClick += new CVDataGridView.ItemDoubleClickEventHandler(_Grid_ItemDoubleClick);
				_Grid.ItemCountChanged += new CVDataGridView.ItemCountChangedEventHandler(_Grid_ItemCountChanged);
				_Grid.KeyDown += new KeyEventHandler(_Grid_KeyDown);
			}

			// Makes the grid and the combos follow components added, changed, removed or renamed
			// in the analysis.
			if(_Analysis != null) 
				HookAnalysis();

			// Lets the form switch itself over to a newly loaded analysis.
			if(_Extension != null)
				_Extension.AnalysisLoaded += new AnalysisLoadedEventHandler(_AppMan_AnalysisLoaded);

			// Closes the form and drops its references when the analysis is closed.
			if(_FormsMgr != null)
				_FormsMgr.AnalysisClosed += new AnalysisClosedEventHandler(_FormsMgr_AnalysisClosed);
		}

		/// <summary>
		/// Removing with freshly created delegates works because delegate removal matches on target
		/// and method. Handlers are detached before the references are nulled, so events raised
		/// later cannot reach a disposed form.
		/// </summary>
		protected override void Dispose(bool disposing) 
		{
			if(_Grid != null) 
			{
				_Grid.SelectionChanged -= new EventHandler(_Grid_SelectionChanged);
				_Grid.ItemDoubleClick -= new CVDataGridView.ItemDoubleClickEventHandler(_Grid_ItemDoubleClick);
				_Grid.ItemCountChanged -= new CVDataGridView.ItemCountChangedEventHandler(_Grid_ItemCountChanged);
				_Grid.KeyDown -= new KeyEventHandler(_Grid_KeyDown);
				
				_Grid.Dispose();
				_Grid                   = null;
			}

			// Must run before _Analysis is nulled, because UnhookAnalysis reads the field and does
			// nothing when it is null.
			UnhookAnalysis();
			_Analysis               = null;

			if(_Extension != null) {
				_Extension.AnalysisLoaded -= new AnalysisLoadedEventHandler(_AppMan_AnalysisLoaded);
				_Extension              = null;
			}

			if(_FormsMgr != null) {
				_FormsMgr.AnalysisClosed -= new AnalysisClosedEventHandler(_FormsMgr_AnalysisClosed);
				_FormsMgr               = null;
			}

			// components owns ToolTip1.
			if (disposing && components != null) 
			{
				components.Dispose();
			}

			base.Dispose(disposing);
		}


		#region WinForms Designer Generated Code
		/// <summary> 
		/// Required designer variable.
		/// </summary>
		private System.ComponentModel.IContainer components;

		internal System.Windows.Forms.LinkLabel lnkIndicatorsAndCharts;
		internal System.Windows.Forms.GroupBox grpFilter;
		internal System.Windows.Forms.ComboBox cboSelectAssumption;
		internal System.Windows.Forms.Button btnFilter;
		internal System.Windows.Forms.Label lblFilterByAssumption;
		internal System.Windows.Forms.ComboBox cboSelectCategory;
		internal System.Windows.Forms.Label lblFilterByCategory;
		internal System.Windows.Forms.Button btnDuplicate;
		internal System.Windows.Forms.Button btnHelp;
		internal System.Windows.Forms.Label lblScreenTitle;
		internal System.Windows.Forms.Button btnProperties;
		internal System.Windows.Forms.Button btnDelete;
		internal System.Windows.Forms.Button btnNew;
		internal System.Windows.Forms.ToolTip ToolTip1;
		internal System.Windows.Forms.PictureBox pctLogo;
		internal System.Windows.Forms.PictureBox pctGridType;
		internal System.Windows.Forms.Button btnNewChart;
		/// <summary>
		/// Initialize replaces these items with loaded strings. Index 0 means no charted filter.
		/// </summary>
		internal System.Windows.Forms.ComboBox cboSelectCharted;
		internal System.Windows.Forms.Label lblFilterByCharted;
		internal System.Windows.Forms.Panel pnlGrid;
		/// <summary>
		/// Its single panel, pnlItemCount, shows the row count written by _Grid_ItemCountChanged.
		/// </summary>
		internal System.Windows.Forms.StatusBar Status;
		internal System.Windows.Forms.StatusBarPanel pnlItemCount;

		/// <summary> 
		/// Required method for Designer support - do not modify 
		/// the contents of this method with the code editor.
		/// </summary>
		[System.Diagnostics.DebuggerStepThrough]
		private void InitializeComponent()
		{
            this.components = new System.ComponentModel.Container();
            System.Resources.ResourceManager resources = new System.Resources.ResourceManager(typeof(IndicatorsGrid));
            this.lnkIndicatorsAndCharts = new System.Windows.Forms.LinkLabel();
            this.grpFilter = new System.Windows.Forms.GroupBox();
            this.cboSelectCharted = new System.Windows.Forms.ComboBox();
            this.lblFilterByCharted = new System.Windows.Forms.Label();
            this.cboSelectAssumption = new System.Windows.Forms.ComboBox();
            this.btnFilter = new System.Windows.Forms.Button();
            this.lblFilterByAssumption = new System.Windows.Forms.Label();
            this.cboSelectCategory = new System.Windows.Forms.ComboBox();
            this.lblFilterByCategory = new System.Windows.Forms.Label();
            this.btnDuplicate = new System.Windows.Forms.Button();
            this.btnHelp = new System.Windows.Forms.Button();
            this.lblScreenTitle = new System.Windows.Forms.Label();
            this.btnProperties = new System.Windows.Forms.Button();
            this.btnDelete = new System.Windows.Forms.Button();
            this.btnNew = new System.Windows.Forms.Button();
            this.ToolTip1 = new System.Windows.Forms.ToolTip(this.components);
            this.btnNewChart = new System.Windows.Forms.Button();
            this.pctLogo = new System.Windows.Forms.PictureBox();
            this.pctGridType = new System.Windows.Forms.PictureBox();
            this.pnlGrid = new System.Windows.Forms.Panel();
            this.Status = new System.Windows.Forms.StatusBar();
            this.pnlItemCount = new System.Windows.Forms.StatusBarPanel();
            this.grpFilter.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.pnlItemCount)).BeginInit();
            this.SuspendLayout();
            // 
            // lnkIndicatorsAndCharts
            // 
            this.lnkIndicatorsAndCharts.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right)));
            this.lnkIndicatorsAndCharts.Location = new System.Drawing.Point(350, 50);
            this.lnkIndicatorsAndCharts.Name = "lnkIndicatorsAndCharts";
            this.lnkIndicatorsAndCharts.Size = new System.Drawing.Size(232, 12);
            this.lnkIndicatorsAndCharts.TabIndex = 10;
            this.lnkIndicatorsAndCharts.TabStop = true;
            this.lnkIndicatorsAndCharts.Text = "How are indicators and charts related?";
            this.lnkIndicatorsAndCharts.TextAlign = System.Drawing.ContentAlignment.MiddleRight;
            // 
            // grpFilter
            // 
            this.grpFilter.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
            this.grpFilter.Controls.Add(this.cboSelectCharted);
            this.grpFilter.Controls.Add(this.lblFilterByCharted);
            this.grpFilter.Controls.Add(this.cboSelectAssumption);
            this.grpFilter.Controls.Add(this.btnFilter);
            this.grpFilter.Controls.Add(this.lblFilterByAssumption);
            this.grpFilter.Controls.Add(this.cboSelectCategory);
            this.grpFilter.Controls.Add(this.lblFilterByCategory);
            this.grpFilter.Location = new System.Drawing.Point(10, 64);
            this.grpFilter.Name = "grpFilter";
            this.grpFilter.Size = new System.Drawing.Size(574, 44);
            this.grpFilter.TabIndex = 0;
            this.grpFilter.TabStop = false;
            this.grpFilter.Text = "Filter List By";
            // 
            // cboSelectCharted
            // 
            this.cboSelectCharted.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.cboSelectCharted.Items.AddRange(new object[] {
            "All",
            "Yes",
            "No"});
            this.cboSelectCharted.Location = new System.Drawing.Point(452, 16);
            this.cboSelectCharted.Name = "cboSelectCharted";
            this.cboSelectCharted.Size = new System.Drawing.Size(64, 21);
            this.cboSelectCharted.TabIndex = 4;
            // 
            // lblFilterByCharted
            // 
            this.lblFilterByCharted.Location = new System.Drawing.Point(404, 16);
            this.lblFilterByCharted.Name = "lblFilterByCharted";
            this.lblFilterByCharted.Size = new System.Drawing.Size(50, 20);
            this.lblFilterByCharted.TabIndex = 3;
            this.lblFilterByCharted.Text = "Charted";
            this.lblFilterByCharted.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // cboSelectAssumption
            // 
            this.cboSelectAssumption.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.cboSelectAssumption.DropDownWidth = 200;
            this.cboSelectAssumption.Items.AddRange(new object[] {
            "All",
            "Assumption1",
            "Assumption2"});
            this.cboSelectAssumption.Location = new System.Drawing.Point(260, 16);
            this.cboSelectAssumption.Name = "cboSelectAssumption";
            this.cboSelectAssumption.Size = new System.Drawing.Size(134, 21);
            this.cboSelectAssumption.TabIndex = 1;
            // 
            // btnFilter
            // 
            this.btnFilter.BackColor = System.Drawing.SystemColors.ControlLight;
            this.btnFilter.Image = ((System.Drawing.Image)(resources.GetObject("btnFilter.Image")));
            this.btnFilter.Location = new System.Drawing.Point(528, 12);
            this.btnFilter.Name = "btnFilter";
            this.btnFilter.Size = new System.Drawing.Size(24, 24);
            this.btnFilter.TabIndex = 2;
            this.btnFilter.TextAlign = System.Drawing.ContentAlignment.MiddleRight;
            // 
            // lblFilterByAssumption
            // 
            this.lblFilterByAssumption.Location = new System.Drawing.Point(196, 16);
            this.lblFilterByAssumption.Name = "lblFilterByAssumption";
            this.lblFilterByAssumption.Size = new System.Drawing.Size(76, 20);
            this.lblFilterByAssumption.TabIndex = 0;
            this.lblFilterByAssumption.Text = "Assumption";
            this.lblFilterByAssumption.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // cboSelectCategory
            // 
            this.cboSelectCategory.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.cboSelectCategory.Items.AddRange(new object[] {
            "All",
            "Category1",
            "Category2"});
            this.cboSelectCategory.Location = new System.Drawing.Point(62, 16);
            this.cboSelectCategory.Name = "cboSelectCategory";
            this.cboSelectCategory.Size = new System.Drawing.Size(121, 21);
            this.cboSelectCategory.TabIndex = 0;
            // 
            // lblFilterByCategory
            // 
            this.lblFilterByCategory.Location = new System.Drawing.Point(12, 16);
            this.lblFilterByCategory.Name = "lblFilterByCategory";
            this.lblFilterByCategory.Size = new System.Drawing.Size(50, 20);
            this.lblFilterByCategory.TabIndex = 0;
            this.lblFilterByCategory.Text = "Category";
            this.lblFilterByCategory.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // btnDuplicate
            // 
            this.btnDuplicate.BackColor = System.Drawing.SystemColors.Control;
            this.btnDuplicate.Enabled = false;
            this.btnDuplicate.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.btnDuplicate.Image = ((System.Drawing.Image)(resources.GetObject("btnDuplicate.Image")));
            this.btnDuplicate.Location = new System.Drawing.Point(70, 32);
            this.btnDuplicate.Name = "btnDuplicate";
            this.btnDuplicate.Size = new System.Drawing.Size(28, 28);
            this.btnDuplicate.TabIndex = 5;
            // 
            // btnHelp
            // 
            this.btnHelp.BackColor = System.Drawing.SystemColors.Control;
            this.btnHelp.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.btnHelp.Image = ((System.Drawing.Image)(resources.GetObject("btnHelp.Image")));
            this.btnHelp.Location = new System.Drawing.Point(198, 32);
            this.btnHelp.Name = "btnHelp";
            this.btnHelp.Size = new System.Drawing.Size(28, 28);
            this.btnHelp.TabIndex = 9;
            // 
            // lblScreenTitle
            // 
            this.lblScreenTitle.Font = new System.Drawing.Font("Microsoft Sans Serif", 12F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.lblScreenTitle.ForeColor = System.Drawing.Color.Gray;
            this.lblScreenTitle.Location = new System.Drawing.Point(38, 6);
            this.lblScreenTitle.Name = "lblScreenTitle";
            this.lblScreenTitle.Size = new System.Drawing.Size(534, 22);
            this.lblScreenTitle.TabIndex = 0;
            this.lblScreenTitle.Text = "Indicators in [Analysis Name]";
            this.lblScreenTitle.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // btnProperties
            // 
            this.btnProperties.BackColor = System.Drawing.SystemColors.Control;
            this.btnProperties.Enabled = false;
            this.btnProperties.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.btnProperties.Image = ((System.Drawing.Image)(resources.GetObject("btnProperties.Image")));
            this.btnProperties.Location = new System.Drawing.Point(102, 32);
            this.btnProperties.Name = "btnProperties";
            this.btnProperties.Size = new System.Drawing.Size(28, 28);
            this.btnProperties.TabIndex = 6;
            // 
            // btnDelete
            // 
            this.btnDelete.BackColor = System.Drawing.SystemColors.Control;
            this.btnDelete.Enabled = false;
            this.btnDelete.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.btnDelete.Image = ((System.Drawing.Image)(resources.GetObject("btnDelete.Image")));
            this.btnDelete.Location = new System.Drawing.Point(134, 32);
            this.btnDelete.Name = "btnDelete";
            this.btnDelete.Size = new System.Drawing.Size(28, 28);
            this.btnDelete.TabIndex = 7;
            // 
            // btnNew
            // 
            this.btnNew.BackColor = System.Drawing.SystemColors.Control;
            this.btnNew.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.btnNew.Image = ((System.Drawing.Image)(resources.GetObject("btnNew.Image")));
            this.btnNew.Location = new System.Drawing.Point(38, 32);
            this.btnNew.Name = "btnNew";
            this.btnNew.Size = new System.Drawing.Size(28, 28);
            this.btnNew.TabIndex = 4;
            // 
            // btnNewChart
            // 
            this.btnNewChart.BackColor = System.Drawing.SystemColors.Control;
            this.btnNewChart.Enabled = false;
            this.btnNewChart.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.btnNewChart.Image = ((System.Drawing.Image)(resources.GetObject("btnNewChart.Image")));
            this.btnNewChart.Location = new System.Drawing.Point(166, 32);
            this.btnNewChart.Name = "btnNewChart";
            this.btnNewChart.Size = new System.Drawing.Size(28, 28);
            this.btnNewChart.TabIndex = 13;
            this.ToolTip1.SetToolTip(this.btnNewChart, "Chart this Indicator");
            // 
            // pctLogo
            // 
            this.pctLogo.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right)));
            this.pctLogo.Image = ((System.Drawing.Image)(resources.GetObject("pctLogo.Image")));
            this.pctLogo.Location = new System.Drawing.Point(548, 0);
            this.pctLogo.Name = "pctLogo";
            this.pctLogo.Size = new System.Drawing.Size(45, 45);
            this.pctLogo.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage;
            this.pctLogo.TabIndex = 11;
            this.pctLogo.TabStop = false;
            // 
            // pctGridType
            // 
            this.pctGridType.Image = ((System.Drawing.Image)(resources.GetObject("pctGridType.Image")));
            this.pctGridType.Location = new System.Drawing.Point(2, 2);
            this.pctGridType.Name = "pctGridType";
            this.pctGridType.Size = new System.Drawing.Size(32, 32);
            this.pctGridType.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage;
            this.pctGridType.TabIndex = 12;
            this.pctGridType.TabStop = false;
            // 
            // pnlGrid
            // 
            this.pnlGrid.Anchor = ((System.Windows.Forms.AnchorStyles)((((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom) 
            | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
            this.pnlGrid.Location = new System.Drawing.Point(10, 112);
            this.pnlGrid.Name = "pnlGrid";
            this.pnlGrid.Size = new System.Drawing.Size(572, 234);
            this.pnlGrid.TabIndex = 14;
            // 
            // Status
            // 
            this.Status.Location = new System.Drawing.Point(0, 352);
            this.Status.Name = "Status";
            this.Status.Panels.AddRange(new System.Windows.Forms.StatusBarPanel[] {
            this.pnlItemCount});
            this.Status.ShowPanels = true;
            this.Status.Size = new System.Drawing.Size(592, 22);
            this.Status.TabIndex = 15;
            // 
            // pnlItemCount
            // 
            this.pnlItemCount.AutoSize = System.Windows.Forms.StatusBarPanelAutoSize.Spring;
            this.pnlItemCount.Text = "0 Items";
            this.pnlItemCount.Width = 576;
            // 
            // IndicatorsGrid
            // 
            this.AcceptButton = this.btnNew;
            this.AutoScaleBaseSize = new System.Drawing.Size(5, 13);
            this.BackColor = System.Drawing.Color.WhiteSmoke;
            this.ClientSize = new System.Drawing.Size(592, 374);
            this.Controls.Add(this.Status);
            this.Controls.Add(this.pnlGrid);
            this.Controls.Add(this.btnNewChart);
            this.Controls.Add(this.pctGridType);
            this.Controls.Add(this.pctLogo);
            this.Controls.Add(this.lnkIndicatorsAndCharts);
            this.Controls.Add(this.grpFilter);
            this.Controls.Add(this.btnDuplicate);
            this.Controls.Add(this.btnHelp);
            this.Controls.Add(this.lblScreenTitle);
            this.Controls.Add(this.btnProperties);
            this.Controls.Add(this.btnDelete);
            this.Controls.Add(this.btnNew);
            this.MaximizeBox = false;
            this.MinimumSize = new System.Drawing.Size(600, 250);
            this.Name = "IndicatorsGrid";
            this.Text = "Indicators in [Analysis Name]";
            this.grpFilter.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.pnlItemCount)).EndInit();
            this.ResumeLayout(false);

            this.Resize += new System.EventHandler(this.Base_Resize);
            this.btnHelp.Click += new System.EventHandler(this.btnHelp_Click);
            this.btnNew.Click += new System.EventHandler(this.btnNew_Click);
            this.btnDuplicate.Click += new System.EventHandler(this.btnDuplicate_Click);
            this.btnProperties.Click += new System.EventHandler(this.btnProperties_Click);
            this.btnDelete.Click += new System.EventHandler(this.btnDelete_Click);
            this.btnNewChart.Click += new System.EventHandler(this.btnNewChart_Click);
            this.btnFilter.Click += new System.EventHandler(this.btnFilter_Click);
            this.lnkIndicatorsAndCharts.LinkClicked += new System.Windows.Forms.LinkLabelLinkClickedEventHandler(this.lnkIndicatorsAndCharts_LinkClicked);
        }
		#endregion

        #region Class Methods

        /// <summary>
        /// Runs from the constructor after InitializeComponent. It replaces the designer's images
        /// and texts with loaded resources, sets the owner window, and configures and docks the
        /// grid while layout is suspended.
        /// </summary>
        private void Initialize()
        {
            SuspendLayout();

            // Ownership
            GUIHelper.SetOwnerWindow(this, _FormsMgr.AppWindowHandle);

            // Window Icon
            Icon = CVResourceLoader.LoadIcon("CV.ico");

            // Background Color
            this.BackColor = CVResourceLoader.GetColor("formbg");

            // Grid
            _Grid.DataType = ecv_ComponentType.Indicator;
            // Multi-selection lets Delete and Chart act on several rows, while EnableButtons
            // limits Duplicate and Properties to exactly one.
            _Grid.MultiSelect = true;
            _Grid.TabStop = true;
            _Grid.TabIndex = 3;
            // Bound here for the first display, and bound again in OnActivated.
            _Grid.Data = Analysis.Indicators;
            _Grid.Dock = DockStyle.Fill;
            pnlGrid.Controls.Add(_Grid);

            // Images
            pctLogo.Image = CVResourceLoader.LoadBitmap("45x45.gif");
            pctGridType.Image = CVResourceLoader.LoadBitmap("Indicators-32.gif");

            // Strings
            Text = CVResourceLoader.CreateString("title_indicatorsdash", Analysis.Name);
            lblScreenTitle.Text = CVResourceLoader.CreateString("title_indicatorsin", Analysis.Name);
            lblFilterByCategory.Text = CVResourceLoader.LoadString("str_category");
            lblFilterByAssumption.Text = CVResourceLoader.LoadString("str_assumption");
            lblFilterByCharted.Text = CVResourceLoader.LoadString("str_charted");
            grpFilter.Text = CVResourceLoader.LoadString("str_filterindicatorsby");
            lnkIndicatorsAndCharts.Text = CVResourceLoader.LoadString("str_indicatorchartrelated");
            // Rebuilt so that index 0 is All, 1 is yes and 2 is no. Filter ignores index 0 and
            // otherwise passes the shown text.
            cboSelectCharted.Items.Clear();
            cboSelectCharted.Items.Add(CVResourceLoader.LoadString("str_all"));
            cboSelectCharted.Items.Add(CVResourceLoader.LoadString("str_yes"));
            cboSelectCharted.Items.Add(CVResourceLoader.LoadString("str_no")); 
            cboSelectCharted.SelectedIndex = 0;
			
            // Buttons
            btnNew.Image = CVResourceLoader.LoadBitmap("New-16.gif");
            btnDuplicate.Image = CVResourceLoader.LoadBitmap("Duplicate-16.gif");
            btnProperties.Image = CVResourceLoader.LoadBitmap("Properties-16.gif");
            btnDelete.Image = CVResourceLoader.LoadBitmap("Delete-16.gif");
            btnNewChart.Image = CVResourceLoader.LoadBitmap("Charts-16.gif");
            btnHelp.Image = CVResourceLoader.LoadBitmap("Help-16.gif");
            btnFilter.Image = CVResourceLoader.LoadBitmap("Filter-16.gif");

            // Tool Tips
            ToolTip1.SetToolTip(btnHelp, CVResourceLoader.LoadString("tip_help"));
            ToolTip1.SetToolTip(btnFilter, CVResourceLoader.LoadString("tip_ApplyFilter"));
            ToolTip1.SetToolTip(btnNew, CVResourceLoader.LoadString("tip_newindicator"));
            ToolTip1.SetToolTip(btnDuplicate, CVResourceLoader.LoadString("tip_duplicate"));
            ToolTip1.SetToolTip(btnProperties, CVResourceLoader.LoadString("tip_properties"));
            ToolTip1.SetToolTip(btnDelete, CVResourceLoader.LoadString("tip_delete"));
            ToolTip1.SetToolTip(btnNewChart, CVResourceLoader.LoadString("tip_chartindicator"));

            // _linkedAssumptions is created after this point and must exist before OnActivated
            // clears and fills it.
            ResumeLayout();

            //we need to keep track on which assumptions the indicators are linked to so we can populate the assumption drop-down.
            _linkedAssumptions = new System.Collections.Generic.List<ICVAnalysisComponent>();
        }

        private void LayoutControls()
        {
        }
        
		/// <summary>
		/// Saves the current category and assumption texts to window state keyed by form name and
		/// analysis, then rebuilds the grid filter from scratch. Category and charted become
		/// field/text pairs passed together to FilterItems. The assumption filter is applied
		/// afterwards with FilterLinked, limiting rows to that assumption's dependents. Example:
		/// category at index 2 with charted "Yes" at index 1 and assumption at index 0 gives fields
		/// [Category, Charted], two texts, and no linked filter.
		/// </summary>
		private void Filter()
		{
			IDictionary id = GUIHelper.LoadWindowState(Name, Analysis);
			if(!_bIgnoreCatChange)
				id["FilterCategory"]                    = cboSelectCategory.Text;
			if(!_bIgnoreAsmpChange)
				id["FilterAssumption"]                  = cboSelectAssumption.Text;
			GUIHelper.SaveWindowState(Name, Analysis, id);

			// Clearing first keeps earlier filters from stacking onto the new one.
			_Grid.ClearItemFilter();
			
			ArrayList fields				= new ArrayList();
			ArrayList filterstrings			= new ArrayList();

			// Filter for all categories
			if (cboSelectCategory.SelectedIndex > 0)
			{
				fields.Add(CVGridControlField.Category);
				filterstrings.Add(cboSelectCategory.Text);
			}


			// Filter for charted
			if (cboSelectCharted.SelectedIndex > 0) 
			{
				fields.Add(CVGridControlField.Charted);
				filterstrings.Add(cboSelectCharted.Text);
			}

			// Filter the indicator list
			_Grid.FilterItems(
				(CVGridControlField[]) fields.ToArray(typeof(CVGridControlField)),
				(string[])filterstrings.ToArray(typeof(string))
                );

			// Filter for Assumptions
			if (cboSelectAssumption.SelectedIndex > 0)
			{
				// The assumption is looked up by the displayed text. Any exception from the lookup
				// or from FilterLinked is swallowed, leaving the category and charted filter in
				// effect.
				try 
				{
					ICVAssumption assumption = Analysis.Assumptions[cboSelectAssumption.Text];
					if (assumption != null) 
					{
						_Grid.FilterLinked(assumption, ecv_LinkType.Dependents);
					}
				}
				catch {}
			}
			
			// Filtering can drop selected rows, so the buttons are evaluated again.
			EnableButtons();
		}


		/// <summary>
		/// Example: with no rows selected, all four buttons are disabled. One row enables all four.
		/// Three rows enable only Delete and Chart.
		/// </summary>
		private void EnableButtons()
		{
			bool bEnable = false;

			// Dupe and Properties requires a single selection
			bEnable = _Grid.SelectedItems.Count == 1;
			btnDuplicate.Enabled = bEnable;
			btnProperties.Enabled = bEnable;

			// Delete and Chart requires a multiple selection
			bEnable = _Grid.SelectedItems.Count > 0;
			btnDelete.Enabled = bEnable;
			btnNewChart.Enabled = bEnable;
		}

		private void	OnClose() 
		{
			Close();
		}


		/// <summary>
		/// This method populates the category drop-down box with the list of categories. It also sets the
		/// current value to the value the user last selected or "ALL" if no value was selected.
		/// </summary>
		private void PopulateCategories() 
		{
			// If the previously selected name is not among the current category names, iIndex
			// stays 0 and the combo falls back to All.
			string		sName				= null;
			int			iIndex				= 0;

			if (cboSelectCategory.SelectedIndex != -1)
				sName		= (string)cboSelectCategory.Text;
			else
				sName		= "";


			cboSelectCategory.Items.Clear();
			cboSelectCategory.Items.Add(CVResourceLoader.LoadString("str_all"));

			// The combo follows the order of CategoryNames. When a name matches, Count - 1 is the
			// position it was just added at.
			foreach (string s in Analysis.Categories.CategoryNames)
			{
				cboSelectCategory.Items.Add(s);

				if(s == sName)
					iIndex = cboSelectCategory.Items.Count - 1;
			}

			// Setting the index last selects either the remembered category or All in a single
			// step.
			cboSelectCategory.SelectedIndex = iIndex;
		}


		/// <summary>
        /// This method gathers up a list of all assumptions that are linked to indicators.
		/// </summary>
        private void GetLinkedAssumptions()
        {
            // Only adds, never removes. Callers that need a full rebuild clear the list first, and
            // the Contains check keeps rebuilds free of duplicates.
            foreach (ICVAssumption assumption in Analysis.Assumptions)
            {
                if (GUIHelper.HasLinks(assumption, ecv_LinkType.Dependents, ecv_ComponentType.Indicator))
                {
                    if (!_linkedAssumptions.Contains(assumption))
                        _linkedAssumptions.Add(assumption);
                }
            }
        }

        /// <summary>
        /// This method gathers up all the assumptions linked to the given indicator and if any of them isn't
        /// already in our collection it records it. If any new assumptions are added it returns true.
        /// </summary>
        /// <param name="indicator">The indicator for which we want to add linked assumptions for.</param>
        private bool AddLinkedAssumptions(ICVIndicator indicator)
        {
            // Returns true only when at least one assumption was new, so the caller rebuilds the
            // combo only when its contents actually change.
            bool bRetVal = false;

            foreach (ICVAssumption assumption in indicator.GetLinked(ecv_LinkType.Dependents, null, ecv_ComponentType.Assumption))
            {

                if (!_linkedAssumptions.Contains(assumption))
                {
                    _linkedAssumptions.Add(assumption);
                    bRetVal = true;
                }
            }

            return bRetVal;
        }


        /// <summary>
        /// This method populates the assumption drop-down box with all assumptions that are linked
        /// to indicators. 
        /// </summary>
		private void PopulateAssumptions() 
		{
			// Captures the selected text, rebuilds the combo from _linkedAssumptions through
			// GUIHelper, and reselects the same text if it still exists. Otherwise it uses index
			// 0, which Filter treats as no assumption filter.
			string							cv				= "";
			int								iIndex			= 0;

			if (cboSelectAssumption.SelectedIndex != -1)
				cv				= (string)cboSelectAssumption.Text;

			_bIgnoreAsmpChange = true;
			GUIHelper.PopulateFilterCombobox(cboSelectAssumption, _linkedAssumptions, null);

			if (cv != "" && cboSelectAssumption.Items.Contains(cv))
				iIndex = cboSelectAssumption.Items.IndexOf(cv);

			_bIgnoreAsmpChange = false;

			// Assigned after the guard flag is cleared, so a Filter triggered by this assignment
			// saves the final choice.
			cboSelectAssumption.SelectedIndex = iIndex;
		}
		#endregion
        
        #region Delete Indicator
        /// <summary>
        /// Builds a dependency list from the indicator's dependents. If there is at least one, a
        /// detailed Yes/No box lists the qualified name of each dependent; otherwise a plain Yes/No
        /// question is shown. The grid is not touched here, because this form removes rows in its
        /// ComponentRemoved handler.
        /// </summary>
        public static void DeleteIndicator(ICVIndicator ind)
        {
            bool                            bAskUserYN      = false;
            string                          sMessage        = "";
            bool                            bResult         = false;

            ArrayList                       arReverse       = null;
            CVDependencyList                links           = null;


            // get our incoming links
            links           = ind.GetLinked(ecv_LinkType.Dependents, null);
            arReverse       = links.GetComponentList();

            // build the string message
            if (arReverse.Count > 0) 
            {
                sMessage    = CVResourceLoader.LoadString("str_indicatordependencies") + Environment.NewLine;
                foreach (ICVAnalysisComponent comp in arReverse) 
                {
                    sMessage    = sMessage + GUIHelper.GetFQElementName(comp) + Environment.NewLine;
                }

                bAskUserYN  = true;
            }

            // yn select new name
            if (bAskUserYN) 
            {
                MessageBox                         mb                              = new MessageBox();

                mb.AddButton(CVResourceLoader.LoadString("btn_yes"), (int)System.Windows.Forms.DialogResult.Yes, false, false);
                mb.AddButton(CVResourceLoader.LoadString("btn_no"), (int)System.Windows.Forms.DialogResult.No, false, true);
                mb.DetailsCaption = CVResourceLoader.LoadString("str_viewdependencies");
                mb.Message = CVResourceLoader.CreateString("msg_indicatorhasdependencies", ind.Name);
                mb.Text = CVResourceLoader.LoadString("title_confirmdelete");
                mb.Details = sMessage;
                mb.LeftAlign = true;
                mb.ForceWidth = 400;
                // Only a returned DialogResult.Yes counts as confirmation, so closing the box any
                // other way keeps the indicator.
                bResult           = mb.Display(ind.Analysis.Application.FormsManager.AppWindow) == (int)System.Windows.Forms.DialogResult.Yes;
            } 
            else 
            {
                bResult = MessageBox.Show(ind.Analysis.Application.FormsManager.AppWindow,
                                          CVResourceLoader.CreateString("msg_confirmindicatordelete", ind.Name),
                                          CVResourceLoader.LoadString("title_confirmdelete"),
                                          MessageBoxButtons.YesNo,
                                          MessageBoxIcon.Question) == DialogResult.Yes;
            }


            if (bResult) 
            {
                // Removal is by name through the analysis's indicator collection.
                ind.Analysis.Indicators.Remove(ind.Name);
            }
        }

        /// <summary>
        /// Does nothing when the indexer returns null.
        /// </summary>
        public static void DeleteIndicator(ICVAnalysis analysis, string sName)
        {
            ICVIndicator                    ind         = null;

            ind = analysis.Indicators[sName];
            if (ind != null)
                DeleteIndicator(ind);
        }
        #endregion

        #region Duplicate Indicator
        /// <summary>
        /// The new indicator is not created here. The editor is opened in NewElement mode, seeded
        /// with the source indicator and a name made unique by GetValidName. Any exception while
        /// building or showing it is reported with its stack trace.
        /// </summary>
        public static void DuplicateIndicator(ICVIndicator fromInd, ICVFormsManager formsmgr)
        {
            try 
            {
                string                          sDefName    = null;
                EditIndicator                   editInd     = new EditIndicator(formsmgr);

                // Derives the proposed name from the source name.
                sDefName = fromInd.Analysis.Indicators.GetValidName(fromInd.Name);

                // create an editindicator
                editInd.Mode = EditElementMode.NewElement;
                editInd.Indicator = fromInd;
                editInd.InitialName = sDefName;
                editInd.ShowDialog(formsmgr.AppWindow);
            }
            catch(Exception exc)
            {
                MessageBox.Show(formsmgr.AppWindow, exc.Message, "Error Creating Indicator", MessageBoxButtons.OK, MessageBoxIcon.Exclamation, MessageBoxDefaultButton.Button1, exc.StackTrace, 400, true);
            }
        }

        /// <summary>
        /// An AnalysisException from the lookup is treated as the indicator having been deleted in
        /// the meantime, so the user is told and nothing is opened.
        /// </summary>
        public static void DuplicateIndicator(ICVFormsManager formsmgr, string sName)
        {
            ICVIndicator                    ind     = null;

            try {
                ind = formsmgr.Analysis.Indicators[sName];
            }
            catch (RenmeLix.Utility.AnalysisException)
            {
                BasicUI.MessageBox.Show(formsmgr.AppWindow,
                                    CVResourceLoader.LoadString("msg_indicatordeleted"),
                                    CVResourceLoader.LoadString("title_indicatordeleted"),
                                    MessageBoxButtons.OK, MessageBoxIcon.Exclamation);
                return;
            }
            if (ind != null)
                DuplicateIndicator(ind, formsmgr);
        }
        #endregion

        #region New Indicator
        public static void NewIndicator(RenmeLix.Analysis.ICVFormsManager formsmgr)
        {
            NewIndicator(formsmgr, "");
        }

        /// <summary>
        /// The one-argument overload passes an empty default category.
        /// </summary>
        public static void NewIndicator(RenmeLix.Analysis.ICVFormsManager formsmgr, string sDefaultCategory)
        {
            new EditIndicator(formsmgr)
            {
                Mode = AnalysisUI.EditElementMode.NewElement,
                DefaultCategory = sDefaultCategory
            }.ShowDialog(formsmgr.AppWindow);
        }
        #endregion

        #region Chart Indicator
        /// <summary>
        /// Every element must be a string name, because the foreach casts each one. Each indicator
        /// is added to the chart, and the first non-empty name becomes the chart's initial name.
        /// Example: ["A","B"] charts both and proposes "A". An empty collection leaves InitialName
        /// unset.
        /// </summary>
        public static void NewChartIndicator(System.Collections.ICollection Indicators, ICVFormsManager formsmgr)
        {
            EditChart                       editChart   = new EditChart(formsmgr);
            string                          sIndicator  = null;

            editChart.Mode = AnalysisUI.EditElementMode.NewElement;
            foreach (string sName in Indicators)
            {
                editChart.AddIndicator(sName);
                if (string.IsNullOrEmpty(sIndicator))
                    sIndicator = sName;
            }
            if (!string.IsNullOrEmpty(sIndicator))
                editChart.InitialName = sIndicator;

            try 
            {
                editChart.ShowDialog(formsmgr.AppWindow);
            }
            catch (Exception exc)
            {
                MessageBox.Show(formsmgr.AppWindow, exc.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Exclamation, MessageBoxDefaultButton.Button1, exc.StackTrace);
            }
        }
        #endregion

        #region Help
        private void OnHelp(int iTopic) 
        {
            RenmeLix.Utility.CVHtmlHelper.DisplayTopic(iTopic);
        }
        #endregion

        #region Edit Indicator
        public static void EditIndicator(ICVIndicator Indicator, ICVFormsManager FormsMgr)
        {
            EditIndicator(Indicator, FormsMgr, false);
        }

        /// <summary>
        /// Opens the editor in EditElement mode. bEditFormula is passed through as
        /// InitialEditFormula. The wait cursor is shown before the modal dialog and cleared after
        /// it returns.
        /// </summary>
        public static void EditIndicator(ICVIndicator Indicator, ICVFormsManager FormsMgr, bool bEditFormula)
        {
            EditIndicator                   editInd     = new EditIndicator(FormsMgr);

            try 
            {
                BasicUI.WaitCursor.Show();

                editInd.Indicator = Indicator;
                editInd.Mode = EditElementMode.EditElement;
                editInd.InitialEditFormula = bEditFormula;

                editInd.ShowDialog(FormsMgr.AppWindow);

                BasicUI.WaitCursor.Clear();
            }
            catch(Exception exc)
            {
                MessageBox.Show(FormsMgr.AppWindow, exc.Message, "Edit Indicator", MessageBoxButtons.OK, MessageBoxIcon.Exclamation, MessageBoxDefaultButton.Button1, exc.StackTrace, 400, true);
            }
        }

        public static void EditIndicator(ICVFormsManager formsmgr, string sName)
        {
            EditIndicator(formsmgr, sName, false);
        }

        /// <summary>
        /// Same lookup pattern as the duplicate overload: an AnalysisException means the indicator
        /// is gone, so the user is told and the method returns.
        /// </summary>
        public static void EditIndicator(ICVFormsManager formsmgr, string sName, bool bEditFormula)
        {
            ICVIndicator                    ind     = null;

            try {
                ind = formsmgr.Analysis.Indicators[sName];
            }
            catch (RenmeLix.Utility.AnalysisException)
            {
                BasicUI.MessageBox.Show(formsmgr.AppWindow,
                                    CVResourceLoader.LoadString("msg_indicatordeleted"),
                                    CVResourceLoader.LoadString("title_indicatordeleted"),
                                    MessageBoxButtons.OK, MessageBoxIcon.Exclamation);
                return;
            }
            if (ind != null)
                EditIndicator(ind, formsmgr, bEditFormula);
        }
        #endregion


        #region Event Handlers

		/// <summary>
		/// Close Event Handler
		/// </summary>
		protected override void OnClosed(EventArgs e)
		{
			base.OnClosed(e);
		}

		/// <summary>
		/// Releases the owner link set in Initialize before the base class closes the form.
		/// </summary>
		protected override void OnClosing(System.ComponentModel.CancelEventArgs e) 
		{
			GUIHelper.ClearOwner(this);
			base.OnClosing(e);
		}

		/// <summary>
		/// Runs the full load only once per analysis, guarded by _bActivated. Order matters:
		/// categories and assumptions are filled before the saved filter texts are written into
		/// them, and Filter runs only after the grid has data. The first row is then selected.
		/// </summary>
		protected override void OnActivated(EventArgs e) 
		{
			if(!_bActivated) 
            {
				IDictionary id						= null;

				_bActivated							= true;

                //Populate Lists
                PopulateCategories();
                // A full rebuild, so assumptions from a previous analysis or earlier state do not
                // linger.
                _linkedAssumptions.Clear();
                GetLinkedAssumptions();
                PopulateAssumptions();

                //Set the grid
				try 
				{
					_Grid.Data = Analysis.Indicators;
				}
				catch(Exception exc)
				{
					MessageBox.Show(this, CVResourceLoader.LoadErrorString("err_getdata"),
                                    CVResourceLoader.LoadErrorString("title_getdata"), MessageBoxButtons.OK, MessageBoxIcon.Error, MessageBoxDefaultButton.Button1,
                                    exc.Message + Environment.NewLine + exc.StackTrace);
				}

				//Get Saved Window State
				id									= GUIHelper.LoadWindowState(Name, Analysis);

				// When nothing was saved for a combo, it falls back to index 0, All.
				if(id["FilterCategory"] == null)
					cboSelectCategory.SelectedIndex = 0;
				else
					cboSelectCategory.Text			= Convert.ToString(id["FilterCategory"]);
				
				if(id["FilterAssumption"] == null)
					cboSelectAssumption.SelectedIndex		= 0;
				else
					cboSelectAssumption.Text		= Convert.ToString(id["FilterAssumption"]);

				//Apply Filter
				Filter();

				//Layout Controls
				LayoutControls();
				
				// Selects the first visible row after filtering.
				_Grid.SelectedItemIndex = 0;
			}
		}
        #endregion

        #region UI Event Handlers

        protected void Base_Resize(object sender, EventArgs e)
		{
			LayoutControls();
		}

		/// <summary>
		/// MaintainSelection is raised around the modal edit and lowered when it returns, as the
		/// other grid-changing paths do.
		/// </summary>
		private void _Grid_ItemDoubleClick(object sender, CVDataGridView.ItemEventArgs e)
		{
			if(e.Item is ICVIndicator) 
			{
				_Grid.MaintainSelection = true;
				EditIndicator((ICVIndicator)e.Item, _FormsMgr);
				_Grid.MaintainSelection = false;
			}
		}

        private void _Grid_SelectionChanged(object sender, System.EventArgs e)
        {
	        EnableButtons();
        }
        
        private void _Grid_ItemCountChanged(object sender, System.EventArgs e)
        {
	        // The count comes from the grid after filtering and is formatted through a resource
	        // string.
	        pnlItemCount.Text = CVResourceLoader.CreateString("str_itemcount", Convert.ToString(_Grid.ItemCount));
        }

        /// <summary>
        /// Delete and Backspace behave exactly like the Delete button, including a confirmation for
        /// each indicator.
        /// </summary>
        void _Grid_KeyDown(object sender, System.Windows.Forms.KeyEventArgs e)
        {
            if (e.KeyCode == Keys.Delete || e.KeyCode == Keys.Back)
            {
                btnDelete_Click(btnDelete, EventArgs.Empty);
            }
        }

		private void btnHelp_Click(object sender, System.EventArgs e)
		{
            OnHelp(120);
		}

        private void btnNew_Click(object sender, System.EventArgs e)
        {
            NewIndicator(_FormsMgr);
        }

        /// <summary>
        /// SelectedItem is used because the button is enabled only for a single selection.
        /// </summary>
        private void btnDuplicate_Click(object sender, System.EventArgs e)
        {
            if (_Grid.SelectedItem is ICVIndicator)
                DuplicateIndicator((ICVIndicator)_Grid.SelectedItem, _FormsMgr);
        }

		private void btnProperties_Click(object sender, System.EventArgs e)
		{
            _Grid.MaintainSelection = true;
            if (_Grid.SelectedItem is ICVIndicator)
                EditIndicator((ICVIndicator)_Grid.SelectedItem, _FormsMgr);
            _Grid.MaintainSelection = false;
		}

		/// <summary>
		/// Each selected row is confirmed and deleted in turn. The cast relies on the grid holding
		/// indicators, since its DataType is Indicator.
		/// </summary>
		private void btnDelete_Click(object sender, System.EventArgs e)
		{
            foreach (object item in _Grid.SelectedItems)
                DeleteIndicator((ICVIndicator)item);
		}

		/// <summary>
		/// Passes names, not objects, because NewChartIndicator reads its collection as strings.
		/// </summary>
		private void btnNewChart_Click(object sender, System.EventArgs e)
		{
            ArrayList ar = new ArrayList();

            foreach (ICVIndicator indicator in _Grid.SelectedItems)
            {
                ar.Add(indicator.Name);
            }
			
			NewChartIndicator(ar, _FormsMgr);
		}

		private void btnClose_Click(object sender, System.EventArgs e)
		{
			OnClose();
		}

		private void btnFilter_Click(object sender, System.EventArgs e)
		{
			Filter();
		}

		private void lnkIndicatorsAndCharts_LinkClicked(object sender, System.Windows.Forms.LinkLabelLinkClickedEventArgs e)
		{
            OnHelp(111);
		}

		/// <summary>
		/// Category additions rebuild the category combo. Indicator additions record its new
		/// assumption links, add the row, and refilter so the new row obeys the current filter.
		/// Assumption additions join the cache only if the assumption already has indicator
		/// dependents.
		/// </summary>
		private void _Analysis_ComponentAdded(object sender, RenmeLix.Analysis.ComponentEventArgs e)
		{
			// Reset first, so only an indicator addition leaves a value for the following
			// ComponentChanged.
			_lastAddedIndicator = null;
			if(e.ComponentType == ecv_ComponentType.Category) 
			{
				PopulateCategories();
			} 
            else if (e.ComponentType == ecv_ComponentType.Indicator)
			{
                //Rebuild these lists since we just added an indicator (which might form a new link to an assumption
                if (AddLinkedAssumptions(e.Indicator))
                {
                    // Requires the combo to have a selection, since SelectedItem is dereferenced.
                    // The selection is restored after the rebuild if that name survived.
                    string sAssumptionName = cboSelectAssumption.SelectedItem.ToString();
                    PopulateAssumptions();
                    if (cboSelectAssumption.Items.Contains(sAssumptionName))
                        cboSelectAssumption.SelectedItem = sAssumptionName;
                }

                // Filter runs right after the row is added so that a row failing the active filter
                // is hidden at once.
                _Grid.MaintainSelection = true;
                _Grid.AddDataItem(e.Component);
                Filter();
                _Grid.MaintainSelection = false;
				// Remembered so that the change event following the addition re-sorts the list.
				_lastAddedIndicator = e.Component as ICVIndicator;
			} 
            else if (e.ComponentType == ecv_ComponentType.Assumption)
            {
                if (GUIHelper.HasLinks(e.Assumption, ecv_LinkType.Dependents, ecv_ComponentType.Indicator))
                {
                    _linkedAssumptions.Add(e.Assumption);

                    string sAssumptionName = cboSelectAssumption.SelectedItem.ToString();
                    PopulateAssumptions();
                    if (cboSelectAssumption.Items.Contains(sAssumptionName))
                        cboSelectAssumption.SelectedItem = sAssumptionName;
                }
            }
		}

		/// <summary>
		/// For an assumption, cache membership is compared with whether it now has any indicator
		/// links, and the combo is rebuilt only when membership flips. Filter always runs, because
		/// link changes alter which rows match. Example: a cached assumption loses its last
		/// indicator link, so it is removed and the combo rebuilt; if it was selected, the combo
		/// returns to index 0.
		/// </summary>
		private void _Analysis_ComponentChanged(object sender, RenmeLix.Analysis.ComponentEventArgs e)
		{
            _Grid.MaintainSelection = true;
            if (e.ComponentType == ecv_ComponentType.Assumption)
            {
                // Uses ecv_LinkType.All, unlike the Dependents-only checks used when the cache is
                // built.
                bool bHasLinks = GUIHelper.HasLinks(e.Assumption, ecv_LinkType.All, ecv_ComponentType.Indicator);
                bool bUpdNeeded = false;
                if (_linkedAssumptions.Contains(e.Assumption) && !bHasLinks)
                {
                    _linkedAssumptions.Remove(e.Assumption);
                    bUpdNeeded = true;
                }
                else if (bHasLinks && !_linkedAssumptions.Contains(e.Assumption))
                {
                    _linkedAssumptions.Add(e.Assumption);
                    bUpdNeeded = true;
                }

                if (bUpdNeeded)
                {
                    string sAssumptionName = cboSelectAssumption.SelectedItem.ToString();
                    PopulateAssumptions();
                    if (cboSelectAssumption.Items.Contains(sAssumptionName))
                        cboSelectAssumption.SelectedItem = sAssumptionName;
                }

                Filter();
            }
            else if (e.ComponentType == ecv_ComponentType.Indicator)
            {
                // An edited indicator may have gained or dropped assumption links, and other
                // indicators may share them, so the cache is rebuilt from scratch instead of
                // patched.
                string sAssumptionName = cboSelectAssumption.SelectedItem.ToString();
                _linkedAssumptions.Clear();
                GetLinkedAssumptions();
                PopulateAssumptions();
                if (cboSelectAssumption.Items.Contains(sAssumptionName))
                    cboSelectAssumption.SelectedItem = sAssumptionName;

                _Grid.UpdateComponent(e.Component);
				Filter();
				// if any assumptions associated with the indicators changed, the status will change
				// causing the list to re-sort.  We want the newly added or edited indicator to stay
				// in the same place on the list, so we re-sort the list here.
				if (_lastAddedIndicator == e.Component)
				{
					// Runs only for the first change after an addition, because
					// _lastAddedIndicator is cleared at the end of every change event.
					_Grid.ResortList();
				}
            }

            // Both resets happen for every component type, including types this handler otherwise
            // ignores.
            _Grid.MaintainSelection = false;
            _lastAddedIndicator = null;
		}

		/// <summary>
		/// A removed assumption leaves the cache and the combo, and the grid is refiltered. A
		/// removed category resets the filter to All if it was the one selected. A removed
		/// indicator triggers a full cache rebuild only if it had assumption links, and its row is
		/// always removed.
		/// </summary>
		private void _Analysis_ComponentRemoved(object sender, RenmeLix.Analysis.ComponentEventArgs e)
		{
            if (e.ComponentType == ecv_ComponentType.Assumption)
            {
                if (_linkedAssumptions.Contains(e.Assumption))
                {
                    _linkedAssumptions.Remove(e.Assumption);

                    string sAssumptionName = cboSelectAssumption.SelectedItem.ToString();
                    
                    PopulateAssumptions();
                    if (cboSelectAssumption.Items.Contains(sAssumptionName))
                        cboSelectAssumption.SelectedItem = sAssumptionName;
                }

                _Grid.MaintainSelection = true;	// Needed if we were trying to delete the selected item
                Filter();
                _Grid.MaintainSelection = false;
            } 
            else if (e.ComponentType == ecv_ComponentType.Category) 
			{
				// this must be loaded after the current filter. Added SelectedIndex=0 so that the list defaults to "All"
				// and does not appear to jump randomly (this was especially an issue when the user was attempting to delete the
				// selected Category in the drop down listand the list was (very very) long)
                if (cboSelectCategory.Text == e.Component.Name)
                {
                    // Switching to All and refiltering happens before PopulateCategories, so the
                    // rebuild remembers All and not the removed name.
                    cboSelectCategory.SelectedIndex = 0;
                    
                    _Grid.MaintainSelection = true;
                    Filter();
                    _Grid.MaintainSelection = false;
                }
                // Runs for every category removal, so the removed name disappears from the list
                // even when it was not selected.
                PopulateCategories();
            }
            else if (e.ComponentType == ecv_ComponentType.Indicator)
            {
                // Other indicators may still link to the same assumptions, so the cache cannot
                // simply drop entries and is rebuilt instead.
                if (GUIHelper.HasLinks(e.Indicator, ecv_LinkType.All, ecv_ComponentType.Assumption))
                {
                    string sAssumptionName = cboSelectAssumption.SelectedItem.ToString();
                    _linkedAssumptions.Clear();
                    GetLinkedAssumptions();
                    PopulateAssumptions();
                    if (cboSelectAssumption.Items.Contains(sAssumptionName))
                        cboSelectAssumption.SelectedItem = sAssumptionName;
                }
                // No Filter call follows; removing the row is the only grid change.
                _Grid.RemoveDataItem(e.Component);
            }
		}
        /// <summary>
        /// Renamed assumptions and categories rebuild their combos and refilter under
        /// MaintainSelection. Other component types only raise and lower the flag.
        /// </summary>
        private void _Analysis_ComponentRenamed(object sender, RenmeLix.Analysis.ComponentRenamedEventArgs e)
        {
            _Grid.MaintainSelection = true;
            if (e.ComponentType == ecv_ComponentType.Assumption)
            {
                if (_linkedAssumptions.Contains(e.Assumption))
                {
                    string sAssumptionName = cboSelectAssumption.SelectedItem.ToString();
                    // Example: the combo shows "Old" and that assumption becomes "New", so "New"
                    // is reselected after the rebuild.
                    if (sAssumptionName == e.OldName)
                        sAssumptionName = e.Assumption.Name;
                    PopulateAssumptions();
                    if (cboSelectAssumption.Items.Contains(sAssumptionName))
                        cboSelectAssumption.SelectedItem = sAssumptionName;
                }

                Filter();
            }
			else if (e.ComponentType == ecv_ComponentType.Category)
			{
				// needed for rename of category (change sort order)
				PopulateCategories();
				// PopulateCategories matches by the current text, so if the selected category was
				// the renamed one its old text no longer matches and the combo falls back to All
				// before this filter runs.
				Filter();
			}

			_Grid.MaintainSelection = false;
		}
		#endregion

		#region Analysis Manager Event Handlers

		/// <summary>
		/// Adds this form's handlers to the analysis's events.
		/// </summary>
		private void HookAnalysis()
		{
			// Requires a non-null _Analysis. The constructor checks for null, and the
			// AnalysisLoaded handler assigns it from the event.
			_Analysis.ComponentAdded += new ComponentAddedEventHandler(_Analysis_ComponentAdded);
			_Analysis.ComponentChanged += new ComponentChangedEventHandler(_Analysis_ComponentChanged);
			_Analysis.ComponentRemoved += new ComponentRemovedEventHandler(_Analysis_ComponentRemoved);
			_Analysis.ComponentRenamed += new ComponentRenamedEventHandler(_Analysis_ComponentRenamed);
			_Analysis.AnalysisClosing += new AnalysisClosingEventHandler(_AppMan_AnalysisClosing);
		}

		/// <summary>
		/// Removes this form's handlers from the analysis's events.
		/// </summary>
		private void UnhookAnalysis()
		{
			// Safe to call repeatedly, because removing handlers that are not attached has no
			// effect.
			if(_Analysis != null) 
			{
				_Analysis.ComponentAdded -= new ComponentAddedEventHandler(_Analysis_ComponentAdded);
				_Analysis.ComponentChanged -= new ComponentChangedEventHandler(_Analysis_ComponentChanged);
				_Analysis.ComponentRemoved -= new ComponentRemovedEventHandler(_Analysis_ComponentRemoved);
				_Analysis.ComponentRenamed -= new ComponentRenamedEventHandler(_Analysis_ComponentRenamed);
				_Analysis.AnalysisClosing -= new AnalysisClosingEventHandler(_AppMan_AnalysisClosing);
			}
		}

		/// <summary>
		/// Moves the component handlers from the old analysis to the new one, retitles the form,
		/// and reloads at once by calling OnActivated with _bActivated cleared, instead of waiting
		/// for the window to be activated.
		/// </summary>
		private void _AppMan_AnalysisLoaded(object sender, RenmeLix.Analysis.AnalysisEventArgs e)
		{
			// Clear activated
			_bActivated = false;
			
			// Save Analysis, moving the component handlers from the old one to the new one
			UnhookAnalysis();
			_Analysis = e.Analysis;
			HookAnalysis();

			// New Title
			Text = CVResourceLoader.CreateString("title_indicatorsin", Analysis.Name);
			lblScreenTitle.Text = Text;

			// Refresh on activate
			OnActivated(EventArgs.Empty);
		}

		private void _AppMan_AnalysisClosing(object obj) 
		{
			OnClose();
		}

		/// <summary>
		/// Closes the form, disposes the grid, and drops the manager, analysis and extension
		/// references.
		/// </summary>
		private void _FormsMgr_AnalysisClosed(object obj) 
		{
			Close();
			if (_Grid != null)
				_Grid.Dispose();

			_FormsMgr               = null;
			_Analysis               = null;
            _Extension              = null;
		}
		#endregion
	}
}
