/*
 * Shows the attributes of the current analysis in a grid, with category, layer and dynamic-status
 * filters, and buttons that create, duplicate, edit and delete attributes or build median and sum
 * statistics with a bar chart. The constructor stores the forms manager, analysis and extension
 * before building the controls, and subscribes to grid, analysis, application, state and
 * forms-manager events. Dispose and the analysis-closed handler release those links. OnLoad binds
 * the grid, rebuilds the filter lists, restores saved filter choices and applies them, and
 * AnalysisLoaded reruns it after switching to a new analysis. Public static helpers open the
 * attribute editor, delete attributes and decide what may be added, deleted or edited, so other
 * code can call them without this form.
 */
using System;
using System.Drawing;
using System.Collections;
using System.ComponentModel;
using System.Windows.Forms;
using RenmeLix.Analysis;
using RenmeLix.BasicUI;
using RenmeLix.Utility;
using MessageBoxButtons = System.Windows.Forms.MessageBoxButtons;
using MessageBoxIcon = System.Windows.Forms.MessageBoxIcon;

namespace RenmeLix.AnalysisUI
{
	public class AttributesGrid : System.Windows.Forms.Form
	{
		/// <summary>
		/// Grid control built in the constructor and docked into pnlGrid by Initialize; its
		/// selection drives EnableButtons and its item count feeds the status bar.
		/// </summary>
		private CVDataGridView _Grid;
		/// <summary>
		/// Analysis whose component events this form follows; it is replaced when the application
		/// loads another analysis, so read it through the Analysis property.
		/// </summary>
		private ICVAnalysis _Analysis;
		private ICVApplication _Extension;
		private ICVFormsManager _FormsMgr;

		private Size _GridMargin=new Size(10,10);
		private int _iCalculatedField=4;
		private int _iLayerField=1;
		private int _iCategoryField=5;
		private int _iFormulaField=9;
		private int _iDynUpdateField=6;
		private int _iForceUpdateField=7;
		private int _iFormulaChgField=8;
		/// <summary>
		/// Shared state object; its ArcEditingEnabledChanged event makes the form re-evaluate its
		/// buttons, and Dispose and the analysis-closed handler detach from it and clear it.
		/// </summary>
		private CVState _State = CVState.Instance();

		/// <summary>
		/// True only while PopulateCategories rebuilds the category list, so Filter does not save
		/// the category text in that window.
		/// </summary>
		private bool _bIgnoreCatChange;
		internal System.Windows.Forms.Button btnMedian;
		internal System.Windows.Forms.Button btnSum;

		/// <summary>
		/// True only while PopulateLayers rebuilds the layer list, so Filter does not save the
		/// layer text in that window.
		/// </summary>
		private bool _bIgnoreLayerChange;
		/// <summary>
		/// Attribute most recently added through ComponentAdded; the next ComponentChanged for that
		/// same attribute re-sorts the grid, and any other added or changed event clears it.
		/// </summary>
		private ICVAttribute _lastAddedAttribute=null;
		private System.ComponentModel.IContainer components;

		/// <summary>
		/// Reads the field on every access, so callers see the analysis swapped in by
		/// _AppMan_AnalysisLoaded.
		/// </summary>
		private ICVAnalysis Analysis
		{
            get { return _Analysis; }
		}

		public AttributesGrid(ICVFormsManager formsmgr)
		{
			// The analysis, extension and forms manager must be stored before InitializeComponent
			// and Initialize run, because Initialize reads the analysis name and the owner window
			// handle from them.
			_Analysis=formsmgr.Analysis;
			_Extension=formsmgr.Extension;
			_FormsMgr=formsmgr;
			// The grid is created here, not in the designer code, so Initialize can configure it
			// and put it into pnlGrid.
			_Grid=new CVDataGridView();

			//
			// Required for Windows Form Designer support
			//
			InitializeComponent();

			Initialize();

			// Grid events are wired after Initialize, so the setup in Initialize does not reach
			// these handlers.
			_Grid.SelectionChanged+=new EventHandler(_Grid_SelectionChanged);
			_Grid.ItemDoubleClick+=new RenmeLix.AnalysisUI.CVDataGridView.ItemDoubleClickEventHandler(_Grid_ItemDoubleClick);
			_Grid.ItemCountChanged+=new RenmeLix.AnalysisUI.CVDataGridView.ItemCountChangedEventHandler(_Grid_ItemCountChanged);
			_Grid.KeyDown+=new KeyEventHandler(_Grid_KeyDown);

			// Subscribes to the analysis component events that keep the grid and the filter lists
			// in step with the analysis.
			HookAnalysis();
			_Extension.AnalysisLoaded+=new AnalysisLoadedEventHandler(_AppMan_AnalysisLoaded);
			// The state instance is checked for null before its event is used, and Dispose checks
			// it again.
			if(_State != null)
			{
				_State.ArcEditingEnabledChanged+=new CVState.ArcEditingEnabledChangedEventHandler(_State_ArcEditingEnabledChanged);
			}
			_FormsMgr.AnalysisClosed+=new AnalysisClosedEventHandler(_FormsMgr_AnalysisClosed);
		}

		protected override void Dispose(bool disposing)
		{
			// Each handler is removed with a new delegate instance; this works because delegates
			// compare equal when they share target and method.
			if(_Grid!=null)
			{
				_Grid.ItemCountChanged-=new RenmeLix.AnalysisUI.CVDataGridView.ItemCountChangedEventHandler(_Grid_ItemCountChanged);
				_Grid.ItemDoubleClick-=new RenmeLix.AnalysisUI.CVDataGridView.ItemDoubleClickEventHandler(_Grid_ItemDoubleClick);
				_Grid.SelectionChanged-=new EventHandler(_Grid_SelectionChanged);
				_Grid.KeyDown-=new KeyEventHandler(_Grid_KeyDown);
				_Grid.Dispose();
				_Grid=null;
			}

			// UnhookAnalysis runs before the field is cleared, because it needs the analysis
			// reference to detach.
			UnhookAnalysis();
			_Analysis=null;
			if(_Extension!=null)
			{
				_Extension.AnalysisLoaded-=new AnalysisLoadedEventHandler(_AppMan_AnalysisLoaded);
				_Extension=null;
			}
            if (_State != null)
            {
                _State.ArcEditingEnabledChanged -= new CVState.ArcEditingEnabledChangedEventHandler(_State_ArcEditingEnabledChanged);
                _State = null;
            }
			// These null checks also cover the case where _FormsMgr_AnalysisClosed has already
			// cleared the fields.
			if(_FormsMgr!=null)
			{
				_FormsMgr.AnalysisClosed-=new AnalysisClosedEventHandler(_FormsMgr_AnalysisClosed);
				_FormsMgr=null;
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
		private void InitializeComponent()
		{
			this.components = new System.ComponentModel.Container();
			System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(AttributesGrid));
			this.grpFilter = new System.Windows.Forms.GroupBox();
			this.cboSelectCalculated = new System.Windows.Forms.ComboBox();
			this.lblFilterByType = new System.Windows.Forms.Label();
			this.cboSelectLayer = new System.Windows.Forms.ComboBox();
			this.btnFilter = new System.Windows.Forms.Button();
			this.lblFilterByLayer = new System.Windows.Forms.Label();
			this.cboSelectCategory = new System.Windows.Forms.ComboBox();
			this.lblFilterByCategory = new System.Windows.Forms.Label();
			this.btnDuplicate = new System.Windows.Forms.Button();
			this.btnHelp = new System.Windows.Forms.Button();
			this.btnProperties = new System.Windows.Forms.Button();
			this.lnkWhatAreAttributes = new System.Windows.Forms.LinkLabel();
			this.btnDelete = new System.Windows.Forms.Button();
			this.lblScreenTitle = new System.Windows.Forms.Label();
			this.btnNewAttribute = new System.Windows.Forms.Button();
			this.ToolTip1 = new System.Windows.Forms.ToolTip(this.components);
			this.btnMedian = new System.Windows.Forms.Button();
			this.btnSum = new System.Windows.Forms.Button();
			this.pctLogo = new System.Windows.Forms.PictureBox();
			this.pctGridType = new System.Windows.Forms.PictureBox();
			this.pnlGrid = new System.Windows.Forms.Panel();
			this.Status = new System.Windows.Forms.StatusBar();
			this.pnlItemCount = new System.Windows.Forms.StatusBarPanel();
			this.grpFilter.SuspendLayout();
			((System.ComponentModel.ISupportInitialize)(this.pctLogo)).BeginInit();
			((System.ComponentModel.ISupportInitialize)(this.pctGridType)).BeginInit();
			((System.ComponentModel.ISupportInitialize)(this.pnlItemCount)).BeginInit();
			this.SuspendLayout();
			// 
			// grpFilter
			// 
			this.grpFilter.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
				| System.Windows.Forms.AnchorStyles.Right)));
			this.grpFilter.Controls.Add(this.cboSelectCalculated);
			this.grpFilter.Controls.Add(this.lblFilterByType);
			this.grpFilter.Controls.Add(this.cboSelectLayer);
			this.grpFilter.Controls.Add(this.btnFilter);
			this.grpFilter.Controls.Add(this.lblFilterByLayer);
			this.grpFilter.Controls.Add(this.cboSelectCategory);
			this.grpFilter.Controls.Add(this.lblFilterByCategory);
			this.grpFilter.Location = new System.Drawing.Point(10, 64);
			this.grpFilter.Name = "grpFilter";
			this.grpFilter.Size = new System.Drawing.Size(696, 44);
			this.grpFilter.TabIndex = 0;
			this.grpFilter.TabStop = false;
			this.grpFilter.Text = "Filter List By";
			// 
			// cboSelectCalculated
			// 
			this.cboSelectCalculated.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
			this.cboSelectCalculated.Items.AddRange(new object[] {
																	 "All",
																	 "Calculated",
																	 "Non-Calculated"});
			this.cboSelectCalculated.Location = new System.Drawing.Point(512, 16);
			this.cboSelectCalculated.Name = "cboSelectCalculated";
			this.cboSelectCalculated.Size = new System.Drawing.Size(64, 21);
			this.cboSelectCalculated.TabIndex = 2;
			// 
			// lblFilterByType
			// 
			this.lblFilterByType.Location = new System.Drawing.Point(438, 16);
			this.lblFilterByType.Name = "lblFilterByType";
			this.lblFilterByType.Size = new System.Drawing.Size(72, 20);
			this.lblFilterByType.TabIndex = 6;
			this.lblFilterByType.Text = "Dynamic";
			this.lblFilterByType.TextAlign = System.Drawing.ContentAlignment.MiddleRight;
			// 
			// cboSelectLayer
			// 
			this.cboSelectLayer.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
			this.cboSelectLayer.Items.AddRange(new object[] {
																"All",
																"Layer1",
																"Layer2"});
			this.cboSelectLayer.Location = new System.Drawing.Point(252, 16);
			this.cboSelectLayer.Name = "cboSelectLayer";
			this.cboSelectLayer.Size = new System.Drawing.Size(184, 21);
			this.cboSelectLayer.TabIndex = 1;
			// 
			// btnFilter
			// 
			this.btnFilter.BackColor = System.Drawing.SystemColors.ControlLight;
			this.btnFilter.Image = ((System.Drawing.Image)(resources.GetObject("btnFilter.Image")));
			this.btnFilter.Location = new System.Drawing.Point(586, 12);
			this.btnFilter.Name = "btnFilter";
			this.btnFilter.Size = new System.Drawing.Size(24, 24);
			this.btnFilter.TabIndex = 3;
			this.btnFilter.TextAlign = System.Drawing.ContentAlignment.MiddleRight;
			this.btnFilter.UseVisualStyleBackColor = false;
			this.btnFilter.Click += new System.EventHandler(this.btnFilter_Click);
			// 
			// lblFilterByLayer
			// 
			this.lblFilterByLayer.Location = new System.Drawing.Point(198, 16);
			this.lblFilterByLayer.Name = "lblFilterByLayer";
			this.lblFilterByLayer.Size = new System.Drawing.Size(52, 20);
			this.lblFilterByLayer.TabIndex = 0;
			this.lblFilterByLayer.Text = "Layer";
			this.lblFilterByLayer.TextAlign = System.Drawing.ContentAlignment.MiddleRight;
			// 
			// cboSelectCategory
			// 
			this.cboSelectCategory.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
			this.cboSelectCategory.Items.AddRange(new object[] {
																   "All",
																   "Category1",
																   "Category2"});
			this.cboSelectCategory.Location = new System.Drawing.Point(74, 16);
			this.cboSelectCategory.Name = "cboSelectCategory";
			this.cboSelectCategory.Size = new System.Drawing.Size(121, 21);
			this.cboSelectCategory.TabIndex = 0;
			// 
			// lblFilterByCategory
			// 
			this.lblFilterByCategory.Location = new System.Drawing.Point(6, 16);
			this.lblFilterByCategory.Name = "lblFilterByCategory";
			this.lblFilterByCategory.Size = new System.Drawing.Size(66, 20);
			this.lblFilterByCategory.TabIndex = 0;
			this.lblFilterByCategory.Text = "Category";
			this.lblFilterByCategory.TextAlign = System.Drawing.ContentAlignment.MiddleRight;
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
			this.btnDuplicate.TabIndex = 9;
			this.ToolTip1.SetToolTip(this.btnDuplicate, "Duplicate");
			this.btnDuplicate.UseVisualStyleBackColor = false;
			this.btnDuplicate.Click += new System.EventHandler(this.btnDuplicate_Click);
			// 
			// btnHelp
			// 
			this.btnHelp.BackColor = System.Drawing.SystemColors.Control;
			this.btnHelp.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((System.Byte)(0)));
			this.btnHelp.Image = ((System.Drawing.Image)(resources.GetObject("btnHelp.Image")));
			this.btnHelp.Location = new System.Drawing.Point(236, 32);
			this.btnHelp.Name = "btnHelp";
			this.btnHelp.Size = new System.Drawing.Size(28, 28);
			this.btnHelp.TabIndex = 13;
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
			this.btnProperties.TabIndex = 10;
			this.ToolTip1.SetToolTip(this.btnProperties, "Properties");
			this.btnProperties.UseVisualStyleBackColor = false;
			this.btnProperties.Click += new System.EventHandler(this.btnProperties_Click);
			// 
			// lnkWhatAreAttributes
			// 
			this.lnkWhatAreAttributes.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right)));
			this.lnkWhatAreAttributes.Location = new System.Drawing.Point(474, 48);
			this.lnkWhatAreAttributes.Name = "lnkWhatAreAttributes";
			this.lnkWhatAreAttributes.Size = new System.Drawing.Size(232, 12);
			this.lnkWhatAreAttributes.TabIndex = 14;
			this.lnkWhatAreAttributes.TabStop = true;
			this.lnkWhatAreAttributes.Text = "What are attributes?";
			this.lnkWhatAreAttributes.TextAlign = System.Drawing.ContentAlignment.MiddleRight;
			this.lnkWhatAreAttributes.LinkClicked += new System.Windows.Forms.LinkLabelLinkClickedEventHandler(this.lnkWhatAreAttributes_LinkClicked);
			// 
			// btnDelete
			// 
			this.btnDelete.BackColor = System.Drawing.SystemColors.Control;
			this.btnDelete.Enabled = false;
			this.btnDelete.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((System.Byte)(0)));
			this.btnDelete.Image = ((System.Drawing.Image)(resources.GetObject("btnDelete.Image")));
			this.btnDelete.Location = new System.Drawing.Point(202, 32);
			this.btnDelete.Name = "btnDelete";
			this.btnDelete.Size = new System.Drawing.Size(28, 28);
			this.btnDelete.TabIndex = 11;
			this.ToolTip1.SetToolTip(this.btnDelete, "Delete");
			this.btnDelete.UseVisualStyleBackColor = false;
			this.btnDelete.Click += new System.EventHandler(this.btnDelete_Click);
			// 
			// lblScreenTitle
			// 
			this.lblScreenTitle.Font = new System.Drawing.Font("Microsoft Sans Serif", 12F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((System.Byte)(0)));
			this.lblScreenTitle.ForeColor = System.Drawing.Color.Gray;
			this.lblScreenTitle.Location = new System.Drawing.Point(38, 6);
			this.lblScreenTitle.Name = "lblScreenTitle";
			this.lblScreenTitle.Size = new System.Drawing.Size(630, 22);
			this.lblScreenTitle.TabIndex = 0;
			this.lblScreenTitle.Text = "Attributes in [Analysis Name]";
			this.lblScreenTitle.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
			// 
			// btnNewAttribute
			// 
			this.btnNewAttribute.BackColor = System.Drawing.SystemColors.Control;
			this.btnNewAttribute.Enabled = false;
			this.btnNewAttribute.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((System.Byte)(0)));
			this.btnNewAttribute.Image = ((System.Drawing.Image)(resources.GetObject("btnNewAttribute.Image")));
			this.btnNewAttribute.Location = new System.Drawing.Point(38, 32);
			this.btnNewAttribute.Name = "btnNewAttribute";
			this.btnNewAttribute.Size = new System.Drawing.Size(28, 28);
			this.btnNewAttribute.TabIndex = 8;
			this.ToolTip1.SetToolTip(this.btnNewAttribute, "New Attribute");
			this.btnNewAttribute.UseVisualStyleBackColor = false;
			this.btnNewAttribute.Click += new System.EventHandler(this.btnNewAttribute_Click);
			// 
			// btnMedian
			// 
			this.btnMedian.BackColor = System.Drawing.SystemColors.Control;
			this.btnMedian.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((System.Byte)(0)));
			this.btnMedian.Image = ((System.Drawing.Image)(resources.GetObject("btnMedian.Image")));
			this.btnMedian.Location = new System.Drawing.Point(134, 32);
			this.btnMedian.Name = "btnMedian";
			this.btnMedian.Size = new System.Drawing.Size(28, 28);
			this.btnMedian.TabIndex = 46;
			this.ToolTip1.SetToolTip(this.btnMedian, "Create Auto-Statistics (Median)");
			this.btnMedian.UseVisualStyleBackColor = false;
			this.btnMedian.Click += new System.EventHandler(this.btnMedian_Click);
			// 
			// btnSum
			// 
			this.btnSum.BackColor = System.Drawing.SystemColors.Control;
			this.btnSum.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((System.Byte)(0)));
			this.btnSum.Image = ((System.Drawing.Image)(resources.GetObject("btnSum.Image")));
			this.btnSum.Location = new System.Drawing.Point(168, 32);
			this.btnSum.Name = "btnSum";
			this.btnSum.Size = new System.Drawing.Size(28, 28);
			this.btnSum.TabIndex = 47;
			this.ToolTip1.SetToolTip(this.btnSum, "Create Auto-Statistics (Sum)");
			this.btnSum.UseVisualStyleBackColor = false;
			this.btnSum.Click += new System.EventHandler(this.btnSum_Click);
			// 
			// pctLogo
			// 
			this.pctLogo.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right)));
			this.pctLogo.BackColor = System.Drawing.SystemColors.ControlLightLight;
			this.pctLogo.Image = ((System.Drawing.Image)(resources.GetObject("pctLogo.Image")));
			this.pctLogo.Location = new System.Drawing.Point(670, 0);
			this.pctLogo.Name = "pctLogo";
			this.pctLogo.Size = new System.Drawing.Size(45, 45);
			this.pctLogo.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage;
			this.pctLogo.TabIndex = 42;
			this.pctLogo.TabStop = false;
			// 
			// pctGridType
			// 
			this.pctGridType.Image = ((System.Drawing.Image)(resources.GetObject("pctGridType.Image")));
			this.pctGridType.Location = new System.Drawing.Point(2, 2);
			this.pctGridType.Name = "pctGridType";
			this.pctGridType.Size = new System.Drawing.Size(32, 32);
			this.pctGridType.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage;
			this.pctGridType.TabIndex = 43;
			this.pctGridType.TabStop = false;
			// 
			// pnlGrid
			// 
			this.pnlGrid.Anchor = ((System.Windows.Forms.AnchorStyles)((((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom) 
				| System.Windows.Forms.AnchorStyles.Left) 
				| System.Windows.Forms.AnchorStyles.Right)));
			this.pnlGrid.Location = new System.Drawing.Point(10, 112);
			this.pnlGrid.Name = "pnlGrid";
			this.pnlGrid.Size = new System.Drawing.Size(694, 252);
			this.pnlGrid.TabIndex = 44;
			// 
			// Status
			// 
			this.Status.Location = new System.Drawing.Point(0, 374);
			this.Status.Name = "Status";
			this.Status.Panels.AddRange(new System.Windows.Forms.StatusBarPanel[] {
																					  this.pnlItemCount});
			this.Status.ShowPanels = true;
			this.Status.Size = new System.Drawing.Size(714, 22);
			this.Status.TabIndex = 45;
			// 
			// pnlItemCount
			// 
			this.pnlItemCount.AutoSize = System.Windows.Forms.StatusBarPanelAutoSize.Spring;
			this.pnlItemCount.MinWidth = 100;
			this.pnlItemCount.Name = "pnlItemCount";
			this.pnlItemCount.Text = "0 Items";
			this.pnlItemCount.Width = 697;
			// 
			// AttributesGrid
			// 
			this.AutoScaleBaseSize = new System.Drawing.Size(5, 13);
			this.BackColor = System.Drawing.Color.WhiteSmoke;
			this.ClientSize = new System.Drawing.Size(714, 396);
			this.Controls.Add(this.btnMedian);
			this.Controls.Add(this.btnSum);
			this.Controls.Add(this.Status);
			this.Controls.Add(this.pnlGrid);
			this.Controls.Add(this.pctGridType);
			this.Controls.Add(this.lnkWhatAreAttributes);
			this.Controls.Add(this.pctLogo);
			this.Controls.Add(this.grpFilter);
			this.Controls.Add(this.btnNewAttribute);
			this.Controls.Add(this.btnDelete);
			this.Controls.Add(this.btnDuplicate);
			this.Controls.Add(this.btnHelp);
			this.Controls.Add(this.btnProperties);
			this.Controls.Add(this.lblScreenTitle);
			this.MaximizeBox = false;
			this.MinimumSize = new System.Drawing.Size(722, 250);
			this.Name = "AttributesGrid";
			this.Text = "Attributes in [Analysis Name]";
			this.Resize += new System.EventHandler(this.Base_Resize);
			this.grpFilter.ResumeLayout(false);
			((System.ComponentModel.ISupportInitialize)(this.pctLogo)).EndInit();
			((System.ComponentModel.ISupportInitialize)(this.pctGridType)).EndInit();
			((System.ComponentModel.ISupportInitialize)(this.pnlItemCount)).EndInit();
			this.ResumeLayout(false);

		}
		#endregion

		/// <summary>
		/// Finishes the designer layout at run time: it docks the grid, loads images and localized
		/// texts from resources, and replaces the designer's placeholder combo items. Layout is
		/// suspended while this runs and resumed at the end.
		/// </summary>
		private void Initialize()
		{
			SuspendLayout();
			GUIHelper.SetOwnerWindow(this,_FormsMgr.AppWindowHandle);
			this.Icon = CVResourceLoader.LoadIcon("CV.ico");
			this.BackColor=CVResourceLoader.GetColor("formbg");
			// The grid is told it holds attributes and allows multiple selection, which the delete
			// and auto-statistic actions rely on.
			_Grid.DataType=RenmeLix.Analysis.ecv_ComponentType.Attribute;
			_Grid.MultiSelect=true;
			_Grid.AllowDrop=false;
			_Grid.TabStop=true;
			_Grid.TabIndex=7;
			_Grid.Dock=DockStyle.Fill;
			pnlGrid.Controls.Add(_Grid);
			this.pctLogo.Image=CVResourceLoader.LoadBitmap("45x45.gif");
			this.pctGridType.Image=CVResourceLoader.LoadBitmap("DynamicAttributes-32.gif");
			// Titles are built from the analysis name, so Analysis must already be set.
			this.Text=CVResourceLoader.CreateString("title_attributesdash",this.Analysis.Name);
			this.lblScreenTitle.Text=CVResourceLoader.CreateString("title_attributesin",this.Analysis.Name);
			this.lblFilterByCategory.Text=CVResourceLoader.LoadString("str_category");
			this.lblFilterByLayer.Text=CVResourceLoader.LoadString("str_layer");
			this.lblFilterByType.Text=CVResourceLoader.LoadString("str_dynamic");
			this.grpFilter.Text=CVResourceLoader.LoadString("str_filterattributesby");
			this.lnkWhatAreAttributes.Text=CVResourceLoader.LoadString("str_whatareattributes");

			this.btnNewAttribute.Image=CVResourceLoader.LoadBitmap("New-16.gif");
			this.btnDuplicate.Image=CVResourceLoader.LoadBitmap("Duplicate-16.gif");
			this.btnProperties.Image=CVResourceLoader.LoadBitmap("Properties-16.gif");
			this.btnMedian.Image=CVResourceLoader.LoadBitmap("Median_new.gif");
			this.btnSum.Image=CVResourceLoader.LoadBitmap("sum.gif");
			this.btnDelete.Image=CVResourceLoader.LoadBitmap("Delete-16.gif");
			this.btnHelp.Image=CVResourceLoader.LoadBitmap("Help-16.gif");
			this.ToolTip1.SetToolTip(this.btnHelp,CVResourceLoader.LoadString("tip_help"));
			this.btnFilter.Image=CVResourceLoader.LoadBitmap("Filter-16.gif");
			this.ToolTip1.SetToolTip(this.btnFilter, CVResourceLoader.LoadString("tip_ApplyFilter"));
			
			this.ToolTip1.SetToolTip(this.btnNewAttribute, CVResourceLoader.LoadString("tip_newattribute"));
			this.ToolTip1.SetToolTip(this.btnDuplicate, CVResourceLoader.LoadString("tip_duplicate"));
			this.ToolTip1.SetToolTip(this.btnProperties, CVResourceLoader.LoadString("tip_properties"));
			this.ToolTip1.SetToolTip(this.btnMedian, CVResourceLoader.LoadString("tip_AutoMedian"));
			this.ToolTip1.SetToolTip(this.btnSum, CVResourceLoader.LoadString("tip_AutoSum"));
			this.ToolTip1.SetToolTip(this.btnDelete, CVResourceLoader.LoadString("tip_delete"));

			// The dynamic filter gets three localized entries, all, yes and no. Index 0 is the all
			// entry, which Filter treats as no filter for this column.
			this.cboSelectCalculated.Items.Clear();
			this.cboSelectCalculated.Items.Add(CVResourceLoader.LoadString("str_all"));
			this.cboSelectCalculated.Items.Add(CVResourceLoader.LoadString("str_yes"));
			this.cboSelectCalculated.Items.Add(CVResourceLoader.LoadString("str_no"));
			this.cboSelectCalculated.SelectedIndex=0;
			this.ResumeLayout();
		}

		private void LayoutControls()
		{
			
			
		}

		internal Button btnDuplicate;
		internal Button btnHelp;
		internal Button btnProperties;
		internal Button btnDelete;
		internal Label lblScreenTitle;
		internal ComboBox cboSelectLayer;
		internal Label lblFilterByLayer;
		internal GroupBox grpFilter;
		internal Button btnFilter;
		internal ComboBox cboSelectCategory;
		internal Label lblFilterByCategory;
		internal Button btnNewAttribute;
		internal ComboBox cboSelectCalculated;
		internal Label lblFilterByType;
		internal LinkLabel lnkWhatAreAttributes;
		internal PictureBox pctLogo;
		internal PictureBox pctGridType;
		internal Panel pnlGrid;
		internal StatusBarPanel pnlItemCount;
		internal ToolTip ToolTip1;
		internal StatusBar Status;
		
		// <summary>
		//  Calculates the values for automedians and adds them to the analysis as named statistics.
		// </summary>
		// <returns>ICVIndicator - the object added to analysis</returns>
		private ICVIndicator CreateAutoMedian(ICVAttribute anAttribute)
		{
			try
			{
				ArrayList alAttribute=new ArrayList();
				int iDecimals=0;
				string sAttrFormulaString=null;
				string sName=null;
				string sFormulaString=null;
				string sUnits=null;
				string sCategory=null;
				string sDescription=null;
				
				alAttribute.Add(anAttribute);
				sAttrFormulaString="["+FormulaHelper.CreateElementString(alAttribute)+"]";
				sUnits=anAttribute.Units;
				sCategory=anAttribute.Category;
				iDecimals=anAttribute.Decimals;

				sName=CVResourceLoader.CreateString("str_median",anAttribute.Name);
				sFormulaString=CVResourceLoader.CreateString("str_median_formula",sAttrFormulaString);
				sDescription=CVResourceLoader.CreateString("str_median_description",anAttribute.Name,anAttribute.Layer.Name);
				return GenerateAutoStat(sName,sFormulaString,sUnits, iDecimals, sCategory, sDescription);
			}
			catch(System.Exception e)
			{
				CVError.ShowError(this, CVResourceLoader.CreateString("err_AttributesGrid_CreateAutoAvg",anAttribute.Name), e);
			}
			return null;
		}


		///////////////////////////////////////////////////////////////////////////////
		//  Calculates the values for autoaverages and adds them to the analysis as named statistics
		//  Params:  ICVAttribute anAttr: attribute to calculate auto-statistics for
		//  Returns: new statistic - the object added to analysis
		private ICVIndicator CreateAutoMean(ICVAttribute anAttribute)
		{
			try
			{
				ArrayList alAttribute=new ArrayList();
				int iDecimals=0;
				string sAttrFormulaString=null;
				string sName=null;
				string sFormulaString=null;
				string sUnits=null;
				string sCategory=null;
				string sDescription=null;
				
				alAttribute.Add(anAttribute);
				sAttrFormulaString="["+FormulaHelper.CreateElementString(alAttribute)+"]";
				sUnits=anAttribute.Units;
				sCategory=anAttribute.Category;
				iDecimals=anAttribute.Decimals;

				sName=CVResourceLoader.CreateString("str_avg",anAttribute.Name);
				sFormulaString=CVResourceLoader.CreateString("str_avg_formula",sAttrFormulaString);
				sDescription=CVResourceLoader.CreateString("str_avg_description",anAttribute.Name,anAttribute.Layer.Name);
				return GenerateAutoStat(sName,sFormulaString,sUnits, iDecimals, sCategory, sDescription);
			}
			catch(System.Exception e)
			{
				CVError.ShowError(this, CVResourceLoader.CreateString("err_AttributesGrid_CreateAutoAvg",anAttribute.Name), e);
			}
			return null;
		}

		///////////////////////////////////////////////////////////////////////////////
		//  Params: ArrayList of ICVAttribute
		//  Returns: Chart subtitle
		private string DetermineChartSubtitle(ArrayList alAttributes)
		{
			ArrayList alLayernames=new ArrayList();

			string sChartSubtitle="";

			foreach(ICVAttribute anAttribute in alAttributes)
			{
				if(!alLayernames.Contains(anAttribute.Layer.Name))
				{
					alLayernames.Add(anAttribute.Layer.Name);
				}
			}

			if(alLayernames.Count>0)
			{
				if(alAttributes.Count==1)
				{
					//  If one attribute, name of chart will be the name of that layer
					sChartSubtitle=CVResourceLoader.CreateString("str_stat_chart",Convert.ToString(alLayernames[0]));
				}
				else if(alLayernames.Count>1)
				{
					//  If multiple attributes selected from different layers, name of the chart
					//  will be the name of the first attribute truncated with "etc..."
					sChartSubtitle=CVResourceLoader.LoadString("str_AutoStatsChart_SubTitle");
				}
				else    //  Multiple attributes, but from the same layer
				{
					sChartSubtitle=CVResourceLoader.CreateString("str_stat_chart", Convert.ToString(alLayernames[0]));
				}
			}
			return sChartSubtitle;
		}


		/// <summary>
		/// Builds one bar chart with an item per statistic and returns the chart's name. It returns
		/// an empty string when the two lists differ in length or are empty, and null after showing
		/// an error. Any chart already registered under the same title and subtitle is removed
		/// first, so the new chart takes its place. The Y axis range, units and decimals are
		/// derived from the statistics themselves.
		/// </summary>
		private string CreateAutoCharts(ArrayList alIndicators, ArrayList alAttributes, string sType, string sChartTitle)
		{
			try
			{
				Color nextcolor;

				ArrayList alDecimals=new ArrayList();
				ArrayList alLayernames=new ArrayList();
				ArrayList alUnits=new ArrayList();
				bool bGradientFill=true;
				double dMinimum=0.0;
				double dMaximum=0.0;
				double dTmpMin=0.0;
				double dTmpMax=0.0;
				
				int iCount=0;
				int iMaxDec=0;
				int iPattern=-1;
				ICVChart chtAutoStats=null;
				string sCommonUnits=null;
				string sChartName=null;
				string sDescription=null;
				string sLayersClause=null;

				// alIndicators and alAttributes are parallel lists built by RunAutoStats, one
				// statistic per attribute, so differing counts mean the input is inconsistent.
				if(alIndicators.Count!=alAttributes.Count || alIndicators.Count<=0)
				{
					return "";
				}

				//  Create the unique list of layers for this set of indicators
				foreach(ICVAttribute anAttribute in alAttributes)
				{
					if(!alLayernames.Contains(anAttribute.Layer.Name))
					{
						alLayernames.Add(anAttribute.Layer.Name);
					}
				}

				if(alLayernames.Count<=0)
				{
					return "";
				}

				// Quotes each distinct layer name and separates them with commas. Example: layers
				// A and B give 'A', 'B'; after A the counter is 1 and less than 2, so a comma is
				// added; after B it is 2, so nothing is added.
				iCount=0;
				sLayersClause="";
				foreach(string sLayerName in alLayernames)
				{
					sLayersClause+="'"+sLayerName+"'";
					iCount++;
					if(alLayernames.Count>1 && iCount<alLayernames.Count)
					{
						sLayersClause+=", ";
					}
				}
				sDescription=CVResourceLoader.CreateString("str_AutoStatsChart_Description",sType,sLayersClause);
			
				if(alAttributes.Count==1)
				{
					//  If one attribute, name of chart will be the name of that layer
					sChartName=CVResourceLoader.CreateString("str_stat_chart",Convert.ToString(alLayernames[0]));
				}
				else if(alLayernames.Count>1)
				{
					//  If multiple attributes selected from different layers, name of the chart
					//  will be the name of the first attribute truncated with "etc..."
					sChartName=CVResourceLoader.LoadString("str_AutoStatsChart_SubTitle");
				}
				else    //  Multiple attributes, but from the same layer
				{
					sChartName =CVResourceLoader.CreateString("str_stat_chart", Convert.ToString(alLayernames[0]));
				}
				// Cleaned as GetValidName cleaned it for the prompt, so the chart gets the name the user
				// was offered.
				sChartName=this.Analysis.GetCleanName(sChartName);

				string sName=this.Analysis.Charts.GetName(sChartTitle,sChartName);

				if(this.Analysis.Charts.Contains(sName))
				{
					this.Analysis.Charts.Remove(sName);
				}

				// Both bounds start at zero and can only move outward, so the axis always includes
				// zero. Example: values from 5 to 40 give an axis from 0 to 40.
				dMinimum=0.0;
				dMaximum=0.0;

				foreach(ICVIndicator anIndicator in alIndicators)
				{
					if(!alUnits.Contains(anIndicator.Units))
					{
						alUnits.Add(anIndicator.Units);
					}
					if(!alDecimals.Contains(anIndicator.Decimals))
					{
						alDecimals.Add(anIndicator.Decimals);
					}

					dTmpMin=GUIHelper.GetElementMin(anIndicator);
					dTmpMax=GUIHelper.GetElementMax(anIndicator);

					if(dTmpMin<dMinimum)
					{
						dMinimum=dTmpMin;
					}
					if(dTmpMax>dMaximum)
					{
						dMaximum=dTmpMax;
					}
				}

				// Units are kept only when exactly one distinct non-blank unit exists. Example:
				// units m and blank give m; units m and ft give blank, so the axis is left
				// unlabeled.
				iCount=0;
				sCommonUnits="";
				foreach(string sTmp in alUnits)
				{
					if(sTmp.Trim()!="")
					{
						iCount++;
						sCommonUnits=sTmp;
					}
				}

				if(iCount>1)
				{
					sCommonUnits="";
				}
        
				// The chart shows values with the largest decimal count among the statistics, so
				// none loses precision.
				iMaxDec=0;
        
				foreach(int iTmp in alDecimals)
				{
					if(iTmp>iMaxDec)
					{
						iMaxDec=iTmp;
					}
				}

				chtAutoStats = this.Analysis.Charts.NewChart(sChartTitle, sChartName, ecv_ChartType.Bar);
				chtAutoStats.YLabel = sCommonUnits;
				// A legend is needed only when there are several bars to tell apart.
				if(alIndicators.Count==1)
				{
					chtAutoStats.ShowLegend=false;
				}
				else
				{
					chtAutoStats.ShowLegend=true;
				}
				chtAutoStats.ShowValues = true;
				chtAutoStats.Chart3D = false;
				chtAutoStats.YShowGrid=true;
				chtAutoStats.Description=sDescription;
				chtAutoStats.Decimals=iMaxDec;
				chtAutoStats.YMin=dMinimum;
				chtAutoStats.YMax=dMaximum;
				// The step is derived from the axis span, which is never negative because the
				// bounds were widened from zero.
				chtAutoStats.YStep=GetYStep(chtAutoStats.YMax-chtAutoStats.YMin);
	         
				foreach(ICVIndicator anIndicator in alIndicators)
				{
					// Each colour comes from the chart's colour scheme, indexed by the number of
					// items already added, so items get successive scheme colours.
					nextcolor=GUIHelper.GetColorScheme(chtAutoStats).GetColor(chtAutoStats.Items.Count);
					chtAutoStats.NewItem(anIndicator, nextcolor);
				}

				foreach(ICVChartItem chtitem in chtAutoStats.Items) 
				{
					chtitem.IsGradientFill=bGradientFill;
					chtitem.ItemPattern=iPattern;
					chtitem.Label=chtitem.Element.Name;
				}
				// Announcing the new chart lets open views pick it up.
				this.Analysis.RaiseComponentChanged(new RenmeLix.Analysis.ComponentEventArgs(chtAutoStats));
				return chtAutoStats.Name;  //  return name of chart
			}
			catch(Exception e)
			{
				CVError.ShowError(_FormsMgr.AppWindow,CVResourceLoader.CreateString("err_EditCalculatedAttribute_GenerateChart"),e);
				return null;
			}     
      		
		}

		///////////////////////////////////////////////////////////////////////////////
		//  Calculates the values for autosums and adds them to the analysis as named statistics
		//  Params: ICVAttribute anAttribute - attribute to calculate autostats for
		//  Returns: new statistic - the object added to analysis
		private ICVIndicator CreateAutoSum(ICVAttribute anAttribute)
		{
			try
			{
				ArrayList alAttribute=new ArrayList();
				int iDecimals=0;
				string sAttrFormulaString=null;
				string sName=null;
				string sFormulaString=null;
				string sUnits=null;
				string sCategory=null;
				string sDescription=null;
				
				alAttribute.Add(anAttribute);
				sAttrFormulaString="["+FormulaHelper.CreateElementString(alAttribute)+"]";
				sUnits=anAttribute.Units;
				sCategory=anAttribute.Category;
				iDecimals=anAttribute.Decimals;

				sName=CVResourceLoader.CreateString("str_sum",anAttribute.Name);
				sFormulaString=CVResourceLoader.CreateString("str_sum_formula",sAttrFormulaString);
				sDescription=CVResourceLoader.CreateString("str_sum_description",anAttribute.Name,anAttribute.Layer.Name);
				return GenerateAutoStat(sName,sFormulaString,sUnits, iDecimals, sCategory, sDescription);
			}
			catch(System.Exception e)
			{
				CVError.ShowError(this,CVResourceLoader.CreateString("err_AttributesGrid_CreateAutoSum",anAttribute.Name), e);
			}
			return null;
		}

		///////////////////////////////////////////////////////////////////////////////
		//  Determines whether New, Properties, and Delete buttons are enabled
		//  Params: nothing
		//  Returns: nothing

		private void EnableButtons()
		{
			// Duplicate and Properties need exactly one selected row; Duplicate and New also need
			// AllowNewAttribute to be true for the analysis.
			bool bEnable=false;
			bEnable=(_Grid.SelectedItems.Count==1);
			btnDuplicate.Enabled=bEnable && AllowNewAttribute(this.Analysis);
			btnProperties.Enabled=bEnable;
			btnNewAttribute.Enabled=AllowNewAttribute(this.Analysis);

			// Delete is disabled while the analysis is being edited; otherwise it is enabled if
			// any selected item passes CanDeleteAttribute, even when others do not.
			if(Analysis.IsEditing)
			{
				bEnable=false;
			}
			else
			{
				bEnable=false;
				foreach(object item in _Grid.SelectedItems)
				{
					ICVAttribute attr=item as ICVAttribute;
					if(AttributesGrid.CanDeleteAttribute(attr))
					{
						bEnable=true;
						break;
					}
				}
			}
			btnDelete.Enabled=bEnable;

			// Median and Sum are enabled when at least one selected attribute is not a blob, date
			// or string, the same test RunAutoStats uses to pick attributes.
			bEnable=false;
			foreach(ICVAttribute attr in _Grid.SelectedItems)
			{
				if(attr.DataType!=ecv_FieldType.Blob &&
					attr.DataType!=ecv_FieldType.Date &&
					attr.DataType!=ecv_FieldType.String)
				{
					bEnable=true;
					break;
				}
			}
			btnMedian.Enabled=bEnable;
			btnSum.Enabled=bEnable;
		}

		/// <summary>
		/// Saves the current filter choices with the window state, then filters the grid by each
		/// combo whose selection is past the first (all) entry, and refreshes the buttons. Example:
		/// category Roads with dynamic and layer both on all filters only on the category field.
		/// The field and term lists are built in parallel, so the Nth field is matched with the Nth
		/// term.
		/// </summary>
		private void Filter()
		{
			IDictionary dicProperties=null;

			//  Preserve filter settings
			dicProperties=GUIHelper.LoadWindowState(Name,this.Analysis);
			if(!this._bIgnoreCatChange)
			{
				dicProperties["FilterCategory"]=cboSelectCategory.Text;
			}
			if(!this._bIgnoreLayerChange)
			{
				dicProperties["FilterLayer"]=cboSelectLayer.Text;
			}
			dicProperties["FilterCalculated"]=cboSelectCalculated.Text;
			GUIHelper.SaveWindowState(Name,this.Analysis,dicProperties);
      
			// The wait cursor covers the grid filtering, which can take a while for large
			// attribute lists.
			System.Windows.Forms.Cursor.Current=System.Windows.Forms.Cursors.WaitCursor;
			_Grid.ClearItemFilter();
			ArrayList alFilterFields=new ArrayList();
			ArrayList alFilterTerms=new ArrayList();
			if(cboSelectCategory.SelectedIndex>0)
			{
				alFilterFields.Add(CVGridControlField.Category);
				alFilterTerms.Add(cboSelectCategory.Text);
			}
			if(cboSelectCalculated.SelectedIndex>0)
			{
				alFilterFields.Add(CVGridControlField.Dynamic);
				alFilterTerms.Add(cboSelectCalculated.Text);
			}
			if(cboSelectLayer.SelectedIndex>0)
			{
				alFilterFields.Add(CVGridControlField.Layer);
				alFilterTerms.Add(cboSelectLayer.Text);
			}

			_Grid.FilterItems((CVGridControlField[])alFilterFields.ToArray(typeof(CVGridControlField)),(string[])alFilterTerms.ToArray(typeof(string)));
			System.Windows.Forms.Cursor.Current=System.Windows.Forms.Cursors.Default;
			EnableButtons();
		}

		/// <summary>
		/// Creates a statistic that always runs its formula. The formula text, units and decimals
		/// are set before LinkFormula, and the change is raised last so listeners see the finished
		/// statistic.
		/// </summary>
		private ICVIndicator GenerateAutoStat(string sName, string sFormulaString,string sUnits, int iDecimals, string sCategory, string sDescription)
		{
			ICVIndicator newStat=null;

			newStat=this.Analysis.Indicators.NewIndicator(sName,sCategory,sDescription);
			newStat.FormulaConditions=ecv_FormulaExecutionCondition.AlwaysExecute;
			newStat.SetFormulaString(sFormulaString,true);
			newStat.Units=sUnits;
			newStat.Decimals=iDecimals;
			newStat.LinkFormula();
			Analysis.RaiseComponentChanged(new RenmeLix.Analysis.ComponentEventArgs(newStat));
			return newStat;
		}

		///////////////////////////////////////////////////////////////////////////////
		//  Gets chart increment for the given value, ensures that not more than 4 or 5
		//  increments will be used in the chart
		//  Params: dValue - the number used to generate an increment (Ymax-Ymin)
		//  Returns: double increment based on dValue
		private double GetYStep(double theValue)
		{
			try
			{
				double pow10=0;
				double curval=0;
				double newincrement=0;
				int thepow=0;
                
				curval=theValue;
				thepow=0;
				pow10=1;
				while(curval>=1)
				{
					thepow++;
					pow10=System.Math.Pow(10,thepow);
					curval=theValue/pow10;
				}
				newincrement=Convert.ToDouble(Convert.ToInt32((curval+0.01)*10));
				if(newincrement==0)
				{
					newincrement=theValue;
				}
				else
				{
					newincrement=newincrement*pow10/10;
				}
				return newincrement/5;
			}  //  end try
			catch(System.Exception e)
			{
				CVError.ShowError(this,CVResourceLoader.CreateString("err_EditCalculatedAttribute_GetYStep",Convert.ToString(theValue)),e);
				return 0;
			}
		}

		private void OnClose()
		{
			Close();
		}

		private void OnHelp(int iTopic)
		{
			CVHtmlHelper.DisplayTopic(iTopic);
		}

		/// <summary>
		/// Rebuilds the category combo from the analysis, with the localized all entry first, and
		/// reselects the category that was selected before if it still exists, otherwise the first
		/// entry.
		/// </summary>
		private void PopulateCategories()
		{
			string selCategory=null;
			int iIndex=0;
			if(cboSelectCategory.SelectedIndex!=-1)
			{
				selCategory=cboSelectCategory.Text;
			}
			else
			{
				selCategory="";
			}
			// Raises _bIgnoreCatChange while Items.Clear and the new SelectedIndex run, and lowers
			// it once the list is rebuilt.
			_bIgnoreCatChange=true;
			cboSelectCategory.Items.Clear();
			cboSelectCategory.Items.Add(CVResourceLoader.LoadString("str_all"));
			foreach(string catName in this.Analysis.Categories.CategoryNames)
			{
				cboSelectCategory.Items.Add(catName);
				if (catName==selCategory)
					iIndex=cboSelectCategory.Items.Count-1;
			}
			cboSelectCategory.SelectedIndex=iIndex;
			_bIgnoreCatChange=false;
		}

		/// <summary>
		/// Rebuilds the layer combo through GUIHelper and reselects the previous layer by its text
		/// when that text is still in the list, otherwise index 0.
		/// </summary>
		private void PopulateLayers()
		{
			string selLayer=null;
			int iIndex=0;
			if(cboSelectLayer.SelectedIndex!=-1)
			{
				selLayer=cboSelectLayer.Text;
			}
			else
			{
				selLayer="";
			}
			this._bIgnoreLayerChange=true;
			GUIHelper.PopulateFilterCombobox(cboSelectLayer,this.Analysis.Layers,null);
			if(selLayer!="" && cboSelectLayer.Items.Contains(selLayer))
			{
				iIndex=cboSelectLayer.Items.IndexOf(selLayer);
			}
			cboSelectLayer.SelectedIndex=iIndex;
			this._bIgnoreLayerChange=false;
		}

		/// <summary>
		/// Runs the median or sum workflow on the selected attributes. It keeps only those that are
		/// not blob, date or string, proposes a chart title, and asks the user for it in an input
		/// box, repeating while the title is blank or already used. Unless the user cancels, one
		/// statistic per kept attribute is created, and the chart is built only if bCreateChart
		/// stayed true. sType selects the statistic and title, and sMessageType is the resource key
		/// used to name each statistic.
		/// </summary>
		private void RunAutoStats(string sType, string sMessageType)
		{
			try
			{
				ArrayList alSelected=new ArrayList();
				ArrayList alIndicators=new ArrayList();
				ICVAttribute anAttribute=null;
				bool bCancel=false;
				bool bCreateChart=true;  //  user can enter a chart name, or create it automatically if user doesn't specify name
				//  Chart is created if there is only one stat in list and user has not specified chart name
				string sChartTitle=null;
				string sChartSubtitle="";
				string sOriginalDefaulttitle="";
				string sMessageString="";

				foreach (object item in _Grid.SelectedItems)
				{
					anAttribute=item as ICVAttribute;
					if(anAttribute.DataType!=ecv_FieldType.Blob &&
						anAttribute.DataType!=ecv_FieldType.Date &&
						anAttribute.DataType!=ecv_FieldType.String)
					{
						alSelected.Add(anAttribute);
					}
				}

				if(alSelected.Count>0)
				{
					// Builds an indented list of the statistics to be created, one line per
					// attribute, for the prompt text.
					sMessageString=System.Environment.NewLine+System.Environment.NewLine;
					foreach(ICVAttribute anAttr in alSelected)
					{
						sMessageString+="     "+CVResourceLoader.CreateString(sMessageType,anAttr.Name)+System.Environment.NewLine;
					}
					sMessageString+=System.Environment.NewLine;

					sChartSubtitle=DetermineChartSubtitle(alSelected);
					// With one attribute the title defaults to the statistic's own name made
					// unique among statistics; with several it comes from a fixed median or sum
					// title. In both cases the chart collection adjusts title and subtitle to an
					// unused pair.
					if(alSelected.Count==1)
					{
						sChartTitle=this.Analysis.Indicators.GetValidName(CVResourceLoader.CreateString(sMessageType,((ICVAttribute)alSelected[0]).Name));
						this.Analysis.Charts.GetValidName(ref sChartTitle,ref sChartSubtitle);
					}
					else
					{
						switch(sType)
						{
							case "Median":
								sChartTitle=CVResourceLoader.LoadString("str_AutoStatsChart_MedianTitle");
								break;
							case "Sum":
								sChartTitle=CVResourceLoader.LoadString("str_AutoStatsChart_SumTitle");
								break;
						}
						this.Analysis.Charts.GetValidName(ref sChartTitle,ref sChartSubtitle);
					}

					/****** Show chart dialog with message and title ******/
					sOriginalDefaulttitle=sChartTitle;
					sChartTitle=RenmeLix.BasicUI.InputBox.Show(this._FormsMgr.AppWindow,
						CVResourceLoader.CreateString("title_AutoStats_Prompt",sType),
						CVResourceLoader.CreateString("msg_AutoStats_Prompt",sMessageString,System.Environment.NewLine),
						sChartTitle,
						50);    //  Default to auto-name of stat
					// The input box reports cancellation by returning the str_CANCELLED text, so a
					// title equal to that text counts as cancel.
					if(sChartTitle==CVResourceLoader.LoadString("str_CANCELLED"))
					{
						bCancel=true;   //  User cancelled the control
					}
					else
					{
						if(sChartTitle.Trim()=="")
						{
							//  Confirm whether user would like to assign an empty title
							if(RenmeLix.BasicUI.MessageBox.Show(this._FormsMgr.AppWindow,
								CVResourceLoader.CreateString("msg_NoChartTitle",System.Environment.NewLine),
								CVResourceLoader.LoadString("title_NoChartTitle"),
								MessageBoxButtons.YesNo,
								MessageBoxIcon.Question,
								MessageBoxDefaultButton.Button2,
								null,
								400,
								true)!=DialogResult.Yes)
							{
								// When the user declines a blank title, statistics are still
								// created below; only the chart is skipped.
								bCreateChart=false;  //  User wanted to re-enter a name
							}
						}

						if(bCreateChart)
						{
							string sTmpname=this.Analysis.Charts.GetName(sChartTitle,sChartSubtitle);
							//  If user did not specify a chart name,or if there was already a chart with that name...
							while(sChartTitle.Trim()=="" || this.Analysis.Charts.Contains(sTmpname) )
							{
								if(sChartTitle!="")
								{
									//  Let the user know that the title they entered is invalid, and ask them to specify a new one.
									RenmeLix.BasicUI.MessageBox.Show(this._FormsMgr.AppWindow,
										CVResourceLoader.CreateString("msg_invalidchartname",sChartTitle),
										CVResourceLoader.LoadString("title_invalidchartname"),
										MessageBoxButtons.OK,
										MessageBoxIcon.Asterisk);
								}
								// A blank answer falls back to the last proposed title; a rejected
								// non-blank one becomes the new base, so the next suggestion
								// derives from what the user typed.
								if(sChartTitle.Trim()=="")
								{
									sChartTitle=sOriginalDefaulttitle;
								}
								else
								{
									sOriginalDefaulttitle=sChartTitle;
								}
								// GetValidName works on a copy so the suggestion offered is a free
								// name.
								string sAutoname=sChartTitle;

								this.Analysis.Charts.GetValidName(ref sAutoname,ref sChartSubtitle);

								sChartTitle=RenmeLix.BasicUI.InputBox.Show(this._FormsMgr.AppWindow,
									CVResourceLoader.CreateString("title_AutoStats_Prompt",sType),
									CVResourceLoader.CreateString("msg_AutoStats_Prompt",sMessageString,System.Environment.NewLine),
									sAutoname,
									50);    //  Default to auto-name of stat

								if(sChartTitle==CVResourceLoader.LoadString("str_CANCELLED"))
								{
									bCancel=true;   //  User cancelled the control
									break;
								}
								if(sChartTitle=="")
								{
									//  Confirm whether user would like to assign an empty title
									if(RenmeLix.BasicUI.MessageBox.Show(this._FormsMgr.AppWindow,
										CVResourceLoader.CreateString("msg_NoChartTitle",System.Environment.NewLine),
										CVResourceLoader.LoadString("title_NoChartTitle"),
										MessageBoxButtons.YesNo,
										MessageBoxIcon.Question,
										MessageBoxDefaultButton.Button2,
										null,
										400,
										true)!=DialogResult.Yes)
									{
										bCreateChart=false;  //  User chose not to assign an empty title, they wanted to re-enter a name
										break;
									}
								}
								sTmpname=this.Analysis.Charts.GetName(sChartTitle,sChartSubtitle);
							}  //  end while loop
						}
					}

					if(!bCancel)
					{
						// Each statistic is appended in the order of alSelected, keeping the two
						// lists parallel for CreateAutoCharts.
						foreach (ICVAttribute attribute in alSelected)
						{
							anAttribute=attribute;
							switch(sType)
							{
								case "Median":
									alIndicators.Add(CreateAutoMedian(attribute));
									break;
								case "Sum":
									alIndicators.Add(CreateAutoSum(attribute));
									break;
							}
						}
						if(bCreateChart)
						{
							//  If user specified a title or if name was automatically generated, create chart
							CreateAutoCharts(alIndicators,alSelected,sType,sChartTitle);
						}
					}
				}  // If(alSelected.Count>0)
				else
				{
					// Shown when none of the selected attributes is of a type that can be
					// summarized.
					RenmeLix.BasicUI.MessageBox.Show(this._FormsMgr.AppWindow,
						CVResourceLoader.LoadString("msg_AutoStats_Incomplete"),
						CVResourceLoader.CreateString("title_AutoStats_Incomplete",System.Environment.NewLine),
						MessageBoxButtons.OK,
						MessageBoxIcon.Asterisk);
				}
			}
			catch(System.Exception e)
			{
				CVError.ShowError(this._FormsMgr.AppWindow,CVResourceLoader.LoadString("err_AttributesGrid_RunAutoStats"),e);
			}
			}

		private void WhatAreAttributes()
		{
			OnHelp(CVHtmlHelper.Creating_a_new_attribute);
		}

		///////////////////////////////////////////////////////////////////////////////
		//
		//  Static methods
		//
		///////////////////////////////////////////////////////////////////////////////
    
		///////////////////////////////////////////////////////////////////////////////
		//  Determines whether the user can add attributes
		//  Params: ICVAnalysis - the analysis
		//  Returns: true if some layer's data source can take new attributes
		public static bool AllowNewAttribute(ICVAnalysis analysis)
		{
			if(analysis.IsEditing)
			{
				return false;
			}
			foreach(ICVLayer aTmpLayer in analysis.Layers)
			{
				if(aTmpLayer.SourceProps!=null)
				{
					if(aTmpLayer.SourceType==ecv_DatasetType.FeatureClass ||
						aTmpLayer.SourceType==ecv_DatasetType.TableClass)
					{
						if(aTmpLayer.SourceProps.WorkspaceProperties.Type!=ecv_WorkspaceType.SDE)
						{
							return true;
						}
					}
				}
			}
			return false;
		}

		/// <summary>
		/// Opens the attribute editor for a new attribute with layer change allowed; the shorter
		/// overloads pass empty strings for the layer and category.
		/// </summary>
		public static void NewAttribute(ICVFormsManager formsmgr, string sLayerName,string sDefaultCategory)
		{
			NewAttribute(formsmgr,sLayerName,sDefaultCategory,true);
		}
		
		public static void NewAttribute(ICVFormsManager formsmgr, string sLayerName)
		{
			NewAttribute(formsmgr,sLayerName,"",true);
		}

		public static void NewAttribute(ICVFormsManager formsmgr)
		{
			NewAttribute(formsmgr,"","",true);
		}

		/// <summary>
		/// Opens the editor in new-element mode as a modal dialog owned by the application window,
		/// preset to the given layer and category.
		/// </summary>
		public static void NewAttribute(ICVFormsManager formsmgr, string sLayerName,string sDefaultCategory,bool bAllowLayerChange)
		{
			EditCalculatedAttribute aForm =new EditCalculatedAttribute(formsmgr);
			aForm.Mode=EditElementMode.NewElement;
			aForm.LayerName=sLayerName;
			aForm.DefaultCategory=sDefaultCategory;
			aForm.AllowLayerChange=bAllowLayerChange;
			aForm.ShowDialog(formsmgr.AppWindow);
		}

		/// <summary>
		/// Opens the editor in new-element mode seeded from an existing attribute, with an initial
		/// name that GetValidName derives from the original so it is free within the layer. Errors
		/// are shown with their stack trace and not rethrown.
		/// </summary>
		public static void DuplicateAttribute(ICVAttribute fromAttr,ICVFormsManager formsmgr)
		{
			try
			{
				string sName=null;
				EditCalculatedAttribute aForm = new EditCalculatedAttribute(formsmgr);
				sName=fromAttr.Layer.Attributes.GetValidName(fromAttr.Name);
				aForm.Mode=EditElementMode.NewElement;
				aForm.Attribute=fromAttr;
				aForm.InitialName=sName;
				aForm.ShowDialog(formsmgr.AppWindow);
			}
			catch(Exception e)
			{
				RenmeLix.BasicUI.MessageBox.Show(formsmgr.AppWindow, e.Message, "Error Creating Attribute", System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Exclamation, System.Windows.Forms.MessageBoxDefaultButton.Button1, e.StackTrace, 400, true);
			}
		}
    
		/// <summary>
		/// Looks the attribute up by layer and name; an AnalysisException from the lookup is
		/// reported as an attribute that no longer exists, and nothing is opened.
		/// </summary>
		public static void DuplicateAttribute(ICVFormsManager formsmgr, string sName, string sLayerName)
		{
			ICVAttribute anAttr=null;
			try 
			{
				anAttr=formsmgr.Analysis.Layers[sLayerName].Attributes[sName];
			}
			catch(AnalysisException)
			{
				RenmeLix.BasicUI.MessageBox.Show(formsmgr.AppWindow,CVResourceLoader.LoadString("msg_attributedeleted"),CVResourceLoader.LoadString("title_attributedeleted"),System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Exclamation);
				return;
			}
			DuplicateAttribute(anAttr,formsmgr);
		}

		/// <summary>
		/// Deletes one attribute after confirmation. It refuses attributes that CanDeleteAttribute
		/// rejects, and when other components depend on the attribute it lists them under a details
		/// section of a yes/no box. The actual delete goes through the layer found by name in the
		/// attribute's analysis.
		/// </summary>
		public static void DeleteAttribute(ICVAttribute attr)
		{
			bool bAssociations=false;
			string sConnectionMessage="";
			bool bDelete=false;
			System.Collections.ArrayList alLinked=null;
			string sAttrName=null;
			string sLayerName=null;
			sAttrName=attr.Name;
			sLayerName=attr.Layer.Name;

			/****** Make sure we can delete it first ******/
			if(!CanDeleteAttribute(attr))
			{
			  RenmeLix.BasicUI.MessageBox.Show(attr.Analysis.Application.FormsManager.AppWindow,
				"Cannot delete attribute '"+sAttrName+"' in layer '"+sLayerName+"'",
				"Delete Attribute",
				System.Windows.Forms.MessageBoxButtons.OK,
				System.Windows.Forms.MessageBoxIcon.Asterisk);
				return;
			}

			/****** Check to see if the attribute is used by other components and display a different ******/
			/****** Message if so ******/
			alLinked=attr.GetLinked(ecv_LinkType.Dependents, null).GetComponentList();
			if(alLinked.Count>0)
			{
				sConnectionMessage=CVResourceLoader.LoadString("str_attributedependencies")+Environment.NewLine;
				foreach(ICVAnalysisComponent comp in alLinked)
				{
					sConnectionMessage+=GUIHelper.GetFQElementName(comp)+Environment.NewLine;
				}
				bAssociations=true;
			}

			if(bAssociations)
			{
				RenmeLix.BasicUI.MessageBox aBox=new RenmeLix.BasicUI.MessageBox();
				aBox.AddButton(CVResourceLoader.LoadString("str_yes"),(int)DialogResult.Yes,false,false);
				aBox.AddButton(CVResourceLoader.LoadString("str_no"),(int)DialogResult.No,false,true);
				aBox.DetailsCaption=CVResourceLoader.LoadString("str_viewdependencies");
				aBox.Message=CVResourceLoader.CreateString("msg_attributehasdependencies",sAttrName,sLayerName);
				aBox.Text=CVResourceLoader.LoadString("title_confirmdelete");
				aBox.Details=sConnectionMessage;
				aBox.LeftAlign=true;
				aBox.ForceWidth=400;
				bDelete=((int)DialogResult.Yes==aBox.Display(attr.Analysis.Application.FormsManager.AppWindow));
			}
			else
			{
				if(RenmeLix.BasicUI.MessageBox.Show(attr.Analysis.Application.FormsManager.AppWindow,
					CVResourceLoader.CreateString("msg_confirmattributedelete",sAttrName,sLayerName),
					CVResourceLoader.LoadString("title_confirmdelete"),
					System.Windows.Forms.MessageBoxButtons.YesNo,
					System.Windows.Forms.MessageBoxIcon.Question)==DialogResult.Yes)
				{
				bDelete=true;
				}
			}             
			// The application window is brought to the front after the dialog, whether or not the
			// user confirmed.
			GUIHelper.SetArcMapForeground();
			/****** Delete if the user wants to ******/
			if(bDelete)
			{
				attr.Analysis.Layers[sLayerName].Attributes.DeleteAttribute(attr);
			}   
		}

		/// <summary>
		/// Resolves the attribute by layer and name and passes it on; unlike the editor overloads,
		/// a failing lookup is not caught here.
		/// </summary>
		public static void DeleteAttribute(ICVAnalysis analysis, string sName, string sLayerName)
		{
			DeleteAttribute(analysis.Layers[sLayerName].Attributes[sName]);
		}

		public static void EditAttribute(ICVAttribute Attribute, ICVFormsManager FormsMgr)
		{
			EditAttribute(Attribute,FormsMgr,false);
		}
        
		/// <summary>
		/// Opens the editor for an existing attribute; bEditFormula is passed as the initial
		/// formula-edit flag. Exceptions from the dialog are shown with the stack trace and not
		/// rethrown.
		/// </summary>
		public static void EditAttribute(ICVAttribute Attribute, ICVFormsManager FormsMgr, bool bEditFormula)
		{
			EditCalculatedAttribute aForm = new EditCalculatedAttribute(FormsMgr);
			aForm.Attribute=Attribute;
			aForm.InitialEditFormula=bEditFormula;
			try
			{
				aForm.ShowDialog(FormsMgr.AppWindow);
			}
			catch(Exception e)
			{
				RenmeLix.BasicUI.MessageBox.Show(FormsMgr.AppWindow, e.Message, "Error", System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Hand, System.Windows.Forms.MessageBoxDefaultButton.Button1, e.StackTrace, 400);
			}
		}

		public static void EditAttribute(ICVFormsManager formsmgr, string sName, string sLayerName)
		{
			EditAttribute(formsmgr,sName,sLayerName,false);
		}
     
		/// <summary>
		/// Looks the attribute up by layer and name, reports an AnalysisException as a deleted
		/// attribute, and otherwise opens the editor.
		/// </summary>
		public static void EditAttribute(ICVFormsManager formsmgr, string sName, string sLayerName, bool bEditFormula)
		{
			ICVAttribute anAttribute=null;
			try 
			{
				anAttribute=formsmgr.Analysis.Layers[sLayerName].Attributes[sName];
			}
			catch(AnalysisException)
			{
				RenmeLix.BasicUI.MessageBox.Show(formsmgr.AppWindow,
					CVResourceLoader.LoadString("msg_attributedeleted"),
					CVResourceLoader.LoadString("title_attributedeleted"),
					System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Exclamation);
				return;
			}
			if(anAttribute!=null)
			{
				EditAttribute(anAttribute,formsmgr,bEditFormula);
			}
		}

		/// <summary>
		/// Returns false for null, while the analysis is being edited, when CanModifyAttribute
		/// fails, or for required fields. Otherwise it returns true only for editable date, double,
		/// integer, single, small-integer or string fields, except a field named SCENARIO on a
		/// dynamic layer.
		/// </summary>
		public static bool CanDeleteAttribute(ICVAttribute attribute)
		{
			if(attribute==null)
			{
				return false;
			}
			if(attribute.Analysis.IsEditing)
			{
				return false;
			}
			if(!CanModifyAttribute(attribute))
			{
				return false;
			}
			if(attribute.FieldProps.Required)
			{
				return false;
			}
			if(attribute.FieldProps.DataType==ecv_FieldType.Date ||
				attribute.FieldProps.DataType==ecv_FieldType.Double ||
				attribute.FieldProps.DataType==ecv_FieldType.Integer ||
				attribute.FieldProps.DataType==ecv_FieldType.Single ||
				attribute.FieldProps.DataType==ecv_FieldType.SmallInteger ||
				attribute.FieldProps.DataType==ecv_FieldType.String)
			{
				if(attribute.FieldProps.Editable)
				{
					if(!(attribute.Name=="SCENARIO" && attribute.Layer.IsDynamic))
					{
						return true;
					}
				}
			}
			return false;
		}

		/// <summary>
		/// Requires a valid layer and an editable field, rejects AGS workspaces and service layers,
		/// and accepts only feature-class and table sources.
		/// </summary>
		public static bool CanModifyAttribute(ICVAttribute attribute)
		{
			if(!attribute.Layer.IsValid)
			{
				return false;
			}
			if(!attribute.FieldProps.Editable)
			{
				return false;
			}
			// Any exception while reading the workspace, such as a null SourceProps, is swallowed,
			// and the decision falls through to the source-type test.
			try
			{
				if(attribute.Layer.SourceProps.WorkspaceProperties.Type==ecv_WorkspaceType.AGS || RenmeLix.Analysis.ArcHelper.IsServiceLayer(attribute.Layer))
				{
					return false;
				}
			}
			catch{}
			if (attribute.Layer.SourceType==ecv_DatasetType.FeatureClass ||
				attribute.Layer.SourceType==ecv_DatasetType.TableClass)
			{
				return true;
			}
			return false;
		}

		/// <summary>
		/// Returns true only for editable double, integer, single, small-integer or string fields
		/// that are not named SCENARIO, on a valid dynamic layer; unlike CanDeleteAttribute, date
		/// fields are excluded.
		/// </summary>
		public static bool CanEditFormula(ICVAttribute attribute)
		{
			if(!attribute.Layer.IsDynamic)
			{
				return false;
			}
			if(!attribute.Layer.IsValid)
			{
				return false;
			}
			if(attribute.FieldProps.DataType==ecv_FieldType.Double ||
				attribute.FieldProps.DataType==ecv_FieldType.Integer ||
				attribute.FieldProps.DataType==ecv_FieldType.Single ||
				attribute.FieldProps.DataType==ecv_FieldType.SmallInteger ||
				attribute.FieldProps.DataType==ecv_FieldType.String)
			{
				if(attribute.Name!="SCENARIO")
				{
					if(attribute.FieldProps.Editable)
					{
						return true;
					}
				}
			}
			return false;
		}

		///////////////////////////////////////////////////////////////////////////////
		//
		//  EVENT HANDLERS
		//
		///////////////////////////////////////////////////////////////////////////////

		protected override void OnClosed(EventArgs e)
		{
			base.OnClosed (e);
		}

		protected override void OnClosing(CancelEventArgs e)
		{
			// The owner link is cleared before the base closing logic runs.
			GUIHelper.ClearOwner(this);
			base.OnClosing (e);
		}                               

		/// <summary>
		/// With no layer selected a layerless new attribute is opened; otherwise the selected layer
		/// entry's text is passed as the layer name.
		/// </summary>
		private void btnNewAttribute_Click(object sender, EventArgs e)
		{
			if(this.cboSelectLayer.SelectedIndex==-1)
			{
				AttributesGrid.NewAttribute(this._FormsMgr);
			}
			else
			{
				AttributesGrid.NewAttribute(this._FormsMgr,Convert.ToString(this.cboSelectLayer.SelectedItem));
			}
		}

		private void btnDuplicate_Click(object sender, EventArgs e)
		{
			//  Selected items can only be attributes
			if(_Grid.SelectedItem is ICVAttribute)
			{
				AttributesGrid.DuplicateAttribute(((ICVAttribute)_Grid.SelectedItem),this._FormsMgr);
			}
		}

		private void btnProperties_Click(object sender, EventArgs e)
		{
			ICVAttribute attr=_Grid.SelectedItem as ICVAttribute;
			if(attr !=null)
			{
				// MaintainSelection stays on while the modal editor runs, so grid updates caused
				// by the edit are made with the selection kept.
				_Grid.MaintainSelection=true;
				AttributesGrid.EditAttribute(attr,this._FormsMgr);
				_Grid.MaintainSelection=false;
			}
		}

		private void btnDelete_Click(object sender, EventArgs e)
		{
			// Each selected attribute is deleted by name through the overload that looks it up
			// again, and each gets its own confirmation.
			foreach(ICVAttribute attr in _Grid.SelectedItems)
			{
				AttributesGrid.DeleteAttribute(this.Analysis,attr.Name,attr.Layer.Name);
			}
		}

		private void btnHelp_Click(object sender, EventArgs e)
		{
			OnHelp(CVHtmlHelper.Creating_a_new_dynamic_attribute);
		}

		private void btnClose_Click(object sender, EventArgs e)
		{
			OnClose();
		}

		private void btnMedian_Click(object sender, System.EventArgs e)
		{
			RunAutoStats("Median","str_median");
		}

		private void btnSum_Click(object sender, System.EventArgs e)
		{
			RunAutoStats("Sum","str_sum");
		}
		private void lnkWhatAreAttributes_LinkClicked(object sender, System.Windows.Forms.LinkLabelLinkClickedEventArgs e)
		{
			WhatAreAttributes();
		}

		/// <summary>
		/// Binds the grid to the analysis attributes, rebuilds both filter lists, restores the
		/// saved filter texts (or the first entry when none is saved), applies the filter, sorts,
		/// and selects the first row. A failure while binding is shown to the user, and loading
		/// continues with the filter setup.
		/// </summary>
		protected override void OnLoad(EventArgs e)
		{
			base.OnLoad (e);
			IDictionary dicProperties;
			try
			{
				this._Grid.Data=this.Analysis.Attributes;
			}
			catch(Exception ex)
			{
				RenmeLix.BasicUI.MessageBox.Show(this, CVResourceLoader.LoadErrorString("err_getdata"), 
					CVResourceLoader.LoadErrorString("title_getdata"),
					System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Hand, System.Windows.Forms.MessageBoxDefaultButton.Button1, 
					ex.Message+Environment.NewLine+ex.StackTrace);
			}
			this.PopulateCategories();
			this.PopulateLayers();
			dicProperties=GUIHelper.LoadWindowState(Name,this.Analysis);
			if(dicProperties["FilterCategory"]==null)
			{
				this.cboSelectCategory.SelectedIndex=0;
			}
			else
			{
				this.cboSelectCategory.Text=Convert.ToString(dicProperties["FilterCategory"]);
			}
			if(dicProperties["FilterCalculated"]==null)
			{
				this.cboSelectCalculated.SelectedIndex=0;	
			}
			else
			{
				this.cboSelectCalculated.Text=Convert.ToString(dicProperties["FilterCalculated"]);
			}
			if(dicProperties["FilterLayer"]==null)
			{
				this.cboSelectLayer.SelectedIndex=0;
			}
			else
			{
				this.cboSelectLayer.Text=Convert.ToString(dicProperties["FilterLayer"]);
			}
			// Filter runs after the saved texts are restored, so it saves them straight back and
			// applies them.
			this.Filter();
			// Two sorts are applied in turn, by name and then by dynamic status.
			_Grid.SortItems(CVGridControlField.Name,true);
			_Grid.SortItems(CVGridControlField.Dynamic,false);
			this.LayoutControls();

			_Grid.SelectedItemIndex=0;
			btnNewAttribute.Enabled=AttributesGrid.AllowNewAttribute(this.Analysis);
		}

		protected void Base_Resize(object sender, System.EventArgs e)
		{
			this.LayoutControls();
		}

		private void btnFilter_Click(object sender, System.EventArgs e)
		{
			this.Filter();
		}

		private void _Grid_SelectionChanged(object sender, EventArgs e)
		{
			this.EnableButtons();
		}

		private void _Grid_ItemDoubleClick(object sender,CVDataGridView.ItemEventArgs e)
		{
			_Grid.MaintainSelection=true;
			AttributesGrid.EditAttribute(e.Item as ICVAttribute,this._FormsMgr);
			_Grid.MaintainSelection=false;
		}

		private void _Grid_ItemCountChanged(object sender, System.EventArgs e)
		{
			this.pnlItemCount.Text=CVResourceLoader.CreateString("str_itemcount",Convert.ToString(this._Grid.ItemCount));
		}

		private void _Grid_KeyDown(object sender, KeyEventArgs e)
		{
			//  Delete and Backspace delete the selected attributes
			if(e.KeyCode==Keys.Delete || e.KeyCode==Keys.Back)
			{
				btnDelete_Click(btnDelete,EventArgs.Empty);
			}
		}

		/// <summary>
		/// Keeps the grid and combos in step with new components: a category or layer is appended
		/// to its combo, and an attribute is added to the grid, the filter re-applied, and the
		/// attribute remembered for the next change event. A new layer can also change whether New
		/// is allowed.
		/// </summary>
		private void _Analysis_ComponentAdded(object sender, RenmeLix.Analysis.ComponentEventArgs e)
		{
			_lastAddedAttribute=null;
			if (e.ComponentType==ecv_ComponentType.Category)
			{
				this.cboSelectCategory.Items.Add(e.Component.Name);
			}
			else if (e.ComponentType==ecv_ComponentType.Attribute)
			{
				this._Grid.MaintainSelection=true;
				this._Grid.AddDataItem(e.Component);
				this.Filter();
				this._Grid.MaintainSelection=false;
				_lastAddedAttribute=e.Component as ICVAttribute;
			}
			else if(e.ComponentType==ecv_ComponentType.Layer)
			{
				this.cboSelectLayer.Items.Add(e.Component.Name);
				btnNewAttribute.Enabled=AttributesGrid.AllowNewAttribute(this.Analysis);
			}
		}

		/// <summary>
		/// Refreshes a changed attribute in the grid and re-applies the filter with the selection
		/// kept. If it is the attribute just added, the list is re-sorted once, because the
		/// follow-up change completes the new item.
		/// </summary>
		private void _Analysis_ComponentChanged(object sender, RenmeLix.Analysis.ComponentEventArgs e)
		{
			if (e.ComponentType==ecv_ComponentType.Attribute)
			{
				this._Grid.MaintainSelection=true;
				this._Grid.UpdateComponent(e.Component);
				this.Filter();
				if(e.Component==_lastAddedAttribute)
				{
					_Grid.ResortList();
				}
				this._Grid.MaintainSelection=false;
			}
			_lastAddedAttribute=null;
		}

		/// <summary>
		/// A removed category or layer that is the current filter resets that combo to the first
		/// entry and re-filters before the list is rebuilt. A removed layer also rebinds the whole
		/// attribute list and filters again, while a removed attribute is only dropped from the
		/// grid.
		/// </summary>
		private void _Analysis_ComponentRemoved(object sender, RenmeLix.Analysis.ComponentEventArgs e)
		{
			if (e.ComponentType==ecv_ComponentType.Category)
			{
				if(this.cboSelectCategory.Text==e.Component.Name)
				{
					cboSelectCategory.SelectedIndex=0;
					this.Filter();
				}
				this.PopulateCategories();
			}
			else if (e.ComponentType==ecv_ComponentType.Attribute)
			{
				this._Grid.RemoveDataItem(e.Component);
			}
			else if(e.ComponentType==ecv_ComponentType.Layer)
			{
				if(this.cboSelectLayer.Text==e.Component.Name)
				{
					cboSelectLayer.SelectedIndex=0;
					this.Filter();
				}
				this.PopulateLayers();
				this._Grid.Data=this.Analysis.Attributes;
				this.Filter();
			}
		}

		/// <summary>
		/// Rebuilds the affected combo and re-filters. If the selected entry is the renamed one,
		/// its old text no longer matches and PopulateCategories or PopulateLayers selects the
		/// first entry.
		/// </summary>
		private void _Analysis_ComponentRenamed(object sender, RenmeLix.Analysis.ComponentRenamedEventArgs e)
		{
			if (e.ComponentType==ecv_ComponentType.Category)
			{
				this.PopulateCategories();
				this.Filter();
			}
			else if(e.ComponentType==ecv_ComponentType.Layer)
			{
				this.PopulateLayers();
				this.Filter();
			}
		}

		/// <summary>
		/// Adds this form's handlers to the analysis's events.
		/// </summary>
		private void HookAnalysis()
		{
			_Analysis.ComponentAdded+=new RenmeLix.Analysis.ComponentAddedEventHandler(_Analysis_ComponentAdded);
			_Analysis.ComponentChanged+=new RenmeLix.Analysis.ComponentChangedEventHandler(_Analysis_ComponentChanged);
			_Analysis.ComponentRemoved+=new RenmeLix.Analysis.ComponentRemovedEventHandler(_Analysis_ComponentRemoved);
			_Analysis.ComponentRenamed+=new RenmeLix.Analysis.ComponentRenamedEventHandler(_Analysis_ComponentRenamed);
			_Analysis.AnalysisClosing+=new RenmeLix.Analysis.AnalysisClosingEventHandler(_AppMan_AnalysisClosing);
		}

		/// <summary>
		/// Removes this form's handlers from the analysis's events.
		/// </summary>
		private void UnhookAnalysis()
		{
			if(_Analysis!=null)
			{
				_Analysis.ComponentAdded-=new RenmeLix.Analysis.ComponentAddedEventHandler(_Analysis_ComponentAdded);
				_Analysis.ComponentChanged-=new RenmeLix.Analysis.ComponentChangedEventHandler(_Analysis_ComponentChanged);
				_Analysis.ComponentRemoved-=new RenmeLix.Analysis.ComponentRemovedEventHandler(_Analysis_ComponentRemoved);
				_Analysis.ComponentRenamed-=new RenmeLix.Analysis.ComponentRenamedEventHandler(_Analysis_ComponentRenamed);
				_Analysis.AnalysisClosing-=new RenmeLix.Analysis.AnalysisClosingEventHandler(_AppMan_AnalysisClosing);
			}
		}

		private void _AppMan_AnalysisLoaded(object sender, AnalysisEventArgs e)
		{
			// The form switches to the newly loaded analysis, and the Analysis event subscriptions
			// made in the constructor move from the previous analysis object to it.
			UnhookAnalysis();
			this._Analysis=e.Analysis;
			HookAnalysis();
			this.Text=CVResourceLoader.CreateString("title_attributesin",this.Analysis.Name);
			this.lblScreenTitle.Text=this.Text;
			// OnLoad is called directly to rebind the grid and restore the filters for the new
			// analysis.
			this.OnLoad(EventArgs.Empty); //  Reset the grid
		}

		/// <summary>
		/// Closes the form when its analysis starts closing.
		/// </summary>
		private void _AppMan_AnalysisClosing(object sender)
		{
			OnClose();
		}

		private void _State_ArcEditingEnabledChanged(bool bEnabled)
		{
			// Button state depends on editing, so it is re-evaluated when editing is switched on
			// or off.
			this.EnableButtons();
		}

		/// <summary>
		/// Closes the form and disposes the grid, then clears the manager, analysis, extension and
		/// state references; Dispose's null checks then skip the unsubscribe steps for those
		/// cleared fields.
		/// </summary>
		private void _FormsMgr_AnalysisClosed(object sender)
		{
			Close();
			if(_Grid!=null)
			{
				_Grid.Dispose();
			}
			this._FormsMgr=null;
			this._Analysis=null;
			this._Extension=null;
			this._State=null;
		}
	}
}
