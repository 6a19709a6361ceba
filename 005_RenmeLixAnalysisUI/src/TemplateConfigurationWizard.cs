/*
 * Drives a WinForms dialog that lets the user choose which layers, attributes, assumptions,
 * indicators, alerts, charts and categories go into a template file (saving) or come out of one
 * into the current analysis (loading). The caller sets Mode, then either assigns Template or calls
 * LoadTemplate, before showing the form. OnLoad adds grid table styles for that mode, and
 * ShowTemplate wraps the template in a TemplateAnalysisGraph and mirrors it into two trees: one
 * grouped by component type and one grouped by category. Selecting a node runs ShowNode, which
 * records the node's graph node in _GraphNode, shows the matching panels and fills the combo and
 * the grid. The check box, align combo, align menu and tree clicks write create flags or
 * alignments back into the shared graph, and EnableFinish re-evaluates whether Finish is allowed.
 * Finish runs SaveTemplate, SaveSuperTemplate or ApplyTemplate, and each of them walks the graph
 * nodes in a fixed order.
 */
using System;
using System.Drawing;
using System.Collections;
using System.ComponentModel;
using System.Windows.Forms;

// ArcObjects
using ESRI.ArcGIS.Carto;
using ESRI.ArcGIS.Catalog;
using ESRI.ArcGIS.CatalogUI;
using ESRI.ArcGIS.Geodatabase;
using ESRI.ArcGIS.Geometry;

// RenmeLix
using RenmeLix.Analysis;
using RenmeLix.BasicUI;
using RenmeLix.Utility;
using MessageBoxButtons = System.Windows.Forms.MessageBoxButtons;
using MessageBoxIcon = System.Windows.Forms.MessageBoxIcon;

namespace RenmeLix.AnalysisUI
{
    public class TemplateConfigurationWizard : System.Windows.Forms.Form
    {
        #region Member Variables

        /// <summary>
        /// Defaults to SaveTemplate. The Mode setter also retitles the form and toggles the name
        /// fields. OnLoad reads this value once to pick table styles and button captions, so set it
        /// before the form is shown.
        /// </summary>
        private ecv_TemplateMode _Mode = ecv_TemplateMode.SaveTemplate;
        private TreeNode _TreeNodes;
        private TreeNode _CategoryNodes;

		/// <summary>
		/// Graph node behind the tree node most recently passed to ShowNode with a non-null node.
		/// The check box, align combo, browse button, auto-align and grid handlers all act on it.
		/// It stays null until a node has been shown.
		/// </summary>
		private TemplateGraphNode _GraphNode;
		/// <summary>
		/// Target of the context menu's create toggle. mnuCreate_Click acts only while this is
		/// non-null and clears it afterwards.
		/// </summary>
		private TemplateGraphNode _DiagramNode;

		/// <summary>
		/// Set while UpdateCreateCheckBox writes the check box, so chkCreate_CheckStateChanged
		/// ignores that programmatic change instead of writing it back into the graph.
		/// </summary>
		private bool _bIgnoreCheck;
		/// <summary>
		/// Set while ListAlign fills cboAlign and selects an item, so cboAlign_SelectedIndexChanged
		/// does not treat that selection as a user alignment.
		/// </summary>
		private bool _bIgnoreCombo;

		/// <summary>
		/// Built by ShowTemplate from _Template. It holds each component's create flag and
		/// alignment, and it is the one state that both trees, the grid and all three Finish paths
		/// read.
		/// </summary>
		private TemplateAnalysisGraph _Graph;

		/// <summary>
		/// Map read from the template file by LoadTemplate. It may be null. ApplyTemplate hands it
		/// to the loader as SourceMap.
		/// </summary>
		private ESRI.ArcGIS.Carto.IBasicMap _TemplateMap;

        private RenmeLix.Analysis.ICVApplication _Extension;
        /// <summary>
        /// Analysis whose components the trees list, either assigned through Template or created by
        /// LoadTemplate. It is disposed on close or on Dispose only when it is a different object
        /// from _Analysis.
        /// </summary>
        private RenmeLix.Analysis.ICVAnalysis _Template;

		/// <summary>
		/// Live analysis passed to the constructor. Its layers seed _Layers, ApplyTemplate loads
		/// into it, and SaveSuperTemplate saves it whole.
		/// </summary>
		private RenmeLix.Analysis.ICVAnalysis _Analysis;

        /// <summary>
        /// Maps each component type to a table that maps a create flag (plus 256 for dynamic) to a
        /// 32-pixel Bitmap. Filled by LoadImages.
        /// </summary>
        private Hashtable _Images32 = new System.Collections.Hashtable();
        /// <summary>
        /// Maps each component type to a table that maps an integer key to an ImageList1 index. The
        /// key is the create flag value, plus 256 when dynamic and plus 4096 when a folder. Filled
        /// by AddImage.
        /// </summary>
        private Hashtable _Images16 = new System.Collections.Hashtable();

        private System.Windows.Forms.CheckBox chkSuperTemplate;

		/// <summary>
		/// Alignment candidates for template layers. It starts with every ICVLayer of _Analysis and
		/// gains each dataset opened through BrowseAlign, so it mixes ICVLayer and geodatabase
		/// objects; GetAlignChoices tells them apart by type.
		/// </summary>
		private System.Collections.ArrayList _Layers;
        private static Hashtable _ImageIndices = new Hashtable();
        private System.ComponentModel.IContainer components;
		#endregion
        #region Windows Form Designer generated code
        internal System.Windows.Forms.ImageList ImageList1;
        internal System.Windows.Forms.Button btnNext;
        internal System.Windows.Forms.Button btnBack;
        internal System.Windows.Forms.Button btnFinish;
        internal System.Windows.Forms.Button btnCancel;
        internal System.Windows.Forms.Button btnHelp;
        internal System.Windows.Forms.TabControl tbcTrees;
        internal System.Windows.Forms.PictureBox pctElementType;
        internal System.Windows.Forms.Label lblScreenTitle;
        internal System.Windows.Forms.PictureBox pctLogo;
        internal System.Windows.Forms.TreeView Tree;
        internal System.Windows.Forms.TreeView CategoryTree;
        internal System.Windows.Forms.Label lblTemplateName;
        internal System.Windows.Forms.Label lblDescription;
        internal System.Windows.Forms.TextBox txtName;
        internal System.Windows.Forms.TextBox txtDescription;
        internal System.Windows.Forms.Panel pnlAlign;
        internal System.Windows.Forms.Label lblAlign;
        internal System.Windows.Forms.ComboBox cboAlign;
        internal System.Windows.Forms.Button btnBrowseAlign;
        internal System.Windows.Forms.CheckBox chkCreate;
        internal System.Windows.Forms.Panel pnlDescription;
        internal System.Windows.Forms.Label lblComponentDescription;
        internal System.Windows.Forms.TextBox txtComponentDescription;
        internal System.Windows.Forms.Panel pnlFormula;
        internal System.Windows.Forms.TextBox txtFormula;
        internal System.Windows.Forms.Label lblFormula;
        internal System.Windows.Forms.Panel pnlSubComponents;
        internal System.Windows.Forms.Label lblSubComponents;
        internal System.Windows.Forms.DataGrid grdComponents;
        internal System.Windows.Forms.Panel pnlOptions;
        internal System.Windows.Forms.Panel pnlInfo;
        internal System.Windows.Forms.TabPage tabTree;
        internal System.Windows.Forms.TabPage tabCategoryTree;
        internal System.Windows.Forms.Button btnAutoAlign;
        internal System.Windows.Forms.ContextMenu DiagramMenu;
        internal System.Windows.Forms.MenuItem mnuCreate;
        internal System.Windows.Forms.CheckBox chkLoadSymbology;

        internal System.Windows.Forms.Button btnLoadAll;
        /// <summary>
        /// Designer layout. Captions such as btn_next are placeholders that Initialize replaces
        /// with resource strings, and Next and Back start hidden. pnlOptions holds the create check
        /// box and the four option panels whose positions and heights ShowNode recomputes each time
        /// a node is shown.
        /// </summary>
        [System.Diagnostics.DebuggerStepThrough()]
        private void InitializeComponent()
        {
            this.components = new System.ComponentModel.Container();
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(TemplateConfigurationWizard));
            this.ImageList1 = new System.Windows.Forms.ImageList(this.components);
            this.btnNext = new System.Windows.Forms.Button();
            this.btnBack = new System.Windows.Forms.Button();
            this.btnFinish = new System.Windows.Forms.Button();
            this.btnCancel = new System.Windows.Forms.Button();
            this.pnlInfo = new System.Windows.Forms.Panel();
            this.pnlOptions = new System.Windows.Forms.Panel();
            this.pnlSubComponents = new System.Windows.Forms.Panel();
            this.btnAutoAlign = new System.Windows.Forms.Button();
            this.grdComponents = new System.Windows.Forms.DataGrid();
            this.lblSubComponents = new System.Windows.Forms.Label();
            this.pnlFormula = new System.Windows.Forms.Panel();
            this.txtFormula = new System.Windows.Forms.TextBox();
            this.lblFormula = new System.Windows.Forms.Label();
            this.pnlDescription = new System.Windows.Forms.Panel();
            this.txtComponentDescription = new System.Windows.Forms.TextBox();
            this.lblComponentDescription = new System.Windows.Forms.Label();
            this.chkCreate = new System.Windows.Forms.CheckBox();
            this.pnlAlign = new System.Windows.Forms.Panel();
            this.btnBrowseAlign = new System.Windows.Forms.Button();
            this.chkLoadSymbology = new System.Windows.Forms.CheckBox();
            this.cboAlign = new System.Windows.Forms.ComboBox();
            this.lblAlign = new System.Windows.Forms.Label();
            this.btnHelp = new System.Windows.Forms.Button();
            this.tbcTrees = new System.Windows.Forms.TabControl();
            this.tabTree = new System.Windows.Forms.TabPage();
            this.Tree = new System.Windows.Forms.TreeView();
            this.tabCategoryTree = new System.Windows.Forms.TabPage();
            this.CategoryTree = new System.Windows.Forms.TreeView();
            this.pctElementType = new System.Windows.Forms.PictureBox();
            this.lblScreenTitle = new System.Windows.Forms.Label();
            this.pctLogo = new System.Windows.Forms.PictureBox();
            this.lblTemplateName = new System.Windows.Forms.Label();
            this.lblDescription = new System.Windows.Forms.Label();
            this.txtName = new System.Windows.Forms.TextBox();
            this.txtDescription = new System.Windows.Forms.TextBox();
            this.DiagramMenu = new System.Windows.Forms.ContextMenu();
            this.mnuCreate = new System.Windows.Forms.MenuItem();
            this.btnLoadAll = new System.Windows.Forms.Button();
            this.chkSuperTemplate = new System.Windows.Forms.CheckBox();
            this.pnlInfo.SuspendLayout();
            this.pnlOptions.SuspendLayout();
            this.pnlSubComponents.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.grdComponents)).BeginInit();
            this.pnlFormula.SuspendLayout();
            this.pnlDescription.SuspendLayout();
            this.pnlAlign.SuspendLayout();
            this.tbcTrees.SuspendLayout();
            this.tabTree.SuspendLayout();
            this.tabCategoryTree.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.pctElementType)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.pctLogo)).BeginInit();
            this.SuspendLayout();
            //
            //'ImageList1
            //
            this.ImageList1.ColorDepth = System.Windows.Forms.ColorDepth.Depth8Bit;
            this.ImageList1.ImageSize = new System.Drawing.Size(16, 16);
            this.ImageList1.TransparentColor = System.Drawing.Color.Transparent;
            //
            //'btnNext
            //
            this.btnNext.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left) 
                        | System.Windows.Forms.AnchorStyles.Right)));
            this.btnNext.BackColor = System.Drawing.SystemColors.Control;
            this.btnNext.Location = new System.Drawing.Point(384, 510);
            this.btnNext.Name = "btnNext";
            this.btnNext.Size = new System.Drawing.Size(75, 23);
            this.btnNext.TabIndex = 2;
            this.btnNext.Text = "btn_next";
            this.btnNext.UseVisualStyleBackColor = false;
            this.btnNext.Visible = false;
            this.btnNext.Click += new System.EventHandler(this.btnNext_Click);
            //
            //'btnBack
            //
            this.btnBack.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left) 
                        | System.Windows.Forms.AnchorStyles.Right)));
            this.btnBack.BackColor = System.Drawing.SystemColors.Control;
            this.btnBack.Location = new System.Drawing.Point(304, 510);
            this.btnBack.Name = "btnBack";
            this.btnBack.Size = new System.Drawing.Size(75, 23);
            this.btnBack.TabIndex = 3;
            this.btnBack.Text = "btn_back";
            this.btnBack.UseVisualStyleBackColor = false;
            this.btnBack.Visible = false;
            this.btnBack.Click += new System.EventHandler(this.btnBack_Click);
            //
            //'btnFinish
            //
            this.btnFinish.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left) 
                        | System.Windows.Forms.AnchorStyles.Right)));
            this.btnFinish.BackColor = System.Drawing.SystemColors.Control;
            this.btnFinish.Location = new System.Drawing.Point(464, 510);
            this.btnFinish.Name = "btnFinish";
            this.btnFinish.Size = new System.Drawing.Size(104, 23);
            this.btnFinish.TabIndex = 4;
            this.btnFinish.Text = "btn_finish";
            this.btnFinish.UseVisualStyleBackColor = false;
            this.btnFinish.Click += new System.EventHandler(this.btnFinish_Click);
            //
            //'btnCancel
            //
            this.btnCancel.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left) 
                        | System.Windows.Forms.AnchorStyles.Right)));
            this.btnCancel.BackColor = System.Drawing.SystemColors.Control;
            this.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel;
            this.btnCancel.Location = new System.Drawing.Point(575, 510);
            this.btnCancel.Name = "btnCancel";
            this.btnCancel.Size = new System.Drawing.Size(75, 23);
            this.btnCancel.TabIndex = 5;
            this.btnCancel.Text = "btn_cancel";
            this.btnCancel.UseVisualStyleBackColor = false;
            this.btnCancel.Click += new System.EventHandler(this.btnCancel_Click);
            //
            //'pnlInfo
            //
            this.pnlInfo.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left)));
            this.pnlInfo.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D;
            this.pnlInfo.Controls.Add(this.pnlOptions);
            this.pnlInfo.Location = new System.Drawing.Point(248, 174);
            this.pnlInfo.Name = "pnlInfo";
            this.pnlInfo.Size = new System.Drawing.Size(401, 324);
            this.pnlInfo.TabIndex = 6;
            //
            //'pnlOptions
            //
            this.pnlOptions.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left)));
            this.pnlOptions.Controls.Add(this.pnlSubComponents);
            this.pnlOptions.Controls.Add(this.pnlFormula);
            this.pnlOptions.Controls.Add(this.pnlDescription);
            this.pnlOptions.Controls.Add(this.chkCreate);
            this.pnlOptions.Controls.Add(this.pnlAlign);
            this.pnlOptions.Location = new System.Drawing.Point(0, 0);
            this.pnlOptions.Name = "pnlOptions";
            this.pnlOptions.Size = new System.Drawing.Size(396, 320);
            this.pnlOptions.TabIndex = 0;
            //
            //'pnlSubComponents
            //
            this.pnlSubComponents.Controls.Add(this.btnAutoAlign);
            this.pnlSubComponents.Controls.Add(this.grdComponents);
            this.pnlSubComponents.Controls.Add(this.lblSubComponents);
            this.pnlSubComponents.Location = new System.Drawing.Point(4, 40);
            this.pnlSubComponents.Name = "pnlSubComponents";
            this.pnlSubComponents.Size = new System.Drawing.Size(388, 104);
            this.pnlSubComponents.TabIndex = 7;
            //
            //'btnAutoAlign
            //
            this.btnAutoAlign.BackColor = System.Drawing.SystemColors.Control;
            this.btnAutoAlign.Location = new System.Drawing.Point(308, 4);
            this.btnAutoAlign.Name = "btnAutoAlign";
            this.btnAutoAlign.Size = new System.Drawing.Size(75, 23);
            this.btnAutoAlign.TabIndex = 2;
            this.btnAutoAlign.Text = "Auto Align";
            this.btnAutoAlign.UseVisualStyleBackColor = false;
            this.btnAutoAlign.Visible = false;
            this.btnAutoAlign.Click += new System.EventHandler(this.btnAutoAlign_Click);
            //
            //'grdComponents
            //
            this.grdComponents.Anchor = ((System.Windows.Forms.AnchorStyles)((((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom) 
                        | System.Windows.Forms.AnchorStyles.Left) 
                        | System.Windows.Forms.AnchorStyles.Right)));
            this.grdComponents.CaptionVisible = false;
            this.grdComponents.DataMember = "";
            this.grdComponents.HeaderForeColor = System.Drawing.SystemColors.ControlText;
            this.grdComponents.Location = new System.Drawing.Point(4, 28);
            this.grdComponents.Name = "grdComponents";
            this.grdComponents.Size = new System.Drawing.Size(380, 72);
            this.grdComponents.TabIndex = 1;
            this.grdComponents.CurrentCellChanged += new System.EventHandler(this.grdComponents_CurrentCellChanged);
            //'lblSubComponents
            //
            this.lblSubComponents.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25f, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.lblSubComponents.Location = new System.Drawing.Point(4, 4);
            this.lblSubComponents.Name = "lblSubComponents";
            this.lblSubComponents.Size = new System.Drawing.Size(376, 23);
            this.lblSubComponents.TabIndex = 0;
            this.lblSubComponents.Text = "Layers/Attributes:";
            this.lblSubComponents.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            //
            //'pnlFormula
            //
            this.pnlFormula.Controls.Add(this.txtFormula);
            this.pnlFormula.Controls.Add(this.lblFormula);
            this.pnlFormula.Location = new System.Drawing.Point(4, 208);
            this.pnlFormula.Name = "pnlFormula";
            this.pnlFormula.Size = new System.Drawing.Size(388, 56);
            this.pnlFormula.TabIndex = 6;
            //
            //'txtFormula
            //
            this.txtFormula.Anchor = ((System.Windows.Forms.AnchorStyles)((((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom) 
                        | System.Windows.Forms.AnchorStyles.Left) 
                        | System.Windows.Forms.AnchorStyles.Right)));
            this.txtFormula.Font = new System.Drawing.Font("Courier New", 8.25f, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.txtFormula.Location = new System.Drawing.Point(4, 28);
            this.txtFormula.Multiline = true;
            this.txtFormula.Name = "txtFormula";
            this.txtFormula.ReadOnly = true;
            this.txtFormula.ScrollBars = System.Windows.Forms.ScrollBars.Both;
            this.txtFormula.Size = new System.Drawing.Size(380, 24);
            this.txtFormula.TabIndex = 1;
            //
            //'lblFormula
            //
            this.lblFormula.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25f, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.lblFormula.Location = new System.Drawing.Point(4, 4);
            this.lblFormula.Name = "lblFormula";
            this.lblFormula.Size = new System.Drawing.Size(380, 23);
            this.lblFormula.TabIndex = 0;
            this.lblFormula.Text = "Formula:";
            this.lblFormula.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            //
            //'pnlDescription
            //
            this.pnlDescription.Controls.Add(this.txtComponentDescription);
            this.pnlDescription.Controls.Add(this.lblComponentDescription);
            this.pnlDescription.Location = new System.Drawing.Point(4, 148);
            this.pnlDescription.Name = "pnlDescription";
            this.pnlDescription.Size = new System.Drawing.Size(388, 56);
            this.pnlDescription.TabIndex = 5;
            //
            //'txtComponentDescription
            //
            this.txtComponentDescription.Anchor = ((System.Windows.Forms.AnchorStyles)((((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom) 
                        | System.Windows.Forms.AnchorStyles.Left) 
                        | System.Windows.Forms.AnchorStyles.Right)));
            this.txtComponentDescription.Location = new System.Drawing.Point(4, 28);
            this.txtComponentDescription.Multiline = true;
            this.txtComponentDescription.Name = "txtComponentDescription";
            this.txtComponentDescription.ReadOnly = true;
            this.txtComponentDescription.ScrollBars = System.Windows.Forms.ScrollBars.Vertical;
            this.txtComponentDescription.Size = new System.Drawing.Size(380, 24);
            this.txtComponentDescription.TabIndex = 1;
            //
            //'lblComponentDescription
            //
            this.lblComponentDescription.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25f, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.lblComponentDescription.Location = new System.Drawing.Point(4, 4);
            this.lblComponentDescription.Name = "lblComponentDescription";
            this.lblComponentDescription.Size = new System.Drawing.Size(380, 23);
            this.lblComponentDescription.TabIndex = 0;
            this.lblComponentDescription.Text = "Description:";
            this.lblComponentDescription.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            //
            //'chkCreate
            //
            this.chkCreate.Location = new System.Drawing.Point(4, 4);
            this.chkCreate.Name = "chkCreate";
            this.chkCreate.Size = new System.Drawing.Size(388, 32);
            this.chkCreate.TabIndex = 4;
            this.chkCreate.Text = "Load/save this <component type> to/from template";
            this.chkCreate.CheckStateChanged += new System.EventHandler(this.chkCreate_CheckStateChanged);
            //
            //'pnlAlign
            //
            this.pnlAlign.Controls.Add(this.btnBrowseAlign);
            this.pnlAlign.Controls.Add(this.chkLoadSymbology);
            this.pnlAlign.Controls.Add(this.cboAlign);
            this.pnlAlign.Controls.Add(this.lblAlign);
            this.pnlAlign.Location = new System.Drawing.Point(4, 268);
            this.pnlAlign.Name = "pnlAlign";
            this.pnlAlign.Size = new System.Drawing.Size(388, 52);
            this.pnlAlign.TabIndex = 3;
            //
            //'btnBrowseAlign
            //
            this.btnBrowseAlign.Image = (System.Drawing.Image)resources.GetObject("btnBrowseAlign.Image");
            this.btnBrowseAlign.Location = new System.Drawing.Point(360, 24);
            this.btnBrowseAlign.Name = "btnBrowseAlign";
            this.btnBrowseAlign.Size = new System.Drawing.Size(28, 28);
            this.btnBrowseAlign.TabIndex = 2;
            this.btnBrowseAlign.Click += new System.EventHandler(this.btnBrowseAlign_Click);
            //
            //'chkLoadSymbology
            //
            this.chkLoadSymbology.Location = new System.Drawing.Point(268, 4);
            this.chkLoadSymbology.Name = "chkLoadSymbology";
            this.chkLoadSymbology.Size = new System.Drawing.Size(120, 24);
            this.chkLoadSymbology.TabIndex = 3;
            this.chkLoadSymbology.Text = "Load Symbology";
            this.chkLoadSymbology.Visible = false;
            this.chkLoadSymbology.CheckedChanged += new System.EventHandler(this.chkLoadSymbology_CheckedChanged);
            //
            //'cboAlign
            //
            this.cboAlign.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.cboAlign.Location = new System.Drawing.Point(4, 28);
            this.cboAlign.Name = "cboAlign";
            this.cboAlign.Size = new System.Drawing.Size(352, 21);
            this.cboAlign.TabIndex = 1;
            this.cboAlign.SelectedIndexChanged += new System.EventHandler(this.cboAlign_SelectedIndexChanged);
            //
            //'lblAlign
            //
            this.lblAlign.Location = new System.Drawing.Point(4, 4);
            this.lblAlign.Name = "lblAlign";
            this.lblAlign.Size = new System.Drawing.Size(348, 20);
            this.lblAlign.TabIndex = 0;
            this.lblAlign.Text = "Select the <field/layer> to align this <attribute/layer> with:";
            this.lblAlign.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            //
            //'btnHelp
            //
            this.btnHelp.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left)));
            this.btnHelp.BackColor = System.Drawing.SystemColors.Control;
            this.btnHelp.Image = (System.Drawing.Image)resources.GetObject("btnHelp.Image");
            this.btnHelp.Location = new System.Drawing.Point(12, 510);
            this.btnHelp.Name = "btnHelp";
            this.btnHelp.Size = new System.Drawing.Size(28, 28);
            this.btnHelp.TabIndex = 7;
            this.btnHelp.UseVisualStyleBackColor = false;
            this.btnHelp.Click += new System.EventHandler(this.btnHelp_Click);
            //
            //'tbcTrees
            //
            this.tbcTrees.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left)));
            this.tbcTrees.Appearance = System.Windows.Forms.TabAppearance.FlatButtons;
            this.tbcTrees.Controls.Add(this.tabTree);
            this.tbcTrees.Controls.Add(this.tabCategoryTree);
            this.tbcTrees.Location = new System.Drawing.Point(10, 150);
            this.tbcTrees.Name = "tbcTrees";
            this.tbcTrees.SelectedIndex = 0;
            this.tbcTrees.Size = new System.Drawing.Size(642, 356);
            this.tbcTrees.TabIndex = 8;
            this.tbcTrees.SelectedIndexChanged += new System.EventHandler(this.tbcTrees_SelectedIndexChanged);
            //
            //'tabTree
            //
            this.tabTree.BackColor = System.Drawing.SystemColors.Control;
            this.tabTree.Controls.Add(this.Tree);
            this.tabTree.Location = new System.Drawing.Point(4, 25);
            this.tabTree.Name = "tabTree";
            this.tabTree.Size = new System.Drawing.Size(634, 327);
            this.tabTree.TabIndex = 0;
            this.tabTree.Text = "Tree";
            //
            //'Tree
            //
            this.Tree.HideSelection = false;
            this.Tree.ImageIndex = 0;
            this.Tree.ImageList = this.ImageList1;
            this.Tree.Location = new System.Drawing.Point(0, 0);
            this.Tree.Name = "Tree";
            this.Tree.SelectedImageIndex = 0;
            this.Tree.Size = new System.Drawing.Size(230, 327);
            this.Tree.TabIndex = 1;
            this.Tree.AfterSelect += new System.Windows.Forms.TreeViewEventHandler(this.Tree_AfterSelect);
            this.Tree.MouseDown += new System.Windows.Forms.MouseEventHandler(this.Tree_MouseDown);
            //
            //'tabCategoryTree
            //
            this.tabCategoryTree.BackColor = System.Drawing.SystemColors.Control;
            this.tabCategoryTree.Controls.Add(this.CategoryTree);
            this.tabCategoryTree.Location = new System.Drawing.Point(4, 25);
            this.tabCategoryTree.Name = "tabCategoryTree";
            this.tabCategoryTree.Size = new System.Drawing.Size(634, 327);
            this.tabCategoryTree.TabIndex = 1;
            this.tabCategoryTree.Text = "Categories";
            //
            //'CategoryTree
            //
            this.CategoryTree.HideSelection = false;
            this.CategoryTree.ImageIndex = 0;
            this.CategoryTree.ImageList = this.ImageList1;
            this.CategoryTree.Location = new System.Drawing.Point(0, 0);
            this.CategoryTree.Name = "CategoryTree";
            this.CategoryTree.SelectedImageIndex = 0;
            this.CategoryTree.Size = new System.Drawing.Size(230, 327);
            this.CategoryTree.TabIndex = 2;
            this.CategoryTree.AfterSelect += new System.Windows.Forms.TreeViewEventHandler(this.CategoryTree_AfterSelect);
            this.CategoryTree.MouseDown += new System.Windows.Forms.MouseEventHandler(this.CategoryTree_MouseDown);
            //
            //'pctElementType
            //
            this.pctElementType.Image = (System.Drawing.Image)resources.GetObject("pctElementType.Image");
            this.pctElementType.Location = new System.Drawing.Point(0, 0);
            this.pctElementType.Name = "pctElementType";
            this.pctElementType.Size = new System.Drawing.Size(32, 32);
            this.pctElementType.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage;
            this.pctElementType.TabIndex = 1031;
            this.pctElementType.TabStop = false;
            //
            //'lblScreenTitle
            //
            this.lblScreenTitle.Font = new System.Drawing.Font("Microsoft Sans Serif", 12.0f, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.lblScreenTitle.ForeColor = System.Drawing.Color.Gray;
            this.lblScreenTitle.Location = new System.Drawing.Point(38, 6);
            this.lblScreenTitle.Name = "lblScreenTitle";
            this.lblScreenTitle.Size = new System.Drawing.Size(576, 22);
            this.lblScreenTitle.TabIndex = 1030;
            this.lblScreenTitle.Text = "lbl_scwtitle";
            //
            //'pctLogo
            //
            this.pctLogo.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right)));
            this.pctLogo.Location = new System.Drawing.Point(616, 0);
            this.pctLogo.Name = "pctLogo";
            this.pctLogo.Size = new System.Drawing.Size(45, 45);
            this.pctLogo.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage;
            this.pctLogo.TabIndex = 1029;
            this.pctLogo.TabStop = false;
            //
            //'lblTemplateName
            //
            this.lblTemplateName.Location = new System.Drawing.Point(16, 32);
            this.lblTemplateName.Name = "lblTemplateName";
            this.lblTemplateName.Size = new System.Drawing.Size(100, 23);
            this.lblTemplateName.TabIndex = 1032;
            this.lblTemplateName.Text = "Template Name";
            this.lblTemplateName.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            //
            //'lblDescription
            //
            this.lblDescription.Location = new System.Drawing.Point(16, 56);
            this.lblDescription.Name = "lblDescription";
            this.lblDescription.Size = new System.Drawing.Size(100, 23);
            this.lblDescription.TabIndex = 1033;
            this.lblDescription.Text = "Description";
            this.lblDescription.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            //
            //'txtName
            //
            this.txtName.Location = new System.Drawing.Point(116, 32);
            this.txtName.Name = "txtName";
            this.txtName.Size = new System.Drawing.Size(492, 20);
            this.txtName.TabIndex = 1034;
            //
            //'txtDescription
            //
            this.txtDescription.Location = new System.Drawing.Point(116, 56);
            this.txtDescription.Multiline = true;
            this.txtDescription.Name = "txtDescription";
            this.txtDescription.ScrollBars = System.Windows.Forms.ScrollBars.Vertical;
            this.txtDescription.Size = new System.Drawing.Size(492, 52);
            this.txtDescription.TabIndex = 1035;
            //
            //'DiagramMenu
            //
            this.DiagramMenu.MenuItems.AddRange(new System.Windows.Forms.MenuItem[] {
            this.mnuCreate});
            //
            //'mnuCreate
            //
            this.mnuCreate.Index = 0;
            this.mnuCreate.Text = "Load From Template";
            this.mnuCreate.Click += new System.EventHandler(this.mnuCreate_Click);
            //
            //'btnLoadAll
            //
            this.btnLoadAll.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left)));
            this.btnLoadAll.BackColor = System.Drawing.SystemColors.Control;
            this.btnLoadAll.Location = new System.Drawing.Point(168, 510);
            this.btnLoadAll.Name = "btnLoadAll";
            this.btnLoadAll.Size = new System.Drawing.Size(75, 23);
            this.btnLoadAll.TabIndex = 1036;
            this.btnLoadAll.Text = "Select All";
            this.btnLoadAll.UseVisualStyleBackColor = false;
            this.btnLoadAll.Click += new System.EventHandler(this.btnLoadAll_Click);
            //
            //'chkSuperTemplate
            //
            this.chkSuperTemplate.AutoSize = true;
            this.chkSuperTemplate.Location = new System.Drawing.Point(12, 117);
            this.chkSuperTemplate.Name = "chkSuperTemplate";
            this.chkSuperTemplate.Size = new System.Drawing.Size(206, 17);
            this.chkSuperTemplate.TabIndex = 1037;
            this.chkSuperTemplate.Text = "Save Entire Analysis (Super Template)";
            this.chkSuperTemplate.UseVisualStyleBackColor = true;
            this.chkSuperTemplate.CheckedChanged += new System.EventHandler(this.chkSuperTemplate_CheckedChanged);
            //
            //'TemplateConfigurationWizard
            //
            this.AutoScaleBaseSize = new System.Drawing.Size(5, 13);
            this.ClientSize = new System.Drawing.Size(661, 542);
            this.Controls.Add(this.chkSuperTemplate);
            this.Controls.Add(this.btnLoadAll);
            this.Controls.Add(this.pnlInfo);
            this.Controls.Add(this.txtDescription);
            this.Controls.Add(this.txtName);
            this.Controls.Add(this.lblDescription);
            this.Controls.Add(this.lblTemplateName);
            this.Controls.Add(this.pctElementType);
            this.Controls.Add(this.lblScreenTitle);
            this.Controls.Add(this.pctLogo);
            this.Controls.Add(this.btnHelp);
            this.Controls.Add(this.btnCancel);
            this.Controls.Add(this.btnFinish);
            this.Controls.Add(this.btnBack);
            this.Controls.Add(this.btnNext);
            this.Controls.Add(this.tbcTrees);
            this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog;
            this.Name = "TemplateConfigurationWizard";
            this.Text = "Scenario Template Configuration";
            this.pnlInfo.ResumeLayout(false);
            this.pnlOptions.ResumeLayout(false);
            this.pnlSubComponents.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.grdComponents)).EndInit();
            this.pnlFormula.ResumeLayout(false);
            this.pnlFormula.PerformLayout();
            this.pnlDescription.ResumeLayout(false);
            this.pnlDescription.PerformLayout();
            this.pnlAlign.ResumeLayout(false);
            this.tbcTrees.ResumeLayout(false);
            this.tabTree.ResumeLayout(false);
            this.tabCategoryTree.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.pctElementType)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.pctLogo)).EndInit();
            this.ResumeLayout(false);
            this.PerformLayout();

        }

        #endregion

        /// <summary>
        /// Disposes the template analysis only when it is not the live analysis, then disposes the
        /// designer components. OnClosing normally does the same first; because it nulls _Template,
        /// this pass then skips it.
        /// </summary>
        protected override void Dispose(bool disposing)
        {
            // Managed cleanup runs only on an explicit Dispose, not on the finalizer path.
            if (disposing)
            {
			    // Dispose any ICVAnalysis objects we instantiated.
			    if (_Template != null && _Template != _Analysis)
			    {
				    // We saved this as a template, so it doesn't have an active transaction
				    // that could be rolled back, so there's no point in calling abort.
				    _Template.Dispose(); 
				    // Clearing the field keeps any later pass from disposing the same analysis a
				    // second time.
				    _Template = null;
			    }

                if (components != null)
                {
                    components.Dispose();
                }
            }
            base.Dispose(disposing);
        }

        #region Constructor / property implementations

        /// <summary>
        /// The analysis and application are stored before anything else because Initialize reads
        /// _Analysis.Layers. InitializeComponent must run before Initialize, which writes captions,
        /// images and colors onto the controls it creates.
        /// </summary>
        public TemplateConfigurationWizard(RenmeLix.Analysis.ICVAnalysis analysis, RenmeLix.Analysis.ICVApplication ext)
        {
			_Analysis = analysis;
            _Extension = ext;

            //This call is required by the Win Form Designer.
            InitializeComponent();

            //Add any initialization after the InitializeComponent() call
            Initialize();
        }
        #endregion


        #region Initialization

        /// <summary>
        /// Applies themed icon, colors, images and captions, builds the 16-pixel image list and the
        /// 32-pixel bitmap table, then snapshots the analysis layers into _Layers. SetupImageList
        /// must run before any tree is built, because GetImageIndex reads the indices it records.
        /// </summary>
        private void Initialize()
        {
            this.Icon = CVResourceLoader.LoadIcon("CV.ico");
			this.BackColor = CVResourceLoader.GetColor("formbg");
			this.tabTree.BackColor = this.BackColor;
			this.tabCategoryTree.BackColor = this.BackColor;

            this.pctLogo.Image = CVResourceLoader.LoadBitmap("CV-Logo-2-Tone-32.gif");
            this.lblScreenTitle.Text = CVResourceLoader.LoadString("lbl_scwtitle");
            this.pctElementType.Image = CVResourceLoader.LoadBitmap("Template-32.gif");
            this.btnHelp.Image = CVResourceLoader.LoadBitmap("Help-16.gif");
            this.btnNext.Text = CVResourceLoader.LoadString("btn_next");
            this.btnBack.Text = CVResourceLoader.LoadString("btn_back");
            this.btnCancel.Text = CVResourceLoader.LoadString("btn_cancel");
            this.btnFinish.Text = CVResourceLoader.LoadString("btn_finish");

            // load ImageList1 and hashtable with the indexes of all the icons
            SetupImageList();

            // load hashtable that stores bitmaps for the graph
            LoadImages();

			// for aligning - contains ICVLayers and IDatasets
			_Layers = new System.Collections.ArrayList();
			
			// Layers are copied into a separate list so BrowseAlign can add opened datasets as
			// extra align targets without touching the analysis collection.
			foreach (ICVLayer l in _Analysis.Layers)
			{
				_Layers.Add(l);
			}
        }

        /// <summary>
        /// Registers 36 images, four per group, in a fixed order: plain create, plain not-used,
        /// folder create, folder not-used. AddImage takes the next ImageList1 index, so
        /// Alerts-16.gif lands at index 0 and the last CategoryNotUsed-16.gif at 35. Any key lookup
        /// that misses also falls back to index 0.
        /// </summary>
        private void SetupImageList()
        {
            // Alerts
            AddImage("Alerts-16.gif", ecv_ComponentType.Alert, ecv_TemplateItemCreateFlag.Create);
            AddImage("AlertsNotUsed-16.gif", ecv_ComponentType.Alert, ecv_TemplateItemCreateFlag.DontCreate);
            AddImage("FolderAlerts-16.gif", ecv_ComponentType.Alert, ecv_TemplateItemCreateFlag.Create, false, true);
            AddImage("FolderAlertsNotUsed-16.gif", ecv_ComponentType.Alert, ecv_TemplateItemCreateFlag.DontCreate, false, true);

            // Assumptions
            AddImage("Assumptions-16.gif", ecv_ComponentType.Assumption, ecv_TemplateItemCreateFlag.Create);
            AddImage("AssumptionsNotUsed-16.gif", ecv_ComponentType.Assumption, ecv_TemplateItemCreateFlag.DontCreate);
            AddImage("FolderAssumptions-16.gif", ecv_ComponentType.Assumption, ecv_TemplateItemCreateFlag.Create, false, true);
            AddImage("FolderAssumptionsNotUsed-16.gif", ecv_ComponentType.Assumption, ecv_TemplateItemCreateFlag.DontCreate, false, true);

            // Attributes
            AddImage("Attributes-16.gif", ecv_ComponentType.Attribute, ecv_TemplateItemCreateFlag.Create);
            AddImage("AttributesNotUsed-16.gif", ecv_ComponentType.Attribute, ecv_TemplateItemCreateFlag.DontCreate);
            AddImage("FolderAttributes-16.gif", ecv_ComponentType.Attribute, ecv_TemplateItemCreateFlag.Create, false, true);
            AddImage("FolderAttributesNotUsed-16.gif", ecv_ComponentType.Attribute, ecv_TemplateItemCreateFlag.DontCreate, false, true);

            // Dynamic Attributes
            AddImage("DynamicAttributes-16.gif", ecv_ComponentType.Attribute, ecv_TemplateItemCreateFlag.Create, true);
            AddImage("DynamicAttributesNotUsed-16.gif", ecv_ComponentType.Attribute, ecv_TemplateItemCreateFlag.DontCreate, true);
            // Dynamic folder keys reuse the plain folder bitmaps. The same picture therefore sits
            // at two list indices, under keys that differ by 256.
            AddImage("FolderAttributes-16.gif", ecv_ComponentType.Attribute, ecv_TemplateItemCreateFlag.Create, true, true);
            AddImage("FolderAttributesNotUsed-16.gif", ecv_ComponentType.Attribute, ecv_TemplateItemCreateFlag.DontCreate, true, true);

            // Charts
            AddImage("Charts-16.gif", ecv_ComponentType.Chart, ecv_TemplateItemCreateFlag.Create);
            AddImage("ChartsNotUsed-16.gif", ecv_ComponentType.Chart, ecv_TemplateItemCreateFlag.DontCreate);
            AddImage("FolderCharts-16.gif", ecv_ComponentType.Chart, ecv_TemplateItemCreateFlag.Create, false, true);
            AddImage("FolderChartsNotUsed-16.gif", ecv_ComponentType.Chart, ecv_TemplateItemCreateFlag.DontCreate, false, true);

            // Layers
            AddImage("Data-16.gif", ecv_ComponentType.Layer, ecv_TemplateItemCreateFlag.Create);
            AddImage("DataNotUsed-16.gif", ecv_ComponentType.Layer, ecv_TemplateItemCreateFlag.DontCreate);
            AddImage("FolderData-16.gif", ecv_ComponentType.Layer, ecv_TemplateItemCreateFlag.Create, false, true);
            AddImage("FolderDataNotUsed-16.gif", ecv_ComponentType.Layer, ecv_TemplateItemCreateFlag.DontCreate, false, true);

            // Dynamic Layers
            AddImage("DynamicLayer-16.gif", ecv_ComponentType.Layer, ecv_TemplateItemCreateFlag.Create, true);
            AddImage("DynamicLayerNotUsed-16.gif", ecv_ComponentType.Layer, ecv_TemplateItemCreateFlag.DontCreate, true);
            AddImage("FolderData-16.gif", ecv_ComponentType.Layer, ecv_TemplateItemCreateFlag.Create, true, true);
            AddImage("FolderDataNotUsed-16.gif", ecv_ComponentType.Layer, ecv_TemplateItemCreateFlag.DontCreate, true, true);

            // Indicators
            AddImage("Indicators-16.gif", ecv_ComponentType.Indicator, ecv_TemplateItemCreateFlag.Create);
            AddImage("IndicatorsNotUsed-16.gif", ecv_ComponentType.Indicator, ecv_TemplateItemCreateFlag.DontCreate);
            AddImage("FolderIndicators-16.gif", ecv_ComponentType.Indicator, ecv_TemplateItemCreateFlag.Create, false, true);
            AddImage("FolderIndicatorsNotUsed-16.gif", ecv_ComponentType.Indicator, ecv_TemplateItemCreateFlag.DontCreate, false, true);

            // Categories
            AddImage("FolderOpen-16.gif", ecv_ComponentType.Category, ecv_TemplateItemCreateFlag.Create);
            AddImage("CategoryNotUsed-16.gif", ecv_ComponentType.Category, ecv_TemplateItemCreateFlag.DontCreate);
            AddImage("FolderOpen-16.gif", ecv_ComponentType.Category, ecv_TemplateItemCreateFlag.Create, false, true);
            AddImage("CategoryNotUsed-16.gif", ecv_ComponentType.Category, ecv_TemplateItemCreateFlag.DontCreate, false, true);
        }

        /// <summary>
        /// Shorthand for an image that is neither dynamic nor a folder.
        /// </summary>
        private void AddImage(string sImage, ecv_ComponentType type, ecv_TemplateItemCreateFlag flag)
        {
            // not dynamic and not a folder
            AddImage(sImage, type, flag, false, false);
        }
        // not a folder
        private void AddImage(string sImage, ecv_ComponentType type, ecv_TemplateItemCreateFlag flag, bool bDynamic)
        {
            // Shorthand for a non-folder image that may be dynamic.
            AddImage(sImage, type, flag, bDynamic, false);
        }
        // 16 pixel images are kept in ImageList1
        // 32 pixel images are Bitmaps (see LoadImages)
        private void AddImage(string sImage, ecv_ComponentType type, ecv_TemplateItemCreateFlag flag, bool bDynamic, bool bFolder)
        {
            // check that there's an index already assigned for image type
            Hashtable images16 = null;
            // The key starts from the create flag. For a flag value f, a dynamic image is stored
            // under f + 256, a folder under f + 4096 and a dynamic folder under f + 4352. The
            // stored value is ImageList1.Images.Count read before the Add, which is exactly the
            // index the new bitmap receives.
            int nFlag = 0;

            // The per-type table is created on first use and shared by later images of the same
            // type. A repeated key would overwrite the earlier index.
            images16 = (Hashtable)_Images16[type];
            if (images16 == null)
            {
                // create hashtable for a flag and image type
                images16 = new System.Collections.Hashtable();
                _Images16[type] = images16;
            }

            // Convert.ToInt32 used to convert the enumeration (which is an int)
            // The number is used as a key in a hash table
            // The int is an index to the image in _ImageList
            // The index of the image is needed to display an image in
            // a treeview node
            nFlag = System.Convert.ToInt32(flag);
            
            // dynamic and folder images are keyed apart from the plain flag value
            if (bDynamic)
            {                
                nFlag = (int)nFlag + 256;
            }
            // The folder offset of 4096 lies above the dynamic offset of 256, so both can be added
            // together without colliding, as long as flag values stay below 256.
            if (bFolder)
            {
               nFlag = (int)nFlag + 4096;
            }
            // Index of image for key of the formatted flag
            images16[nFlag] = ImageList1.Images.Count;
           
            // add image to _ImageList.  Index used above as hashtable value for a key of the
            // combination component type and CreateFlag
            ImageList1.Images.Add(RenmeLix.Utility.CVResourceLoader.LoadBitmap(sImage));
        }

        /// <summary>
        /// Fills _Images32 with one table per type. Keys are boxed ecv_TemplateItemCreateFlag
        /// values rather than ints, which is why GetImage casts its lookup key back to the enum.
        /// Only Attribute and Layer get dynamic entries, and no type gets folder or Partial
        /// entries.
        /// </summary>
        private void LoadImages()
        {
            // create a hashtable whose keys are ecv_TemplateItemCreateFlag
            // and which contains the Bitmap objects for 32x32 images.

            Hashtable ht32 = null;

            // Alerts
            ht32 = new System.Collections.Hashtable();
            ht32[ecv_TemplateItemCreateFlag.Create] = RenmeLix.Utility.CVResourceLoader.LoadBitmap("Alerts-32.gif");
            ht32[ecv_TemplateItemCreateFlag.DontCreate] = CVResourceLoader.LoadBitmap("AlertsNotUsed-32.gif");
            _Images32[ecv_ComponentType.Alert] = ht32;

            // Assumptions
            ht32 = new Hashtable();
            ht32[ecv_TemplateItemCreateFlag.Create] = CVResourceLoader.LoadBitmap("Assumptions-32.gif");
            ht32[ecv_TemplateItemCreateFlag.DontCreate] = CVResourceLoader.LoadBitmap("AssumptionsNotUsed-32.gif");
            _Images32[ecv_ComponentType.Assumption] = ht32;

            // Attributes
            ht32 = new Hashtable();
            ht32[ecv_TemplateItemCreateFlag.Create] = CVResourceLoader.LoadBitmap("Attributes-32.gif");
            ht32[ecv_TemplateItemCreateFlag.DontCreate] = CVResourceLoader.LoadBitmap("AttributesNotUsed-32.gif");
            // An enum plus an int stays an enum value, so these keys match GetImage's
            // (ecv_TemplateItemCreateFlag)((int)Flag + 256) lookup.
            ht32[(ecv_TemplateItemCreateFlag)(ecv_TemplateItemCreateFlag.Create + 256)] = CVResourceLoader.LoadBitmap("DynamicAttributes-32.gif");
            ht32[(ecv_TemplateItemCreateFlag)(ecv_TemplateItemCreateFlag.DontCreate + 256)] = CVResourceLoader.LoadBitmap("DynamicAttributesNotUsed-32.gif");
            _Images32[ecv_ComponentType.Attribute] = ht32;
       
            // Categories
            ht32 = new Hashtable();
            ht32[ecv_TemplateItemCreateFlag.Create] = CVResourceLoader.LoadBitmap("FolderOpen-32.gif");
            ht32[ecv_TemplateItemCreateFlag.DontCreate] = CVResourceLoader.LoadBitmap("CategoriesNotUsed-32.gif");
            _Images32[ecv_ComponentType.Category] = ht32;

            // Charts
            ht32 = new Hashtable();
            ht32[ecv_TemplateItemCreateFlag.Create] = CVResourceLoader.LoadBitmap("Charts-32.gif");
            ht32[ecv_TemplateItemCreateFlag.DontCreate] = CVResourceLoader.LoadBitmap("ChartsNotUsed-32.gif");
            _Images32[ecv_ComponentType.Chart] = ht32;
            
            // Indicators
            ht32 = new Hashtable();
            ht32[ecv_TemplateItemCreateFlag.Create] = CVResourceLoader.LoadBitmap("Indicators-32.gif");
            ht32[ecv_TemplateItemCreateFlag.DontCreate] = CVResourceLoader.LoadBitmap("IndicatorsNotUsed-32.gif");
            _Images32[ecv_ComponentType.Indicator] = ht32;

            // Layers
            ht32 = new Hashtable();
            ht32[ecv_TemplateItemCreateFlag.Create] = CVResourceLoader.LoadBitmap("Data-32.gif");
            ht32[ecv_TemplateItemCreateFlag.DontCreate] = CVResourceLoader.LoadBitmap("DataNotUsed-32.gif");
             // Uses the same offset of 256 as the attribute entries; GetImage relies on it for
             // dynamic layers.
             ht32[ecv_TemplateItemCreateFlag.Create + 256] = CVResourceLoader.LoadBitmap("DynamicLayer-32.gif");
            ht32[ecv_TemplateItemCreateFlag.DontCreate + 256] = CVResourceLoader.LoadBitmap("DynamicLayerNotUsed-32.gif");
            _Images32[ecv_ComponentType.Layer] = ht32;
        }
        #endregion



        #region Template Methods / properties

		
		/// <summary>
		/// Returns the internal representation of the template graph.
		/// Clients can set alignments and bitmaps through this object.
		/// </summary>
		internal TemplateAnalysisGraph Graph
		{
			get
			{
				return _Graph;
			}
		}

        /// <summary>
        /// This is a basic GetImage that assumes Flag items are not partially selected (such as indeterminate box)
        /// </summary>
        /// <param name="ComponentType"></param>
        /// <param name="Flag"></param>
        /// <param name="Size"></param>
        /// <returns></returns>
        internal Bitmap GetImage(ecv_ComponentType ComponentType, ecv_TemplateItemCreateFlag Flag, int Size)
        {
            // Non-dynamic shorthand. The overload still maps Partial to Create.
            return GetImage(ComponentType, Flag, Size, false);
        }
        /// <summary>
        /// Returns a 16-pixel image from ImageList1 or a 32-pixel Bitmap from _Images32; any other
        /// Size returns null. Partial has no picture of its own, so it is drawn as Create.
        /// </summary>
        internal Bitmap GetImage(ecv_ComponentType ComponentType, ecv_TemplateItemCreateFlag Flag, int Size, bool Dynamic)
        {
            int ImageIndex = 0;

            // No partially selected bitmap exists, so try regular 'Create'
            if (Flag == ecv_TemplateItemCreateFlag.Partial)
            {
                Flag = ecv_TemplateItemCreateFlag.Create;
            }


            // The 16-pixel path always asks GetImageIndex for a non-folder image. An unmapped
            // combination yields index 0.
            if (Size == 16)
            {
                if (Dynamic)
                {
                    ImageIndex = GetImageIndex(ComponentType, Flag, false, Dynamic);
                }
                else
                {
                    ImageIndex = GetImageIndex(ComponentType, Flag, false, Dynamic);
                }
                return (Bitmap)ImageList1.Images[ImageIndex];

            }
            else if (Size == 32)
            {
                Hashtable images32 = null;

                // might be null if not mapped
                images32 = (Hashtable)_Images32[ComponentType];
                // Types without a 32-pixel table fall through to null.
                if (images32 != null)
                {
                    if (Dynamic)
                    {
                        // Dynamic entries exist only for Attribute and Layer. For any other type
                        // the Hashtable lookup misses and returns null instead of throwing.
                        return (Bitmap)images32[(ecv_TemplateItemCreateFlag)((int)Flag + 256)];
                    }
                    else
                    {
                        return (Bitmap)images32[Flag];
                    }
                }

            }

            return null;

        }

        // All component types EXCEPT Category (since categories must be handled in two ways - flag 0 & 1)
        internal int GetImageIndex(TemplateGraphNode node)
        {
            // Derives folder and dynamic from the node itself. A node with no component is a
            // grouping node and gets a folder image. An attribute counts as dynamic when it has a
            // formula, a layer when IsDynamic is set, and every other type is neither.
            bool bFolder = false;
            bool bDynamic = false;

            if (node.Component == null)
            {
                bFolder = true;
            }
            else
            {
                if (node.ComponentType == ecv_ComponentType.Attribute)
                {
                    bDynamic = ((ICVAttribute)node.Component).HasFormula;
                }
                else if (node.ComponentType == ecv_ComponentType.Layer)
                {
                    bDynamic = ((ICVLayer)node.Component).IsDynamic;
                }
            }

            return GetImageIndex(node.ComponentType, node.CreateFlag, bFolder, bDynamic);
        }

        /// <summary>
        /// Maps a tree node back to its graph node. A tree node with no graph node gets index 0,
        /// the first registered image.
        /// </summary>
        internal int GetImageIndex(TemplateNode treenode)
        {
			// Only available for Normal tree
			TemplateGraphNode node = _Graph.GetNode(treenode);

			if (node != null)
			{
				return GetImageIndex(node);
			}
			else
				return 0;
        }

        /// <summary>
        /// Non-dynamic shorthand that still lets the caller ask for a folder image.
        /// </summary>
        internal int GetImageIndex(ecv_ComponentType ComponentType, ecv_TemplateItemCreateFlag Flag, bool bFolder)
        {
            return GetImageIndex(ComponentType, Flag, bFolder, false);
        }

        // Basic GetImageIndex for components which are neither folders nor dynamic
        internal int GetImageIndex(ecv_ComponentType ComponentType, ecv_TemplateItemCreateFlag Flag)
        {
            return GetImageIndex(ComponentType, Flag, false, false);
        }

        /// <summary>
        /// Rebuilds the AddImage key: for a flag value f, dynamic adds 256 and folder adds 4096, so
        /// a dynamic folder looks up f + 4352. Partial is first mapped to Create because no Partial
        /// images are registered. A type with no table, or a key that was never registered, returns
        /// 0, because Convert.ToInt32 turns the missing null entry into 0.
        /// </summary>
        internal int GetImageIndex(ecv_ComponentType ComponentType, ecv_TemplateItemCreateFlag Flag, bool bFolder, bool bDynamic)
        {
            Hashtable images16 = null;
            int nFlag = 0;
            int nImageIndex = 0;

            // This really should never be Partial since the CreateFlag parameter should be converted to 
            // a bFolder boolean if that is the case
            if (Flag == ecv_TemplateItemCreateFlag.Partial)
            {
                Flag = ecv_TemplateItemCreateFlag.Create;
            }

            images16 = (Hashtable)_Images16[ComponentType];

            if (images16 != null)
            {
                nFlag = System.Convert.ToInt32(Flag);

                // Any value insufficient for the folders which now go from 0 - 4096
                if (bDynamic)
                {
                    nFlag += 256;
                }
                if (bFolder)
                    nFlag += 4096;

                nImageIndex = System.Convert.ToInt32(images16[nFlag]);
            }
            return nImageIndex;
        }
        /// <summary>
        /// Gets or sets the analysis shown as the template.
        /// </summary>
        public ICVAnalysis Template
        {
            // Assign this before the form loads, or call LoadTemplate instead, because OnLoad's
            // ShowTemplate builds the graph and fills the name fields from it. The wizard disposes
            // it on close unless it is the same object as _Analysis.
            get
            {
                return _Template;
            }
            set
            {
                _Template = value;
            }
        }

        /// <summary>
        /// Opens a template file, replaces Template with the analysis read from it, and keeps the
        /// file's map for ApplyTemplate. It returns false, after a message, when opening throws, or
        /// when the file has no usable map and the base scenario's data frame has no spatial
        /// reference. Template may already have been replaced when false is returned.
        /// </summary>
        public bool LoadTemplate(string sFileName)
        {
            // Performs two main operations:
            //   1. creates a template from a file
            //   2. gets the map from the template file
            try
            {
                // Open mode reads the file. Any exception from here on is reported by the catch as
                // a load error.
                CVTemplateFile zTF = new CVTemplateFile(_Extension, sFileName, ecv_TemplateFileMode.Open);
                this.Template = zTF.Template;
				this._TemplateMap = zTF.Map;
				// A null map is accepted only when the base scenario's data frame already has a
				// spatial reference set.
				if (_TemplateMap == null)
				{
					// In this case, the map in the template file was null (or
                    // map was unreadable), so before we start, we need to
					// confirm that we have a Scenario 1 spatial reference.
                    if (!ArcHelper.IsDataFrameSpatRefSet(this._Analysis.Scenarios.BaseScenario.Map))
					{
						// This is bad - this template has no map - we need to abort since we've no spatial reference, but it won't hurt anything
						// since this._Template will be unsuccessful and wizard won't be eligible to load.
						RenmeLix.BasicUI.MessageBox.Show(this, "You cannot load this template because it does not contain usable spatial reference information, and your map does not have a spatial reference.  You must set the spatial reference for your map before loading this template.", "Load Template Error", MessageBoxButtons.OK, MessageBoxIcon.Exclamation, MessageBoxDefaultButton.Button1, null, 400, true);
						return false;
					}
				}
				// A readable file that has a map, or a map-less file paired with a base spatial
				// reference, is accepted.
				return true;
            }
            catch (Exception e)
            {
                // If we got here, it was because the CVTemplateFile constructor
				// was unsuccessful.
                RenmeLix.BasicUI.MessageBox.Show(this, "Error loading template file: " + e.Message, "Load Template", MessageBoxButtons.OK, MessageBoxIcon.Exclamation, MessageBoxDefaultButton.Button1, e.StackTrace, 400, true);
               return false;
           }
        }

        /// <summary>
        /// Setting the mode retitles the form and makes name and description read-only when
        /// loading, editable when saving. It does not rebuild the grid styles that OnLoad created
        /// for the earlier mode.
        /// </summary>
        public ecv_TemplateMode Mode
        {

            get
            {
                return _Mode;
            }

            set
            {
                _Mode = value;

                switch (_Mode)
                {
                    case ecv_TemplateMode.LoadTemplate:
                        this.lblScreenTitle.Text = "Load Template";
                        this.txtName.ReadOnly = true;
                        this.txtDescription.ReadOnly = true;
                        break;
                    case ecv_TemplateMode.SaveTemplate:
                        this.lblScreenTitle.Text = "Save Template";
                        this.txtName.ReadOnly = false;
                        this.txtDescription.ReadOnly = false;
                        break;
                }
            }
        }
        /// <summary>
        /// Builds the graph, telling it whether the wizard is saving, copies the template's name
        /// and description into the text boxes, fills both trees and selects their first nodes,
        /// then sets the Finish state. Run it only once: it adds tree nodes without clearing
        /// existing ones.
        /// </summary>
        private void ShowTemplate()
        {
 			_Graph = new TemplateAnalysisGraph(_Template, (_Mode == ecv_TemplateMode.SaveTemplate), _Analysis);
            txtName.Text = this._Template.Name;
            txtDescription.Text = this._Template.Description;

            // MakeTree may remove some nodes from a Category tree, so show
            //   normal tree first, if it's selected, then remove.
            ShowTree();

            ShowCategoryTree();

            // Select a node in the tree
            if (CategoryTree.Nodes.Count > 0)
                CategoryTree.SelectedNode = CategoryTree.Nodes[0];
            // Each selection raises AfterSelect, so ShowNode runs for the category tree and then
            // for the type tree. _GraphNode therefore ends on the type tree's first node.
            if (Tree.Nodes.Count > 0)
                Tree.SelectedNode = Tree.Nodes[0];

			// Also covers the case where neither tree has a node to select, so ShowNode never
			// reached EnableFinish.
			EnableFinish();
        }

        /// <summary>
        /// Fills the type tree in the order Layers, Assumptions, Indicators, Alerts, Charts, adding
        /// only the groups the graph has. Depth differs by type: layers go group, layer, category,
        /// attribute; assumptions and indicators go group, category, item; alerts and charts hang
        /// directly under their group. Each TemplateNode is recorded on its graph node so later
        /// lookups can map between the two.
        /// </summary>
        private void ShowTree()
        {
            TemplateGraphNode graphnode = null;
            TemplateNode node = null;

            TemplateNode layers_node = null;
            TemplateNode aligned_node = null;
            TemplateNode loadable_node = null;

            // Turn off Tree handler, attributes are still creating but not to be shown until
            // checked or mapped
			Tree.SuspendLayout();

            // LAYERS
            graphnode = this._Graph.GetNode(ecv_ComponentType.Layer);
            if (graphnode != null)
            {
                // Group nodes have no component, so GetImageIndex gives them the folder picture
                // for their current flag.
                layers_node = new TemplateNode("Layers", GetImageIndex(graphnode));
                Tree.Nodes.Add(layers_node);
                graphnode.AddTreeNode(layers_node);

                foreach (TemplateGraphNode layernode in graphnode.ChildNodes)
                {
                    aligned_node = new TemplateNode(((ICVLayer)layernode.Component).Name, GetImageIndex(layernode));
                    layers_node.Nodes.Add(aligned_node);
                    layernode.AddTreeNode(aligned_node);
                    aligned_node.Expand();

                    foreach (TemplateGraphNode catnode in layernode.ChildNodes)
                    {
                        node = new TemplateNode(catnode.Component.Name, GetImageIndex(catnode));
                        aligned_node.Nodes.Add(node);
                        catnode.AddTreeNode(node);

                        foreach (TemplateGraphNode attrnode in catnode.ChildNodes)
                        {
                            loadable_node = new TemplateNode(attrnode.Component.Name, GetImageIndex(attrnode));
                            node.Nodes.Add(loadable_node);
                            attrnode.TreeNodes.Add(loadable_node);
                        }
                    }
                }

                // Only the Layers group and each layer are expanded; category nodes under layers
                // stay collapsed.
                layers_node.Expand();
            }

            // ASSUMPTIONS
            graphnode = this._Graph.GetNode(ecv_ComponentType.Assumption);
            if (graphnode != null)
            {
                layers_node = new TemplateNode("Assumptions", GetImageIndex(graphnode));
                Tree.Nodes.Add(layers_node);
                graphnode.AddTreeNode(layers_node);

                foreach (TemplateGraphNode catnode in graphnode.ChildNodes)
                {
                    node = new TemplateNode(catnode.Component.Name, GetImageIndex(catnode));
                    layers_node.Nodes.Add(node);
                    catnode.AddTreeNode(node);

                    foreach (TemplateGraphNode assumptionnode in catnode.ChildNodes)
                    {
                        loadable_node = new TemplateNode(assumptionnode.Component.Name, GetImageIndex(assumptionnode));
                        node.Nodes.Add(loadable_node);
                        assumptionnode.TreeNodes.Add(loadable_node);
                    }
                }

                layers_node.Expand();
            }


            // INDICATORS
            graphnode = this._Graph.GetNode(ecv_ComponentType.Indicator);
            if (graphnode != null)
            {
                layers_node = new TemplateNode("Indicators", GetImageIndex(graphnode));
                Tree.Nodes.Add(layers_node);
                graphnode.AddTreeNode(layers_node);

                foreach (TemplateGraphNode catnode in graphnode.ChildNodes)
                {
                    node = new TemplateNode(catnode.Component.Name, GetImageIndex(catnode));
                    layers_node.Nodes.Add(node);
                    catnode.TreeNodes.Add(node);

                    foreach (TemplateGraphNode indicatornode in catnode.ChildNodes)
                    {
                        loadable_node = new TemplateNode(indicatornode.Component.Name, GetImageIndex(indicatornode));
                        indicatornode.TreeNodes.Add(loadable_node);
                        node.Nodes.Add(loadable_node);
                    }
                }

                layers_node.Expand();
            }

            // ALERTS
            graphnode = this._Graph.GetNode(ecv_ComponentType.Alert);
            // Alerts and charts have no category level, so their items sit directly under the
            // group node.
            if (graphnode != null)
            {
                layers_node = new TemplateNode("Alerts", GetImageIndex(graphnode));
                Tree.Nodes.Add(layers_node);
                graphnode.AddTreeNode(layers_node);

                foreach (TemplateGraphNode alertnode in graphnode.ChildNodes)
                {
                    loadable_node = new TemplateNode(alertnode.Component.Name, GetImageIndex(alertnode));
                    alertnode.TreeNodes.Add(loadable_node);
                    layers_node.Nodes.Add(loadable_node);
                }

                layers_node.Expand();

            }

            // CHARTS
            graphnode = this._Graph.GetNode(ecv_ComponentType.Chart);
            if (graphnode != null)
            {
                layers_node = new TemplateNode("Charts", GetImageIndex(graphnode));
                Tree.Nodes.Add(layers_node);
                graphnode.AddTreeNode(layers_node);

                foreach (TemplateGraphNode alertnode in graphnode.ChildNodes)
                {
                    loadable_node = new TemplateNode(alertnode.Component.Name, GetImageIndex(alertnode));
                    alertnode.TreeNodes.Add(loadable_node);
                    layers_node.Nodes.Add(loadable_node);
                }

                layers_node.Expand();
            }

            Tree.ResumeLayout();
        }

        /// <summary>
        /// Fills the category tree with one top node per category under the graph's All root. Each
        /// holds up to five type nodes (Layers, Assumptions, Indicators, Alerts, Charts) that
        /// GetCatNode returns for that category, and layers carry their attributes one level
        /// deeper.
        /// </summary>
        private void ShowCategoryTree()
        {
            TemplateNode subcomponents_node = null;

            TemplateNode cat_node = null;
            TemplateNode loadable_node = null;
            TemplateNode subcomponent_node = null;

            TemplateGraphNode cat_graphnode = null;

            // Turn off Tree handler, attributes are still creating but not to be shown until
            // checked or mapped

            CategoryTree.SuspendLayout();

            // for each category create a category node with 5 component type nodes (as applicable)
            // Excludes ChildCategories - this is because child categories are only mapped as children
            // in the graph (as selected).
            foreach (TemplateGraphNode catnode in this._Graph.GetNode(ecv_ComponentType.All).CatChildNodes)
            {
                // catnode.Component is cast to ICVCategory below, so every CatChildNodes entry of
                // the All root must be a category.
                cat_node = new TemplateNode(catnode.Component.Name, GetImageIndex(catnode));
                catnode.AddTreeNode(cat_node);
                CategoryTree.Nodes.Add(cat_node);
                cat_node.Expand();

                // add node within Category Node for Layers
                cat_graphnode = this._Graph.GetCatNode(ecv_ComponentType.Layer, (ICVCategory)catnode.Component);
                // A null from GetCatNode leaves that type node out of the category.
                if (cat_graphnode != null)
                {
                    subcomponents_node = new TemplateNode("Layers", GetImageIndex(cat_graphnode));
                    cat_graphnode.AddTreeNode(subcomponents_node);
                    cat_node.Nodes.Add(subcomponents_node);

                    foreach (TemplateGraphNode layernode in cat_graphnode.CatChildNodes)
                    {
                        loadable_node = new TemplateNode(layernode.Component.Name, GetImageIndex(layernode));
                        layernode.AddTreeNode(loadable_node);
                        subcomponents_node.Nodes.Add(loadable_node);

                        foreach (TemplateGraphNode attrnode in layernode.CatChildNodes)
                        {
                            subcomponent_node = new TemplateNode(attrnode.Component.Name, GetImageIndex(attrnode));
                            attrnode.AddTreeNode(subcomponent_node);
                            loadable_node.Nodes.Add(subcomponent_node);
                        }
                    }
                }
                // add a node within Category Node for Assumptions
                cat_graphnode = this._Graph.GetCatNode(ecv_ComponentType.Assumption, (ICVCategory)catnode.Component);
                if (cat_graphnode != null)
                {
                    subcomponents_node = new TemplateNode("Assumptions", GetImageIndex(cat_graphnode));
                    cat_graphnode.AddTreeNode(subcomponents_node);
                    cat_node.Nodes.Add(subcomponents_node);

                    foreach (TemplateGraphNode assumptionnode in cat_graphnode.CatChildNodes)
                    {
                        loadable_node = new TemplateNode(assumptionnode.Component.Name, GetImageIndex(assumptionnode));
                        assumptionnode.AddTreeNode(loadable_node);
                        subcomponents_node.Nodes.Add(loadable_node);
                    }
                }

                // add a node within Category node for Indicators
                cat_graphnode = this._Graph.GetCatNode(ecv_ComponentType.Indicator, (ICVCategory)catnode.Component);
                if (cat_graphnode != null)
                {
                    subcomponents_node = new TemplateNode("Indicators", GetImageIndex(cat_graphnode));
                    cat_graphnode.AddTreeNode(subcomponents_node);
                    cat_node.Nodes.Add(subcomponents_node);

                    foreach (TemplateGraphNode indicatornode in cat_graphnode.CatChildNodes)
                    {
                        loadable_node = new TemplateNode(indicatornode.Component.Name, GetImageIndex(indicatornode));
                        indicatornode.AddTreeNode(loadable_node);
                        subcomponents_node.Nodes.Add(loadable_node);
                    }
                }

                // add a node within Category Node for Alerts
                cat_graphnode = this._Graph.GetCatNode(ecv_ComponentType.Alert, (ICVCategory)catnode.Component);
                if (cat_graphnode != null)
                {
                    subcomponents_node = new TemplateNode("Alerts", GetImageIndex(cat_graphnode));
                    cat_graphnode.AddTreeNode(subcomponents_node);
                    cat_node.Nodes.Add(subcomponents_node);

                    foreach (TemplateGraphNode alertnode in cat_graphnode.CatChildNodes)
                    {
                        loadable_node = new TemplateNode(alertnode.Component.Name, GetImageIndex(alertnode));
                        alertnode.AddTreeNode(loadable_node);
                        subcomponents_node.Nodes.Add(loadable_node);
                    }
                }

                // add a node within Category Node for Charts
                cat_graphnode = this._Graph.GetCatNode(ecv_ComponentType.Chart, (ICVCategory)catnode.Component);
                if (cat_graphnode != null)
                {
                    subcomponents_node = new TemplateNode("Charts", GetImageIndex(cat_graphnode));
                    cat_graphnode.AddTreeNode(subcomponents_node);
                    cat_node.Nodes.Add(subcomponents_node);

                    foreach (TemplateGraphNode alertnode in cat_graphnode.CatChildNodes)
                    {
                        loadable_node = new TemplateNode(alertnode.Component.Name, GetImageIndex(alertnode));
                        alertnode.AddTreeNode(loadable_node);
                        subcomponents_node.Nodes.Add(loadable_node);
                    }
                }
            }


            CategoryTree.ResumeLayout();
        }

          /// <summary>
          /// Treats a layer or an attribute as used only when it has at least one link of any type;
          /// every other component type counts as used.
          /// </summary>
          private bool IsUsed(RenmeLix.Analysis.ICVAnalysisComponent component)
        {
            bool bIsUsed = true;

            // if a layer is not linked to anything, it wasn't used

            if (component.ComponentType == ecv_ComponentType.Layer)
            {
                // a layer is not used if it is not linked to anything
                if (((ICVLayer)component).GetLinked(ecv_LinkType.All).Count <= 0)
                {
                    bIsUsed = false;
                }
            }
            else if (component.ComponentType == ecv_ComponentType.Attribute)
            {
                // an attribute is not used if it is not linked to anything
                if (((ICVElement)component).GetLinked(ecv_LinkType.All, null).Count <= 0)
                {
                    bIsUsed = false;
                }
            }

            return bIsUsed;
        }

   		/// <summary>
   		/// Builds the save dialog from the typed name. For displayName Template and fileExt sctem,
   		/// the filter reads Template Files (*.sctem)|*.sctem|All Files (*.*)|*.*. The suggested
   		/// file is the name passed through StringMod.ValidateName with .sctem appended. The dialog
   		/// opens in the template folder and asks before overwriting.
   		/// </summary>
   		private SaveFileDialog CreateSaveDialog(String displayName, String fileExt)
		{
            return new SaveFileDialog()
            {
                Title = "Save " + displayName,
                Filter = $"{displayName} Files (*.{fileExt})|*.{fileExt}|All Files (*.*)|*.*",
                OverwritePrompt = true,
                InitialDirectory = CVInfo.TemplateFolder,
                FileName = $"{StringMod.ValidateName(txtName.Text)}.{fileExt}",
                FilterIndex = 0
            };
        }

        /// <summary>
        /// Saves the whole live analysis, not the graph selection, as a super template. Layers
        /// whose source type is not in the supported list are named in a yes/no prompt. Answering
        /// No, or cancelling the file dialog, returns false and keeps the wizard open. True means a
        /// file was chosen and the save was run.
        /// </summary>
        private bool SaveSuperTemplate()
        {
            bool userAccepted = true;

            // check against supported dataset types
            var supportedDatasetTypes = TemplateUtil.SuperTemplate.SupportedDatasetTypes;
            string badLayers = "";
            // Each unsupported layer adds one line: a tab, the layer name, its source type in
            // parentheses, and a newline.
            foreach (ICVLayer layer in _Analysis.Layers)
            {
                if (!supportedDatasetTypes.Contains(layer.SourceType))
                {
                    badLayers += $"\t{layer.Name} ({layer.SourceType.ToString()}){Environment.NewLine}";
                }
            }
            // An empty list means every layer is supported, and no prompt is shown.
            if (!string.IsNullOrEmpty(badLayers))
            {
                string msg = "The following layers are not supported and they will not be created when loading this super template.  Do you want to continue?" + Environment.NewLine + badLayers;
                userAccepted = (RenmeLix.BasicUI.MessageBox.Show(this, msg, "Unsupported Layers", MessageBoxButtons.YesNo, MessageBoxIcon.Information, MessageBoxDefaultButton.Button1, null, 600, true) == DialogResult.Yes);
            }

            if (userAccepted)
            {
                SaveFileDialog g = CreateSaveDialog(TemplateUtil.SuperTemplate.DisplayName, TemplateUtil.SuperTemplate.Extension);
                // The file dialog is owned by the application window rather than by this form.
                if (g.ShowDialog(_Extension.FormsManager.AppWindow) == DialogResult.OK)
                {
                    WaitCursor.Show();
                    // The wait cursor is cleared only after the save returns.
                    new TemplateUtil.SuperTemplate(g.FileName).SaveTemplate(_Analysis, txtName.Text, txtDescription.Text);
                    WaitCursor.Clear();
                    return true;
                }
                return false;
            }
            return false;
        }
        /// <summary>
        /// Writes the components checked in the graph into a new, empty analysis and saves it as a
        /// .sctem file. It returns false only when the file dialog is cancelled. Once a file is
        /// chosen it returns true, even after showing the save-error message.
        /// </summary>
        private bool SaveTemplate()
        {
            
			SaveFileDialog g = CreateSaveDialog("Template", "sctem");
			if (g.ShowDialog(_Extension.FormsManager.AppWindow) == DialogResult.OK)
			{
				ICVAnalysis aAnalysis = null;
				TemplateGraphNode gnode = null;
				ICVLayer oLayer = null;
				ICVLayer oNewLayer = null;
				ICVAlert oAlert = null;
				ICVDataset oLayerDataset = null;
				Hashtable htDatasets = new Hashtable();
				ArrayList Components = new ArrayList();
				bool bIncludesMap = false;


				// create and name the new analysis
				aAnalysis = this._Extension.CreateEmptyAnalysis();
				// The new analysis takes its name and description from the text boxes, which the
				// user may have edited, and its author from the template.
				aAnalysis.Name = txtName.Text;
				aAnalysis.Description = txtDescription.Text;
				aAnalysis.Author = this._Template.Author;
				aAnalysis.DateCreated = DateTime.Now;
				aAnalysis.DateModified = DateTime.Now;

				// save the used categories in the new analysis
				foreach (ICVCategory c in this._Template.Categories)
				{
					// Every category of the template is copied, whatever its create flag.
					aAnalysis.Categories.Add(c);
				}

				// load a copy of the selected layers, attributes and datasets into the analysis
				gnode = this._Graph.GetNode(ecv_ComponentType.Layer);
				// Layers are handled first so that, by the time alerts are checked, Components
				// already holds every layer and attribute an alert might be linked to.
				if (gnode != null)
				{
					// The Layers group node's own flag is not consulted here; each layer's
					// ToBeCreated decides.
					foreach (TemplateGraphNode layernode in gnode.ChildNodes)
					{
						if (layernode.ToBeCreated)
						{
							bIncludesMap = true;

							// note that we don't bother saving the layer's alignobject as it will necessarily
							// be re-aligned when the template is applied
							oLayer = (ICVLayer)layernode.Component;

							// save a copy of the layer for the template expression evaluator
							Components.Add(oLayer);

							// if there's no CVTemplateDataset already for the layers ICVDataset, then
							// create a new one and put it in the hashtable
							oLayerDataset = (ICVDataset)htDatasets[oLayer.Dataset];

							// One CVTemplateDataset is made per source dataset. Two layers on the
							// same ICVDataset share the wrapper found in htDatasets, so its
							// attribute list collects the attributes of both.
							if (oLayerDataset == null)
							{
								oLayerDataset = new CVTemplateDataset(oLayer.Dataset);
								htDatasets[oLayer.Dataset] = oLayerDataset;
							}

							// create a CVTemplateDataset and CVTemplateLayer for this layer
							// do it in this way to take advantage of cached
							// information on this dataset to improve performance.

							oNewLayer = new CVTemplateLayer(oLayer, oLayerDataset);

							// hook the new layer to the new dataset.
							oLayerDataset.Layers.Add(oNewLayer);
							aAnalysis.Datasets.Add(oLayerDataset);

							// even if this layer is not dependent on its shape field, save the shape field
							// if it exists, the layer will stil have it when loaded as part of a template

							try
							{
								// The shape field is saved only for layers with an ArcLayerID of
								// zero or more. Any exception while resolving it, such as a
								// missing file, leaves the layer saved without it.
								if (oLayer.ArcLayerID >= 0)
								{
									ICVAttribute oAttr = null;
									oAttr = oLayer.Attributes.GetByFieldName(ArcHelper.GetShapeFieldName(oLayer.GetArcLayer()));
									if (oAttr != null)
									{
										oLayerDataset.Attributes.Add(oAttr);
										Components.Add(oAttr);
									}
								}
							}
							catch (Exception)
							{
								// we can get a file not found exception here, just swallow it
							}

							// save all attributes that the user selected
							foreach (TemplateGraphNode attrnode in layernode.ChildNodes)
							{
								foreach (TemplateGraphNode catnode in attrnode.ChildNodes)
								{
									// Skips an attribute already in the dataset's list, such as
									// the shape field or one added for another layer on the same
									// dataset, so it is not added twice.
									if (catnode.ToBeCreated && !oLayerDataset.Attributes.Contains(catnode.Component))
									{
										oLayerDataset.Attributes.Add(catnode.Component);
										Components.Add(catnode.Component);

									}
								}
							}
						}
					}
				}


				// save all assumptions that the user selected
				gnode = this._Graph.GetNode(ecv_ComponentType.Assumption);
				// Assumptions and indicators sit one level below their group, under category
				// nodes, so two loops are needed.
				if (gnode != null)
				{
					
					foreach (TemplateGraphNode catnode in gnode.ChildNodes)
					{
						foreach (TemplateGraphNode assumptionnode in catnode.ChildNodes)
						{
							if (assumptionnode.ToBeCreated)
							{
								aAnalysis.Assumptions.Add(assumptionnode.Component);
								Components.Add(assumptionnode.Component);
							}
						}
					}
				}


				// save all indicators that the user selected
				gnode = this._Graph.GetNode(ecv_ComponentType.Indicator);
				if (gnode != null)
				{
					foreach (TemplateGraphNode catnode in gnode.ChildNodes)
					{
						foreach (TemplateGraphNode indicatornode in catnode.ChildNodes)
						{
							if (indicatornode.ToBeCreated)
							{
								aAnalysis.Indicators.Add(indicatornode.Component);
								Components.Add(indicatornode.Component);
							}
						}
					}
				}


				// save all charts that the user selected
				gnode = this._Graph.GetNode(ecv_ComponentType.Chart);
				if (gnode != null)
				{
					foreach (TemplateGraphNode chartnode in gnode.ChildNodes)
					{
						if (chartnode.ToBeCreated)
						{
							aAnalysis.Charts.Add(chartnode.Component);
							Components.Add(chartnode.Component);
						}
					}
				}


				// save the user-selected alerts whose associated layer or
				// attribute was loaded
				gnode = this._Graph.GetNode(ecv_ComponentType.Alert);
				if (gnode != null)
				{
					foreach (TemplateGraphNode alertnode in gnode.ChildNodes)
					{
						if (alertnode.ToBeCreated)
						{
							oAlert = (ICVAlert)alertnode.Component;

							// An alert is saved only if the element it is linked to was saved
							// above. A checked alert on an unchecked layer or attribute is
							// dropped.
							if (Components.Contains(oAlert.LinkElement))
							{
								aAnalysis.Alerts.Add(oAlert);
								Components.Add(oAlert);
							}
						}
					}
				}


				// save all links that exist between the saved components
				foreach (ICVLink l in this._Template.Links)
				{
					// Every link in the template is added as is; no filtering against the saved
					// components happens in this loop.
					aAnalysis.Links.Add(l);
				}


				// save this analysis to the template file
				CVTemplateFile zTF = new CVTemplateFile(this._Extension, g.FileName, ecv_TemplateFileMode.Write);
				zTF.Template = aAnalysis;

				// if loading layers (and therefore data), must save the map
				// as well to insure that the spatial reference will match when
				// data loaded from the template.
				if (bIncludesMap)
				{
					// if the template to be saved was a scenario, then save the world file from that scenario
					if (this._Template.ActiveMapIsScenario)
					{
						// The active scenario's map is looked up by its name in the template's
						// scenarios.
						zTF.Map = this._Template.Scenarios[this._Template.ActiveMapName].Map;
					}
					else
					{
						// otherwise, bIncludesMap implies there must be a layer, which
						// implies a spatial reference - use the base world file.
						zTF.Map = this._Template.Scenarios.BaseScenario.Map;
					}
				}

				// A failed write shows a message. The method's result still reports only that a
				// file was chosen.
				if (!zTF.SaveTemplate())
                {
                    RenmeLix.BasicUI.MessageBox.Show(this, "An error occured while saving the template.", "Save Template",
                        MessageBoxButtons.OK, MessageBoxIcon.Exclamation,
                        MessageBoxDefaultButton.Button1, null, 400, true);
                }
               
				return true;
            }
            // Cancelling the file dialog leaves the wizard open.
            return false;
        }
        /// <summary>
        /// Loads the checked parts of the template into _Analysis through a component loader, in
        /// the order categories, layers with attributes, assumptions, indicators, alerts, charts.
        /// Unlike SaveTemplate, a whole type group is skipped when its group node is not to be
        /// created. Returns false and keeps the wizard open when a checked layer has no target and
        /// may not be created new, or when loading throws. Otherwise it offers the update command
        /// for the loaded layers.
        /// </summary>
        private bool ApplyTemplate()
        {
            RenmeLix.Analysis.ICVAnalysisComponentLoader oLoader = null;
            TemplateGraphNode gnode = null;
			System.Collections.ArrayList layers = new System.Collections.ArrayList();

			// create a loader
            oLoader = this._Extension.CreateAnalysisComponentLoader();


			// add user-selected categories to the loader
			foreach (TemplateGraphNode catnode in this._Graph.GetNode(unchecked(ecv_ComponentType.All)).CatChildNodes)
			{
				// Only categories flagged for creation are added to the loader.
				if (catnode.ToBeCreated)
				{
					oLoader.AddCategory((ICVCategory)catnode.Component);
				}
			}


			// Add user-selected user-selected layers, attributes and datasets
			// to the loader
			gnode = this._Graph.GetNode(ecv_ComponentType.Layer);
			if (gnode != null) {
				if (gnode.ToBeCreated) {
					foreach (TemplateGraphNode layernode in gnode.ChildNodes) {
						// The target check below runs before Load is called, so a layer that
						// cannot be aligned stops the whole apply without loading anything.
						if (layernode.ToBeCreated) {
							// it should mean something is wrong that we have a null AlignObject
							// but the node says it should be created
							if (layernode.AlignObject == null && !layernode.AllowCreateNew)
							{
								RenmeLix.BasicUI.MessageBox.Show(this, "The layer '" + layernode.Component.Name + "' cannot be created.  You must align this layer to an existing dataset before you can apply this template.", "Load Template", MessageBoxButtons.OK, MessageBoxIcon.Exclamation);
								return false;
							}

							// Collected so the dynamic-attribute update can be offered after
							// loading.
							layers.Add(layernode.Component);

							// A null AlignObject here means a new dataset is created. The check
							// above allows that only when AllowCreateNew is set.
							oLoader.AddDataset((ICVLayer)layernode.Component, layernode.AlignObject, layernode.LoadSymbology);

							foreach (TemplateGraphNode attrnode in layernode.ChildNodes) {
								foreach (TemplateGraphNode catnode in attrnode.ChildNodes) {
									if (catnode.ToBeCreated) {
										// Attributes are aligned by field name. Convert.ToString
										// turns a null AlignObject into an empty string.
										oLoader.AddAttribute((ICVAttribute)catnode.Component,
                                            Convert.ToString(catnode.AlignObject));
									}
								}
							}
						}
					}
				}
			}


			// Add user-selected assumptions to the loader
			gnode = this._Graph.GetNode(ecv_ComponentType.Assumption);
			if (gnode != null) {
				if (gnode.ToBeCreated) {
					foreach (TemplateGraphNode catnode in gnode.ChildNodes) {
						foreach (TemplateGraphNode assumpnode in catnode.ChildNodes) {
							if (assumpnode.ToBeCreated) {
								oLoader.AddAssumption((ICVAssumption)assumpnode.Component);
							}
						}
					}
				}
			}


			// Add user-selected indicators to the loader
			gnode = this._Graph.GetNode(ecv_ComponentType.Indicator);
			if (gnode != null) {
				if (gnode.ToBeCreated) {
					foreach (TemplateGraphNode catnode in gnode.ChildNodes) {
						foreach (TemplateGraphNode indicatornode in catnode.ChildNodes) {
							if (indicatornode.ToBeCreated) {
								oLoader.AddIndicator((ICVIndicator)indicatornode.Component);
							}
						}
					}
				}
			}


			// Add user-selected alerts to the loader
			gnode = this._Graph.GetNode(ecv_ComponentType.Alert);
			if (gnode != null) {
				if (gnode.ToBeCreated) {
					foreach (TemplateGraphNode alertnode in gnode.ChildNodes) {
						if (alertnode.ToBeCreated) {
							oLoader.AddAlert((ICVAlert)alertnode.Component);
						}
					}
				}
			}

			// Add user-selected charts to the loader
			gnode = this._Graph.GetNode(ecv_ComponentType.Chart);
			if (gnode != null) {
				if (gnode.ToBeCreated) {
					foreach (TemplateGraphNode chartnode in gnode.ChildNodes) {
						if (chartnode.ToBeCreated) {
							oLoader.AddChart((ICVChart)chartnode.Component);
						}
					}
				}
			}



			// load all gathered information into the currently active analysis
            try
            {
                WaitCursor.Show();
				
				// The template's map, possibly null, must be set before Load.
				oLoader.SourceMap = this._TemplateMap;
                oLoader.Load(this._Analysis);
                // Refresh errors are swallowed so that a completed load is not reported as failed
                // just because the view could not redraw.
                try
                {
                    // added to trick out any problems in renaming map-added layers
					//   - if this doesn't happen, it won't happen until the analysis is reloaded.
					if (_Analysis.Document.Document is IActiveView)
						((IActiveView)(_Analysis.Document.Document)).ContentsChanged();
                    _Analysis.Document.RefreshTOC(null);
                    _Analysis.Document.RefreshView(null);
                }
                catch (Exception)
                {
                }
                WaitCursor.Clear();

			}
			catch (Exception e)
			{
				// The wait cursor is cleared before the message appears.
				WaitCursor.Clear();
				RenmeLix.BasicUI.MessageBox.Show(this, "An error occured while applying the template.  In order to avoid corrupting your analysis, you should close it immediately and discard the changes.", "Error Applying Template", MessageBoxButtons.OK, MessageBoxIcon.Exclamation, MessageBoxDefaultButton.Button1, e.StackTrace, 400, true);
				return false;
			}

            // give the user the option to update any dynamic attributes in the layers
            // selected for the template
            if (layers.Count > 0)
            {

                // First check whether the user has dynamic attributes they want update
                string sMessage = null; 
                ArrayList FullyLinkedLayers = new ArrayList();

                sMessage = "Dynamic attributes in the layers just loaded from the template ";
                sMessage += "should be updated before continuing with your analysis.  Do you want to update these layers now?";

                // can't stop now - it's too late to cancel, so they better update
                if (RenmeLix.BasicUI.MessageBox.Show(this, sMessage, "Update Data", MessageBoxButtons.YesNo, MessageBoxIcon.Information, MessageBoxDefaultButton.Button1, null, 400, true) == DialogResult.Yes)
                {
                    foreach (ICVLayer l in layers)
                    {
                        // When the loader renamed a layer, RenamedComponents holds its new name. A
                        // null entry means the layer's own name is still in use.
                        if (oLoader.RenamedComponents[l] == null)
                        {
                            FullyLinkedLayers.Add(l.Name);
                        }
                        else
                        {
                            FullyLinkedLayers.Add(Convert.ToString(oLoader.RenamedComponents[l]));
                        }
                    }

                    // The layer names reach the update command through the shared CVState context
                    // item, which must be set before the command runs.
                    RenmeLix.Utility.CVState.Instance().ContextItem = FullyLinkedLayers;
                    RenmeLix.Analysis.ArcHelper.ExecuteCommandItem(this._Analysis.Document.Document, "RenmeLix.MxExtension.UpdateAnalysisCmd");
                }
            }

			// Returns true even when the user declines the update, because the load itself has
			// already happened.
			return true;
        }

        /// <summary>
        /// Sets the Finish button. Saving always enables it. Loading disables it at the first layer
        /// that is to be created but not aligned, or that targets create-new without
        /// AllowCreateNew, or at the first attribute that is to be created but not aligned. With no
        /// layer group, or with nothing blocking, it is enabled.
        /// </summary>
        private void EnableFinish()
        {

            switch (_Mode) 
			{
	            case ecv_TemplateMode.LoadTemplate:
					{
						// Below code iterates through all layer nodes and their attributes to 
						// ensure that each layer and attribute marked to be created has been aligned.
						// If so, the Finish button is enabled.
						if (_Graph.GetNode(ecv_ComponentType.Layer) != null)
						{
							foreach (TemplateGraphNode layernode in _Graph.GetNode(ecv_ComponentType.Layer).ChildNodes)
							{
								if (layernode.ToBeCreated && layernode.IsAligned == false)
								{
									btnFinish.Enabled = false;
									return;
								}
                                // aligned to [create new] and unable to be created
                                if (layernode.ToBeCreated && layernode.AlignObject == null && !layernode.AllowCreateNew)
                                {
                                    btnFinish.Enabled = false;
                                    return;
                                }


								// Attributes are checked under every layer visited, including
								// layers that are not marked for creation.
								foreach (TemplateGraphNode catnode in layernode.ChildNodes)
								{
									foreach (TemplateGraphNode attrnode in catnode.ChildNodes)
									{
										if (attrnode.ToBeCreated && attrnode.IsAligned == false)
										{
											btnFinish.Enabled = false;
											return;
										}
									}
								}
							}
						}
						btnFinish.Enabled = true;
						break;
					}
	            case ecv_TemplateMode.SaveTemplate:
					btnFinish.Enabled = true;
		            break;
			}
		}

        /// <summary>
        /// Shows the details for a tree node. It records the graph node in _GraphNode, chooses
        /// among the align, description, formula and grid panels by mode, tree and component type,
        /// and sets the check box caption. It then fills the text boxes, stacks the visible panels
        /// into the free height and binds the grid. A null node hides everything and leaves
        /// _GraphNode unchanged.
        /// </summary>
        private void ShowNode(TemplateNode node)
        {
            if (node == null)
            {
                this.chkCreate.Visible = false;
                this.pnlAlign.Visible = false;
                this.pnlDescription.Visible = false;
                this.pnlFormula.Visible = false;
                this.pnlSubComponents.Visible = false;
                return;
            }

            // Layout is suspended so the panel moves and resizes take effect together at
            // ResumeLayout.
            this.SuspendLayout();


            TemplateGraphNode oNode = null;
            string sType = null;
            RenmeLix.Analysis.ICVAnalysisComponent oComp = null;

            ecv_TemplateGraphTreeType oTree = ecv_TemplateGraphTreeType.Normal;
            
            // compute current tree
            if (node.TreeView == Tree)
            {
                oTree = ecv_TemplateGraphTreeType.Normal;
            }
            else if (node.TreeView == CategoryTree)
            {
                oTree = ecv_TemplateGraphTreeType.Category;
            }

            // Later handlers work from _GraphNode, so it is updated before any panel is filled.
            oNode = _Graph.GetNode(node);
            _GraphNode = oNode;

            // most things have a create checkbox, but not all
            chkCreate.Visible = true;

            this.pnlAlign.Visible = false;
            this.pnlDescription.Visible = false;
            this.pnlFormula.Visible = false;
            this.pnlSubComponents.Visible = false;


            // A node without a component is a type group or the root. The grid lists its children,
            // except at the root, whose type value is -1.
            if (oNode.Component == null)
            {
                // add a possible grid of components for this component type
                // the collectoin will create attribute choices:
                //   [ATTRIBUTE NAME] [DO NOT LOAD]

                // Adding a grid for every component node except the root node
                if ((int)oNode.ComponentType != -1)
                {
                    this.pnlSubComponents.Visible = true;
                }

                switch (_Mode)
                {
                    case ecv_TemplateMode.SaveTemplate:
                        // For a group labelled Layers in the type tree this gives Save all layers
                        // to the template.
                        if (oTree == ecv_TemplateGraphTreeType.Normal)
                        {
                            chkCreate.Text = "Save all " + node.Text.ToLower() + " to the template";
                        }
                        else if (oTree == ecv_TemplateGraphTreeType.Category)
                        {
                            // For a Charts node under a category named Roads this gives Save all
                            // charts in category Roads to the template.
                            chkCreate.Text = "Save all " + node.Text.ToLower() + " in category " + node.Parent.Text + " to the template";
                        }
                        break;
                    case ecv_TemplateMode.LoadTemplate:
                        if (oTree == ecv_TemplateGraphTreeType.Normal)
                        {
                            chkCreate.Text = "Load all " + node.Text.ToLower() + " from the template";
                        }
                        else if (oTree == ecv_TemplateGraphTreeType.Category)
                        {
                            chkCreate.Text = "Load all " + node.Text.ToLower() + " in category " + node.Parent.Text + " from the template";
                        }
                        break;
                }
            }
            else
            {
                // sType is the lower-case component type name, used in captions such as Save
                // indicator X to the template.
                sType = GUIHelper.GetComponentTypeString(oNode.Component).ToLower();
                oComp = oNode.Component;

                switch (_Mode)
                {
                    case ecv_TemplateMode.SaveTemplate:
                        // When saving, attributes and indicators show description and formula,
                        // layers and type-tree categories show the grid, and other types show only
                        // the description.
                        if (oComp.ComponentType == RenmeLix.Analysis.ecv_ComponentType.Attribute || oComp.ComponentType == RenmeLix.Analysis.ecv_ComponentType.Indicator)
                        {
                            this.pnlDescription.Visible = true;
                            this.pnlFormula.Visible = true;
                        }
                        else if (oComp.ComponentType == ecv_ComponentType.Category)
                        {
                            if (oTree == ecv_TemplateGraphTreeType.Normal)
                            {
                                // Only add a possible grid of attributes if this is not a category tree, for other types always add a grid
                                this.pnlSubComponents.Visible = true;
                            }
                        }
                        else if ((int)oComp.ComponentType == (int)ecv_ComponentType.Layer)
                        {
                            // always add possible grid of attributes
                            this.pnlSubComponents.Visible = true;
                        }
                        else
                        {
                            this.pnlDescription.Visible = true;
                        }

                        if (oComp.ComponentType == ecv_ComponentType.Category)
                        {
                            if (oTree == ecv_TemplateGraphTreeType.Normal)
                            {
                                // A category under a layer groups attributes, so its caption names
                                // the layer taken from the parent tree node.
                                if ((int)oNode.Parent.ComponentType == (int)ecv_ComponentType.Layer)
                                {
                                    chkCreate.Text = "Save all attributes in layer " + node.Parent.Text + " in category " + oComp.Name + " to the template";
                                }
                                else
                                {
                                    chkCreate.Text = "Save all " + node.Parent.Text.ToLower() + " in category " + oComp.Name + " to the template";
                                }
                            }
                            else if (oTree == ecv_TemplateGraphTreeType.Category)
                            {
                                chkCreate.Text = "Save all components in category " + oComp.Name + " to the template";
                            }
                        }
                        else
                        {
                            chkCreate.Text = "Save " + sType + " " + oComp.Name + " to the template";
                        }

                        break;
                    case ecv_TemplateMode.LoadTemplate:
                        // When loading, layers and attributes also show the align panel, which
                        // ListAlign fills. A layer also shows its attribute grid.
                        if ((int)oComp.ComponentType == (int)ecv_ComponentType.Layer)
                        {
                            this.pnlAlign.Visible = true;
                            this.pnlSubComponents.Visible = true;
                            this.pnlDescription.Visible = true;
                            ListAlign(oNode);
                        }
                        else if (oComp.ComponentType == ecv_ComponentType.Attribute)
                        {
                            this.pnlAlign.Visible = true;
                            this.pnlDescription.Visible = true;

                            // Only attributes that have a formula show the formula panel when
                            // loading.
                            if (((ICVFormulaElement)oComp).HasFormula)
                            {
                                this.pnlFormula.Visible = true;
                            }
                            ListAlign(oNode);
                        }
                        else if (oComp.ComponentType == ecv_ComponentType.Category)
                        {
                            // Only add a possible grid of attributes if this is not a category tree, for other types always add a grid
                            if (oTree == ecv_TemplateGraphTreeType.Normal)
                            {
                                this.pnlSubComponents.Visible = true;
                            }
                        }
                        else if (oComp.ComponentType == ecv_ComponentType.Indicator)
                        {
                            this.pnlDescription.Visible = true;
                            this.pnlFormula.Visible = true;
                        }
                        else
                        {
                            this.pnlDescription.Visible = true;
                        }

                        // checkbox
                        if (oComp.ComponentType == ecv_ComponentType.Category)
                        {
                            if (oTree == ecv_TemplateGraphTreeType.Normal)
                            {
                                if ((int)oNode.Parent.ComponentType == (int)ecv_ComponentType.Layer)
                                {
                                    chkCreate.Text = "Load all attributes in layer " + node.Parent.Text + " in category " + oComp.Name + " from the template";
                                }
                                else
                                {
                                    chkCreate.Text = "Load all " + node.Parent.Text.ToLower() + " in category " + oComp.Name + " from the template";
                                }
                            }
                            else if (oTree == ecv_TemplateGraphTreeType.Category)
                            {
                                chkCreate.Text = "Load all components in category " + oComp.Name + " from the template";
                            }
                        }
                        else
                        {
                            chkCreate.Text = "Load " + sType + " " + oComp.Name + " from the template";
                        }
                        break;
                }

                // Attribute descriptions are prefixed with the field type, plus the length for
                // strings. For example: Field Type: String, Length: 50, a blank line, then the
                // description.
                if (oComp.ComponentType == ecv_ComponentType.Attribute)
                {
                    ICVAttribute oAttr = null;

                    oAttr = (ICVAttribute)oComp;

                    if (oAttr.DataType == ecv_FieldType.String)
                    {
                        this.txtComponentDescription.Text = "Field Type: " + oAttr.DataType.ToString() + Environment.NewLine + "Length: " + oAttr.FieldProps.Length.ToString() + Environment.NewLine + Environment.NewLine + oAttr.Description;
                    }
                    else
                    {
                        this.txtComponentDescription.Text = "Field Type: " + oAttr.DataType.ToString() + Environment.NewLine + Environment.NewLine + oAttr.Description;
                    }
                }
                else
                {
                    this.txtComponentDescription.Text = oComp.Description;
                }

                // display information
                if (oComp.ComponentType == ecv_ComponentType.Attribute)
                {
                    // txtFormula is rewritten only for attributes and indicators. Other types keep
                    // the previous text, but their formula panel stays hidden.
                    this.txtFormula.Text = ((ICVAttribute)oComp).FormulaString;
                }
                else if (oComp.ComponentType == ecv_ComponentType.Indicator)
                {
                    this.txtFormula.Text = ((ICVIndicator)oComp).FormulaString;
                }
            }

            // get state of create check box
            this.UpdateCreateCheckBox(oNode);

            // hide description if there is nothing in it
            if (this.pnlDescription.Visible == true && this.txtComponentDescription.Text.Trim() == "")
            {
                // A description of only whitespace hides its panel before the heights below are
                // computed, so the other panels take its space.
                this.pnlDescription.Visible = false;
            }

            // compute visible panel height
            int nHeight = 0;
            // Free height runs from the check box down to the align panel, or down to the bottom
            // of pnlOptions less a 4-pixel margin. With the designer sizes the check box ends at
            // 36, which gives 268 - 36 = 232 with the align panel and 320 - 36 - 4 = 280 without
            // it.
            if (this.pnlAlign.Visible)
            {
                nHeight = this.pnlAlign.Top - this.chkCreate.Bottom;
            }
            else
            {
                nHeight = this.pnlOptions.Height - this.chkCreate.Bottom - 4;
            }


            // divide height up depending on whether some panels visible
            if (pnlDescription.Visible == true && (pnlFormula.Visible || pnlSubComponents.Visible))
            {
                // divide height for number of panels
                pnlDescription.Height = System.Convert.ToInt32(nHeight / 3);
                // With a second panel, the description takes one third and the other panel two
                // thirds, in integer division: a free height of 232 gives 77 and 154.
                pnlDescription.Top = chkCreate.Bottom;

                if (this.pnlFormula.Visible)
                {
                    pnlFormula.Height = System.Convert.ToInt32((nHeight * 2 / 3));
                    pnlFormula.Top = pnlDescription.Bottom;
                }
                else if (pnlSubComponents.Visible)
                {
                    pnlSubComponents.Height = System.Convert.ToInt32((nHeight * 2 / 3));
                    pnlSubComponents.Top = pnlDescription.Bottom;
                }
            }
            else
            {
                // use all the available height
                if (pnlFormula.Visible)
                {
                    // When the description has no companion, the one remaining panel fills the
                    // whole free height.
                    pnlFormula.Height = nHeight;
                    pnlFormula.Top = chkCreate.Bottom;
                }
                else if (pnlSubComponents.Visible)
                {
                    pnlSubComponents.Height = nHeight;
                    pnlSubComponents.Top = chkCreate.Bottom;
                }
                else if (pnlDescription.Visible)
                {
                    pnlDescription.Height = nHeight;
                    pnlDescription.Top = chkCreate.Bottom;
                }
            }

            // display grid if we need one
            if (pnlSubComponents.Visible)
            {
                // The grid is rebuilt only when visible, and only after its height is set.
                ShowComponentGrid(oNode, oTree);
            }

            this.ResumeLayout();

        }

        // called when the create status is changed (load or save)
        internal void UpdateCreateCheckBox()
        {
            // Re-reads the check box state for the node last shown.
            this.UpdateCreateCheckBox(null);
        }
        /// <summary>
        /// Writes a create flag into the check box without feeding it back to the graph: Create
        /// checks it, Partial switches to three-state Indeterminate, and DontCreate unchecks it.
        /// The flag read is _GraphNode's. A null argument falls back to _GraphNode, and with
        /// neither set nothing happens. EnableFinish runs afterwards.
        /// </summary>
        internal void UpdateCreateCheckBox(TemplateGraphNode node)
        {
            // this.Graph doesn't work since it can only provide either the
            // regular tree or category tree representation of a node.
            // this.GraphNode is for the last displayed node, which is always
            // set to the last parameter passed in if the node was a valid nodes
            if (node == null)
            {
                node = this._GraphNode;
            }

            if (node == null)
                return;
            

            this._bIgnoreCheck = true;

            chkCreate.SuspendLayout();

            // Resetting ThreeState and the state first means a flag outside the three cases leaves
            // the box unchecked and two-state.
            chkCreate.ThreeState = false;	
							// flipping to three state when needed always comes 
							// before the Indeterminate flag being is set  but the
							// Checked boolean is still readable even in 3-state.
            chkCreate.CheckState = CheckState.Unchecked;

            if (_GraphNode.CreateFlag == ecv_TemplateItemCreateFlag.Create)
            {
				// Create
                chkCreate.Checked = true;
            }
            else if (_GraphNode.CreateFlag == ecv_TemplateItemCreateFlag.Partial)
            {
				// Indeterminate
                chkCreate.ThreeState = true;
                chkCreate.CheckState = CheckState.Indeterminate;
            }
            else if (_GraphNode.CreateFlag == ecv_TemplateItemCreateFlag.DontCreate)
            {
				// Don't create
                chkCreate.Checked = false;
            }

            chkCreate.ResumeLayout();

            // Cleared before EnableFinish, so later user clicks are handled again.
            _bIgnoreCheck = false;

            EnableFinish();
        }

        // Shows the grid for sub-components of a node.
        private void ShowComponentGrid(TemplateGraphNode node, ecv_TemplateGraphTreeType tree) {
            // Binds grdComponents to rows for the sub-components of node in the given tree. A
            // group node lists its children of the same type, and a layer lists its attributes. A
            // category lists attributes when under a layer, or children of its parent's type
            // otherwise; a category under the root, or any leaf, leaves the grid as it was. When
            // loading, rows get align targets: _Layers for a layer group, or the fields or
            // attributes of the layer's AlignObject.
            bool bLoad = false;
            TemplateGraphNode oParent = null;
            TemplateNodeCollection oCol = null;
            // list of templategraphnodes
            ArrayList oSubComps = null;
            TemplateGraphNode oRefNode = null;
            object oComponent = null;
            bool bLayer = false;

            bLoad = (this._Mode == ecv_TemplateMode.LoadTemplate);

            // ref node is the node we are taking components from (children or category nodes)
            oRefNode = node;

            // The parent comes from whichever tree shows the node, because a graph node has
            // different parents in the type and category trees.
            switch (tree)
            {
                case ecv_TemplateGraphTreeType.Normal:
                    oParent = oRefNode.Parent;
                    break;

                case ecv_TemplateGraphTreeType.Category:
                    oParent = oRefNode.CatParent;
                    break;
            }

            if (oRefNode.Component == null)
            {
                // mix in sub-components from children nodes
                oSubComps = this._Graph.GetChildren(oRefNode, oRefNode.ComponentType, tree);

                oCol = this.NewTemplateNodeCollection(oRefNode.ComponentType);

                lblSubComponents.Text = GUIHelper.GetComponentTypeString(oRefNode.ComponentType) + "s:";

                // provide a list of layers so that we can align category stuff to layers
                if (oRefNode.ComponentType == ecv_ComponentType.Layer)
                {
                    // Only layer groups offer layers as align targets in each row.
                    bLayer = true;
                }

            }
            else if ((int)oRefNode.ComponentType == (int)ecv_ComponentType.Layer)
            {
                // layer: remix in attributes from children nodes
                oSubComps = this._Graph.GetChildren(oRefNode, ecv_ComponentType.Attribute, tree);

                // A layer's attribute rows are aligned against the layer's own AlignObject, a
                // table or an ICVLayer chosen for it.
                oCol = this.NewTemplateNodeCollection(ecv_ComponentType.Attribute);

                // give a listing of things to align with comprised of items which
                // have the same dataset as this
                // note that oLayer.Layers produces a null pointer
                // because this is a CVTemplateLayer.
                oComponent = oRefNode.AlignObject;

                lblSubComponents.Text = "Attributes:";
            }
            else if (oRefNode.ComponentType == ecv_ComponentType.Category)
            {
                // category under a layer: listing should be alignable attributes 
                // in this layer, as this will determine whether the category can be
                // aligned
                if (oParent.ComponentType == ecv_ComponentType.Layer)
                {
                    // A category under a layer uses the layer's AlignObject for its attribute
                    // rows.
                    oComponent = oParent.AlignObject;

                    oSubComps = this._Graph.GetChildren(oRefNode, ecv_ComponentType.Attribute, tree);

                    oCol = this.NewTemplateNodeCollection(ecv_ComponentType.Attribute);

                    lblSubComponents.Text = "Attributes:";
                }
                else if ((int)oParent.ComponentType != -1)
                {
                    // pull things with the parent's component type, unless
                    // the parent is the root node
                    oSubComps = this._Graph.GetChildren(oRefNode, oParent.ComponentType, tree);

                    oCol = this.NewTemplateNodeCollection(oParent.ComponentType);

                    lblSubComponents.Text = GUIHelper.GetComponentTypeString(oParent.ComponentType) + "s:";
                }
                else
                {
                    // Categories directly under the root show no grid.
                    return;
                }
            }
            else
            {	// source
                // Leaf components such as attributes, alerts or charts have no sub-component grid.
                return;
            }



            // add any sub-components to the collection
            foreach (TemplateGraphNode oSubNode in oSubComps)
            {
                // In save mode, rows never get align targets.
                if (bLoad)
                {
                    if (bLayer)
                    {
                        oCol.Add(new TemplateNodeCollectionItem(this, oSubNode, this._Layers));
                    }
                    else if (oComponent != null)
                    {
                        // When the align target is neither a table nor an ICVLayer, the row is not
                        // added.
                        if (oComponent is ESRI.ArcGIS.Geodatabase.ITable)
                        {
                            oCol.Add(new TemplateNodeCollectionItem(this, oSubNode, ((ESRI.ArcGIS.Geodatabase.ITable)oComponent).Fields));
                        }
                        else if (oComponent is RenmeLix.Analysis.ICVLayer)
                        {
                            oCol.Add(new TemplateNodeCollectionItem(this, oSubNode, ((RenmeLix.Analysis.ICVLayer)oComponent).Attributes));
                        }
                    }
                    else
                    {
                        // With no align target yet, rows get no choices.
                        oCol.Add(new TemplateNodeCollectionItem(this, oSubNode));
                    }
                }
                else
                {
                    oCol.Add(new TemplateNodeCollectionItem(this, oSubNode));
                }
            }


            // An empty data member binds the collection itself. The grid then uses the table style
            // whose MappingName equals the collection's class name, as built in OnLoad.
            grdComponents.SetDataBinding(oCol, "");
        }

		// Creates a tablestyle suitable for the given component type and the given mode
        private TemplateNodeCollection NewTemplateNodeCollection(RenmeLix.Analysis.ecv_ComponentType type)
		{
            // Returns an empty collection class for the type. The auto-align button is shown only
            // for attributes and layers in load mode, where the Align collections are used. Any
            // type outside the six listed throws ArgumentException.
            btnAutoAlign.Visible = false;

            switch (type)
			{
                case ecv_ComponentType.Alert:
					return new TemplateAlertCollection();

                case ecv_ComponentType.Assumption:
					return new TemplateAssumptionCollection();

                case ecv_ComponentType.Attribute:
					switch (_Mode)
					{
						case ecv_TemplateMode.LoadTemplate:
                            btnAutoAlign.Visible = true;
							return new TemplateAlignFieldCollection();
						
						case ecv_TemplateMode.SaveTemplate:
							return new TemplateNoAlignFieldCollection();
					}
					break;			// will never reach here

                case ecv_ComponentType.Chart:
					return new TemplateChartCollection();

                case ecv_ComponentType.Indicator:
					return new TemplateIndicatorCollection();

                case ecv_ComponentType.Layer:
					{
						switch (_Mode)
						{
							case ecv_TemplateMode.LoadTemplate:
                                btnAutoAlign.Visible = true;
								return new TemplateAlignLayerCollection();
							
							case ecv_TemplateMode.SaveTemplate:
								return new TemplateNoAlignLayerCollection();
						}
						break;			// will never reach here
					}

				default:
					throw new ArgumentException("Can't create a collection of type '" + type.ToString() + "'");
			}
			return null;
		}

        /// <summary>
        /// Rebuilds the grid for the last shown node using the active tab's tree. Does nothing when
        /// no node has been shown or the active tab is neither tree.
        /// </summary>
        private void RefreshComponentGrid()
        {
            ecv_TemplateGraphTreeType oTree = ecv_TemplateGraphTreeType.Normal;

            if (this._GraphNode == null)
                return;


            if (tbcTrees.SelectedTab == tabTree)
            {
                oTree = ecv_TemplateGraphTreeType.Normal;
            }
            else if (tbcTrees.SelectedTab == tabCategoryTree)
            {
                oTree = ecv_TemplateGraphTreeType.Category;
            }
            else
            {
                return;
            }

            this.ShowComponentGrid(this._GraphNode, oTree);
        }
        /// <summary>
        /// Fills cboAlign for an attribute or layer node from GetAlignChoices and selects its
        /// current target while _bIgnoreCombo is set. Item 0 is always the create-new or must-align
        /// placeholder, which is why cboAlign_SelectedIndexChanged reads index 0 as no target.
        /// </summary>
        private void ListAlign(TemplateGraphNode node)
        {

            int nIndex = -1;
            ArrayList oChoices = null;

			// nothing can happen if the Component is null, as
			// the currentcellchanged handler for the grid will
			// control alignment for those.
            if (node.Component == null)
                return;
            
            oChoices = GetAlignChoices(node);

            cboAlign.Enabled = true;
            cboAlign.Items.Clear();
			
			// Attributes get no browse button and no symbology option.
			if (node.ComponentType == ecv_ComponentType.Attribute)
			{
		        this.chkLoadSymbology.Visible = false;
		        this.btnBrowseAlign.Visible = false;

		        lblAlign.Text = "Select the field to align this attribute with:";

				if (oChoices.Count > 0) {

					foreach (ObjectListItem o in oChoices)
					{
						cboAlign.Items.Add(o);
					}

                    _bIgnoreCombo = true;
                    // Convert.ToString turns a null target into an empty string, so an attribute
                    // with no target shows the placeholder.
                    if (Convert.ToString(node.AlignObject) == "")
                    {
                        cboAlign.SelectedIndex = 0;
                    }
                    else
                    {
                        // With the DropDownList style, setting Text selects the item whose display
                        // text equals the stored target.
                        cboAlign.Text = Convert.ToString(node.AlignObject);
                    }

					_bIgnoreCombo = false;

				}
				else {
					cboAlign.Enabled = false;
				}
			}
			else if (node.ComponentType == ecv_ComponentType.Layer)
			{
				// Layers get the browse button, and the symbology option only when they have
				// geometry or are rasters.
				ICVLayer oLayer = (ICVLayer)node.Component;
				
				this.btnBrowseAlign.Visible = true;
				
				this.lblAlign.Text = "Select the dataset to align this layer with:";

				// if the layer is a table without geometry
				if ((oLayer.GeometryType != ecv_GeometryType.Null) || (oLayer.SourceType == ecv_DatasetType.Raster))
				{
					// the user may chose to load symbology since there is geometry
					this.chkLoadSymbology.Visible = true;
				}
				else
				{
					// enforce no symbology (used later)
					this.chkLoadSymbology.Visible = false;
				}
                
				// Setting Checked raises chkLoadSymbology_CheckedChanged, which writes the same
				// value back onto _GraphNode.
				this.chkLoadSymbology.Checked = node.LoadSymbology;


                // This could become tricky when oChoices has no available datasets which are valid.
                // If nIndex stays -1, then there is no current valid selection, which is fine
                // since the combobox will be cleared anyway.  

                // Currently, cboAlign.SelectedIndex should be zero in this condition
				foreach (ObjectListItem o in oChoices)
				{
					// nIndex becomes the position the matching item is about to take, the item
					// count before the Add. If several items match, the last one wins; -1 means no
					// match.
					if (o.ToString() == GetObjectName(node.AlignObject))
					{
						nIndex = cboAlign.Items.Count;
					}
					cboAlign.Items.Add(o);
				}

				_bIgnoreCombo = true;
                // A layer to be created with no target selects the placeholder. Otherwise the
                // matched index is used, and -1 clears the selection.
                if (node.ToBeCreated && node.AlignObject == null)
                {
                    cboAlign.SelectedIndex = 0;
                }
                else
                {
                    cboAlign.SelectedIndex = nIndex;
                }

				_bIgnoreCombo = false;
			}
        }

        /// <summary>
        /// Decides whether an ArcObjects field can hold a value of the given analysis field type.
        /// Numeric analysis types accept small integer, integer, double or single fields. OID
        /// accepts OID, integer or small integer. String, date, blob and geometry need the same
        /// type, and any other analysis type never matches.
        /// </summary>
        private bool FieldTypesMatch(ESRI.ArcGIS.Geodatabase.esriFieldType aFldType, RenmeLix.Analysis.ecv_FieldType fieldtype)
		{
			bool result = false;

			if (fieldtype == ecv_FieldType.Integer || fieldtype == ecv_FieldType.Integer || fieldtype == ecv_FieldType.SmallInteger || fieldtype == ecv_FieldType.Double)
			{
                if (aFldType == ESRI.ArcGIS.Geodatabase.esriFieldType.esriFieldTypeSmallInteger ||
					aFldType == ESRI.ArcGIS.Geodatabase.esriFieldType.esriFieldTypeInteger ||
					aFldType == ESRI.ArcGIS.Geodatabase.esriFieldType.esriFieldTypeDouble ||
					aFldType == ESRI.ArcGIS.Geodatabase.esriFieldType.esriFieldTypeSingle)
				{
					result = true;
				}
			}
			else if (fieldtype == ecv_FieldType.String)
			{
                if (aFldType == ESRI.ArcGIS.Geodatabase.esriFieldType.esriFieldTypeString)
				{
					result = true;
				}
			}
			else if (fieldtype == ecv_FieldType.Date)
			{
                if (aFldType == ESRI.ArcGIS.Geodatabase.esriFieldType.esriFieldTypeDate)
				{
					result = true;
				}
			}
			else if (fieldtype == ecv_FieldType.OID)
			{
                if (aFldType == ESRI.ArcGIS.Geodatabase.esriFieldType.esriFieldTypeOID ||
					aFldType == ESRI.ArcGIS.Geodatabase.esriFieldType.esriFieldTypeInteger ||
					aFldType == ESRI.ArcGIS.Geodatabase.esriFieldType.esriFieldTypeSmallInteger
					)
				{
					result = true;
				}
			}
			else if (fieldtype == ecv_FieldType.Blob)
			{
                if (aFldType == ESRI.ArcGIS.Geodatabase.esriFieldType.esriFieldTypeBlob)
				{
					result = true;
				}
			}
			else if (fieldtype == ecv_FieldType.Geometry)
			{
                if (aFldType == ESRI.ArcGIS.Geodatabase.esriFieldType.esriFieldTypeGeometry)
				{
					result = true;
				}
			}

			return result;
		}

        // basically this is a possibility matrix, but because of implicit ordering in the enumeration,
        // some relationships can be defined as ranges
        private bool FieldTypesMatch(RenmeLix.Analysis.ecv_FieldType aFldType, RenmeLix.Analysis.ecv_FieldType fieldtype)
		{
			// Applies the same rules between two analysis field types: numeric types accept
			// integer, small integer or double, OID accepts OID, integer or small integer, and the
			// rest need an exact match. The negated chains of inequalities below are true when
			// aFldType equals any listed type.
			bool result = false;

			if (fieldtype == ecv_FieldType.Integer || fieldtype == ecv_FieldType.Integer || fieldtype == ecv_FieldType.SmallInteger || fieldtype == ecv_FieldType.Double)
			{
				if (!((aFldType != ecv_FieldType.Integer) && (aFldType != ecv_FieldType.Integer) && (aFldType != ecv_FieldType.SmallInteger) && (aFldType != ecv_FieldType.Double)))
				{
					result = true;
				}
			}
			else if (fieldtype == ecv_FieldType.String)
			{
				if (aFldType == ecv_FieldType.String)
				{
					result = true;
				}
			}
			else if (fieldtype == ecv_FieldType.Date)
			{
				if (aFldType == ecv_FieldType.Date)
				{
					result = true;
				}
			}
			else if (fieldtype == ecv_FieldType.OID)
			{
				if (!((aFldType != ecv_FieldType.OID) && (aFldType != ecv_FieldType.Integer) && (aFldType != ecv_FieldType.SmallInteger)))
				{
					result = true;
				}
			}
			else if (fieldtype == ecv_FieldType.Geometry)
			{
				if (aFldType == ecv_FieldType.Geometry)
				{
					result = true;
				}
			}
			else if (fieldtype == ecv_FieldType.Blob)
			{
				if (aFldType == ecv_FieldType.Blob)
				{
					result = true;
				}
			}
            
			return result;
		}

        /// <summary>
        /// Matches an ArcObjects shape type to an analysis geometry type. Both polyline and line
        /// shapes match Polyline, and any shape type not listed never matches.
        /// </summary>
        private bool GeometriesMatch(ESRI.ArcGIS.Geometry.esriGeometryType aGeomType, RenmeLix.Analysis.ecv_GeometryType cvGeomType)
		{
			switch (aGeomType)
			{

	            case ESRI.ArcGIS.Geometry.esriGeometryType.esriGeometryMultipoint:
					if (cvGeomType == ecv_GeometryType.MultiPoint)
					{
						return true;
					}
					break;
                case ESRI.ArcGIS.Geometry.esriGeometryType.esriGeometryNull:
					if (cvGeomType == ecv_GeometryType.Null)
					{
						return true;
					}
					break;
                case ESRI.ArcGIS.Geometry.esriGeometryType.esriGeometryPoint:
					if (cvGeomType == ecv_GeometryType.Point)
					{
						return true;
					}
					break;
                case ESRI.ArcGIS.Geometry.esriGeometryType.esriGeometryPolyline:
                case ESRI.ArcGIS.Geometry.esriGeometryType.esriGeometryLine:
					if (cvGeomType == ecv_GeometryType.Polyline)
					{
						return true;
					}
					break;
                case ESRI.ArcGIS.Geometry.esriGeometryType.esriGeometryPolygon:
					if (cvGeomType == ecv_GeometryType.Polygon)
					{
						return true;
					}
					break;
			}

			return false;
		}

        /// <summary>
        /// Builds align choices. First comes a placeholder item holding an empty string: Create New
        /// when allowed, otherwise a must-align notice. Matching targets follow. Callers rely on
        /// the placeholder sitting at index 0, and types other than attribute and layer get only
        /// the placeholder.
        /// </summary>
        private System.Collections.ArrayList GetAlignChoices(TemplateGraphNode node)
		{
		    System.Collections.ArrayList oChoices = new System.Collections.ArrayList();

			// first choice is always to create the object

            if (node.AllowCreateNew)
            {
                oChoices.Add(new ObjectListItem("[Create New]", ""));
            }
            else
            {
                oChoices.Add(new ObjectListItem("[This Component Must Be Aligned]", ""));
            }

			if (node.ComponentType == ecv_ComponentType.Attribute)
			{
				IField fld = null;
				ICVAttribute oAttr = null;
				object oLayer = null;

				// An attribute's graph parent is its category, and the category's parent is the
				// layer, so the layer's chosen target is two levels up. With no target, only the
				// placeholder is returned.
				oAttr = (ICVAttribute)node.Component;

				// in the collection cases, the parent layer isn't cached, so we need to cache it now
				oLayer = node.Parent.Parent.AlignObject;

                // fill in choices

				// layer is class 
                if (oLayer != null)
				{
                    if (oLayer is ESRI.ArcGIS.Geodatabase.ITable)
					{
                        ESRI.ArcGIS.Geodatabase.ITable theTable = (ESRI.ArcGIS.Geodatabase.ITable)oLayer;

                        // For a table target, each field whose type fits the attribute is offered,
                        // showing and storing its field name.
                        for (int i = 0; i < theTable.Fields.FieldCount; i++)
						{
                            fld = theTable.Fields.get_Field(i);
                            if (this.FieldTypesMatch(fld.Type, oAttr.DataType))
							{
								oChoices.Add(new ObjectListItem(fld.Name, fld.Name));
							}
						}
					}
                    else if (oLayer is RenmeLix.Analysis.ICVLayer)
					{
                        foreach (RenmeLix.Analysis.ICVAttribute oLayerAttr in ((RenmeLix.Analysis.ICVLayer)oLayer).Attributes)
						{
                            if (this.FieldTypesMatch(oLayerAttr.DataType, oAttr.DataType))
							{
                                // For a layer target, the display text is the attribute name but
                                // the stored value is its field name.
                                oChoices.Add(new ObjectListItem(oLayerAttr.Name, oLayerAttr.FieldName));
							}
						}
					}
				}
			}
            else if (node.ComponentType == ecv_ComponentType.Layer)
            {
                string sName = null;
                // record a possibility for each spatial dataset
                // open set in analysis
                ESRI.ArcGIS.Geodatabase.IFeatureClass oClass = null;
                ICVLayer oComponentLayer = (ICVLayer)node.Component;

                // Each entry of _Layers is offered when it fits the template layer. An ICVLayer
                // fits when both are rasters or their geometry types match; a feature class when
                // its shape type matches; a raster dataset when the layer is raster; a plain
                // object class only when the layer has no geometry. Any entry that fits nothing,
                // or whose name is empty, is skipped because sName stays empty.
                foreach (Object o in _Layers)
				{
					// IDatasets always are compatible on shape types
					// and later file-based dataset
					sName = "";
					if (o is ICVLayer)
					{
						if ((((ICVLayer)o).SourceType == ecv_DatasetType.Raster) && (oComponentLayer.SourceType == ecv_DatasetType.Raster))
						{
							sName = ((ICVLayer)o).Name;
                        }
                        else if (((ICVLayer)o).GeometryType == oComponentLayer.GeometryType)
						{
							sName = ((ICVLayer)o).Name;
						}
					}
					else if (o is ESRI.ArcGIS.Geodatabase.IFeatureClass)
					{

						// o will be cast again in the shape geometry test
						oClass = (ESRI.ArcGIS.Geodatabase.IFeatureClass)o;
                        if (this.GeometriesMatch(oClass.ShapeType, oComponentLayer.GeometryType))
						{
							sName = oClass.AliasName;
						}

					}
                    else if (o is ESRI.ArcGIS.Geodatabase.IRasterDataset)
					{
						// o is dataset - since at this point, this node is and 
						// an element in the "Layers" branch, the source type must be raster
						if (oComponentLayer.SourceType == ecv_DatasetType.Raster)
						{
							sName = ((ESRI.ArcGIS.Geodatabase.IDataset)o).Name;
						}
					}
                    else if (o is ESRI.ArcGIS.Geodatabase.IObjectClass && !(o is ESRI.ArcGIS.Geodatabase.IFeatureClass))
					{
						// o is a tabular object class - since it doesn't have a shape field,
						// we could only place it under a tabular layer.
						//
						// If an ICVLayer has a database-based table, then the underlying table
						// could actually be joined to shapes, if the table contains an OGC
						// geometry field type.  We can't account for that special case here,
						// so just match Object classes when a tabular layer is available.
						if (oComponentLayer.GeometryType == ecv_GeometryType.Null)
						{
							sName = ((ESRI.ArcGIS.Geodatabase.IObjectClass)o).AliasName;
						}
					}
					if (sName != "")
					{
						oChoices.Add(new ObjectListItem(sName, o));
					}
				}
			}
			return oChoices;
		}
		/// <summary>
		/// Builds an Align With submenu from GetAlignChoices, inserting Browse... first for layers,
		/// so the placeholder is at index 0 for attributes and at index 1 for layers. The item
		/// whose text equals the node's current target name is checked. Failing that, the
		/// placeholder is checked when an attribute has an empty target or a layer has a null one.
		/// </summary>
		private MenuItem CreateAlignMenu(TemplateGraphNode node)
		{
		    MenuItem oAlignMenu = null;
		    MenuItem oChoice = null;
		    ArrayList oChoices = null;

		    // always create an align menu
		    oAlignMenu = new MenuItem("Align With");

			oChoices = GetAlignChoices(node);

            if (node.ComponentType == ecv_ComponentType.Layer) {
                oChoices.Insert(0, new ObjectListItem("Browse...", "Browse"));
            }				

			foreach (ObjectListItem o in oChoices)
			{
	            // Each item carries its node and the stored object, which AlignMenuClick hands to
	            // the graph.
	            oChoice = new AlignMenuItem(node, o.ToString(), o.Object);
				oAlignMenu.MenuItems.Add(oChoice);

				if (node.AlignObjectName == o.ToString())
				{
					oChoice.Checked = true;
				}
				else if (node.ComponentType == ecv_ComponentType.Attribute && Convert.ToString(node.AlignObject) == "" && oChoice.Index == 0)
				{
					// if no align object set, the first is checked
					oChoice.Checked = true;
				}
				else if (node.ComponentType == ecv_ComponentType.Layer && node.AlignObject == null && oChoice.Index == 1)
				{
					oChoice.Checked = true;
				}

                oChoice.Click += new System.EventHandler(AlignMenuClick);
			}

		    return oAlignMenu;
		}
		/// <summary>
		/// Handles a click in the align submenu. A layer's Browse entry opens BrowseAlign; any
		/// other entry sets the item's stored object as the node's target. Senders that are not
		/// AlignMenuItem are ignored.
		/// </summary>
		private void AlignMenuClick(object sender, System.EventArgs e)
		{
			AlignMenuItem oItem = null;

			if (sender is AlignMenuItem)
			{
				oItem = (AlignMenuItem)sender;
				

			    if (oItem.Node.ComponentType == ecv_ComponentType.Layer && oItem.AlignObject is string && (string)oItem.AlignObject == "Browse")
			    {
				    this.BrowseAlign(oItem.Node);
			    }
			    else
			    {
				    this._Graph.SetAlign(oItem.Node, oItem.AlignObject);
			    }

			}

		}

		/// <summary>
		/// Opens a catalog browse dialog filtered to the shown layer's kind. On OK it opens the
		/// chosen object, adds it to _Layers and cboAlign, selects it and sets it as the target.
		/// Both the layer and the target come from _GraphNode.
		/// </summary>
		private void BrowseAlign(TemplateGraphNode node)
		{
		    // The any-feature-class filter remains only for a geometry type that none of the
		    // branches below handle.
		    IGxObjectFilter oFilter = new GxFilterFeatureClassesClass();
		    IEnumGxObject oSelection = null;
		    GxDialogClass oDialog = new GxDialogClass();

            RenmeLix.Analysis.ICVLayer oLayer = null;

            oLayer = (RenmeLix.Analysis.ICVLayer)this._GraphNode.Component;


            // Raster is tested before geometry, so a raster layer always browses raster datasets.
            if (oLayer.SourceType == ecv_DatasetType.Raster)
            {
                oFilter = new GxFilterRasterDatasetsClass();
            }
            else if (oLayer.GeometryType == ecv_GeometryType.Point || oLayer.GeometryType == ecv_GeometryType.MultiPoint)
            {
                oFilter = new GxFilterPointFeatureClassesClass();
            }
            else if (oLayer.GeometryType == ecv_GeometryType.Null)
            {
                oFilter = new GxFilterTablesClass();
            }
            else if (oLayer.GeometryType == ecv_GeometryType.Polygon)
            {
                oFilter = new GxFilterPolygonFeatureClassesClass();
            }
            else if (oLayer.GeometryType == ecv_GeometryType.Polyline)
            {
                oFilter = new GxFilterPolylineFeatureClassesClass();
            }
            

		    oDialog.ObjectFilter = oFilter;
            oDialog.Title = "Select data for template layer " + this._GraphNode.Component.Name;
		    oDialog.AllowMultiSelect = false;
		    oDialog.RememberLocation = true;

		    // if Ok was pressed, add the selection

		    if (oDialog.DoModalOpen(this.Handle.ToInt32(), out oSelection))
		    {
                object oDataObj = null;
                ObjectListItem o = null;
			    oSelection.Reset();
			    // Only the first selected object is taken, since multi-select is off. Opening its
			    // name yields the dataset object itself.
			    oDataObj = oSelection.Next().InternalObjectName.Open();
			    o = new ObjectListItem(GetObjectName(oDataObj), oDataObj);

			    // Adding the dataset to _Layers makes it an align choice for later layers as well.
			    this._Layers.Add(oDataObj);
			    cboAlign.Items.Add(o);
			    // Setting SelectedItem raises cboAlign_SelectedIndexChanged while _bIgnoreCombo is
			    // false, so the combo handler also aligns to this object.
			    cboAlign.SelectedItem = o;

			    this._Graph.SetAlign(this._GraphNode, oDataObj);

                this.chkLoadSymbology.Enabled = true;
		    }
		}

        /// <summary>
        /// Maps a tree node to its graph node and sets its create flag in the given tree's view of
        /// the graph.
        /// </summary>
        internal void SetFlag(TemplateNode treenode, ecv_TemplateItemCreateFlag flag, ecv_TemplateGraphTreeType tree)
        {
            TemplateGraphNode graphnode = null;
            graphnode = _Graph.GetNode(treenode);

            _Graph.SetFlag(graphnode, flag, tree);
        }

        /// <summary>
        /// Builds a grid style with a 180-pixel name column and a 130-pixel second column. When
        /// loading, layers and fields get an Align With combo bound to AlignedName; every other
        /// case gets a check column bound to ToBeCreated. MappingName is the collection class name,
        /// for example TemplateAlignFieldCollection for Field when loading or
        /// TemplateNoAlignLayerCollection for Layer when saving, so the grid picks this style for
        /// that collection.
        /// </summary>
        private DataGridTableStyle CreateSubComponentTableStyle(string sNameHeader, bool bLoading)
        {
            DataGridTableStyle oStyle = new DataGridTableStyle();
            DataGridStaticColumn oNameColumn = new DataGridStaticColumn();

            oNameColumn.MappingName = "Name";
            oNameColumn.HeaderText = sNameHeader;
            oNameColumn.Width = 180;
            oStyle.GridColumnStyles.Add(oNameColumn);

            if (bLoading)
            {
                if (sNameHeader == "Layer" || sNameHeader == "Field")
                {
                    DataGridComboboxColumn oStateColumn = new DataGridComboboxColumn();
                    oStateColumn.MappingName = "AlignedName";
                    oStateColumn.Width = 130;
                    oStateColumn.HeaderText = "Align With";
                    oStyle.GridColumnStyles.Add(oStateColumn);
                }
                else
                {
                    DataGridBoolColumn oSelectColumn = new DataGridBoolColumn();
                    oSelectColumn.AllowNull = false;
                    oSelectColumn.MappingName = "ToBeCreated";
                    oSelectColumn.Width = 130;
                    oSelectColumn.HeaderText = "Load From Template";

                    oStyle.GridColumnStyles.Add(oSelectColumn);
                }
            }
            else
            {
                DataGridBoolColumn oSelectColumn = new DataGridBoolColumn();
                oSelectColumn.AllowNull = false;
                oSelectColumn.MappingName = "ToBeCreated";
                oSelectColumn.Width = 130;
                oSelectColumn.HeaderText = "Save To Template";

                oStyle.GridColumnStyles.Add(oSelectColumn);
            }
			
			// for layers and fields
            if (sNameHeader == "Layer" || sNameHeader == "Field")
            {
                if (bLoading)
                {
                    oStyle.MappingName = "TemplateAlign" + sNameHeader + "Collection";
                }
                else
                {
                    oStyle.MappingName = "TemplateNoAlign" + sNameHeader + "Collection";	// NoAlign
                }
            }
            else
            {
                oStyle.MappingName = "Template" + sNameHeader + "Collection";
            }

            return oStyle;
        }

        /// <summary>
        /// Refills the combo of the Align With column in the named load-mode style: first
        /// TemplateNodeCollectionItem.DoNotCreate, then the text of every choice, placeholder
        /// included.
        /// </summary>
        private void ListAlignableItemsInGrid(System.Collections.ICollection items, string TableStyle)
        {
            DataGridComboboxColumn oComboColumn = null;
            // Only load-mode styles have an AlignedName column. The grid handler returns early
            // when saving, so the lookup runs only where the column exists.
            oComboColumn = (DataGridComboboxColumn)grdComponents.TableStyles[TableStyle].GridColumnStyles["AlignedName"];
			
			oComboColumn.ComboBox.Items.Clear();
			oComboColumn.ComboBox.Items.Add(TemplateNodeCollectionItem.DoNotCreate);

			foreach (ObjectListItem o in items)
			{
				oComboColumn.ComboBox.Items.Add(o.ToString());
			}
    	}
        /// <summary>
        /// Returns the display name used to list and compare targets: the alias name for object and
        /// feature classes, the dataset name, the layer name, otherwise ToString. Null gives an
        /// empty string.
        /// </summary>
        private string GetObjectName(object obj)
		{
			string sRet = "";

            if (obj is ESRI.ArcGIS.Geodatabase.IFeatureClass)
			{
                sRet = ((ESRI.ArcGIS.Geodatabase.IFeatureClass)obj).AliasName;
			}
            else if (obj is ESRI.ArcGIS.Geodatabase.IObjectClass)
			{
                sRet = ((ESRI.ArcGIS.Geodatabase.IObjectClass)obj).AliasName;
			}
            else if (obj is ESRI.ArcGIS.Geodatabase.IDataset)
			{
                sRet = ((ESRI.ArcGIS.Geodatabase.IDataset)obj).Name;
			}
			else if (obj is ICVLayer)
			{
				sRet = ((ICVLayer)obj).Name;
			}
			else if (obj != null)
			{
				sRet = obj.ToString();
			}

			return sRet;
		}
        #endregion
        #region Event Handlers


        /// <summary>
        /// Adds one grid style per collection kind for the current mode and sets captions, hiding
        /// the super-template option when loading. It then builds the trees and makes the type tree
        /// active with its first node selected and focused. Mode and Template must be set before
        /// this runs.
        /// </summary>
        protected override void OnLoad(EventArgs e)
        {
            bool bLoad = false;

            bLoad = (this._Mode == ecv_TemplateMode.LoadTemplate);

            // attributes table style
            grdComponents.TableStyles.Add(CreateSubComponentTableStyle("Field", bLoad));

            // layers table style
            grdComponents.TableStyles.Add(CreateSubComponentTableStyle("Layer", bLoad));

            grdComponents.TableStyles.Add(CreateSubComponentTableStyle("Alert", bLoad));
            grdComponents.TableStyles.Add(CreateSubComponentTableStyle("Assumption", bLoad));
            grdComponents.TableStyles.Add(CreateSubComponentTableStyle("Chart", bLoad));
            grdComponents.TableStyles.Add(CreateSubComponentTableStyle("Indicator", bLoad));

            // switch button labels if we are not loading
            switch (_Mode)
            {
                case ecv_TemplateMode.SaveTemplate:
                    this.mnuCreate.Text = "Save To Template";
                    this.btnFinish.Text = "Save Template";
                    this.chkSuperTemplate.Visible = true;
                    break;
                case ecv_TemplateMode.LoadTemplate:
                    this.mnuCreate.Text = "Load From Template";
                    this.btnFinish.Text = "Load Template";
                    this.chkSuperTemplate.Visible = false;
                    break;
            }

            this.ShowTemplate();

            // ensure tree is default tab and first node is selected (for focus - when
            // the form is loaded, up and down arrows will dismiss the dialog since we are on the 
            // OK button and modal is top of the message queue to the dialog...
            this.tbcTrees.SelectedTab = tabTree;

            if (Tree.Nodes.Count > 0)
                Tree.SelectedNode = Tree.Nodes[0];
            Tree.Focus();


            base.OnLoad(e);
        }

        /// <summary>
        /// Releases the template analysis as the form closes, unless it is the live analysis.
        /// _Template is then null, so Dispose skips it.
        /// </summary>
        protected override void OnClosing(CancelEventArgs e)
        {
			// Dispose any ICVAnalysis objects we instantiated.
			if (_Template != null && _Template != _Analysis)
			{
				// We saved this as a template, so it doesn't have an active transaction
				// that could be rolled back, so there's no point in calling abort.
				_Template.Dispose(); 
				_Template = null;
			}

            base.OnClosing(e);
        }

        /// <summary>
        /// Toggles the create flag of _DiagramNode in the type tree: a node to be created becomes
        /// DontCreate, any other becomes Create.
        /// </summary>
        private void mnuCreate_Click(object sender, EventArgs e)
        {
            if (_DiagramNode != null)
            {
                if (_DiagramNode.ToBeCreated)
                {
                    _Graph.SetFlag(_DiagramNode, ecv_TemplateItemCreateFlag.DontCreate, ecv_TemplateGraphTreeType.Normal);
                }
                else
                {
                    _Graph.SetFlag(_DiagramNode, ecv_TemplateItemCreateFlag.Create, ecv_TemplateGraphTreeType.Normal);
                }
                _DiagramNode = null;
            }
        }

        private void Tree_AfterSelect(object sender, TreeViewEventArgs e)
        {
            this.ShowNode((TemplateNode)e.Node);
        }

        /// <summary>
        /// A click in the 16 by 16 square that starts 19 pixels left of a node's label toggles the
        /// node: DontCreate becomes Create, and anything else, Partial included, becomes
        /// DontCreate. The node is then shown again so the panels reflect the new flag. For a label
        /// starting at x = 60, the square spans x 41 to 56.
        /// </summary>
        private void Tree_MouseDown(object sender, System.Windows.Forms.MouseEventArgs e)
        {
            TreeNode node = null;

            node = Tree.GetNodeAt(e.X, e.Y);
            if (node != null)
            {
                if (node is TemplateNode)
                {
                    Rectangle checkboxrect = new Rectangle(node.Bounds.X - 19, node.Bounds.Y, 16, 16);
                    if (checkboxrect.Contains(e.X, e.Y))
                    {
                        TemplateNode theNode = (TemplateNode)node;
                        if (theNode.CreateFlag == ecv_TemplateItemCreateFlag.DontCreate)
                        {
                            this.SetFlag(theNode, ecv_TemplateItemCreateFlag.Create, ecv_TemplateGraphTreeType.Normal);

                        }
                        else
                        {
                            this.SetFlag(theNode, ecv_TemplateItemCreateFlag.DontCreate, ecv_TemplateGraphTreeType.Normal);
                        }

                        this.ShowNode(theNode);
                    }
                }
            }

        }

        private void CategoryTree_AfterSelect(object sender, TreeViewEventArgs e)
        {
            this.ShowNode((TemplateNode)e.Node);
        }

        /// <summary>
        /// Same toggle as Tree_MouseDown, applied to the category tree's view of the graph.
        /// </summary>
        private void CategoryTree_MouseDown(object sender, System.Windows.Forms.MouseEventArgs e)
        {
            TreeNode node = null;

            node = CategoryTree.GetNodeAt(e.X, e.Y);
            if (node != null)
            {
                if (node is TemplateNode)
                {
                    Rectangle checkboxrect = new Rectangle(node.Bounds.X - 19, node.Bounds.Y, 16, 16);
                    if (checkboxrect.Contains(e.X, e.Y))
                    {
                        TemplateNode theNode = (TemplateNode)node;
                        if (theNode.CreateFlag == ecv_TemplateItemCreateFlag.DontCreate)
                        {
                            this.SetFlag(theNode, ecv_TemplateItemCreateFlag.Create, ecv_TemplateGraphTreeType.Category);

                        }
                        else
                        {
                            this.SetFlag(theNode, ecv_TemplateItemCreateFlag.DontCreate, ecv_TemplateGraphTreeType.Category);
                        }

                        this.ShowNode(theNode);
                    }
                }
            }
        }
        /// <summary>
        /// Moves the selection depth-first through the type tree: to the first child, else to the
        /// next sibling, else to the next sibling of the nearest ancestor that has one. At the last
        /// node it disables Next and leaves the selection. Back is re-enabled first.
        /// </summary>
        private void btnNext_Click(object sender, EventArgs e)
        {
            // enable back button because we are going to decrement
            // the tree node level
            btnBack.Enabled = true;

            TreeNode node = Tree.SelectedNode;

            if (node.GetNodeCount(false) == 0)
            {
                if (node.NextNode == null)
                {
                    // we're done...
                    do
                    {
                        if (node.Parent == null)
                        {
                            btnNext.Enabled = false;
                            return;
                        }
                        else
                        {
                            node = node.Parent;
                        }
                    } while (node.NextNode == null);

                    Tree.SelectedNode = node.NextNode;
                }
                else
                {
                    Tree.SelectedNode = node.NextNode;
                }
            }
            else
            {
                Tree.SelectedNode = node.Nodes[0];
            }

            Tree.Focus();
        }

        /// <summary>
        /// Steps back to the previous sibling, or climbs to the nearest ancestor that has a
        /// previous sibling and selects that sibling itself, not its last descendant. At the first
        /// top-level node it disables Back.
        /// </summary>
        private void btnBack_Click(object sender, EventArgs e)
        {
            // enable back button because we are going to decrement
            // the tree node level
            btnNext.Enabled = true;

            TreeNode node = Tree.SelectedNode;

            if (node.PrevNode == null)
            {
                // we're done
                do
                {
                    if (node.Parent == null)
                    {
                        btnBack.Enabled = false;
                        return;
                    }
                    else
                    {
                        node = node.Parent;
                    }
                } while (node.PrevNode == null);

                Tree.SelectedNode = node.PrevNode;
            }
            else
            {
                Tree.SelectedNode = node.PrevNode;
            }

            Tree.Focus();
        }

        /// <summary>
        /// When loading, Finish applies the template. When saving, it first requires a non-blank
        /// name free of the characters \ / : ? * " &lt; &gt; |, then saves either the whole
        /// analysis or the graph selection. The form closes with OK only when that step returns
        /// true.
        /// </summary>
        private void btnFinish_Click(object sender, EventArgs e)
        {
			switch (_Mode)
			{
		        case ecv_TemplateMode.LoadTemplate:
					if (ApplyTemplate())
					{
						DialogResult = DialogResult.OK;
						Close();
					}
					break;
		        case ecv_TemplateMode.SaveTemplate:
                    // Validate that name isn't blank and has no illegal characters
                    char[] chrIllegalChars = new[] { '\\', '/', ':', '?', '*', '"', '<', '>', '|' };

                    // A name made only of spaces is rejected here; a name such as Roads/2 is
                    // rejected below for its slash.
                    if (txtName.Text.Trim() == "")
                    {
                        RenmeLix.BasicUI.MessageBox.Show(this, "You must give the template a name.", "Save Template", MessageBoxButtons.OK, MessageBoxIcon.Information,
                            MessageBoxDefaultButton.Button1, null, 400, true);
                        return;
                    }
                    else if (txtName.Text.IndexOfAny(chrIllegalChars)>= 0)
                    {
                        RenmeLix.BasicUI.MessageBox.Show(this, "The template name cannot contain any of the following characters: \\ / : ? * \" < > | ", "Save Template", MessageBoxButtons.OK, MessageBoxIcon.Information,
                            MessageBoxDefaultButton.Button1, null, 400, true);
                        return;
                   }
                   else
                   {
						bool Save = false;
						// a checked super template box saves the entire analysis, otherwise the selected components
						if (chkSuperTemplate.Checked)
						{
							Save = SaveSuperTemplate();
						}
						else
						{
							Save = SaveTemplate();
						}
                        if (Save)
                        {
							DialogResult = DialogResult.OK;
							Close();
                        }    
                   }
					break;
			}
        }

        /// <summary>
        /// Shows a different help topic for loading, super-template saving and normal saving.
        /// </summary>
        private void btnHelp_Click(object sender, EventArgs e)
        {
            int HelpID = 0;
            if (Mode == ecv_TemplateMode.LoadTemplate)
            {
                HelpID = 201;
            }
            else
            {
				// use super template help topic if the super template box is checked
				if (this.chkSuperTemplate.Checked)
				{
					HelpID = 200;
				}
				else {
					HelpID = 103;
				}
            }
			RenmeLix.Utility.CVHtmlHelper.DisplayTopic(HelpID);

        }

        /// <summary>
        /// Writes the user's check into the graph as Create or DontCreate, for the active tab's
        /// tree, then repaints the grid. Changes made by UpdateCreateCheckBox are ignored through
        /// _bIgnoreCheck.
        /// </summary>
        private void chkCreate_CheckStateChanged(object sender, EventArgs e)
        {
            // handle programmatic case
            if (this._bIgnoreCheck)
            {
                return;
            }

            // leave three-state mode once the user moves off the indeterminate state
            if (chkCreate.CheckState != CheckState.Indeterminate)
            {
                chkCreate.ThreeState = false;
            }

            // Need to know which tree is active
            ecv_TemplateGraphTreeType oTree = ecv_TemplateGraphTreeType.Normal;

            if (tbcTrees.SelectedTab == tabTree)
            {
                oTree = ecv_TemplateGraphTreeType.Normal;
            }
            else if (tbcTrees.SelectedTab == tabCategoryTree)
            {
                oTree = ecv_TemplateGraphTreeType.Category;
            }

            // set the create flag to the appropriate value.
            if (chkCreate.Checked)
            {
                // Checked is true in the Indeterminate state as well, so that state also writes
                // Create.
                this._Graph.SetFlag(this._GraphNode, ecv_TemplateItemCreateFlag.Create, oTree);
            }
            else
            {
                this._Graph.SetFlag(this._GraphNode, ecv_TemplateItemCreateFlag.DontCreate, oTree);
            }

            grdComponents.Refresh();
        }

        /// <summary>
        /// Turns a combo choice into a target for the shown node. Index 0, the placeholder, clears
        /// the target: an empty string for attributes, null for layers. Other items pass their
        /// stored object, converted to a string for attributes. The check box and Finish state are
        /// then refreshed, and for a layer the attribute grid is rebuilt, because its field choices
        /// depend on the new target.
        /// </summary>
        private void cboAlign_SelectedIndexChanged(object sender, EventArgs e)
        {
            // Ignored while ListAlign fills the combo, before any node is shown, and for group
            // nodes, whose targets are set through the grid.
            if (this._bIgnoreCombo || this._GraphNode == null || this._GraphNode.Component == null)
                return;

			if (this._GraphNode.ComponentType == ecv_ComponentType.Attribute)
			{
				if (cboAlign.SelectedIndex == 0)
				{
					this._Graph.SetAlign(this._GraphNode, "");
				}
				else
				{
					this._Graph.SetAlign(this._GraphNode, Convert.ToString(((ObjectListItem)cboAlign.SelectedItem).Object));
				}
			}
			else if (this._GraphNode.ComponentType == ecv_ComponentType.Layer)
			{
				if (cboAlign.SelectedIndex == 0)
				{
					this._Graph.SetAlign(this._GraphNode, null);
				}
				else
				{
					this._Graph.SetAlign(this._GraphNode, ((ObjectListItem)cboAlign.SelectedItem).Object);
				}
			}

            UpdateCreateCheckBox();



            
            if (this._GraphNode.ComponentType == ecv_ComponentType.Layer && this._GraphNode.Component != null)
            {
                this.RefreshComponentGrid();
            }
            
        }

        /// <summary>
        /// Brings the detail panel forward and shows the selected node of the newly active tree. A
        /// tree with no selection hides the panels through ShowNode(null).
        /// </summary>
        private void tbcTrees_SelectedIndexChanged(object sender, EventArgs e)
        {
            this.pnlInfo.Visible = true;
            this.pnlInfo.BringToFront();

            if (tbcTrees.SelectedTab == tabTree)
            {
                this.ShowNode((TemplateNode)Tree.SelectedNode);
            }
            else if (tbcTrees.SelectedTab == tabCategoryTree)
            {
                this.ShowNode((TemplateNode)CategoryTree.SelectedNode);
            }
        }

        // Fills the align column's choices for the current grid row.
        private void grdComponents_CurrentCellChanged(object sender, EventArgs e)
        {
            // Only load mode needs alignment choices
            if (this._Mode == ecv_TemplateMode.SaveTemplate)
            {
                return;	
            }

            // In load mode, moving to a grid row refills the Align With combo with the targets for
            // that row's node: layers for a layer group, fields otherwise. Finish is then
            // rechecked.
            TemplateGraphNode oParent = null;
            
            if (tbcTrees.SelectedTab == tabTree)
            {
                oParent = this._GraphNode.Parent;
            }
            else if (tbcTrees.SelectedTab == tabCategoryTree)
            {
                oParent = this._GraphNode.CatParent;
            }
            else
                return ;


			int nRow = 0;
            TemplateNodeCollectionItem rowItem = null;

            // The row number indexes the TemplateNodeCollection that ShowComponentGrid bound as
            // the data source.
            nRow = grdComponents.CurrentCell.RowNumber;
            rowItem = ((TemplateNodeCollection)grdComponents.DataSource)[nRow];

			// Only want this condition for layers, not categories
            if (this._GraphNode.ComponentType == ecv_ComponentType.Layer && this._GraphNode.Component == null)
			{
				// child nodes are layers
				ListAlignableItemsInGrid(GetAlignChoices(rowItem.Node), "TemplateAlignLayerCollection");
            }
            else
			{
				// child nodes are attributes
				ListAlignableItemsInGrid(GetAlignChoices(rowItem.Node), "TemplateAlignFieldCollection");
			}

            EnableFinish();
        }

        private void btnBrowseAlign_Click(object sender, EventArgs e)
        {
            this.BrowseAlign(this._GraphNode);
        }
        /// <summary>
        /// Asks the graph to match targets automatically, all layers for a layer group node and
        /// fields otherwise, then rebuilds the grid and rechecks Finish. Any error is shown, and
        /// the wait cursor is cleared either way.
        /// </summary>
        private void btnAutoAlign_Click(object sender, EventArgs e)
        {
            if (this._GraphNode != null)
            {
                WaitCursor.Show();
                try
                {
                    if (this._GraphNode.ComponentType == ecv_ComponentType.Layer && this._GraphNode.Component == null)
                    {
                        this._Graph.TryAlignLayers(this._GraphNode);
                    }
                    else
                    {
                        this._Graph.TryAlignFields(this._GraphNode);
                    }

                    this.RefreshComponentGrid();
                    this.EnableFinish();
                }
                catch (Exception ex)
                {
                    RenmeLix.BasicUI.MessageBox.Show(this, "Error during auto-align: " + ex.Message, "Auto-Align Error", MessageBoxButtons.OK, MessageBoxIcon.Exclamation, 
                        MessageBoxDefaultButton.Button1, ex.StackTrace, 400, true);
                }
                WaitCursor.Clear();
            }
        }

        /// <summary>
        /// Stores the symbology choice on the shown node; ApplyTemplate passes it to the loader
        /// along with the layer.
        /// </summary>
        private void chkLoadSymbology_CheckedChanged(object sender, EventArgs e)
        {
            if (this._GraphNode != null)
            {
                this._GraphNode.LoadSymbology = chkLoadSymbology.Checked;
            }
        }

        /// <summary>
        /// Marks everything in the graph for creation and shows the selected node again, so the
        /// check box and grid reflect the change.
        /// </summary>
        private void btnLoadAll_Click(object sender, EventArgs e)
        {
            this._Graph.SetAllCreate();

            if (tbcTrees.SelectedTab == tabTree)
            {
                this.ShowNode((TemplateNode)Tree.SelectedNode);
            }
            else if (tbcTrees.SelectedTab == tabCategoryTree)
            {
                this.ShowNode((TemplateNode)CategoryTree.SelectedNode);
            }
        }

        /// <summary>
        /// Closes with DialogResult.Cancel; OnClosing then releases a loaded template.
        /// </summary>
        private void btnCancel_Click(object sender, EventArgs e)
        {
            DialogResult = DialogResult.Cancel;
            Close();
        }
        #endregion

        /// <summary>
        /// Disables tree selection, the detail panel and Select All while a super template is
        /// chosen, since that save ignores the selection. grdComponents sits inside pnlInfo, so its
        /// Enabled reads false once pnlInfo is disabled. The table styles are then grayed, and
        /// reset to defaults when re-enabled.
        /// </summary>
        private void chkSuperTemplate_CheckedChanged(object sender, EventArgs e)
        {
			tbcTrees.Enabled = !chkSuperTemplate.Checked;
			pnlInfo.Enabled = !chkSuperTemplate.Checked;
			btnLoadAll.Enabled = !chkSuperTemplate.Checked;

			bool enabled = grdComponents.Enabled;
			foreach (DataGridTableStyle tableStyle in grdComponents.TableStyles)
			{
				if (enabled)
				{
					tableStyle.ResetAlternatingBackColor();
					tableStyle.ResetBackColor();
					tableStyle.ResetForeColor();
					tableStyle.ResetHeaderBackColor();
					tableStyle.ResetHeaderForeColor();
				}
				else {
					tableStyle.BackColor = System.Drawing.SystemColors.Control;
					tableStyle.AlternatingBackColor = System.Drawing.SystemColors.Control;
					tableStyle.ForeColor = System.Drawing.SystemColors.GrayText;
					tableStyle.HeaderBackColor = System.Drawing.SystemColors.Control;
					tableStyle.HeaderForeColor = System.Drawing.SystemColors.GrayText;
				}
			}
        }
	}
}
