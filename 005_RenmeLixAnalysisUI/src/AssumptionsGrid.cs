/*
 * Shows one analysis's assumptions in a grid on a form, with buttons to create, duplicate, edit,
 * delete, chart and import assumptions, and three combo boxes that filter the list by category,
 * fixed/variable and linked indicator. The constructor builds the designer controls, configures
 * the grid in Initialize and then subscribes to analysis, application and forms-manager events,
 * which Dispose and the analysis-closed handler release again. On first activation OnActivated
 * restores the saved filter choices, fills the combos and calls Filter, which writes the choices
 * back to window state before applying them to the grid. The analysis event handlers keep the grid
 * rows, the category list and the list of indicators with assumption precedents in step with the
 * model without a full reload. The static routines open the edit, chart and import dialogs and
 * need only a forms manager, not a form instance.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;
using RenmeLix.Analysis;
using RenmeLix.Utility;
using RenmeLix.BasicUI;
using MessageBox = RenmeLix.BasicUI.MessageBox; // Use the BasicUI message box, which also takes a caption and details.
using MessageBoxButtons = System.Windows.Forms.MessageBoxButtons;
using MessageBoxIcon = System.Windows.Forms.MessageBoxIcon;

namespace RenmeLix.AnalysisUI {

	/// <summary>
	/// Bound to one analysis at a time; _Analysis is replaced when the application reports a newly
	/// loaded analysis, and the handlers are moved with it.
	/// </summary>
	public class AssumptionsGrid : Form
	{
		/// <summary>
		/// Created in the constructor, docked into pnlGrid by Initialize, and unhooked, disposed
		/// and nulled in Dispose.
		/// </summary>
		private CVGridControl _Grid;
		private ICVAnalysis Analysis { get { return _Analysis; } }

		private Size _GridMargin = new Size(10, 10);
		/// <summary>
		/// Makes the load-and-populate path in OnActivated run once per analysis; the
		/// analysis-loaded handler clears it so the next activation reloads.
		/// </summary>
		private bool _bActivated;
		private ICVAnalysis _Analysis;
		private ICVApplication _Extension;
		private ICVFormsManager _FormsMgr;
		/// <summary>
		/// True only while PopulateIndicators rebuilds the indicator combo; Filter then leaves the
		/// saved "FilterIndicator" entry unchanged, so a temporary selection made during the
		/// rebuild is not stored.
		/// </summary>
		private bool _bIgnoreIndChange;
		/// <summary>
		/// Same role as _bIgnoreIndChange, but for the category combo while PopulateCategories
		/// rebuilds it; guards the saved "FilterCategory" entry.
		/// </summary>
		private bool _bIgnoreCatChange;
		/// <summary>
		/// Indicators that have at least one assumption among their precedents; the source list for
		/// the indicator filter combo. Created in Initialize, so it exists before OnActivated first
		/// clears and fills it.
		/// </summary>
		private IList<ICVAnalysisComponent> _linkedIndicators;

		#region "Initialization/Uninitialization"

		/// <summary>
		/// The order is required: InitializeComponent must create pnlGrid, the combos and the
		/// buttons before Initialize configures them, and Initialize reads Analysis.Assumptions and
		/// Analysis.Name without a null check, so formsmgr.Analysis must be set.
		/// </summary>
		public AssumptionsGrid(ICVFormsManager formsmgr)
				: base()
		{
			_Analysis = formsmgr.Analysis;
			_Extension = formsmgr.Extension;
			_FormsMgr = formsmgr;
			_Grid = new CVGridControl();

			// Initialize form controls
			InitializeComponent();

			// Event hookup follows Initialize so no grid or analysis event reaches a handler
			// before the grid columns, data and _linkedIndicators exist.
			Initialize();

			// Subscribes to nothing when the forms manager has no analysis.
			AddAnalysisHandlers();

			// Lets the form follow a newly loaded analysis instead of closing.
			_Extension.AnalysisLoaded += new AnalysisLoadedEventHandler(_AppMan_AnalysisLoaded);
			_FormsMgr.AnalysisClosed += new AnalysisClosedEventHandler(_FormsMgr_AnalysisClosed);
			_Grid.ItemSelect += new CVGridControl.ItemSelectEventHandler(_Grid_ItemSelect);
			_Grid.ItemDoubleClick += new CVGridControl.ItemDoubleClickEventHandler(_Grid_ItemDoubleClick);
			_Grid.ItemCountChanged += new CVGridControl.ItemCountChangedEventHandler(_Grid_ItemCountChanged);
			_Grid.KeyDown += new KeyEventHandler(_Grid_KeyDown);
		}

		/// <summary>
		/// Every release block checks its field for null and then clears it, so a later call, or
		/// one after the analysis-closed handler has cleared the fields, skips what is already
		/// released.
		/// </summary>
		protected override void Dispose(bool disposing)
		{
			// Must run before _Analysis is cleared below, since RemoveAnalysisHandlers returns
			// early on a null analysis.
			RemoveAnalysisHandlers();

			if (_Extension != null)
			{
				_Extension.AnalysisLoaded -= new AnalysisLoadedEventHandler(_AppMan_AnalysisLoaded);
				_Extension = null;
			}
			if (_FormsMgr != null)
			{
				_FormsMgr.AnalysisClosed -= new AnalysisClosedEventHandler(_FormsMgr_AnalysisClosed);
				_FormsMgr = null;
			}
			if (_Grid != null)
			{
				_Grid.ItemSelect -= new CVGridControl.ItemSelectEventHandler(_Grid_ItemSelect);
				_Grid.ItemDoubleClick -= new CVGridControl.ItemDoubleClickEventHandler(_Grid_ItemDoubleClick);
				_Grid.ItemCountChanged -= new CVGridControl.ItemCountChangedEventHandler(_Grid_ItemCountChanged);
				_Grid.KeyDown -= new KeyEventHandler(_Grid_KeyDown);
				_Grid.Dispose();
				_Grid = null;
			}

			_Analysis = null;

			if (disposing && components != null)
			{
				components.Dispose();
			}
			base.Dispose(disposing);
		}

		#endregion "Initialization/Uninitialization"

		#region " Windows Form Designer generated code "

		// NOTE: The following procedure is required by the Windows Form Designer
		// It can be modified using the Windows Form Designer.  
		// Do not modify it using the code editor.
		internal System.Windows.Forms.Button btnProperties;
		internal System.Windows.Forms.Button btnHelp;
		internal System.Windows.Forms.Label lblScreenTitle;
		internal System.Windows.Forms.LinkLabel lnkWhatAreAssumptions;
		internal System.Windows.Forms.Button btnDelete;
		internal System.Windows.Forms.Button btnDuplicate;
		internal System.Windows.Forms.Button btnFilter;
		internal System.Windows.Forms.GroupBox grpFilter;
		internal System.Windows.Forms.ComboBox cboSelectIndicator;
		internal System.Windows.Forms.Label lblFilterByIndicator;
		internal System.Windows.Forms.Label lblFilterByType;
		internal System.Windows.Forms.ComboBox cboSelectCategory;
		internal System.Windows.Forms.Label lblFilterByCategory;
		internal System.Windows.Forms.Button btnNew;
		internal System.Windows.Forms.ComboBox cboSelectFixedVariable;
		internal System.Windows.Forms.ToolTip ToolTip1;
		internal System.Windows.Forms.PictureBox pctLogo;
		internal System.Windows.Forms.PictureBox pctGridType;
		internal System.Windows.Forms.StatusBar StatusBar1;
		internal System.Windows.Forms.StatusBarPanel pnlItemCount;
		internal System.Windows.Forms.Panel pnlGrid;
		internal System.Windows.Forms.Button btnNewChart;
		internal System.Windows.Forms.Button btnImport;
		private System.ComponentModel.IContainer components;
		[System.Diagnostics.DebuggerStepThrough]
		private void InitializeComponent()
		{
			this.components = new System.ComponentModel.Container();
			System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(AssumptionsGrid));
			this.btnNew = new System.Windows.Forms.Button();
			this.btnDelete = new System.Windows.Forms.Button();
			this.btnProperties = new System.Windows.Forms.Button();
			this.lblScreenTitle = new System.Windows.Forms.Label();
			this.btnHelp = new System.Windows.Forms.Button();
			this.lnkWhatAreAssumptions = new System.Windows.Forms.LinkLabel();
			this.btnDuplicate = new System.Windows.Forms.Button();
			this.btnFilter = new System.Windows.Forms.Button();
			this.grpFilter = new System.Windows.Forms.GroupBox();
			this.cboSelectFixedVariable = new System.Windows.Forms.ComboBox();
			this.cboSelectIndicator = new System.Windows.Forms.ComboBox();
			this.lblFilterByIndicator = new System.Windows.Forms.Label();
			this.lblFilterByType = new System.Windows.Forms.Label();
			this.cboSelectCategory = new System.Windows.Forms.ComboBox();
			this.lblFilterByCategory = new System.Windows.Forms.Label();
			this.ToolTip1 = new System.Windows.Forms.ToolTip(this.components);
			this.btnNewChart = new System.Windows.Forms.Button();
			this.btnImport = new System.Windows.Forms.Button();
			this.pctLogo = new System.Windows.Forms.PictureBox();
			this.pctGridType = new System.Windows.Forms.PictureBox();
			this.StatusBar1 = new System.Windows.Forms.StatusBar();
			this.pnlItemCount = new System.Windows.Forms.StatusBarPanel();
			this.pnlGrid = new System.Windows.Forms.Panel();
			this.grpFilter.SuspendLayout();
			((System.ComponentModel.ISupportInitialize)(this.pctLogo)).BeginInit();
			((System.ComponentModel.ISupportInitialize)(this.pctGridType)).BeginInit();
			((System.ComponentModel.ISupportInitialize)(this.pnlItemCount)).BeginInit();
			this.SuspendLayout();
			// 
			// btnNew
			// 
			this.btnNew.BackColor = System.Drawing.SystemColors.Control;
			this.btnNew.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
			this.btnNew.Image = ((System.Drawing.Image)(resources.GetObject("btnNew.Image")));
			this.btnNew.Location = new System.Drawing.Point(38, 32);
			this.btnNew.Name = "btnNew";
			this.btnNew.Size = new System.Drawing.Size(28, 28);
			this.btnNew.TabIndex = 5;
			this.ToolTip1.SetToolTip(this.btnNew, "New Assumption");
			this.btnNew.UseVisualStyleBackColor = false;
			this.btnNew.Click += new System.EventHandler(this.btnNew_Click);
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
			this.btnDelete.TabIndex = 8;
			this.ToolTip1.SetToolTip(this.btnDelete, "Delete");
			this.btnDelete.UseVisualStyleBackColor = false;
			this.btnDelete.Click += new System.EventHandler(this.btnDelete_Click);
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
			this.btnProperties.TabIndex = 7;
			this.ToolTip1.SetToolTip(this.btnProperties, "Properties");
			this.btnProperties.UseVisualStyleBackColor = false;
			this.btnProperties.Click += new System.EventHandler(this.btnProperties_Click);
			// 
			// lblScreenTitle
			// 
			this.lblScreenTitle.Font = new System.Drawing.Font("Microsoft Sans Serif", 12F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
			this.lblScreenTitle.ForeColor = System.Drawing.Color.Gray;
			this.lblScreenTitle.Location = new System.Drawing.Point(38, 6);
			this.lblScreenTitle.Name = "lblScreenTitle";
			this.lblScreenTitle.Size = new System.Drawing.Size(480, 22);
			this.lblScreenTitle.TabIndex = 0;
			this.lblScreenTitle.Text = "Assumptions in [Analysis Name]";
			this.lblScreenTitle.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
			// 
			// btnHelp
			// 
			this.btnHelp.BackColor = System.Drawing.SystemColors.Control;
			this.btnHelp.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
			this.btnHelp.Image = ((System.Drawing.Image)(resources.GetObject("btnHelp.Image")));
			this.btnHelp.Location = new System.Drawing.Point(230, 32);
			this.btnHelp.Name = "btnHelp";
			this.btnHelp.Size = new System.Drawing.Size(28, 28);
			this.btnHelp.TabIndex = 10;
			this.ToolTip1.SetToolTip(this.btnHelp, "Help");
			this.btnHelp.UseVisualStyleBackColor = false;
			this.btnHelp.Click += new System.EventHandler(this.btnHelp_Click);
			// 
			// lnkWhatAreAssumptions
			// 
			this.lnkWhatAreAssumptions.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right)));
			this.lnkWhatAreAssumptions.Location = new System.Drawing.Point(358, 48);
			this.lnkWhatAreAssumptions.Name = "lnkWhatAreAssumptions";
			this.lnkWhatAreAssumptions.Size = new System.Drawing.Size(162, 12);
			this.lnkWhatAreAssumptions.TabIndex = 11;
			this.lnkWhatAreAssumptions.TabStop = true;
			this.lnkWhatAreAssumptions.Text = "What are assumptions?";
			this.lnkWhatAreAssumptions.TextAlign = System.Drawing.ContentAlignment.MiddleRight;
			this.lnkWhatAreAssumptions.LinkClicked += new System.Windows.Forms.LinkLabelLinkClickedEventHandler(this.lnkWhatAreAssumptions_LinkClicked);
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
			this.btnDuplicate.TabIndex = 6;
			this.ToolTip1.SetToolTip(this.btnDuplicate, "Duplicate");
			this.btnDuplicate.UseVisualStyleBackColor = false;
			this.btnDuplicate.Click += new System.EventHandler(this.btnDuplicate_Click);
			// 
			// btnFilter
			// 
			this.btnFilter.BackColor = System.Drawing.SystemColors.ControlLight;
			this.btnFilter.Image = ((System.Drawing.Image)(resources.GetObject("btnFilter.Image")));
			this.btnFilter.Location = new System.Drawing.Point(474, 12);
			this.btnFilter.Name = "btnFilter";
			this.btnFilter.Size = new System.Drawing.Size(24, 24);
			this.btnFilter.TabIndex = 3;
			this.btnFilter.TextAlign = System.Drawing.ContentAlignment.MiddleRight;
			this.btnFilter.UseVisualStyleBackColor = false;
			this.btnFilter.Click += new System.EventHandler(this.btnFilter_Click);
			// 
			// grpFilter
			// 
			this.grpFilter.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left | System.Windows.Forms.AnchorStyles.Right)));
			this.grpFilter.Controls.Add(this.cboSelectFixedVariable);
			this.grpFilter.Controls.Add(this.cboSelectIndicator);
			this.grpFilter.Controls.Add(this.btnFilter);
			this.grpFilter.Controls.Add(this.lblFilterByIndicator);
			this.grpFilter.Controls.Add(this.lblFilterByType);
			this.grpFilter.Controls.Add(this.cboSelectCategory);
			this.grpFilter.Controls.Add(this.lblFilterByCategory);
			this.grpFilter.Location = new System.Drawing.Point(10, 64);
			this.grpFilter.Name = "grpFilter";
			this.grpFilter.Size = new System.Drawing.Size(508, 44);
			this.grpFilter.TabIndex = 40;
			this.grpFilter.TabStop = false;
			this.grpFilter.Text = "Filter List By";
			// 
			// cboSelectFixedVariable
			// 
			this.cboSelectFixedVariable.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
			this.cboSelectFixedVariable.Items.AddRange(new object[] {
            "All",
            "Fixed",
            "Variable"});
			this.cboSelectFixedVariable.Location = new System.Drawing.Point(220, 16);
			this.cboSelectFixedVariable.Name = "cboSelectFixedVariable";
			this.cboSelectFixedVariable.Size = new System.Drawing.Size(70, 21);
			this.cboSelectFixedVariable.TabIndex = 1;
			// 
			// cboSelectIndicator
			// 
			this.cboSelectIndicator.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
			this.cboSelectIndicator.DropDownWidth = 150;
			this.cboSelectIndicator.Items.AddRange(new object[] {
            "All",
            "Indicator1",
            "Indicator2",
            "None"});
			this.cboSelectIndicator.Location = new System.Drawing.Point(352, 16);
			this.cboSelectIndicator.Name = "cboSelectIndicator";
			this.cboSelectIndicator.Size = new System.Drawing.Size(120, 21);
			this.cboSelectIndicator.TabIndex = 2;
			// 
			// lblFilterByIndicator
			// 
			this.lblFilterByIndicator.Location = new System.Drawing.Point(292, 16);
			this.lblFilterByIndicator.Name = "lblFilterByIndicator";
			this.lblFilterByIndicator.Size = new System.Drawing.Size(60, 20);
			this.lblFilterByIndicator.TabIndex = 0;
			this.lblFilterByIndicator.Text = "Indicator";
			this.lblFilterByIndicator.TextAlign = System.Drawing.ContentAlignment.MiddleRight;
			// 
			// lblFilterByType
			// 
			this.lblFilterByType.Location = new System.Drawing.Point(180, 16);
			this.lblFilterByType.Name = "lblFilterByType";
			this.lblFilterByType.Size = new System.Drawing.Size(40, 20);
			this.lblFilterByType.TabIndex = 0;
			this.lblFilterByType.Text = "Fixed";
			this.lblFilterByType.TextAlign = System.Drawing.ContentAlignment.MiddleRight;
			// 
			// cboSelectCategory
			// 
			this.cboSelectCategory.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
			this.cboSelectCategory.Items.AddRange(new object[] {
            "All",
            "Category1",
            "Category2"});
			this.cboSelectCategory.Location = new System.Drawing.Point(64, 16);
			this.cboSelectCategory.Name = "cboSelectCategory";
			this.cboSelectCategory.Size = new System.Drawing.Size(114, 21);
			this.cboSelectCategory.TabIndex = 0;
			// 
			// lblFilterByCategory
			// 
			this.lblFilterByCategory.Location = new System.Drawing.Point(6, 16);
			this.lblFilterByCategory.Name = "lblFilterByCategory";
			this.lblFilterByCategory.Size = new System.Drawing.Size(58, 20);
			this.lblFilterByCategory.TabIndex = 0;
			this.lblFilterByCategory.Text = "Category";
			this.lblFilterByCategory.TextAlign = System.Drawing.ContentAlignment.MiddleRight;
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
			this.btnNewChart.TabIndex = 45;
			this.ToolTip1.SetToolTip(this.btnNewChart, "Chart this Assumption");
			this.btnNewChart.UseVisualStyleBackColor = false;
			this.btnNewChart.Click += new System.EventHandler(this.btnNewChart_Click);
			// 
			// btnImport
			// 
			this.btnImport.BackColor = System.Drawing.SystemColors.Control;
			this.btnImport.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
			this.btnImport.Image = ((System.Drawing.Image)(resources.GetObject("btnImport.Image")));
			this.btnImport.Location = new System.Drawing.Point(198, 32);
			this.btnImport.Name = "btnImport";
			this.btnImport.Size = new System.Drawing.Size(28, 28);
			this.btnImport.TabIndex = 46;
			this.ToolTip1.SetToolTip(this.btnImport, "Import Assumption from Text");
			this.btnImport.UseVisualStyleBackColor = false;
			this.btnImport.Click += new System.EventHandler(this.btnImport_Click);
			// 
			// pctLogo
			// 
			this.pctLogo.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right)));
			this.pctLogo.BackColor = System.Drawing.SystemColors.ControlLightLight;
			this.pctLogo.Image = ((System.Drawing.Image)(resources.GetObject("pctLogo.Image")));
			this.pctLogo.Location = new System.Drawing.Point(484, 0);
			this.pctLogo.Name = "pctLogo";
			this.pctLogo.Size = new System.Drawing.Size(45, 45);
			this.pctLogo.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage;
			this.pctLogo.TabIndex = 41;
			this.pctLogo.TabStop = false;
			// 
			// pctGridType
			// 
			this.pctGridType.Image = ((System.Drawing.Image)(resources.GetObject("pctGridType.Image")));
			this.pctGridType.Location = new System.Drawing.Point(2, 2);
			this.pctGridType.Name = "pctGridType";
			this.pctGridType.Size = new System.Drawing.Size(32, 32);
			this.pctGridType.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage;
			this.pctGridType.TabIndex = 42;
			this.pctGridType.TabStop = false;
			// 
			// StatusBar1
			// 
			this.StatusBar1.Location = new System.Drawing.Point(0, 356);
			this.StatusBar1.Name = "StatusBar1";
			this.StatusBar1.Panels.AddRange(new System.Windows.Forms.StatusBarPanel[] {
            this.pnlItemCount});
			this.StatusBar1.ShowPanels = true;
			this.StatusBar1.Size = new System.Drawing.Size(528, 22);
			this.StatusBar1.TabIndex = 43;
			// 
			// pnlItemCount
			// 
			this.pnlItemCount.AutoSize = System.Windows.Forms.StatusBarPanelAutoSize.Spring;
			this.pnlItemCount.Name = "pnlItemCount";
			this.pnlItemCount.Text = "0 Items";
			this.pnlItemCount.Width = 511;
			// 
			// pnlGrid
			// 
			this.pnlGrid.Anchor = ((System.Windows.Forms.AnchorStyles)((((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom)
						| System.Windows.Forms.AnchorStyles.Left)
						| System.Windows.Forms.AnchorStyles.Right)));
			this.pnlGrid.Location = new System.Drawing.Point(10, 112);
			this.pnlGrid.Name = "pnlGrid";
			this.pnlGrid.Size = new System.Drawing.Size(508, 238);
			this.pnlGrid.TabIndex = 44;
			// 
			// AssumptionsGrid
			// 
			this.AutoScaleBaseSize = new System.Drawing.Size(5, 13);
			this.BackColor = System.Drawing.Color.WhiteSmoke;
			this.ClientSize = new System.Drawing.Size(528, 378);
			this.Controls.Add(this.btnImport);
			this.Controls.Add(this.pnlGrid);
			this.Controls.Add(this.StatusBar1);
			this.Controls.Add(this.pctGridType);
			this.Controls.Add(this.lnkWhatAreAssumptions);
			this.Controls.Add(this.pctLogo);
			this.Controls.Add(this.btnDuplicate);
			this.Controls.Add(this.btnHelp);
			this.Controls.Add(this.btnProperties);
			this.Controls.Add(this.btnDelete);
			this.Controls.Add(this.btnNew);
			this.Controls.Add(this.grpFilter);
			this.Controls.Add(this.lblScreenTitle);
			this.Controls.Add(this.btnNewChart);
			this.MaximizeBox = false;
			this.MinimumSize = new System.Drawing.Size(536, 250);
			this.Name = "AssumptionsGrid";
			this.Text = "Assumptions in [Analysis Name]";
			this.Resize += new System.EventHandler(this.Base_Resize);
			this.grpFilter.ResumeLayout(false);
			((System.ComponentModel.ISupportInitialize)(this.pctLogo)).EndInit();
			((System.ComponentModel.ISupportInitialize)(this.pctGridType)).EndInit();
			((System.ComponentModel.ISupportInitialize)(this.pnlItemCount)).EndInit();
			this.ResumeLayout(false);

		}

		#endregion "Windows Form Designer generated code"

		/// <summary>
		/// Subscribes to component add, change, remove and rename and to analysis closing;
		/// RemoveAnalysisHandlers mirrors each line, because -= with a new delegate to the same
		/// instance method removes the earlier subscription.
		/// </summary>
		private void AddAnalysisHandlers()
		{

			if (_Analysis == null)
				return;

			_Analysis.ComponentAdded += new ComponentAddedEventHandler(_Analysis_ComponentAdded);
			_Analysis.ComponentChanged += new ComponentChangedEventHandler(_Analysis_ComponentChanged);
			_Analysis.ComponentRemoved += new ComponentRemovedEventHandler(_Analysis_ComponentRemoved);
			_Analysis.ComponentRenamed += new ComponentRenamedEventHandler(_Analysis_ComponentRenamed);
			_Analysis.AnalysisClosing += new AnalysisClosingEventHandler(_AppMan_AnalysisClosing);

		}

		private void RemoveAnalysisHandlers()
		{

			if (_Analysis == null)
				return;

			_Analysis.ComponentAdded -= new ComponentAddedEventHandler(_Analysis_ComponentAdded);
			_Analysis.ComponentChanged -= new ComponentChangedEventHandler(_Analysis_ComponentChanged);
			_Analysis.ComponentRemoved -= new ComponentRemovedEventHandler(_Analysis_ComponentRemoved);
			_Analysis.ComponentRenamed -= new ComponentRenamedEventHandler(_Analysis_ComponentRenamed);
			_Analysis.AnalysisClosing -= new AnalysisClosingEventHandler(_AppMan_AnalysisClosing);

		}

		/// <summary>
		/// Sets the grid columns to 0 Name, 1 Category, 2 Values, 3 Fixed; the category rename
		/// handler reads sub-item 1 for the category. Resource strings and bitmaps then replace the
		/// designer's text and images.
		/// </summary>
		private void Initialize()
		{

			this.SuspendLayout();

			GUIHelper.SetOwnerWindow(this, _FormsMgr.AppWindowHandle);
			this.Icon = CVResourceLoader.LoadIcon("CV.ico");
			this.BackColor = CVResourceLoader.GetColor("formbg");

			// Items are not edited in place or dragged; all changes go through the dialogs opened
			// by the buttons and double-click.
			_Grid.DataType = CVGridControlDataType.Assumption;
			_Grid.AllowItemEdit = false;
			_Grid.ListView.MultiSelect = true;
			_Grid.AllowItemDrag = false;
			_Grid.CheckBoxes = false;
			_Grid.TabStop = true;
			_Grid.TabIndex = 4;
			_Grid.SetColumnField(0, CVGridControlField.Name);
			_Grid.SetColumnWidth(0, 150);
			_Grid.SetColumnField(1, CVGridControlField.Category);
			_Grid.SetColumnWidth(1, 130);
			_Grid.SetColumnField(2, CVGridControlField.Values);
			_Grid.SetColumnWidth(2, 120);
			_Grid.SetColumnField(3, CVGridControlField.Fixed);
			_Grid.SetColumnWidth(3, 70);
			// Filled here and again on first activation, where a failure is reported in a message
			// box instead of propagating from the constructor.
			_Grid.Data = Analysis.Assumptions;
			_Grid.Dock = DockStyle.Fill;
			pnlGrid.Controls.Add(_Grid);

			pctLogo.Image = CVResourceLoader.LoadBitmap("45x45.gif");
			pctGridType.Image = CVResourceLoader.LoadBitmap("Assumptions-32.gif");

			// The window caption and the heading label use different resource templates, each with
			// the analysis name as its only argument.
			Text = CVResourceLoader.CreateString("title_assumptionsdash", new string[] { Analysis.Name });
			lblScreenTitle.Text = CVResourceLoader.CreateString("title_assumptionsin", new string[] { Analysis.Name });

			lblFilterByCategory.Text = CVResourceLoader.LoadString("str_category");
			lblFilterByIndicator.Text = CVResourceLoader.LoadString("str_indicator");
			lblFilterByType.Text = CVResourceLoader.LoadString("str_type");
			grpFilter.Text = CVResourceLoader.LoadString("str_filterassumptionsby");
			lnkWhatAreAssumptions.Text = CVResourceLoader.LoadString("str_whatareassumptions");

			btnNew.Image = CVResourceLoader.LoadBitmap("New-16.gif");
			btnDuplicate.Image = CVResourceLoader.LoadBitmap("Duplicate-16.gif");
			btnProperties.Image = CVResourceLoader.LoadBitmap("Properties-16.gif");
			btnDelete.Image = CVResourceLoader.LoadBitmap("Delete-16.gif");
			btnHelp.Image = CVResourceLoader.LoadBitmap("Help-16.gif");
			btnImport.Image = CVResourceLoader.LoadBitmap("ImportAssumption-16.gif");
			btnFilter.Image = CVResourceLoader.LoadBitmap("Filter-16.gif");

			ToolTip1.SetToolTip(btnHelp, CVResourceLoader.LoadString("tip_help"));
			ToolTip1.SetToolTip(btnFilter, CVResourceLoader.LoadString("tip_ApplyFilter"));
			ToolTip1.SetToolTip(btnNew, CVResourceLoader.LoadString("tip_newassumption"));
			ToolTip1.SetToolTip(btnDuplicate, CVResourceLoader.LoadString("tip_duplicate"));
			ToolTip1.SetToolTip(btnProperties, CVResourceLoader.LoadString("tip_properties"));
			ToolTip1.SetToolTip(btnDelete, CVResourceLoader.LoadString("tip_delete"));
			ToolTip1.SetToolTip(btnImport, CVResourceLoader.LoadString("tip_importassumption"));
			ToolTip1.SetToolTip(btnNewChart, CVResourceLoader.LoadString("tip_chartassumption"));
			// Rebuilt with localized entries at index 0 All, 1 Fixed and 2 Variable; Filter treats
			// index 0 as no filter and filters by the entry text otherwise.
			cboSelectFixedVariable.Items.Clear();
			cboSelectFixedVariable.Items.Add(CVResourceLoader.LoadString("str_all"));
			cboSelectFixedVariable.Items.Add(CVResourceLoader.LoadString("str_fixed"));
			cboSelectFixedVariable.Items.Add(CVResourceLoader.LoadString("str_variable"));

			ResumeLayout();

			// Must exist before OnActivated, which clears and refills it.
			_linkedIndicators = new List<ICVAnalysisComponent>();
		}

		private void LayoutControls()
		{
		}

		/// <summary>
		/// Saves the three combo choices to window state first, then clears the grid filter and
		/// applies each active combo in turn: index 0 on every combo means no filter, and on the
		/// indicator combo index 1 selects the unlinked case.
		/// </summary>
		private void Filter()
		{

			#region "Save filter state (in case a new assumption or indicator is added and the lists change)"

			// State is kept per form name and analysis; OnActivated reads the same three keys back
			// to restore the filter.
			IDictionary State = null;
			State = GUIHelper.LoadWindowState(Name, Analysis);
			// Skipped while a combo is being rebuilt, so the stored value keeps the user's last
			// real choice.
			if (!_bIgnoreIndChange)
				State["FilterIndicator"] = cboSelectIndicator.Text;
			if (!_bIgnoreCatChange)
				State["FilterCategory"] = cboSelectCategory.Text;
			State["FilterFixedVariable"] = cboSelectFixedVariable.Text;
			GUIHelper.SaveWindowState(Name, Analysis, State);

			#endregion

			#region "Do filtering"

			// Clearing first makes every call start from the full list, so a choice set back to
			// All takes effect.
			_Grid.ClearItemFilter();

			// Filter by category
			if (cboSelectCategory.SelectedIndex > 0)
				_Grid.FilterItems(CVGridControlAssumptionColumn.Category, cboSelectCategory.Text);

			// Filter by Fixed/Variable
			if (cboSelectFixedVariable.SelectedIndex > 0)
				_Grid.FilterItems(CVGridControlAssumptionColumn.FixedVariable, cboSelectFixedVariable.Text);

			// Filter by indicator; "None" (index 1) keeps the assumptions that no indicator uses.
			if (cboSelectIndicator.SelectedIndex == 1)
				_Grid.FilterUnlinked(ecv_LinkType.Dependents, ecv_ComponentType.Indicator);
			else if (cboSelectIndicator.SelectedIndex > 0)
			{

				// Any failure to look up the indicator is ignored; the grid then keeps only the
				// category and fixed/variable filters.
				try
				{
					ICVIndicator Indicator = Analysis.Indicators[cboSelectIndicator.Text];
					if (Indicator != null)
						_Grid.FilterLinked(Indicator, ecv_LinkType.Precedents);
				}
				catch
				{
				}
			}

			#endregion

			// Filtering can hide selected rows, so the button states are recomputed afterwards.
			EnableButtons();

		}

		/// <summary>
		/// Duplicate and Properties need exactly one selected row, Delete needs at least one, and
		/// Chart depends on the range type of the row at SelectedItemIndex. Example: two rows
		/// selected with the indexed one Continuous gives Delete and Chart enabled, Duplicate and
		/// Properties disabled.
		/// </summary>
		private void EnableButtons()
		{

			// Used as an index into ListView.Items below; an index outside the list throws and the
			// catch disables Chart.
			int i = _Grid.SelectedItemIndex;

			bool bOneSelected = false;
			bOneSelected = _Grid.ListView.SelectedItems.Count == 1;

			btnDuplicate.Enabled = bOneSelected;
			btnProperties.Enabled = bOneSelected;

			bool bAnySelected = false;
			bAnySelected = _Grid.ListView.SelectedItems.Count > 0;

			btnDelete.Enabled = bAnySelected;

            if (bAnySelected)
            {
                try
                {
                    // The row text is the assumption name, which is the key into
                    // Analysis.Assumptions.
                    ICVAssumption pAssumption = Analysis.Assumptions[_Grid.ListView.Items[i].Text];
                    if (pAssumption == null)
                        btnNewChart.Enabled = false;
                    else switch (pAssumption.Range.Type)
                        {
                            // The same two numeric range types that NewChartAssumption accepts;
                            // any other type disables Chart.
                            case ecv_RangeType.Continuous: case ecv_RangeType.ChoiceNumber:
                                btnNewChart.Enabled = true;
                                break;
                            default:
                                btnNewChart.Enabled = false;
                                break;
                        }
                }
                catch (Exception)
                {
                    // In case the selected index doesn't exist
                    btnNewChart.Enabled = false;
                }
            }
            else
            {
                btnNewChart.Enabled = false;
            }
		}

		#region "Shared routines"

		/// <summary>
		/// Opens the new-assumption dialog with an empty default category.
		/// </summary>
		public static void NewAssumption(ICVFormsManager formsmgr)
		{
			NewAssumption(formsmgr, "");
		}

		/// <summary>
		/// Shows the edit dialog modally in new-element mode; any exception is shown with its
		/// message, and its stack trace as details, instead of propagating to the caller.
		/// </summary>
		public static void NewAssumption(ICVFormsManager formsmgr, string sDefaultCategory)
		{

			try
			{

				// The default category only pre-fills the dialog; btnNew_Click passes the filter
				// category when one is selected.
				EditAssumption Dialog = new EditAssumption(formsmgr)
				{
					Mode = EditElementMode.NewElement,
					DefaultCategory = sDefaultCategory
				};
				// Display edit assumption dialog box modally 
				Dialog.ShowDialog(formsmgr.AppWindow);
				Dialog.Dispose();
			}
			catch (Exception ex)
			{
				MessageBox.Show(formsmgr.AppWindow, ex.Message, "Error Creating Assumption", MessageBoxButtons.OK, MessageBoxIcon.Exclamation, MessageBoxDefaultButton.Button1, ex.StackTrace, 400, true);
			}

		}

		/// <summary>
		/// Opens the edit dialog in new-element mode seeded with the source assumption and a free
		/// name from GetValidName, so the copy is created by the dialog and not here.
		/// </summary>
		public static void DuplicateAssumption(ICVAssumption fromAsmp, ICVFormsManager formsmgr)
		{

			try
			{

				string sNewName = "";

				EditAssumption dlgAsmp = new EditAssumption(formsmgr);
				// Get unique name for this copy of the assumption.
				sNewName = fromAsmp.Analysis.Assumptions.GetValidName(fromAsmp.Name);

				dlgAsmp.Mode = EditElementMode.NewElement;
				dlgAsmp.Assumption = fromAsmp;
				dlgAsmp.InitialName = sNewName;
				dlgAsmp.ShowDialog(formsmgr.AppWindow);
				dlgAsmp.Dispose();

			}
			catch (Exception ex)
			{
				MessageBox.Show(formsmgr.AppWindow, ex.Message, "Error Creating Assumption", MessageBoxButtons.OK, MessageBoxIcon.Exclamation, MessageBoxDefaultButton.Button1, ex.StackTrace, 400, true);
			}

		}

		/// <summary>
		/// Looks the assumption up by name and returns true when it exists and the duplicate dialog
		/// was opened; returns false when the name is not found or the lookup throws an
		/// AnalysisException. Errors inside the dialog are handled by the overload and still return
		/// true.
		/// </summary>
		public static bool DuplicateAssumption(ICVFormsManager formsmgr, string sName)
		{
			ICVAssumption CurrentAsmp = null;

			try
			{

				CurrentAsmp = formsmgr.Analysis.Assumptions[sName];
				if (CurrentAsmp != null)
				{
					DuplicateAssumption(CurrentAsmp, formsmgr);
					return true;
				}

			}
			catch (AnalysisException ex)
			{
				MessageBox.ShowErrRes(formsmgr.AppWindow, "error_duplicateassumptionoriginal", "title_duplicateassumption", MessageBoxButtons.OK, MessageBoxIcon.Hand, MessageBoxDefaultButton.Button1, ex.Message + Environment.NewLine + ex.StackTrace);
			}

			return false;
		}

		public static void EditAssumption(ICVAssumption Assumption, ICVFormsManager FormsMgr)
		{

			try
			{

				EditAssumption Dialog = new EditAssumption(FormsMgr)
				{
					Assumption = Assumption
				};
				// Display edit assumption dialog box modally 
				Dialog.ShowDialog(FormsMgr.AppWindow);
				Dialog.Dispose();
			}
			catch (Exception ex)
			{
				MessageBox.Show(FormsMgr.AppWindow, ex.Message, "Error Editing Assumption", MessageBoxButtons.OK, MessageBoxIcon.Exclamation, MessageBoxDefaultButton.Button1, ex.StackTrace, 400, true);
			}
		}

		/// <summary>
		/// Returns true when the named assumption exists and the edit dialog was shown; an
		/// AnalysisException from the lookup is reported to the user as an already deleted
		/// assumption.
		/// </summary>
		public static bool EditAssumption(ICVFormsManager formsmgr, string sName)
		{
			ICVAssumption CurrentAsmp = null;

			try
			{

				CurrentAsmp = formsmgr.Analysis.Assumptions[sName];
				if (CurrentAsmp != null)
				{
					EditAssumption(CurrentAsmp, formsmgr);
					return true;
				}

			}
			catch (AnalysisException)
			{
				MessageBox.ShowRes(formsmgr.AppWindow, "msg_assumptiondeleted", "title_assumptiondeleted", MessageBoxButtons.OK, MessageBoxIcon.Exclamation);
			}

			return false;
		}

		/// <summary>
		/// Asks for confirmation and removes the assumption on Yes. When other components depend on
		/// it, a custom box lists them one per line under a details caption; otherwise a plain
		/// Yes/No question is shown. The grid row goes away through the ComponentRemoved handler,
		/// not here.
		/// </summary>
		public static void DeleteAssumption(ICVAssumption asmp)
		{

			bool bHasLinks = false;
			string sMSGList = "";
			ArrayList alComponents = null;
			bool bDoDelete = false;

			// Dependents are the components that use this assumption; a non-empty list switches to
			// the detailed warning.
			alComponents = asmp.GetLinked(ecv_LinkType.Dependents, null).GetComponentList();
			if (alComponents.Count > 0)
			{

				sMSGList = CVResourceLoader.LoadString("str_assumptiondependencies") + Environment.NewLine;
				foreach (ICVAnalysisComponent Component in alComponents)
					sMSGList = sMSGList + GUIHelper.GetFQElementName(Component) + Environment.NewLine;

				bHasLinks = true;
			}

			if (bHasLinks)
			{
				MessageBox dlg = new MessageBox();
				dlg.AddButton(CVResourceLoader.LoadString("str_yes"), (int)DialogResult.Yes, false, false);
				dlg.AddButton(CVResourceLoader.LoadString("str_no"), (int)DialogResult.No, false, true);
				dlg.DetailsCaption = CVResourceLoader.LoadString("str_viewdependencies");
				dlg.Message = CVResourceLoader.CreateString("msg_assumptionhasdependencies", new string[] { asmp.Name });
				dlg.Text = CVResourceLoader.LoadString("title_confirmdelete");
				dlg.Details = sMSGList;
				dlg.LeftAlign = true;
				dlg.ForceWidth = 400;
				bDoDelete = dlg.Display(asmp.Analysis.Application.FormsManager.AppWindow) == (int)DialogResult.Yes;
			}
			else
			{
				bDoDelete = MessageBox.Show(asmp.Analysis.Application.FormsManager.AppWindow, CVResourceLoader.CreateString("msg_confirmassumptiondelete", new string[] {asmp.Name }),
					CVResourceLoader.LoadString("title_confirmdelete"), MessageBoxButtons.YesNo, MessageBoxIcon.Question) == DialogResult.Yes;
			}

			GUIHelper.SetArcMapForeground();
			if (bDoDelete)
				asmp.Analysis.Assumptions.Remove(asmp);
		}

		/// <summary>
		/// The try covers both the lookup and DeleteAssumption, so an exception from the
		/// confirmation or from Remove is also dropped silently.
		/// </summary>
		public static void DeleteAssumption(ICVAnalysis analysis, string sName)
		{
			ICVAssumption CurrentAsmp = null;

			try
			{

				CurrentAsmp = analysis.Assumptions[sName];
				if (CurrentAsmp != null)
					DeleteAssumption(CurrentAsmp);

			}
			catch
			{
				// Do nothing already deleted
			}

		}

		/// <summary>
		/// Adds only the named assumptions that exist and have a Continuous or ChoiceNumber range
		/// to a new chart dialog, then shows it; names that fail the lookup are skipped, and the
		/// dialog opens even when none were added.
		/// </summary>
		public static void NewChartAssumption(ICVAnalysis analysis, System.Collections.ICollection Assumptions, ICVFormsManager formsmgr)
		{

			EditChart Dialog = new EditChart(formsmgr);
			ICVAssumption Assumption = null;

			Dialog.Mode = EditElementMode.NewElement;

			// Every element of Assumptions must be a string; the cast happens in the foreach
			// itself, outside the inner try.
			foreach (string Name in Assumptions)
			{
				try
				{
					Assumption = analysis.Assumptions[Name];
					// Only assumptions which have a numeric range can be charted.
					if (Assumption != null)
					{
						if (Assumption.Range.Type == ecv_RangeType.Continuous || Assumption.Range.Type == ecv_RangeType.ChoiceNumber)
							Dialog.AddAssumption(Name);
					}
				}
				catch (Exception)
				{
					// Do nothing already deleted
				}
			}

			try
			{
				Dialog.ShowDialog(formsmgr.AppWindow);
			}
			catch (Exception ex)
			{
				MessageBox.Show(formsmgr.AppWindow, ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Exclamation, MessageBoxDefaultButton.Button1, ex.StackTrace);
			}
		}

		/// <summary>
		/// Lets the user pick one text or CSV file and passes its path to the analysis import;
		/// Cancel does nothing, and an import error is shown with the exception message and stack
		/// trace.
		/// </summary>
		public static void ImportAssumptions(ICVFormsManager formsmgr)
		{

			// Create a new instance of the OpenFileDialog class.
			OpenFileDialog Dialog = new OpenFileDialog();

			// Set multiple properties.
			Dialog.Title = "Open Text File for Assumption Import";
			// Two filter entries: delimited text files and all files.
			Dialog.Filter = "Tab or Comma Delimited Text File (*.txt; *.csv)|*.txt;*.csv|All Files (*.*)|*.*";
			Dialog.Multiselect = false;
			Dialog.ShowReadOnly = false;
			Dialog.ShowHelp = false;
			Dialog.FilterIndex = 0;

			// The call to the ShowDialog method displays the 
			// OpenFileDialog. Test the return state to 
			// determine which button (OK or Cancel) was clicked.
			if (Dialog.ShowDialog(formsmgr.AppWindow) == DialogResult.OK)
			{

				try
				{
					formsmgr.Analysis.ImportAssumptions(Dialog.FileName);
				}
				catch (Exception ex)
				{
					MessageBox.Show(formsmgr.AppWindow, "Error importing assumptions: " + ex.Message, "Import Assumptions", MessageBoxButtons.OK, MessageBoxIcon.Exclamation, MessageBoxDefaultButton.Button1, ex.StackTrace, 400, true);
				}

			}

		}

		#endregion

		#region "Specialized Handler Routines"

		/// <summary>
		/// Closing the form runs OnClosing, which clears the owner window.
		/// </summary>
		private void OnClose()
		{
			Close();
		}

		/// <summary>
		/// Opens the help topic that explains assumptions; btnHelp opens the screen's own topic.
		/// </summary>
		private void WhatAreAssumptions()
		{
			OnHelp((int)CVHelpPage.WhatAreAssumptions);
		}

		private void OnHelp(int iTopic)
		{
			CVHtmlHelper.DisplayTopic(iTopic);
		}

		/// <summary>
		/// Rebuilds the category combo with All at index 0 followed by the analysis categories, and
		/// reselects the previous choice by name. Example: with "Costs" selected and then deleted,
		/// no name matches, so the index stays 0 and All is selected.
		/// </summary>
		private void PopulateCategories()
		{

			string sCurName = null;
			int IndexCurrentLastSelected = 0;

			// Remember currently selected assumption category.
			// (May no longer exist.)  Also GetSelectedIndex()
			// will return -1 incorrectly if the selected category
			// no longer exist (for example, after a deletion).
			if (cboSelectCategory.SelectedIndex != -1)
				sCurName = cboSelectCategory.Text;
			else
				sCurName = "";

			// Prevent the combobox refresh from triggering
			// a filter.
			_bIgnoreCatChange = true;

			// Refresh/populate the category list.
			cboSelectCategory.Items.Clear();

			// Always include the "All" entry as the first item.
			cboSelectCategory.Items.Add(CVResourceLoader.LoadString("str_all"));

			// The loop records the index of the matching name at the moment it is added, which is
			// Items.Count - 1.
			foreach (string Name in Analysis.Categories.CategoryNames)
			{
				cboSelectCategory.Items.Add(Name);
				if (Name == sCurName)
					IndexCurrentLastSelected = cboSelectCategory.Items.Count - 1;
			}

			// Keep the user's most recently selected value.
			cboSelectCategory.SelectedIndex = IndexCurrentLastSelected;

			// The combobox has been fully populated.  From now
			// on respond to user changes.
			_bIgnoreCatChange = false;

		}

		/// <summary>
		/// Collects the indicators that are linked to assumptions.
		/// </summary>
		private void GetLinkedIndicators()
		{

			// Only adds; it never removes indicators that lost their links, so OnActivated clears
			// the list first. The Contains check keeps an indicator from being listed twice.
			foreach (ICVIndicator Indicator in Analysis.Indicators)
			{
				if (GUIHelper.HasLinks(Indicator, ecv_LinkType.Precedents, ecv_ComponentType.Assumption) && !(_linkedIndicators.Contains(Indicator)))
					_linkedIndicators.Add(Indicator);
			}

		}

		/// <summary>
		/// Updates the list of available indicators.
		/// </summary>
		private void PopulateIndicators()
		{

			// Only the None choice survives a rebuild here; any other selection falls back to
			// index 0, and the event handlers restore it by text afterwards.
			int lastIndex = 0;

			// Remember whether 'None' is currently selected.
			if (cboSelectIndicator.SelectedIndex == 1)
				lastIndex = 1; // Keep 'None' selected.

			// Prevent the combobox refresh from triggering
			// a filter.
			_bIgnoreIndChange = true;

			// Refresh/populate the indicator list.
			GUIHelper.PopulateFilterCombobox(cboSelectIndicator, _linkedIndicators, null);
			// Puts None right after the first entry, matching Filter, which treats index 1 as None
			// and index 0 as no filter.
			cboSelectIndicator.Items.Insert(1, CVResourceLoader.LoadString("str_none"));

			// Keep the user's most recently selected value.
			cboSelectIndicator.SelectedIndex = lastIndex;

			// The combobox has been fully populated.  From now
			// on respond to user changes.
			_bIgnoreIndChange = false;

		}

		#endregion

		#region "Control Events"

		/// <summary>
		/// Detaches the form from its owner window before the base class raises Closing.
		/// </summary>
		protected override void OnClosing(CancelEventArgs e)
		{
			GUIHelper.ClearOwner(this);
			base.OnClosing(e);
		}
		protected override void OnClosed(EventArgs e)
		{
			base.OnClosed(e);
		}

		/// <summary>
		/// On the first activation per analysis, reloads the grid data, then restores the
		/// fixed/variable, category and indicator choices in that order, each after its combo is
		/// filled, runs Filter (which saves the restored choices back) and selects the first row.
		/// Later activations only call the base class.
		/// </summary>
		protected override void OnActivated(EventArgs e)
		{

			IDictionary State;

			if (!_bActivated)
			{

				State = GUIHelper.LoadWindowState(Name, Analysis);

				// Set before the data load so a load failure, which is only reported, does not
				// repeat the whole path on every activation.
				_bActivated = true;

				try
				{
					_Grid.Data = Analysis.Assumptions;
				}
				catch (Exception ex)
				{
					MessageBox.Show(this, CVResourceLoader.LoadErrorString("err_getdata"), CVResourceLoader.LoadErrorString("title_getdata"), MessageBoxButtons.OK, MessageBoxIcon.Hand, MessageBoxDefaultButton.Button1, ex.Message + Environment.NewLine + ex.StackTrace);
				}

				// Populate, restore state
				if (State["FilterFixedVariable"] == null)
					cboSelectFixedVariable.SelectedIndex = 0;
				else
					cboSelectFixedVariable.Text = Convert.ToString(State["FilterFixedVariable"]);

				PopulateCategories();

				if (State["FilterCategory"] == null)
					cboSelectCategory.SelectedIndex = 0;
				else
					cboSelectCategory.Text = Convert.ToString(State["FilterCategory"]);

				// Cleared first because GetLinkedIndicators only adds, so indicators left from an
				// earlier analysis would remain.
				_linkedIndicators.Clear();
				GetLinkedIndicators();
				PopulateIndicators();

				if (State["FilterIndicator"] == null)
					cboSelectIndicator.SelectedIndex = 0;
				else
					cboSelectIndicator.Text = Convert.ToString(State["FilterIndicator"]);

				Filter();

				LayoutControls();

				// Selecting row 0 only when the filtered grid has rows keeps an empty grid from
				// being indexed.
				if (_Grid.ListView.Items.Count > 0)
					_Grid.SelectedItemIndex = 0;

			}
			base.OnActivated(e);
		}
		/// <summary>
		/// Calls LayoutControls on every resize of the form.
		/// </summary>
		protected void Base_Resize(object sender, EventArgs e)
		{
			LayoutControls();
		}
		/// <summary>
		/// Index 0 is All, so a specific category is passed as the default only when the user has
		/// filtered to one.
		/// </summary>
		private void btnNew_Click(object sender, EventArgs e)
		{

			if (cboSelectCategory.SelectedIndex > 0)
				NewAssumption(_FormsMgr, cboSelectCategory.Text);
			else
				NewAssumption(_FormsMgr);

		}
		/// <summary>
		/// SelectedItem is read without a null check; the button is enabled only when exactly one
		/// row is selected.
		/// </summary>
		private void btnDuplicate_Click(object sender, EventArgs e)
		{
			DuplicateAssumption(_FormsMgr, _Grid.SelectedItem.Text);
		}
		private void btnProperties_Click(object sender, EventArgs e)
		{
			EditAssumption(_FormsMgr, _Grid.SelectedItem.Text);
		}
		/// <summary>
		/// Each selected row gets its own confirmation through the by-name overload.
		/// </summary>
		private void btnDelete_Click(object sender, EventArgs e)
		{
			foreach (ListViewItem li in _Grid.ListView.SelectedItems)
				DeleteAssumption(Analysis, li.Text);
		}
		private void btnClose_Click(object sender, EventArgs e)
		{
			OnClose();
		}
		private void btnHelp_Click(object sender, EventArgs e)
		{
			OnHelp((int)CVHelpPage.AssumptionsScreen);
		}
		private void lnkWhatAreAssumptions_LinkClicked(object sender, LinkLabelLinkClickedEventArgs e)
		{
			WhatAreAssumptions();
		}
		/// <summary>
		/// Fired by the grid on selection, so button states follow the current selection.
		/// </summary>
		private void _Grid_ItemSelect(int item)
		{
			EnableButtons();
		}
		/// <summary>
		/// An index of -1 is ignored; otherwise the row text is used as the assumption name.
		/// </summary>
		private void _Grid_ItemDoubleClick(int item)
		{
			if (item != -1)
				EditAssumption(_FormsMgr, _Grid.ListView.Items[item].Text);
		}
		private void btnFilter_Click(object sender, EventArgs e)
		{
			Filter();
		}
		/// <summary>
		/// Runs whenever the grid's row count changes, including after filtering, so the status bar
		/// shows the number of visible rows.
		/// </summary>
		private void _Grid_ItemCountChanged(object sender, System.EventArgs e)
		{
			pnlItemCount.Text = CVResourceLoader.CreateString("str_itemcount", new string[] { Convert.ToString(_Grid.ListView.Items.Count) });
		}
		/// <summary>
		/// All selected names are passed; NewChartAssumption drops any that are not numeric.
		/// </summary>
		private void btnNewChart_Click(object sender, EventArgs e)
		{

			ArrayList Assumptions = new ArrayList();

			foreach (ListViewItem li in _Grid.ListView.SelectedItems)
				Assumptions.Add(li.Text);

			NewChartAssumption(Analysis, Assumptions, _FormsMgr);
		}
		private void btnImport_Click(object sender, EventArgs e)
		{
			ImportAssumptions(_FormsMgr);
		}
		/// <summary>
		/// Delete and Backspace both act like the Delete button, for every selected row.
		/// </summary>
		private void _Grid_KeyDown(object sender, KeyEventArgs e)
		{
			if (e.KeyCode == Keys.Delete || e.KeyCode == Keys.Back)
				btnDelete_Click(btnDelete, EventArgs.Empty);
		}
		#endregion

		#region "Analysis Events"

		/// <summary>
		/// A new category is appended to the end of the combo; a new assumption is added to the
		/// grid and then Filter reapplies the current choices to it; a new indicator is listed only
		/// if it has assumption precedents, and the previous combo selection is restored by text
		/// after the rebuild.
		/// </summary>
		private void _Analysis_ComponentAdded(object sender, ComponentEventArgs e)
		{

			if (e.ComponentType == ecv_ComponentType.Category)
			{
				cboSelectCategory.Items.Add(e.Component.Name);
			}
			else if (e.ComponentType == ecv_ComponentType.Assumption)
			{

				_Grid.AddDataItem(e.Component);

				// If there is a filter in place, re-filter the items to ensure
				// that this new element meets the current filters.
				Filter();

			}
			else if (e.ComponentType == ecv_ComponentType.Indicator)
			{

				if (GUIHelper.HasLinks(e.Indicator, ecv_LinkType.Precedents, ecv_ComponentType.Assumption))
				{

					_linkedIndicators.Add(e.Indicator);

					// Reads the selection before the rebuild, which resets it; this assumes an
					// entry is selected.
					string sCurName = cboSelectIndicator.SelectedItem.ToString();

					PopulateIndicators();

					if (cboSelectIndicator.Items.Contains(sCurName))
						cboSelectIndicator.SelectedItem = sCurName;

				}

			}

		}

		/// <summary>
		/// An assumption change refreshes its row in place by name. For an indicator, list
		/// membership is rechecked and the combo is rebuilt only when it changed. Example: an
		/// indicator loses its last assumption precedent, so it is removed; if it was selected, its
		/// text is no longer in the combo and the selection stays where PopulateIndicators left it.
		/// </summary>
		private void _Analysis_ComponentChanged(object sender, ComponentEventArgs e)
		{

			if (e.ComponentType == ecv_ComponentType.Assumption)
			{
				_Grid.UpdateDataItem(e.Component.Name, e.Component);
			}
			else if (e.ComponentType == ecv_ComponentType.Indicator)
			{

				bool bHasLinks = GUIHelper.HasLinks(e.Indicator, ecv_LinkType.Precedents, ecv_ComponentType.Assumption);

				bool bUpdateTabs = false;
				if (_linkedIndicators.Contains(e.Indicator) && !bHasLinks)
				{
					_linkedIndicators.Remove(e.Indicator);
					bUpdateTabs = true;
				}
				else if (bHasLinks && !_linkedIndicators.Contains(e.Indicator))
				{
					_linkedIndicators.Add(e.Indicator);
					bUpdateTabs = true;
				}

				if (bUpdateTabs)
				{

					string sCurName = cboSelectIndicator.SelectedItem.ToString();

					PopulateIndicators();

					if (cboSelectIndicator.Items.Contains(sCurName))
						cboSelectIndicator.SelectedItem = sCurName;

				}

			}

		}

		/// <summary>
		/// If the removed category was the active filter, All is selected and the grid refiltered
		/// before the combo is rebuilt; a removed assumption's row is dropped by name; a removed
		/// indicator triggers a rebuild only if it was listed.
		/// </summary>
		private void _Analysis_ComponentRemoved(object sender, ComponentEventArgs e)
		{

			if (e.ComponentType == ecv_ComponentType.Category)
			{

				if (this.cboSelectCategory.Text == e.Component.Name)
				{
					cboSelectCategory.SelectedIndex = 0;
					Filter();
				}

				PopulateCategories();
			}
			else if (e.ComponentType == ecv_ComponentType.Assumption)
			{
				_Grid.RemoveDataItem(e.Component.Name);
			}
			else if (e.ComponentType == ecv_ComponentType.Indicator)
			{

				if (_linkedIndicators.Contains(e.Indicator))
				{

					_linkedIndicators.Remove(e.Indicator);

					string sCurName = cboSelectIndicator.SelectedItem.ToString();

					PopulateIndicators();

					if (cboSelectIndicator.Items.Contains(sCurName))
						cboSelectIndicator.SelectedItem = sCurName;

				}

			}

		}

		/// <summary>
		/// A category rename rewrites the category text in the visible rows; an assumption rename
		/// updates its row, found by the old name; an indicator rename rebuilds the combo, and a
		/// selection on the old name follows to the new name.
		/// </summary>
		private void _Analysis_ComponentRenamed(object sender, ComponentRenamedEventArgs e)
		{
			if (e.ComponentType == ecv_ComponentType.Category)
			{

				// Since assumptions reference categories by name, we need to take 
				// the additional step of updating all assumption references to categories.
				//
				// This only applies to category names.  Indicator names are referenced
				// by object reference (uid), and therefore already automatically connected.

				// Find all assumptions that continue the obsolete category,
				// and rename them.
				foreach (ListViewItem item in _Grid.ListView.Items)
				{
					// Category rows are matched by the text in sub-item 1, so this relies on the
					// grid showing the category at that sub-item; a change to the column layout in
					// Initialize would make renames silently miss.
					if (item.SubItems[1].Text == e.OldName)
						item.SubItems[1].Text = e.Component.Name;
				}
			}
			else if (e.ComponentType == ecv_ComponentType.Assumption)
			{
				// The old name is the key to the existing row, which receives the renamed
				// component.
				_Grid.UpdateDataItem(e.OldName, e.Component);
			}
			else if (e.ComponentType == ecv_ComponentType.Indicator)
			{

				if (_linkedIndicators.Contains(e.Indicator))
				{

					string CurName = cboSelectIndicator.SelectedItem.ToString();
					// Translates the saved selection to the new name, since the rebuilt combo no
					// longer has the old one.
					if (CurName == e.OldName)
						CurName = e.Indicator.Name;

					PopulateIndicators();

					if (cboSelectIndicator.Items.Contains(CurName))
						cboSelectIndicator.SelectedItem = CurName;

				}

			}

		}

		/// <summary>
		/// Moves the event subscriptions from the old analysis to the new one, retitles the form
		/// and clears _bActivated, then calls OnActivated directly so the grid and filters reload
		/// without waiting for the user to activate the window.
		/// </summary>
		private void _AppMan_AnalysisLoaded(object sender, AnalysisEventArgs e)
		{
			_bActivated = false;
			RemoveAnalysisHandlers();
			_Analysis = e.Analysis;
			AddAnalysisHandlers();
			// Both the caption and the heading use the "title_assumptionsin" text here, whereas
			// Initialize gives the caption a different template.
			Text = CVResourceLoader.CreateString("title_assumptionsin", new string[] { Analysis.Name });
			lblScreenTitle.Text = Text;
			OnActivated(EventArgs.Empty);
		}

		/// <summary>
		/// The form closes when its analysis starts closing.
		/// </summary>
		private void _AppMan_AnalysisClosing(object sender)
		{
			OnClose();
		}

		/// <summary>
		/// Closes the form and disposes the grid, then clears the references so Dispose skips
		/// unhooking the application, forms manager and analysis.
		/// </summary>
		private void _FormsMgr_AnalysisClosed(object sender)
		{
			Close();
			// Explicitly dispose of the grid as well.
			if (_Grid != null)
				_Grid.Dispose();
			_FormsMgr = null;
			_Analysis = null;
			_Extension = null;
		}

		#endregion


	}

}
