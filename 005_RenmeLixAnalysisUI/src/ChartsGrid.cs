/*
 * Shows the charts of one analysis in a grid window and lets the user create, duplicate, edit and
 * delete them, keeping the grid and three filter drop-downs in step with changes to the analysis.
 * The constructor subscribes to analysis, extension and grid events and builds the controls.
 * OnLoad then scans every chart for the indicators, assumptions and attributes it refers to, fills
 * the drop-downs from that scan and loads the grid. The _chartedElements dictionary holds the
 * state behind the drop-downs: the add, change, remove and rename handlers update it and refill
 * only the affected list. The static New, Duplicate, Edit and Delete helpers open dialogs or
 * remove charts without needing a form instance, and never touch the grid themselves.
 */
using System;
using System.Collections;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;
using System.Diagnostics;
using System.Collections.Generic;

using RenmeLix.BasicUI;
using RenmeLix.Utility;
using RenmeLix.Analysis;
using MessageBoxButtons = System.Windows.Forms.MessageBoxButtons;
using MessageBoxIcon = System.Windows.Forms.MessageBoxIcon;

namespace RenmeLix.AnalysisUI
{
	/// <summary>
	/// Summary description for ChartsGrid.
	/// </summary>
	public class ChartsGrid : System.Windows.Forms.Form
	{
		/// <summary>
		/// Created in code rather than by InitializeComponent, and docked into pnlGrid by
		/// Initialize.
		/// </summary>
		private CVGridControl _Grid;			// grid used to track analysis components
		/// <summary>
		/// The analysis whose charts are listed; it is replaced when the extension reports a newly
		/// loaded analysis, and set to null on close or dispose.
		/// </summary>
		private RenmeLix.Analysis.ICVAnalysis _Analysis = null;
		/// <summary>
		/// Source of AnalysisLoaded events; kept so that handler can be detached again on close or
		/// dispose.
		/// </summary>
		private RenmeLix.Analysis.ICVApplication _Extension = null;

		internal System.Windows.Forms.ComboBox cboSelectAttribute;
		internal System.Windows.Forms.Label lblFilterByAttribute;
		private RenmeLix.Analysis.ICVFormsManager _FormsMgr;
		private IList<ICVAssumption> _chartedAssumptions;
		private IList<ICVIndicator> _chartedIndicators;
		private IList<ICVAttribute> _chartedAttributes;
		/// <summary>
		/// Distinct components referenced by any chart, grouped by type. Only the three keys added
		/// in the constructor exist, so elements of any other type are ignored. The filter
		/// drop-downs are built from these lists.
		/// </summary>
		private Dictionary<ecv_ComponentType, IList<ICVAnalysisComponent>> _chartedElements;

		/// <summary>
		/// Read-only view of _Analysis; it yields null after the analysis is closed or the form
		/// disposed.
		/// </summary>
		private ICVAnalysis Analysis
		{
			get { return (_Analysis); }
		}

		#region Designer generated variables
		/// <summary>
		/// Required designer variable.
		/// </summary>
		private System.ComponentModel.Container components = null;

		internal System.Windows.Forms.PictureBox pctLogo;
		internal System.Windows.Forms.Button btnDuplicate;
		internal System.Windows.Forms.Button btnHelp;
		internal System.Windows.Forms.Button btnProperties;
		internal System.Windows.Forms.Button btnDelete;
		internal System.Windows.Forms.Button btnNew;
		internal System.Windows.Forms.Label lblScreenTitle;
		internal System.Windows.Forms.GroupBox grpFilter;
		internal System.Windows.Forms.Button btnFilter;
		internal System.Windows.Forms.Label lblFilterByAssumption;
		internal System.Windows.Forms.Label lblFilterByIndicator;
		internal System.Windows.Forms.ComboBox cboSelectAssumption;
		internal System.Windows.Forms.ComboBox cboSelectIndicator;
		internal System.Windows.Forms.ToolTip ToolTip1;
		internal System.Windows.Forms.PictureBox pctGridType;
		internal System.Windows.Forms.Panel pnlGrid;
		internal System.Windows.Forms.StatusBar Status;
		internal System.Windows.Forms.StatusBarPanel pnlItemCount;
		#endregion

		/// <summary>
		/// Handlers are attached before the controls exist; the grid is built next so that
		/// Initialize can configure it.
		/// </summary>
		public ChartsGrid(RenmeLix.Analysis.ICVFormsManager formsmgr)
		{
			_Analysis = formsmgr.Analysis;
			_Analysis.ComponentChanged += new ComponentChangedEventHandler(_AnalysisEvents_ComponentChanged);
			_Analysis.AnalysisClosed += new AnalysisClosedEventHandler(_AppMan_AnalysisClosed);
			_Analysis.ComponentAdded += new ComponentAddedEventHandler(_AnalysisEvents_ComponentAdded);
			_Analysis.ComponentRemoved += new ComponentRemovedEventHandler(_AnalysisEvents_ComponentRemoved);
			_Analysis.ComponentRenamed += new ComponentRenamedEventHandler(_AnalysisEvents_ComponentRenamed);
			_Extension = formsmgr.Extension;
			_Extension.AnalysisLoaded += new AnalysisLoadedEventHandler(_AppMan_AnalysisLoaded);
			_FormsMgr = formsmgr;

			_Grid = new CVGridControl();
			_Grid.ItemSelect += new CVGridControl.ItemSelectEventHandler(this._Grid_ItemSelect);
			_Grid.ItemDoubleClick += new CVGridControl.ItemDoubleClickEventHandler(this._Grid_ItemDoubleClick);
			_Grid.ItemCountChanged += new CVGridControl.ItemCountChangedEventHandler(_Grid_ItemCountChanged);
			_Grid.KeyDown += new KeyEventHandler(_Grid_KeyDown);

			// All three lists must exist before OnLoad or any event handler indexes the dictionary
			// by these keys, which would otherwise throw KeyNotFoundException.
			_chartedElements = new Dictionary<ecv_ComponentType, IList<ICVAnalysisComponent>>();
			_chartedElements[ecv_ComponentType.Assumption] = new List<ICVAnalysisComponent>();
			_chartedElements[ecv_ComponentType.Indicator] = new List<ICVAnalysisComponent>();
			_chartedElements[ecv_ComponentType.Attribute] = new List<ICVAnalysisComponent>();

			//
			// Required for Windows Form Designer support
			//
			InitializeComponent();

			// Must follow InitializeComponent, because it relabels and configures controls that
			// method creates.
			Initialize();
		}

		/// <summary>
		/// An offset to use for the margin between the form and the grid.
		/// </summary>
		private Size _GridMargin = new Size(10, 10);

		/// <summary>
		/// Clean up any resources being used.
		/// </summary>
		protected override void Dispose( bool disposing )
		{
			// Runs whether disposing is true or false. Removing a freshly created delegate works
			// because delegates to the same method on the same target compare equal.
			if (_Analysis != null)
			{
				_Analysis.ComponentChanged -= new ComponentChangedEventHandler(_AnalysisEvents_ComponentChanged);
				_Analysis.AnalysisClosed -= new AnalysisClosedEventHandler(_AppMan_AnalysisClosed);
				_Analysis.ComponentAdded -= new ComponentAddedEventHandler(_AnalysisEvents_ComponentAdded);
				_Analysis.ComponentRemoved -= new ComponentRemovedEventHandler(_AnalysisEvents_ComponentRemoved);
				_Analysis.ComponentRenamed -= new ComponentRenamedEventHandler(_AnalysisEvents_ComponentRenamed);
				_Analysis = null;
			}

			if (_Extension != null)
			{
				_Extension.AnalysisLoaded -= new AnalysisLoadedEventHandler(_AppMan_AnalysisLoaded);
				_Extension = null;
			}

			// Grid handlers are detached before the grid is disposed, so no grid event can reach
			// this form afterwards.
			if (_Grid != null)
			{
				_Grid.ItemSelect -= new CVGridControl.ItemSelectEventHandler(this._Grid_ItemSelect);
				_Grid.ItemDoubleClick -= new CVGridControl.ItemDoubleClickEventHandler(this._Grid_ItemDoubleClick);
				_Grid.ItemCountChanged -= new CVGridControl.ItemCountChangedEventHandler(_Grid_ItemCountChanged);
				_Grid.KeyDown -= new KeyEventHandler(_Grid_KeyDown);
				_Grid.Dispose();
				_Grid = null;
			}

			if( disposing )
			{
				if(components != null)
				{
					components.Dispose();
				}
			}
			base.Dispose( disposing );
		}

		#region Windows Form Designer generated code
		/// <summary>
		/// Required method for Designer support - do not modify
		/// the contents of this method with the code editor.
		/// </summary>
		[System.Diagnostics.DebuggerStepThrough]
		private void InitializeComponent()
		{
			this.components = new System.ComponentModel.Container();
			System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(ChartsGrid));
			this.pctLogo = new System.Windows.Forms.PictureBox();
			this.btnDuplicate = new System.Windows.Forms.Button();
			this.btnHelp = new System.Windows.Forms.Button();
			this.btnProperties = new System.Windows.Forms.Button();
			this.btnDelete = new System.Windows.Forms.Button();
			this.btnNew = new System.Windows.Forms.Button();
			this.lblScreenTitle = new System.Windows.Forms.Label();
			this.grpFilter = new System.Windows.Forms.GroupBox();
			this.cboSelectAttribute = new System.Windows.Forms.ComboBox();
			this.lblFilterByAttribute = new System.Windows.Forms.Label();
			this.cboSelectAssumption = new System.Windows.Forms.ComboBox();
			this.btnFilter = new System.Windows.Forms.Button();
			this.lblFilterByAssumption = new System.Windows.Forms.Label();
			this.cboSelectIndicator = new System.Windows.Forms.ComboBox();
			this.lblFilterByIndicator = new System.Windows.Forms.Label();
			this.ToolTip1 = new System.Windows.Forms.ToolTip(this.components);
			this.pctGridType = new System.Windows.Forms.PictureBox();
			this.pnlGrid = new System.Windows.Forms.Panel();
			this.Status = new System.Windows.Forms.StatusBar();
			this.pnlItemCount = new System.Windows.Forms.StatusBarPanel();
			((System.ComponentModel.ISupportInitialize)(this.pctLogo)).BeginInit();
			this.grpFilter.SuspendLayout();
			((System.ComponentModel.ISupportInitialize)(this.pctGridType)).BeginInit();
			((System.ComponentModel.ISupportInitialize)(this.pnlItemCount)).BeginInit();
			this.SuspendLayout();
			// 
			// pctLogo
			// 
			this.pctLogo.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right)));
			this.pctLogo.BackColor = System.Drawing.SystemColors.ControlLightLight;
			this.pctLogo.Image = ((System.Drawing.Image)(resources.GetObject("pctLogo.Image")));
			this.pctLogo.Location = new System.Drawing.Point(660, 0);
			this.pctLogo.Name = "pctLogo";
			this.pctLogo.Size = new System.Drawing.Size(45, 45);
			this.pctLogo.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage;
			this.pctLogo.TabIndex = 50;
			this.pctLogo.TabStop = false;
			// 
			// btnDuplicate
			// 
			this.btnDuplicate.BackColor = System.Drawing.SystemColors.Control;
			this.btnDuplicate.Enabled = false;
			this.btnDuplicate.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((System.Byte)(0)));
			this.btnDuplicate.Image = ((System.Drawing.Image)(resources.GetObject("btnDuplicate.Image")));
			this.btnDuplicate.Location = new System.Drawing.Point(70, 32);
			this.btnDuplicate.Name = "btnDuplicate";
			this.btnDuplicate.Size = new System.Drawing.Size(28, 28);
			this.btnDuplicate.TabIndex = 4;
			this.ToolTip1.SetToolTip(this.btnDuplicate, "Duplicate");
			this.btnDuplicate.UseVisualStyleBackColor = false;
			this.btnDuplicate.Click += new System.EventHandler(this.btnDuplicate_Click);
			// 
			// btnHelp
			// 
			this.btnHelp.BackColor = System.Drawing.SystemColors.Control;
			this.btnHelp.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((System.Byte)(0)));
			this.btnHelp.Image = ((System.Drawing.Image)(resources.GetObject("btnHelp.Image")));
			this.btnHelp.Location = new System.Drawing.Point(166, 32);
			this.btnHelp.Name = "btnHelp";
			this.btnHelp.Size = new System.Drawing.Size(28, 28);
			this.btnHelp.TabIndex = 9;
			this.ToolTip1.SetToolTip(this.btnHelp, "Help");
			this.btnHelp.UseVisualStyleBackColor = false;
			this.btnHelp.Click += new System.EventHandler(this.btnHelp_Click);
			// 
			// btnProperties
			// 
			this.btnProperties.BackColor = System.Drawing.SystemColors.Control;
			this.btnProperties.Enabled = false;
			this.btnProperties.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((System.Byte)(0)));
			this.btnProperties.Image = ((System.Drawing.Image)(resources.GetObject("btnProperties.Image")));
			this.btnProperties.Location = new System.Drawing.Point(102, 32);
			this.btnProperties.Name = "btnProperties";
			this.btnProperties.Size = new System.Drawing.Size(28, 28);
			this.btnProperties.TabIndex = 5;
			this.ToolTip1.SetToolTip(this.btnProperties, "Properties");
			this.btnProperties.UseVisualStyleBackColor = false;
			this.btnProperties.Click += new System.EventHandler(this.btnProperties_Click);
			// 
			// btnDelete
			// 
			this.btnDelete.BackColor = System.Drawing.SystemColors.Control;
			this.btnDelete.Enabled = false;
			this.btnDelete.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((System.Byte)(0)));
			this.btnDelete.Image = ((System.Drawing.Image)(resources.GetObject("btnDelete.Image")));
			this.btnDelete.Location = new System.Drawing.Point(134, 32);
			this.btnDelete.Name = "btnDelete";
			this.btnDelete.Size = new System.Drawing.Size(28, 28);
			this.btnDelete.TabIndex = 6;
			this.ToolTip1.SetToolTip(this.btnDelete, "Delete");
			this.btnDelete.UseVisualStyleBackColor = false;
			this.btnDelete.Click += new System.EventHandler(this.btnDelete_Click);
			// 
			// btnNew
			// 
			this.btnNew.BackColor = System.Drawing.SystemColors.Control;
			this.btnNew.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((System.Byte)(0)));
			this.btnNew.Image = ((System.Drawing.Image)(resources.GetObject("btnNew.Image")));
			this.btnNew.Location = new System.Drawing.Point(38, 32);
			this.btnNew.Name = "btnNew";
			this.btnNew.Size = new System.Drawing.Size(28, 28);
			this.btnNew.TabIndex = 3;
			this.ToolTip1.SetToolTip(this.btnNew, "New Chart");
			this.btnNew.UseVisualStyleBackColor = false;
			this.btnNew.Click += new System.EventHandler(this.btnNew_Click);
			// 
			// lblScreenTitle
			// 
			this.lblScreenTitle.Font = new System.Drawing.Font("Microsoft Sans Serif", 12F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((System.Byte)(0)));
			this.lblScreenTitle.ForeColor = System.Drawing.Color.Gray;
			this.lblScreenTitle.Location = new System.Drawing.Point(38, 6);
			this.lblScreenTitle.Name = "lblScreenTitle";
			this.lblScreenTitle.Size = new System.Drawing.Size(480, 22);
			this.lblScreenTitle.TabIndex = 42;
			this.lblScreenTitle.Text = "Charts in [Analysis Name]";
			this.lblScreenTitle.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
			// 
			// grpFilter
			// 
			this.grpFilter.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
			this.grpFilter.Controls.Add(this.cboSelectAttribute);
			this.grpFilter.Controls.Add(this.lblFilterByAttribute);
			this.grpFilter.Controls.Add(this.cboSelectAssumption);
			this.grpFilter.Controls.Add(this.btnFilter);
			this.grpFilter.Controls.Add(this.lblFilterByAssumption);
			this.grpFilter.Controls.Add(this.cboSelectIndicator);
			this.grpFilter.Controls.Add(this.lblFilterByIndicator);
			this.grpFilter.Location = new System.Drawing.Point(10, 64);
			this.grpFilter.Name = "grpFilter";
			this.grpFilter.Size = new System.Drawing.Size(686, 53);
			this.grpFilter.TabIndex = 51;
			this.grpFilter.TabStop = false;
			this.grpFilter.Text = "Filter List By";
			// 
			// cboSelectAttribute
			// 
			this.cboSelectAttribute.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
			this.cboSelectAttribute.DropDownWidth = 225;
			this.cboSelectAttribute.Items.AddRange(new object[] {
            "All",
            "Category1",
            "Category2"});
			this.cboSelectAttribute.Location = new System.Drawing.Point(501, 16);
			this.cboSelectAttribute.Name = "cboSelectAttribute";
			this.cboSelectAttribute.Size = new System.Drawing.Size(144, 21);
			this.cboSelectAttribute.TabIndex = 4;
			this.cboSelectAttribute.SelectedIndexChanged += new System.EventHandler(this.cboSelectAttribute_SelectedIndexChanged);
			// 
			// lblFilterByAttribute
			// 
			this.lblFilterByAttribute.AutoSize = true;
			this.lblFilterByAttribute.Location = new System.Drawing.Point(448, 20);
			this.lblFilterByAttribute.Name = "lblFilterByAttribute";
			this.lblFilterByAttribute.Size = new System.Drawing.Size(46, 13);
			this.lblFilterByAttribute.TabIndex = 5;
			this.lblFilterByAttribute.Text = "Attribute";
			this.lblFilterByAttribute.TextAlign = System.Drawing.ContentAlignment.MiddleRight;
			// 
			// cboSelectAssumption
			// 
			this.cboSelectAssumption.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
			this.cboSelectAssumption.DropDownWidth = 225;
			this.cboSelectAssumption.Items.AddRange(new object[] {
            "All",
            "Indicator1",
            "Indicator2",
            "None"});
			this.cboSelectAssumption.Location = new System.Drawing.Point(289, 16);
			this.cboSelectAssumption.Name = "cboSelectAssumption";
			this.cboSelectAssumption.Size = new System.Drawing.Size(144, 21);
			this.cboSelectAssumption.TabIndex = 1;
			this.cboSelectAssumption.SelectedIndexChanged += new System.EventHandler(this.cboSelectAssumption_SelectedIndexChanged);
			// 
			// btnFilter
			// 
			this.btnFilter.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right)));
			this.btnFilter.BackColor = System.Drawing.SystemColors.ControlLight;
			this.btnFilter.Image = ((System.Drawing.Image)(resources.GetObject("btnFilter.Image")));
			this.btnFilter.Location = new System.Drawing.Point(656, 12);
			this.btnFilter.Name = "btnFilter";
			this.btnFilter.Size = new System.Drawing.Size(28, 28);
			this.btnFilter.TabIndex = 3;
			this.btnFilter.TextAlign = System.Drawing.ContentAlignment.MiddleRight;
			this.btnFilter.UseVisualStyleBackColor = false;
			this.btnFilter.Click += new System.EventHandler(this.btnFilter_Click);
			// 
			// lblFilterByAssumption
			// 
			this.lblFilterByAssumption.AutoSize = true;
			this.lblFilterByAssumption.Location = new System.Drawing.Point(222, 20);
			this.lblFilterByAssumption.Name = "lblFilterByAssumption";
			this.lblFilterByAssumption.Size = new System.Drawing.Size(61, 13);
			this.lblFilterByAssumption.TabIndex = 0;
			this.lblFilterByAssumption.Text = "Assumption";
			this.lblFilterByAssumption.TextAlign = System.Drawing.ContentAlignment.MiddleRight;
			// 
			// cboSelectIndicator
			// 
			this.cboSelectIndicator.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
			this.cboSelectIndicator.DropDownWidth = 225;
			this.cboSelectIndicator.Items.AddRange(new object[] {
            "All",
            "Category1",
            "Category2"});
			this.cboSelectIndicator.Location = new System.Drawing.Point(66, 16);
			this.cboSelectIndicator.Name = "cboSelectIndicator";
			this.cboSelectIndicator.Size = new System.Drawing.Size(144, 21);
			this.cboSelectIndicator.TabIndex = 0;
			this.cboSelectIndicator.SelectedIndexChanged += new System.EventHandler(this.cboSelectIndicator_SelectedIndexChanged);
			// 
			// lblFilterByIndicator
			// 
			this.lblFilterByIndicator.AutoSize = true;
			this.lblFilterByIndicator.Location = new System.Drawing.Point(12, 20);
			this.lblFilterByIndicator.Name = "lblFilterByIndicator";
			this.lblFilterByIndicator.Size = new System.Drawing.Size(48, 13);
			this.lblFilterByIndicator.TabIndex = 0;
			this.lblFilterByIndicator.Text = "Indicator";
			this.lblFilterByIndicator.TextAlign = System.Drawing.ContentAlignment.MiddleRight;
			// 
			// pctGridType
			// 
			this.pctGridType.Image = ((System.Drawing.Image)(resources.GetObject("pctGridType.Image")));
			this.pctGridType.Location = new System.Drawing.Point(2, 2);
			this.pctGridType.Name = "pctGridType";
			this.pctGridType.Size = new System.Drawing.Size(32, 32);
			this.pctGridType.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage;
			this.pctGridType.TabIndex = 52;
			this.pctGridType.TabStop = false;
			// 
			// pnlGrid
			// 
			this.pnlGrid.Anchor = ((System.Windows.Forms.AnchorStyles)((((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom) 
            | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
			this.pnlGrid.Location = new System.Drawing.Point(10, 123);
			this.pnlGrid.Name = "pnlGrid";
			this.pnlGrid.Size = new System.Drawing.Size(684, 317);
			this.pnlGrid.TabIndex = 53;
			// 
			// Status
			// 
			this.Status.Location = new System.Drawing.Point(0, 446);
			this.Status.Name = "Status";
			this.Status.Panels.AddRange(new System.Windows.Forms.StatusBarPanel[] {
            this.pnlItemCount});
			this.Status.ShowPanels = true;
			this.Status.Size = new System.Drawing.Size(704, 22);
			this.Status.TabIndex = 54;
			// 
			// pnlItemCount
			// 
			this.pnlItemCount.AutoSize = System.Windows.Forms.StatusBarPanelAutoSize.Spring;
			this.pnlItemCount.Name = "pnlItemCount";
			this.pnlItemCount.Text = "0 Items";
			this.pnlItemCount.Width = 687;
			// 
			// ChartsGrid
			// 
			this.AutoScaleBaseSize = new System.Drawing.Size(5, 13);
			this.BackColor = System.Drawing.Color.FromArgb(((System.Byte)(241)), ((System.Byte)(246)), ((System.Byte)(253)));
			this.ClientSize = new System.Drawing.Size(704, 468);
			this.Controls.Add(this.Status);
			this.Controls.Add(this.pnlGrid);
			this.Controls.Add(this.pctGridType);
			this.Controls.Add(this.grpFilter);
			this.Controls.Add(this.pctLogo);
			this.Controls.Add(this.btnDuplicate);
			this.Controls.Add(this.btnHelp);
			this.Controls.Add(this.btnProperties);
			this.Controls.Add(this.btnDelete);
			this.Controls.Add(this.btnNew);
			this.Controls.Add(this.lblScreenTitle);
			this.MinimumSize = new System.Drawing.Size(720, 250);
			this.Name = "ChartsGrid";
			this.Text = "Charts in [Analysis Name]";
			((System.ComponentModel.ISupportInitialize)(this.pctLogo)).EndInit();
			this.grpFilter.ResumeLayout(false);
			this.grpFilter.PerformLayout();
			((System.ComponentModel.ISupportInitialize)(this.pctGridType)).EndInit();
			((System.ComponentModel.ISupportInitialize)(this.pnlItemCount)).EndInit();
			this.ResumeLayout(false);

		}
		#endregion

		/// <summary>
		/// Initialize the class.
		/// </summary>
		private void Initialize()
		{
			// Paired with ResumeLayout at the end, so that the many property changes below trigger
			// a single layout pass.
			this.SuspendLayout();

			// OnClosing clears this ownership again before the form closes.
			GUIHelper.SetOwnerWindow(this, _FormsMgr.AppWindowHandle);

			this.Icon = CVResourceLoader.LoadIcon("CV.ico");

			this.BackColor = CVResourceLoader.GetColor("formbg");

			// Initialize the grid control
			_Grid.DataType = CVGridControlDataType.Chart;
			_Grid.AllowItemEdit = false;
			_Grid.ListView.MultiSelect = true;
			_Grid.AllowItemDrag = false;
			_Grid.CheckBoxes = false;
			_Grid.TabStop = true;
			_Grid.TabIndex = 2;

			// Column 0 shows the chart name and column 1 its subtitle.
			_Grid.SetColumnField(0, CVGridControlField.Name);
			_Grid.SetColumnField(1, CVGridControlField.Subtitle);
			// Set again in OnLoad, where a failure is reported to the user; here an exception
			// would propagate out of the constructor.
			_Grid.Data = Analysis.Charts;
			_Grid.Dock = DockStyle.Fill;

			pnlGrid.Controls.Add(_Grid);
			// Each column gets half the grid width less 40 pixels, clamped to the range 150 to
			// 250. Example: a 684-pixel grid gives (684 - 40) / 2 = 322, capped to 250; a
			// 300-pixel grid gives 130, raised to 150.
			int iWidth = Math.Max(150, (_Grid.Width - 40) / 2);
			iWidth = Math.Min(iWidth, 250);
			_Grid.SetColumnWidth(0, iWidth);
			_Grid.SetColumnWidth(1, iWidth);

			// Initialize the buttons
			this.pctLogo.Image = CVResourceLoader.LoadBitmap("45x45.gif");
			this.pctGridType.Image = CVResourceLoader.LoadBitmap("Charts-32.gif");

			// Both titles are built from resource patterns that take the analysis name.
			this.Text = CVResourceLoader.CreateString("title_chartsdash" , this.Analysis.Name);
			this.lblScreenTitle.Text = CVResourceLoader.CreateString("title_chartsin" , this.Analysis.Name);

			this.lblFilterByIndicator.Text = CVResourceLoader.LoadString("str_indicator");
			this.lblFilterByAssumption.Text = CVResourceLoader.LoadString("str_assumption");
			this.lblFilterByAttribute.Text = CVResourceLoader.LoadString("str_attribute");
			this.grpFilter.Text = CVResourceLoader.LoadString("str_filterlistby");
			this.ToolTip1.SetToolTip(this.btnNew, CVResourceLoader.LoadString("tip_newchart"));
			this.ToolTip1.SetToolTip(this.btnDuplicate, CVResourceLoader.LoadString("tip_duplicate"));
			this.ToolTip1.SetToolTip(this.btnProperties, CVResourceLoader.LoadString("tip_properties"));
			this.ToolTip1.SetToolTip(this.btnDelete, CVResourceLoader.LoadString("tip_delete"));
			this.ToolTip1.SetToolTip(this.btnHelp, CVResourceLoader.LoadString("tip_help"));
			this.btnNew.Image = CVResourceLoader.LoadBitmap("New-16.gif");
			this.btnDuplicate.Image = CVResourceLoader.LoadBitmap("Duplicate-16.gif");
			this.btnProperties.Image = CVResourceLoader.LoadBitmap("Properties-16.gif");
			this.btnDelete.Image = CVResourceLoader.LoadBitmap("Delete-16.gif");
			this.btnHelp.Image = CVResourceLoader.LoadBitmap("Help-16.gif");
			this.btnFilter.Image = CVResourceLoader.LoadBitmap("Filter-16.gif");

			this.ResumeLayout();
		}

		/// <summary>
		/// Create a new chart
		/// </summary>
		public static void NewChart(RenmeLix.Analysis.ICVFormsManager formsmgr)
		{
			// Any exception from building or showing the editor is shown as a warning with its
			// stack trace instead of propagating to the caller.
			try
			{
				EditChart frmEdit = new EditChart(formsmgr);
				frmEdit.ShowDialog(formsmgr.AppWindow);
			}
			catch (System.Exception except)
			{
				RenmeLix.BasicUI.MessageBox.Show(formsmgr.AppWindow, except.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Warning, MessageBoxDefaultButton.Button1, except.StackTrace);
			}
		}

		/// <summary>
		/// Open an Edit Chart Form to duplicate the specified chart
		/// </summary>
		public static void DuplicateChart(RenmeLix.Analysis.ICVChart chart, RenmeLix.Analysis.ICVFormsManager formsmgr)
		{
			try
			{
				EditChart frmEdit = new EditChart(formsmgr);

				// It is perfectly acceptable to have two Charts with the same
				// name but different subtitles. So find an acceptable unique
				// pair name to start with.
				// Get the starting "Copy of " + name 
				string sName = chart.Title;
				string sSubtitle = chart.Subtitle;
				// Both values are passed by reference, so the collection can change either one to
				// produce a title and subtitle pair that is not already in use.
				chart.Analysis.Charts.GetValidName(ref sName, ref sSubtitle);

				// The dialog receives the source chart but in NewElement mode, with the adjusted
				// pair as its initial name and subtitle.
				frmEdit.Mode = EditElementMode.NewElement;
				frmEdit.Chart = chart;
				frmEdit.InitialName = sName;
				frmEdit.InitialSubTitle = sSubtitle;
				frmEdit.ShowDialog(formsmgr.AppWindow);

			}
			catch (System.Exception except)
			{
				// Don't normally want this to be an error 
				RenmeLix.BasicUI.MessageBox.Show(formsmgr.AppWindow, except.Message, "Error Creating Chart", MessageBoxButtons.OK, MessageBoxIcon.Warning, MessageBoxDefaultButton.Button1, except.StackTrace, 400, true);
			}
		}

		/// <summary>
		/// Duplicate the chart that corresponds to a given name
		/// </summary>
		public static void DuplicateChart(RenmeLix.Analysis.ICVAnalysis analysis, string sName, RenmeLix.Analysis.ICVFormsManager formsmgr)
		{
			RenmeLix.Analysis.ICVChart chart = null;
			
			try 
			{
				// A failed lookup is reported to the user and leaves chart null, so nothing is
				// duplicated.
				chart = analysis.Charts[sName];
			}
			catch (System.Exception) 
			{
				RenmeLix.BasicUI.MessageBox.Show(formsmgr.AppWindow, "The chart '" + sName + "' was not found in this analysis.", "Duplicate Chart", MessageBoxButtons.OK, MessageBoxIcon.Information);
			}

			if (chart != null)
			{
				DuplicateChart(chart, formsmgr);
			}
		}


		/// <summary>
		/// Delete a chart in the grid.
		/// </summary>
		public static void DeleteChart(RenmeLix.Analysis.ICVChart chart)
		{
			// The owner window is reached through the chart's own analysis, so this works without
			// a ChartsGrid instance. Only an explicit Yes counts as confirmation.
			bool bResult = (RenmeLix.BasicUI.MessageBox.Show(chart.Analysis.Application.FormsManager.AppWindow, RenmeLix.Utility.CVResourceLoader.CreateString("msg_confirmchartdelete", chart.Name), CVResourceLoader.LoadString("title_confirmdelete"), MessageBoxButtons.YesNo, MessageBoxIcon.Question) == DialogResult.Yes) ? true : false;
			GUIHelper.SetArcMapForeground();

			// are we sure?
			if ( bResult == true)
			{
				// Removal happens only after confirmation; the grid row goes away only if the
				// analysis raises ComponentRemoved, which this form handles.
				chart.Analysis.Charts.Remove(chart);
			}
		}

		/// <summary>
		/// Delete the chart with the specified name.
		/// </summary>
		public static void DeleteChart(RenmeLix.Analysis.ICVAnalysis analysis, object sName)
		{
			RenmeLix.Analysis.ICVChart chart = null;
			// Any exception from the lookup, the confirmation or the removal is swallowed, so an
			// unknown name simply does nothing.
			try 
			{
				chart = analysis.Charts[sName];
				if (chart != null)
				{
					DeleteChart(chart);
				}
			}
			catch 
			{}
		}

		/// <summary>
		/// Edit the specified chart
		/// </summary>
		public static void EditChart(RenmeLix.Analysis.ICVChart Chart, RenmeLix.Analysis.ICVFormsManager formsmgr)
		{
			// AnalysisException is shown through CVError; any other exception is shown as a
			// warning with its stack trace.
			try 
			{
				EditChart frmEdit = new EditChart(formsmgr);
				frmEdit.Mode = EditElementMode.EditElement;
				frmEdit.Chart = Chart;
				frmEdit.ShowDialog(formsmgr.AppWindow);
			}
			catch (RenmeLix.Utility.AnalysisException except)
			{
				RenmeLix.BasicUI.CVError.ShowError(formsmgr.AppWindow, except);
			}
			catch (System.Exception except)
			{
				RenmeLix.BasicUI.MessageBox.Show(formsmgr.AppWindow, except.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Warning, MessageBoxDefaultButton.Button1, except.StackTrace);
			}
		}

		/// <summary>
		/// Edit the chart that corresponds to the given name
		/// </summary>
		public static void EditChart(RenmeLix.Analysis.ICVAnalysis analysis, string sName, RenmeLix.Analysis.ICVFormsManager formsmgr)
		{
			RenmeLix.Analysis.ICVChart chart = null;

			try 
			{
				// A null lookup result does nothing; exceptions from both the lookup and the edit
				// reach the catches below.
				chart = analysis.Charts[sName];
				if (chart != null)
				{
					EditChart(chart, formsmgr);
				}
			}
			catch (RenmeLix.Utility.AnalysisException except)
			{
				RenmeLix.BasicUI.CVError.ShowError(formsmgr.AppWindow, except);
			}
			catch (System.Exception except)
			{
				RenmeLix.BasicUI.MessageBox.Show(formsmgr.AppWindow, except.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Warning, MessageBoxDefaultButton.Button1, except.StackTrace);
			}
		}

		/// <summary>
		/// Enable buttons appropriately.
		/// </summary>
		private void EnableButtons()
		{
			bool bEnabled = false;

			// Duplicate and Properties; single selection only
			bEnabled = _Grid.ListView.SelectedItems.Count == 1;
			btnDuplicate.Enabled = bEnabled;
			btnProperties.Enabled = bEnabled;

			// Delete; mulitple selections okay
			bEnabled = _Grid.ListView.SelectedItems.Count > 0;
			btnDelete.Enabled = bEnabled;
		}

		/// <summary>
		/// Filter the grid contents.
		/// </summary>
		private void Filter()
		{
			// Index 0 of each drop-down is the leading All entry, so only a choice above it
			// applies a filter. Each active filter is passed to FilterLinked in turn, after any
			// earlier filter has been cleared.
			_Grid.ClearItemFilter();

			if (this.cboSelectAssumption.SelectedIndex > 0)
			{
				ICVAssumption assumption = null;

				// The lookup uses the displayed text; a name that no longer matches an assumption
				// leaves the filter out.
				assumption = this.Analysis.Assumptions[this.cboSelectAssumption.Text] as ICVAssumption;
				if (assumption != null)
				{
					_Grid.FilterLinked(assumption, ecv_LinkType.All);
				}
			}

			if (this.cboSelectIndicator.SelectedIndex > 0)
			{
				ICVIndicator indicator = null;

				indicator = this.Analysis.Indicators[this.cboSelectIndicator.Text] as ICVIndicator;
				if (indicator != null)
				{
					_Grid.FilterLinked(indicator, ecv_LinkType.All);
				}
			}

			if (this.cboSelectAttribute.SelectedIndex > 0)
			{
				ICVAttribute attribute = null;

				// Attribute entries are CVAttributeComboItem objects rather than plain names, so
				// the attribute is taken from the item itself.
				if (this.cboSelectAttribute.SelectedItem is CVAttributeComboItem)
				{
					attribute = ((CVAttributeComboItem) this.cboSelectAttribute.SelectedItem).Attribute;
					_Grid.FilterLinked(attribute, ecv_LinkType.All);
				}
			}

			// Filtering can change which rows are selected, so the button states are recomputed.
			EnableButtons();
		}

		/// <summary>
		/// Refills the drop-down through GUIHelper, then reselects selName if the new list still
		/// has it; otherwise the first entry is selected, which Filter treats as no filter.
		/// </summary>
		private void PopulateFilterCombobox(ComboBox cbo, IList<ICVAnalysisComponent> elements, string selName)
		{
			int selIndex = 0;
			GUIHelper.PopulateFilterCombobox(cbo, elements, null);

			if ((!String.IsNullOrEmpty(selName)) && cbo.Items.Contains(selName))
			{
				selIndex = cbo.Items.IndexOf(selName);
			}
			// Setting the index raises SelectedIndexChanged, which refreshes the tooltip.
			cbo.SelectedIndex = selIndex;
		}

		/// <summary>
		/// With addElements true, the given chart's references are merged into the existing lists
		/// and nothing is removed. With false, every list is emptied and rebuilt from all charts of
		/// the analysis. Only drop-downs whose list size changed are refilled.
		/// </summary>
		private void UpdateFilterComboboxes(ICVChart chart, bool addElements)
		{
			Dictionary<ecv_ComponentType, int> oldCount = new Dictionary<ecv_ComponentType, int>();

			if (addElements)
			{
				foreach (KeyValuePair<ecv_ComponentType, IList<ICVAnalysisComponent>> kp in _chartedElements)
				{
					// Sizes are recorded before merging so that each list's growth can be detected
					// below.
					oldCount[kp.Key] = kp.Value.Count;
				}

				// The single chart is wrapped in a list so CVChartCollectionMembers can scan it
				// the same way as the full collection.
				ArrayList coll = new ArrayList();
				coll.Add(chart);
				AddChartedElements(new CVChartCollectionMembers(coll));
			}
			else
			{
				foreach (KeyValuePair<ecv_ComponentType, IList<ICVAnalysisComponent>> kp in _chartedElements)
				{
					oldCount[kp.Key] = kp.Value.Count;
					// Each count is taken before its list is cleared, so the comparison below
					// reflects the previous contents.
					kp.Value.Clear();
				}

				AddChartedElements(new CVChartCollectionMembers(this.Analysis.Charts));
			}


			// Example: 3 indicators before and 4 afterwards refills the indicator list; if the
			// count is unchanged, that drop-down is left as it was.
			if (oldCount[ecv_ComponentType.Indicator] != _chartedElements[ecv_ComponentType.Indicator].Count)
			{
				PopulateIndicators();
			}

			if (oldCount[ecv_ComponentType.Assumption] != _chartedElements[ecv_ComponentType.Assumption].Count)
			{
				PopulateAssumptions();
			}
			if (oldCount[ecv_ComponentType.Attribute] != _chartedElements[ecv_ComponentType.Attribute].Count)
			{
				PopulateAttributes();
			}

		}

		/// <summary>
		/// Gathers the elements that chart items, chart lines and strip values point to. For items,
		/// it also collects their target position, range position and sort attribute. Every element
		/// passes through AddElementToDictionary, which drops nulls and duplicates.
		/// </summary>
		private void AddChartedElements(CVChartCollectionMembers chartCollection)
		{
			foreach (ICVChartItem chartItem in chartCollection.ChartItems)
			{
				if (chartItem.Element != null)
				{
					AddElementToDictionary(chartItem.Element);
				}
				if (chartItem.TargetPosition != null &&
					chartItem.TargetPosition.GetValueAsElement() != null)
				{
					AddElementToDictionary(chartItem.TargetPosition.GetValueAsElement());
				}
				if (chartItem.RangePosition != null &&
					chartItem.RangePosition.GetValueAsElement() != null)
				{
					AddElementToDictionary(chartItem.RangePosition.GetValueAsElement());
				}
				if (chartItem.SortAttribute != null)
				{
					AddElementToDictionary(chartItem.SortAttribute);
				}
			}

			foreach (ICVChartLine chartLine in chartCollection.ChartLines)
			{
				if (chartLine.Element != null)
				{
					AddElementToDictionary(chartLine.Element);
				}
			}
			foreach (ICVChartStrip chartStrip in chartCollection.ChartStrips)
			{
				foreach (ICVChartPositionValue chartValue in chartStrip.Values)
				{
					if (chartValue.GetValueAsElement() != null)
					{
						AddElementToDictionary(chartValue.GetValueAsElement());
					}
				}
			}
		}

		/// <summary>
		/// Adds an element to its type's list at most once; types without a key in the dictionary
		/// are ignored.
		/// </summary>
		private void AddElementToDictionary(ICVElement element)
		{
			if (element == null)
			{
				return;
			}

			ecv_ComponentType elementType = element.ComponentType;
			if (_chartedElements.ContainsKey(elementType))
			{
				if (!_chartedElements[elementType].Contains(element))
				{
					_chartedElements[elementType].Add(element);
				}
			}
		}

		/// <summary>
		/// Removes an element from its type's list if present. A missing element, a null or an
		/// unknown type changes nothing.
		/// </summary>
		private void RemoveElementFromDictionary(ICVElement element)
		{
			if (element == null)
			{
				return;
			}

			ecv_ComponentType elementType = element.ComponentType;
			if (_chartedElements.ContainsKey(elementType))
			{
				if (_chartedElements[elementType].Contains(element))
				{
					_chartedElements[elementType].Remove(element);
				}
			}
		}

		private void PopulateIndicators()
		{
			// The text is kept only for a real choice above All. An empty string and null, as in
			// PopulateAssumptions, both mean nothing to restore.
			string selName = "";
			if (cboSelectIndicator.SelectedIndex > 0)
			{
				selName = cboSelectIndicator.Text;
			}
			PopulateFilterCombobox(cboSelectIndicator,
				_chartedElements[ecv_ComponentType.Indicator], 
				selName);
		}

		private void PopulateAssumptions()
		{
			string selName = null;
			if (this.cboSelectAssumption.SelectedIndex > 0)
			{
				selName = cboSelectAssumption.Text;
			}
			PopulateFilterCombobox(cboSelectAssumption,
				_chartedElements[ecv_ComponentType.Assumption], 
				selName);
		}

		private void PopulateAttributes()
		{
			// Attributes are listed as CVAttributeComboItem objects sorted by
			// AttributeComboItemComparer, after an All entry at index 0.
			int selIndex = 0;
			CVAttributeComboItem selItem = null;
			if (cboSelectAttribute.SelectedIndex > 0)
			{
				selItem =  cboSelectAttribute.SelectedItem as CVAttributeComboItem;
			}

			cboSelectAttribute.Items.Clear();
			cboSelectAttribute.Items.Add(CVResourceLoader.LoadString("str_all"));
			ArrayList sortList = new ArrayList();
			foreach (ICVAnalysisComponent obj in _chartedElements[ecv_ComponentType.Attribute])
			{
				sortList.Add( new CVAttributeComboItem((ICVAttribute)obj) );
			}

			sortList.Sort(new AttributeComboItemComparer());
			this.cboSelectAttribute.Items.AddRange(sortList.ToArray());

			// The earlier item is looked up among the newly built items with Items.Contains, which
			// compares using Equals.
			if ((selItem != null) && (this.cboSelectAttribute.Items.Contains(selItem)))
			{
				selIndex = cboSelectAttribute.Items.IndexOf(selItem);
			}
			cboSelectAttribute.SelectedIndex = selIndex;
		}

		/// <summary>
		/// Close the dialog.
		/// </summary>
		private void OnClose()
		{
			Close();
		}

		/// <summary>
		/// Display the help topic for the given.
		/// </summary>
		/// <param name="iTopic"></param>
		private void OnHelp(int iTopic)
		{
			CVHtmlHelper.DisplayTopic(iTopic);
		}



		#region Overridden Form Methods
		//
		// closing this form
		// 
		protected override void OnClosed(System.EventArgs e)
		{
			base.OnClosed (e);
		}	

		protected override void OnClosing(System.ComponentModel.CancelEventArgs e)
		{
			// Releases the owner set in Initialize before the base class raises Closing.
			GUIHelper.ClearOwner(this);
			base.OnClosing (e);
		}

		/// <summary>
		/// Collects the charted elements, fills the drop-downs, loads the grid, selects the first
		/// row and applies the current filters, in that order. The lists are only appended to here,
		/// so the AnalysisLoaded handler clears them before calling this again.
		/// </summary>
		protected override void OnLoad(System.EventArgs e)
		{
			base.OnLoad (e);

			AddChartedElements(new CVChartCollectionMembers(this.Analysis.Charts));
			PopulateIndicators();
			PopulateAssumptions();
			PopulateAttributes();

			// Load the grid.
			try 
			{
				// A failure is reported with resource strings and its stack trace, and the rest of
				// loading still runs.
				_Grid.Data = this.Analysis.Charts;
			}
			catch (System.Exception exc) 
			{
				RenmeLix.BasicUI.MessageBox.ShowErrRes(this, "err_getdata", "title_getdata", MessageBoxButtons.OK, MessageBoxIcon.Error, MessageBoxDefaultButton.Button1, exc.Message + Environment.NewLine + exc.StackTrace);
			}

			// Select the first item by default.
			if (_Grid.ListView.Items.Count > 0)
			{
				// A default selection lets the EnableButtons call in Filter enable the row actions
				// straight away.
				_Grid.SelectedItemIndex = 0;
			}

			// Applies whatever drop-down choices survived repopulation and sets the button states.
			Filter();
		}
		#endregion

        /// <summary>
        /// Changing a drop-down only updates its tooltip; filtering waits for the filter button.
        /// </summary>
        private void cboSelectIndicator_SelectedIndexChanged(object sender, EventArgs e)
        {
			SetFilterComboTooltip(sender as ComboBox);
        }

        private void cboSelectAssumption_SelectedIndexChanged(object sender, EventArgs e)
        {
			SetFilterComboTooltip(sender as ComboBox);
        }

        private void cboSelectAttribute_SelectedIndexChanged(object sender, EventArgs e)
        {
			SetFilterComboTooltip(sender as ComboBox);
        }

		/// <summary>
		/// Index 0 (All) clears the tooltip; any other choice shows its text, which may be longer
		/// than the box can display.
		/// </summary>
		private void SetFilterComboTooltip(ComboBox combo)
		{
			if (combo == null) return;

			if (combo.SelectedIndex == 0)
			{
				this.ToolTip1.SetToolTip(combo, "");
				return;
			}		
			this.ToolTip1.SetToolTip(combo, combo.Text);
		}

		#region Event Handlers

		// Filter Management
		private void btnFilter_Click(object sender, System.EventArgs e)
		{
			Filter();
		}

		/// <summary>
		/// Called when the user clicks on the help button.
		/// </summary>
		private void btnHelp_Click(object sender, System.EventArgs e)
		{
			OnHelp(90);
		}

		/// <summary>
		/// Called when the user clicks on the new button.
		/// </summary>
		private void btnNew_Click(object sender, System.EventArgs e)
		{
			NewChart(_FormsMgr);
		}
		
		/// <summary>
		/// Called when the user clicks on the duplicate button.
		/// </summary>
		private void btnDuplicate_Click(object sender, System.EventArgs e)
		{
			// The button is enabled only when exactly one row is selected.
			RenmeLix.Analysis.ICVChart Chart = _Grid.SelectedElement as RenmeLix.Analysis.ICVChart;
			if (Chart != null)
				DuplicateChart(Chart, _FormsMgr);
		}
		
		/// <summary>
		/// Called when the user clicks on the properties button. 
		/// </summary>
		private void btnProperties_Click(object sender, System.EventArgs e)
		{
			RenmeLix.Analysis.ICVChart Chart = _Grid.SelectedElement as RenmeLix.Analysis.ICVChart;
			if (Chart != null)
				EditChart(Chart, _FormsMgr);
		}

		/// <summary>
		/// Called when the user clicks on the delete button.
		/// </summary>
		private void btnDelete_Click(object sender, System.EventArgs e)
		{
			// Each selected name goes through the name-based DeleteChart, so every chart gets its
			// own confirmation prompt.
			foreach(string s in _Grid.SelectedElementsNames)
			{
				DeleteChart(_Analysis, s);
			}
		}

		/// <summary>
		/// Called when the user clicks on the close button.
		/// </summary>
		private void btnClose_Click(object sender, System.EventArgs e)
		{
			OnClose();
		}

		/// <summary>
		/// Called on item select.
		/// </summary>
		private void _Grid_ItemSelect(int item)
		{
			EnableButtons();
		}

		/// <summary>
		/// Called on double click.
		/// </summary>
		private void _Grid_ItemDoubleClick(int item)
		{
			// Uses the double-clicked row rather than the current selection.
			RenmeLix.Analysis.ICVChart Chart = _Grid.GetItemElement(item) as RenmeLix.Analysis.ICVChart;
			if (Chart != null)
				EditChart(Chart, _FormsMgr);
		}

		/// <summary>
		/// Respond to Item Count changes in the item list
		/// </summary>
		private void _Grid_ItemCountChanged(object sender, EventArgs e)
		{
			this.pnlItemCount.Text = CVResourceLoader.CreateString("str_itemcount", Convert.ToString(_Grid.ListView.Items.Count));
		}

		/// <summary>
		/// Delete any selected chart(s) if the user presses
		/// the Delete/Backspace key anywhere while this window
		/// has the focus
		/// </summary>
		private void _Grid_KeyDown(object sender, KeyEventArgs e)
		{		
			// Both Delete and Backspace act like the delete button, including its confirmation
			// prompts.
			if ((e.KeyCode == Keys.Delete) || (e.KeyCode == Keys.Back))
			{
				btnDelete_Click(this.btnDelete, EventArgs.Empty);
			}
		}

		/// <summary>
		/// Called when a component has changed value.  If the chart has 
		/// been modified, update the item in the grid.
		/// </summary>
		private void _AnalysisEvents_ComponentChanged(object sender, ComponentEventArgs e)
		{
			// The row is found by the chart's name. The chart's references are merged into the
			// lists only by addition, so an element the chart no longer uses stays listed until
			// the lists are next rebuilt.
			if (e.ComponentType == ecv_ComponentType.Chart)
			{
				// Update the grid
				_Grid.UpdateDataItem(e.Chart.Name, e.Chart);

				UpdateFilterComboboxes(e.Chart, true);
			}
		}

		private void _AppMan_AnalysisClosed(object sender)
		{
			// The grid is disposed here, while _Grid itself is set to null only in Dispose.
			if (_Grid != null)
			{
				_Grid.Dispose();
			}
			// Must run before _Analysis is cleared below, because DetachAnalysisHandlers returns
			// early when it is null.
			DetachAnalysisHandlers();
			if (_Extension != null)
			{
				_Extension.AnalysisLoaded -= new AnalysisLoadedEventHandler(_AppMan_AnalysisLoaded);
			}
			_Extension = null;
			_Analysis = null;
			
			Close();
		}

		/// <summary>
		/// Detaches all five analysis handlers. It does nothing when no analysis is held, so
		/// callers must run it before replacing or clearing _Analysis.
		/// </summary>
		private void DetachAnalysisHandlers()
		{
			if (_Analysis == null)
			{
				return;
			}
			_Analysis.ComponentChanged -= new ComponentChangedEventHandler(_AnalysisEvents_ComponentChanged);
			_Analysis.AnalysisClosed -= new AnalysisClosedEventHandler(_AppMan_AnalysisClosed);
			_Analysis.ComponentAdded -= new ComponentAddedEventHandler(_AnalysisEvents_ComponentAdded);
			_Analysis.ComponentRemoved -= new ComponentRemovedEventHandler(_AnalysisEvents_ComponentRemoved);
			_Analysis.ComponentRenamed -= new ComponentRenamedEventHandler(_AnalysisEvents_ComponentRenamed);
		}

		private void _AppMan_AnalysisLoaded(object sender, AnalysisEventArgs e)
		{
			// A newly loaded analysis replaces the reference, and OnLoad is run again to rebuild
			// the filter lists and the grid for it. The handlers are moved from the previous
			// analysis object to this one.
			DetachAnalysisHandlers();
			_Analysis = e.Analysis;
			_Analysis.ComponentChanged += new ComponentChangedEventHandler(_AnalysisEvents_ComponentChanged);
			_Analysis.AnalysisClosed += new AnalysisClosedEventHandler(_AppMan_AnalysisClosed);
			_Analysis.ComponentAdded += new ComponentAddedEventHandler(_AnalysisEvents_ComponentAdded);
			_Analysis.ComponentRemoved += new ComponentRemovedEventHandler(_AnalysisEvents_ComponentRemoved);
			_Analysis.ComponentRenamed += new ComponentRenamedEventHandler(_AnalysisEvents_ComponentRenamed);
			// OnLoad only appends to these lists, so they are emptied first; otherwise elements
			// from the previous analysis would remain.
			foreach (IList<ICVAnalysisComponent> list in _chartedElements.Values)
			{
				list.Clear();
			}
			// Calls the override directly, which also raises the form's Load event again through
			// base.OnLoad.
			OnLoad(EventArgs.Empty);
		}

		private void _AnalysisEvents_ComponentAdded(object sender, ComponentEventArgs e)
		{
			// A new chart gets a grid row, and its references are merged into the filter lists.
			if (e.ComponentType == ecv_ComponentType.Chart)
			{
				_Grid.AddDataItem(e.Chart);
				UpdateFilterComboboxes(e.Chart, true);
			}
		}

		private void _AnalysisEvents_ComponentRemoved(object sender, ComponentEventArgs e)
		{
			// Runs for every removed component. Charts have no key in the dictionary, so this
			// changes nothing for them.
			RemoveElementFromDictionary(e.Component as ICVElement);
			// For an assumption, indicator or attribute, only that type's drop-down is refilled,
			// and the method returns.
			if (e.ComponentType == ecv_ComponentType.Assumption)
			{
				PopulateAssumptions();
				return;
			}
			if (e.ComponentType == ecv_ComponentType.Indicator)
			{
				PopulateIndicators();
				return;
			}
			if (e.ComponentType == ecv_ComponentType.Attribute)
			{
				PopulateAttributes();
				return;
			}
			if (e.ComponentType == ecv_ComponentType.Chart)
			{
				// The row is removed by name. The lists are then rebuilt from the remaining
				// charts, because another chart may still reference the same elements.
				_Grid.RemoveDataItem(e.Chart.Name);
				UpdateFilterComboboxes(e.Chart, false);
			}			
		}

		private void _AnalysisEvents_ComponentRenamed(object sender, ComponentRenamedEventArgs e)
		{
			// For assumptions and indicators, the code notes whether the renamed component was the
			// current choice, refills the drop-down, and then selects the new name. Example: if
			// "Growth" was chosen and is renamed to "Rate", the refill cannot keep "Growth", and
			// "Rate" is selected afterwards.
			bool matches = false;
			if (e.ComponentType == ecv_ComponentType.Assumption)
			{
				if (this.cboSelectAssumption.Text == e.OldName)
				{
					matches = true;
				}

				PopulateAssumptions();
				if (matches)
				{
					cboSelectAssumption.SelectedItem = e.Component.Name;
				}
				return;
			}
			if (e.ComponentType == ecv_ComponentType.Indicator)
			{
				if (this.cboSelectIndicator.Text == e.OldName)
				{
					matches = true;
				}
				
				PopulateIndicators();
				if (matches)
				{
					cboSelectIndicator.SelectedItem = e.Component.Name;
				}
				return;
			}
			if (e.ComponentType == ecv_ComponentType.Attribute)
			{
				// A temporary combo item for the renamed attribute is matched against the current
				// items with Equals; the list is refilled only on a match.
				if (cboSelectAttribute.Items.Contains(new CVAttributeComboItem(e.Component as ICVAttribute)))
				{
					PopulateAttributes();
				}
				return;
			}
			if (e.ComponentType == ecv_ComponentType.Chart)
			{
				// The grid row is still keyed by the old name, so it is looked up by that name and
				// updated with the renamed chart.
				_Grid.UpdateDataItem(e.OldName, e.Chart);
			}
		}
		#endregion
	}
}
