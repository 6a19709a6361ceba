/*
 * Modal form that gathers the settings for exporting an analysis to a .kmz file. OnLoad fills
 * checkable lists of scenarios, layers, TimeScope layers and charts through ShowAnalysis, with a
 * KmlExportNode in each layer item's Tag, then lays any preloaded Settings over them with
 * ShowSettings. Selecting a layer makes its node _Selected and shows one per-layer panel for its
 * export mode; the control handlers write each edit straight into that node, and _IgnoreControls
 * keeps handlers quiet while code sets controls. Save Settings and Export Now both run
 * MakeSettings, which validates the input and builds a new KmlExportSettings. The result is
 * exposed through Settings and ExportNow once the dialog closes with OK.
 */
using System;
using System.Collections;
using System.Drawing;
using System.ComponentModel;
using System.Windows.Forms;
using System.IO;
using ESRI.ArcGIS.Geodatabase;
using ESRI.ArcGIS.Framework;
using ESRI.ArcGIS.Carto;
using ESRI.ArcGIS.Geometry;
using ESRI.ArcGIS.Display;
using ESRI.ArcGIS.DataSourcesRaster;

using RenmeLix.Analysis;
using RenmeLix.BasicUI;
using RenmeLix.Utility;
using MessageBoxButtons = System.Windows.Forms.MessageBoxButtons;
using MessageBoxIcon = System.Windows.Forms.MessageBoxIcon;

namespace RenmeLix.KmlExport
{
	public class ExportSettingsDlg : System.Windows.Forms.Form
	{
		/// <summary>
		/// Analysis whose scenarios, layers and charts fill the lists; it is also handed to each
		/// new KmlExportSettings.
		/// </summary>
		private ICVAnalysis _Analysis;
		/// <summary>
		/// Application that owns the analysis document; OnLoad takes the directory of its second
		/// template path for the default file name.
		/// </summary>
		private IApplication _App;
		/// <summary>
		/// Holds settings preloaded by the caller until OnLoad shows and clears them; after
		/// MakeSettings it holds the newly built settings.
		/// </summary>
		private KmlExportSettings _Settings;
		/// <summary>
		/// Node of the layer selected in lstLayers. The control handlers write into it, so ShowNode
		/// must set it before any per-layer control changes.
		/// </summary>
		private KmlExportNode _Selected;
		/// <summary>
		/// Width divided by height of the selected layer's extent, set by CalcExtentRatio; the
		/// image size handlers use it to keep both dimensions in proportion.
		/// </summary>
		private double _ExtentRatio;
		
		/// <summary>
		/// True while code is changing controls, so handlers skip writing back to the node or
		/// rebuilding panels; the raster and aspect handlers save and restore the previous value
		/// instead of resetting it.
		/// </summary>
		private bool _IgnoreControls;
		/// <summary>
		/// Set only by Export Now, just before the dialog closes.
		/// </summary>
		private bool _ExportNow;
		/// <summary>
		/// Whether MakeSettings asks before overwriting an existing file. It is cleared when the
		/// file name comes from saved settings or from the save dialog, which prompts on its own.
		/// </summary>
		private bool _ConfirmOverwrite = true;
		private System.Windows.Forms.ImageList TOCImages;
		private System.Windows.Forms.Button btnCancel;
		private System.Windows.Forms.Button btnOK;
		private System.Windows.Forms.GroupBox grpLayer;
		private System.Windows.Forms.GroupBox grpPropSym;
		private System.Windows.Forms.Label label2;
		private System.Windows.Forms.Label label3;
		private System.Windows.Forms.Label label4;
		private System.Windows.Forms.Label lblMinVal;
		private System.Windows.Forms.Label lblMaxVal;
		private System.Windows.Forms.TextBox txtBuckets;
		private System.Windows.Forms.GroupBox grpLocation;
		private System.Windows.Forms.Button btnBrowseFile;
		private System.Windows.Forms.GroupBox grpImage;
		private System.Windows.Forms.CheckBox chkUseRasterRes;
		private System.Windows.Forms.NumericUpDown udWidth;
		private System.Windows.Forms.Label lblWidth;
		private System.Windows.Forms.Label label6;
		private System.Windows.Forms.NumericUpDown udHeight;
		private System.Windows.Forms.CheckBox chkLayerAspect;
		private System.Windows.Forms.TabControl Tabs;
		private System.Windows.Forms.TabPage tabCharts;
		private System.Windows.Forms.ComboBox cboExportType;
		private System.Windows.Forms.Label label1;
		private System.Windows.Forms.TabPage tabLayers;
		private System.Windows.Forms.TabPage tabScenarios;
		private System.Windows.Forms.Label label5;
		private System.Windows.Forms.Label label7;
		private System.Windows.Forms.ColumnHeader colScenarioName;
		private System.Windows.Forms.ListView lstScenarios;
		private System.Windows.Forms.ListView lstLayers;
		private System.Windows.Forms.ColumnHeader colLayerName;
		private System.Windows.Forms.Label lblFileName;
		private System.Windows.Forms.Button btnExportNow;
		private System.Windows.Forms.Label label8;
		private System.Windows.Forms.ListView lstCharts;
		private System.Windows.Forms.ColumnHeader colChartName;
		private System.Windows.Forms.TabPage tabGeneral;
		private System.Windows.Forms.CheckBox chkOpenGE;
		private System.Windows.Forms.GroupBox grpExtrude;
		private System.ComponentModel.IContainer components;

		/// <summary>
		/// Texts placed in cboExportType; cboExportType_SelectedIndexChanged compares the combo
		/// text with them to choose the ExportMode, so the four must stay distinct.
		/// </summary>
		private const string EXPORT_GEOMETRY = "Geometry";
		private const string EXPORT_IMAGE = "Image";
		private const string EXPORT_EXTRUDE = "Extrude Polygons";
        private const string EXPORT_MODELS = "3D Models";
        private RadioButton rdoExtrudeHeight;
        private RadioButton rdoExtrudeField;
        private TextBox txtExtrudeHeight;
        private Label label9;
        private ComboBox cboExtrudeField;
        private ColorCombo cboExtrudeColor;
        private GroupBox grpExtrudeHeight;
        private GroupBox grpExtrudeSymbol;
        private RadioButton rdoExtrudeSymbol;
        private RadioButton rdoExtrudeColor;
        private GroupBox grpPolygon;
        private GroupBox grpLine;
        private RadioButton rdoChooseLineColor;
        private NumericUpDown udLineWidth;
        private Label label10;
        private RadioButton rdoPolygonSymbol;
        private RadioButton rdoChoosePolygonColor;
        private ColorCombo cboPolyColor;
        private RadioButton rdoLineSymbol;
        private ColorCombo cboLineColor;
        private Button btnHelp;
        private GroupBox grpModels;
        private ListView lstModels;
        private ColumnHeader colModelFile;
        private ImageList ModelFileImages;
        private Panel pnlModelFiles;
        private RadioButton rdoUseModelFiles;
        private RadioButton rdoUseModelField;
        private Panel pnlModelField;
        private ComboBox cboModelField;
        private Label label11;
        private Button btnBrowseModelFile;
        private Button btnDeleteModelFile;
        private ToolTip Tips;
        private Panel pnlOrient;
        private RadioButton rdoManualOrient;
        private ComboBox cboOrientField;
        private RadioButton rdoUseOrientField;
        private NumericUpDown udOrient;
        private TabPage tabTimeScope;
        private Label label12;
        private ListView lstTSLayers;
        private ColumnHeader columnHeader1;

		/// <summary>
		/// Loads the icon and help image and keeps the analysis and its host application; the lists
		/// stay empty until OnLoad.
		/// </summary>
		public ExportSettingsDlg(ICVAnalysis analysis)
		{
			InitializeComponent();
			this.Icon = Resources.LoadIcon("CV.ico");
            this.btnHelp.Image = Resources.GetBitmap("Help-16.gif");

			_Analysis = analysis;
			_App = analysis.Document.Document.Parent;
		}

		/// <summary>
		/// Clean up any resources being used.
		/// </summary>
		protected override void Dispose( bool disposing )
		{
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
			System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(ExportSettingsDlg));
			this.TOCImages = new System.Windows.Forms.ImageList(this.components);
			this.cboExtrudeColor = new RenmeLix.BasicUI.ColorCombo();
			this.btnCancel = new System.Windows.Forms.Button();
			this.btnOK = new System.Windows.Forms.Button();
			this.grpLayer = new System.Windows.Forms.GroupBox();
			this.cboExportType = new System.Windows.Forms.ComboBox();
			this.label1 = new System.Windows.Forms.Label();
			this.grpModels = new System.Windows.Forms.GroupBox();
			this.pnlOrient = new System.Windows.Forms.Panel();
			this.cboOrientField = new System.Windows.Forms.ComboBox();
			this.udOrient = new System.Windows.Forms.NumericUpDown();
			this.rdoUseOrientField = new System.Windows.Forms.RadioButton();
			this.rdoManualOrient = new System.Windows.Forms.RadioButton();
			this.pnlModelField = new System.Windows.Forms.Panel();
			this.label11 = new System.Windows.Forms.Label();
			this.cboModelField = new System.Windows.Forms.ComboBox();
			this.rdoUseModelField = new System.Windows.Forms.RadioButton();
			this.rdoUseModelFiles = new System.Windows.Forms.RadioButton();
			this.pnlModelFiles = new System.Windows.Forms.Panel();
			this.btnDeleteModelFile = new System.Windows.Forms.Button();
			this.btnBrowseModelFile = new System.Windows.Forms.Button();
			this.lstModels = new System.Windows.Forms.ListView();
			this.colModelFile = new System.Windows.Forms.ColumnHeader();
			this.grpPropSym = new System.Windows.Forms.GroupBox();
			this.txtBuckets = new System.Windows.Forms.TextBox();
			this.lblMaxVal = new System.Windows.Forms.Label();
			this.lblMinVal = new System.Windows.Forms.Label();
			this.label4 = new System.Windows.Forms.Label();
			this.label3 = new System.Windows.Forms.Label();
			this.label2 = new System.Windows.Forms.Label();
			this.grpExtrude = new System.Windows.Forms.GroupBox();
			this.grpExtrudeSymbol = new System.Windows.Forms.GroupBox();
			this.rdoExtrudeColor = new System.Windows.Forms.RadioButton();
			this.rdoExtrudeSymbol = new System.Windows.Forms.RadioButton();
			this.grpExtrudeHeight = new System.Windows.Forms.GroupBox();
			this.rdoExtrudeField = new System.Windows.Forms.RadioButton();
			this.cboExtrudeField = new System.Windows.Forms.ComboBox();
			this.label9 = new System.Windows.Forms.Label();
			this.txtExtrudeHeight = new System.Windows.Forms.TextBox();
			this.rdoExtrudeHeight = new System.Windows.Forms.RadioButton();
			this.grpLine = new System.Windows.Forms.GroupBox();
			this.label10 = new System.Windows.Forms.Label();
			this.udLineWidth = new System.Windows.Forms.NumericUpDown();
			this.rdoLineSymbol = new System.Windows.Forms.RadioButton();
			this.rdoChooseLineColor = new System.Windows.Forms.RadioButton();
			this.cboLineColor = new RenmeLix.BasicUI.ColorCombo();
			this.grpPolygon = new System.Windows.Forms.GroupBox();
			this.rdoPolygonSymbol = new System.Windows.Forms.RadioButton();
			this.rdoChoosePolygonColor = new System.Windows.Forms.RadioButton();
			this.cboPolyColor = new RenmeLix.BasicUI.ColorCombo();
			this.grpImage = new System.Windows.Forms.GroupBox();
			this.label6 = new System.Windows.Forms.Label();
			this.udHeight = new System.Windows.Forms.NumericUpDown();
			this.lblWidth = new System.Windows.Forms.Label();
			this.udWidth = new System.Windows.Forms.NumericUpDown();
			this.chkLayerAspect = new System.Windows.Forms.CheckBox();
			this.chkUseRasterRes = new System.Windows.Forms.CheckBox();
			this.ModelFileImages = new System.Windows.Forms.ImageList(this.components);
			this.grpLocation = new System.Windows.Forms.GroupBox();
			this.btnBrowseFile = new System.Windows.Forms.Button();
			this.lblFileName = new System.Windows.Forms.Label();
			this.Tabs = new System.Windows.Forms.TabControl();
			this.tabGeneral = new System.Windows.Forms.TabPage();
			this.chkOpenGE = new System.Windows.Forms.CheckBox();
			this.tabScenarios = new System.Windows.Forms.TabPage();
			this.label5 = new System.Windows.Forms.Label();
			this.lstScenarios = new System.Windows.Forms.ListView();
			this.colScenarioName = new System.Windows.Forms.ColumnHeader();
			this.tabLayers = new System.Windows.Forms.TabPage();
			this.lstLayers = new System.Windows.Forms.ListView();
			this.colLayerName = new System.Windows.Forms.ColumnHeader();
			this.label7 = new System.Windows.Forms.Label();
			this.tabTimeScope = new System.Windows.Forms.TabPage();
			this.lstTSLayers = new System.Windows.Forms.ListView();
			this.columnHeader1 = new System.Windows.Forms.ColumnHeader();
			this.label12 = new System.Windows.Forms.Label();
			this.tabCharts = new System.Windows.Forms.TabPage();
			this.label8 = new System.Windows.Forms.Label();
			this.lstCharts = new System.Windows.Forms.ListView();
			this.colChartName = new System.Windows.Forms.ColumnHeader();
			this.btnExportNow = new System.Windows.Forms.Button();
			this.btnHelp = new System.Windows.Forms.Button();
			this.Tips = new System.Windows.Forms.ToolTip(this.components);
			this.grpLayer.SuspendLayout();
			this.grpModels.SuspendLayout();
			this.pnlOrient.SuspendLayout();
			((System.ComponentModel.ISupportInitialize)(this.udOrient)).BeginInit();
			this.pnlModelField.SuspendLayout();
			this.pnlModelFiles.SuspendLayout();
			this.grpPropSym.SuspendLayout();
			this.grpExtrude.SuspendLayout();
			this.grpExtrudeSymbol.SuspendLayout();
			this.grpExtrudeHeight.SuspendLayout();
			this.grpLine.SuspendLayout();
			((System.ComponentModel.ISupportInitialize)(this.udLineWidth)).BeginInit();
			this.grpPolygon.SuspendLayout();
			this.grpImage.SuspendLayout();
			((System.ComponentModel.ISupportInitialize)(this.udHeight)).BeginInit();
			((System.ComponentModel.ISupportInitialize)(this.udWidth)).BeginInit();
			this.grpLocation.SuspendLayout();
			this.Tabs.SuspendLayout();
			this.tabGeneral.SuspendLayout();
			this.tabScenarios.SuspendLayout();
			this.tabLayers.SuspendLayout();
			this.tabTimeScope.SuspendLayout();
			this.tabCharts.SuspendLayout();
			this.SuspendLayout();
			// 
			// TOCImages
			// 
			this.TOCImages.ImageStream = ((System.Windows.Forms.ImageListStreamer)(resources.GetObject("TOCImages.ImageStream")));
			this.TOCImages.TransparentColor = System.Drawing.Color.Transparent;
			this.TOCImages.Images.SetKeyName(0, "");
			// 
			// cboExtrudeColor
			// 
			this.cboExtrudeColor.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed;
			this.cboExtrudeColor.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
			this.cboExtrudeColor.ForeColor = System.Drawing.Color.Black;
			this.cboExtrudeColor.Items.AddRange(new object[] {
            "",
            "",
            "",
            "",
            "",
            "",
            "",
            "",
            "",
            "",
            "",
            "",
            "",
            "",
            "",
            "",
            "",
            "",
            "",
            "Custom..."});
			this.cboExtrudeColor.Location = new System.Drawing.Point(24, 56);
			this.cboExtrudeColor.Name = "cboExtrudeColor";
			this.cboExtrudeColor.SelectedColor = System.Drawing.Color.White;
			this.cboExtrudeColor.Size = new System.Drawing.Size(136, 21);
			this.cboExtrudeColor.TabIndex = 12;
			this.cboExtrudeColor.SelectedIndexChanged += new System.EventHandler(this.cboExtrudeColor_SelectedIndexChanged);
			// 
			// btnCancel
			// 
			this.btnCancel.Anchor = System.Windows.Forms.AnchorStyles.Bottom;
			this.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel;
			this.btnCancel.Location = new System.Drawing.Point(308, 324);
			this.btnCancel.Name = "btnCancel";
			this.btnCancel.Size = new System.Drawing.Size(80, 24);
			this.btnCancel.TabIndex = 1;
			this.btnCancel.Text = "Cancel";
			// 
			// btnOK
			// 
			this.btnOK.Anchor = System.Windows.Forms.AnchorStyles.Bottom;
			this.btnOK.Location = new System.Drawing.Point(208, 324);
			this.btnOK.Name = "btnOK";
			this.btnOK.Size = new System.Drawing.Size(96, 24);
			this.btnOK.TabIndex = 2;
			this.btnOK.Text = "Save Settings";
			this.btnOK.Click += new System.EventHandler(this.btnOK_Click);
			// 
			// grpLayer
			// 
			this.grpLayer.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom) 
            | System.Windows.Forms.AnchorStyles.Right)));
			this.grpLayer.Controls.Add(this.cboExportType);
			this.grpLayer.Controls.Add(this.label1);
			this.grpLayer.Controls.Add(this.grpModels);
			this.grpLayer.Controls.Add(this.grpPropSym);
			this.grpLayer.Controls.Add(this.grpExtrude);
			this.grpLayer.Controls.Add(this.grpLine);
			this.grpLayer.Controls.Add(this.grpPolygon);
			this.grpLayer.Controls.Add(this.grpImage);
			this.grpLayer.Location = new System.Drawing.Point(172, 32);
			this.grpLayer.Name = "grpLayer";
			this.grpLayer.Size = new System.Drawing.Size(312, 258);
			this.grpLayer.TabIndex = 3;
			this.grpLayer.TabStop = false;
			// 
			// cboExportType
			// 
			this.cboExportType.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
			this.cboExportType.Location = new System.Drawing.Point(104, 16);
			this.cboExportType.Name = "cboExportType";
			this.cboExportType.Size = new System.Drawing.Size(132, 21);
			this.cboExportType.TabIndex = 7;
			this.cboExportType.SelectedIndexChanged += new System.EventHandler(this.cboExportType_SelectedIndexChanged);
			// 
			// label1
			// 
			this.label1.Location = new System.Drawing.Point(4, 16);
			this.label1.Name = "label1";
			this.label1.Size = new System.Drawing.Size(100, 23);
			this.label1.TabIndex = 8;
			this.label1.Text = "Export Layer As";
			this.label1.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
			// 
			// grpModels
			// 
			this.grpModels.Controls.Add(this.pnlOrient);
			this.grpModels.Controls.Add(this.pnlModelField);
			this.grpModels.Controls.Add(this.rdoUseModelField);
			this.grpModels.Controls.Add(this.rdoUseModelFiles);
			this.grpModels.Controls.Add(this.pnlModelFiles);
			this.grpModels.Location = new System.Drawing.Point(4, 44);
			this.grpModels.Name = "grpModels";
			this.grpModels.Size = new System.Drawing.Size(304, 208);
			this.grpModels.TabIndex = 11;
			this.grpModels.TabStop = false;
			this.grpModels.Text = "3D Model Settings";
			// 
			// pnlOrient
			// 
			this.pnlOrient.Controls.Add(this.cboOrientField);
			this.pnlOrient.Controls.Add(this.udOrient);
			this.pnlOrient.Controls.Add(this.rdoUseOrientField);
			this.pnlOrient.Controls.Add(this.rdoManualOrient);
			this.pnlOrient.Location = new System.Drawing.Point(4, 136);
			this.pnlOrient.Name = "pnlOrient";
			this.pnlOrient.Size = new System.Drawing.Size(296, 68);
			this.pnlOrient.TabIndex = 5;
			// 
			// cboOrientField
			// 
			this.cboOrientField.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
			this.cboOrientField.Enabled = false;
			this.cboOrientField.Location = new System.Drawing.Point(180, 32);
			this.cboOrientField.Name = "cboOrientField";
			this.cboOrientField.Size = new System.Drawing.Size(112, 21);
			this.cboOrientField.TabIndex = 3;
			this.cboOrientField.SelectedIndexChanged += new System.EventHandler(this.cboOrientField_SelectedIndexChanged);
			// 
			// udOrient
			// 
			this.udOrient.DecimalPlaces = 2;
			this.udOrient.Enabled = false;
			this.udOrient.Location = new System.Drawing.Point(152, 6);
			this.udOrient.Maximum = new decimal(new int[] {
            359,
            0,
            0,
            0});
			this.udOrient.Name = "udOrient";
			this.udOrient.Size = new System.Drawing.Size(80, 20);
			this.udOrient.TabIndex = 2;
			this.udOrient.ValueChanged += new System.EventHandler(this.udOrient_ValueChanged);
			// 
			// rdoUseOrientField
			// 
			this.rdoUseOrientField.Location = new System.Drawing.Point(0, 32);
			this.rdoUseOrientField.Name = "rdoUseOrientField";
			this.rdoUseOrientField.Size = new System.Drawing.Size(188, 24);
			this.rdoUseOrientField.TabIndex = 1;
			this.rdoUseOrientField.Text = "Use orientation stored in a field";
			this.rdoUseOrientField.CheckedChanged += new System.EventHandler(this.rdoUseOrientField_CheckedChanged);
			// 
			// rdoManualOrient
			// 
			this.rdoManualOrient.Location = new System.Drawing.Point(0, 4);
			this.rdoManualOrient.Name = "rdoManualOrient";
			this.rdoManualOrient.Size = new System.Drawing.Size(156, 24);
			this.rdoManualOrient.TabIndex = 0;
			this.rdoManualOrient.Text = "Enter orientation manually";
			this.rdoManualOrient.CheckedChanged += new System.EventHandler(this.rdoManualOrient_CheckedChanged);
			// 
			// pnlModelField
			// 
			this.pnlModelField.Controls.Add(this.label11);
			this.pnlModelField.Controls.Add(this.cboModelField);
			this.pnlModelField.Location = new System.Drawing.Point(4, 64);
			this.pnlModelField.Name = "pnlModelField";
			this.pnlModelField.Size = new System.Drawing.Size(296, 72);
			this.pnlModelField.TabIndex = 4;
			// 
			// label11
			// 
			this.label11.Location = new System.Drawing.Point(4, 4);
			this.label11.Name = "label11";
			this.label11.Size = new System.Drawing.Size(220, 23);
			this.label11.TabIndex = 1;
			this.label11.Text = "Model File Field";
			this.label11.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
			// 
			// cboModelField
			// 
			this.cboModelField.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
			this.cboModelField.Location = new System.Drawing.Point(4, 28);
			this.cboModelField.Name = "cboModelField";
			this.cboModelField.Size = new System.Drawing.Size(220, 21);
			this.cboModelField.TabIndex = 0;
			this.cboModelField.SelectedIndexChanged += new System.EventHandler(this.cboModelField_SelectedIndexChanged);
			// 
			// rdoUseModelField
			// 
			this.rdoUseModelField.Location = new System.Drawing.Point(4, 40);
			this.rdoUseModelField.Name = "rdoUseModelField";
			this.rdoUseModelField.Size = new System.Drawing.Size(296, 24);
			this.rdoUseModelField.TabIndex = 3;
			this.rdoUseModelField.Text = "Get 3D model file from a field";
			this.rdoUseModelField.CheckedChanged += new System.EventHandler(this.rdoUseModelField_CheckedChanged);
			// 
			// rdoUseModelFiles
			// 
			this.rdoUseModelFiles.Location = new System.Drawing.Point(4, 16);
			this.rdoUseModelFiles.Name = "rdoUseModelFiles";
			this.rdoUseModelFiles.Size = new System.Drawing.Size(296, 24);
			this.rdoUseModelFiles.TabIndex = 2;
			this.rdoUseModelFiles.Text = "Select a random 3D model from a list";
			this.rdoUseModelFiles.CheckedChanged += new System.EventHandler(this.rdoUseModelFiles_CheckedChanged);
			// 
			// pnlModelFiles
			// 
			this.pnlModelFiles.Controls.Add(this.btnDeleteModelFile);
			this.pnlModelFiles.Controls.Add(this.btnBrowseModelFile);
			this.pnlModelFiles.Controls.Add(this.lstModels);
			this.pnlModelFiles.Location = new System.Drawing.Point(4, 64);
			this.pnlModelFiles.Name = "pnlModelFiles";
			this.pnlModelFiles.Size = new System.Drawing.Size(296, 72);
			this.pnlModelFiles.TabIndex = 1;
			this.pnlModelFiles.Visible = false;
			// 
			// btnDeleteModelFile
			// 
			this.btnDeleteModelFile.FlatStyle = System.Windows.Forms.FlatStyle.Popup;
			this.btnDeleteModelFile.Image = ((System.Drawing.Image)(resources.GetObject("btnDeleteModelFile.Image")));
			this.btnDeleteModelFile.Location = new System.Drawing.Point(0, 24);
			this.btnDeleteModelFile.Name = "btnDeleteModelFile";
			this.btnDeleteModelFile.Size = new System.Drawing.Size(24, 24);
			this.btnDeleteModelFile.TabIndex = 2;
			this.Tips.SetToolTip(this.btnDeleteModelFile, "Remove File From List");
			this.btnDeleteModelFile.Click += new System.EventHandler(this.btnDeleteModelFile_Click);
			// 
			// btnBrowseModelFile
			// 
			this.btnBrowseModelFile.FlatStyle = System.Windows.Forms.FlatStyle.Popup;
			this.btnBrowseModelFile.Image = ((System.Drawing.Image)(resources.GetObject("btnBrowseModelFile.Image")));
			this.btnBrowseModelFile.Location = new System.Drawing.Point(0, 0);
			this.btnBrowseModelFile.Name = "btnBrowseModelFile";
			this.btnBrowseModelFile.Size = new System.Drawing.Size(24, 24);
			this.btnBrowseModelFile.TabIndex = 1;
			this.Tips.SetToolTip(this.btnBrowseModelFile, "Browse for Model Files");
			this.btnBrowseModelFile.Click += new System.EventHandler(this.btnBrowseModelFile_Click);
			// 
			// lstModels
			// 
			this.lstModels.Columns.AddRange(new System.Windows.Forms.ColumnHeader[] {
            this.colModelFile});
			this.lstModels.HeaderStyle = System.Windows.Forms.ColumnHeaderStyle.Nonclickable;
			this.lstModels.Location = new System.Drawing.Point(24, 0);
			this.lstModels.Name = "lstModels";
			this.lstModels.Size = new System.Drawing.Size(272, 68);
			this.lstModels.TabIndex = 0;
			this.lstModels.UseCompatibleStateImageBehavior = false;
			this.lstModels.View = System.Windows.Forms.View.Details;
			this.lstModels.SelectedIndexChanged += new System.EventHandler(this.lstModels_SelectedIndexChanged);
			// 
			// colModelFile
			// 
			this.colModelFile.Text = "File";
			this.colModelFile.Width = 249;
			// 
			// grpPropSym
			// 
			this.grpPropSym.Anchor = ((System.Windows.Forms.AnchorStyles)((((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom) 
            | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
			this.grpPropSym.Controls.Add(this.txtBuckets);
			this.grpPropSym.Controls.Add(this.lblMaxVal);
			this.grpPropSym.Controls.Add(this.lblMinVal);
			this.grpPropSym.Controls.Add(this.label4);
			this.grpPropSym.Controls.Add(this.label3);
			this.grpPropSym.Controls.Add(this.label2);
			this.grpPropSym.Location = new System.Drawing.Point(4, 44);
			this.grpPropSym.Name = "grpPropSym";
			this.grpPropSym.Size = new System.Drawing.Size(304, 208);
			this.grpPropSym.TabIndex = 2;
			this.grpPropSym.TabStop = false;
			this.grpPropSym.Text = "Proportional Symbol Settings";
			this.grpPropSym.Visible = false;
			this.grpPropSym.VisibleChanged += new System.EventHandler(this.grpPropSym_VisibleChanged);
			// 
			// txtBuckets
			// 
			this.txtBuckets.Location = new System.Drawing.Point(112, 72);
			this.txtBuckets.Name = "txtBuckets";
			this.txtBuckets.Size = new System.Drawing.Size(100, 20);
			this.txtBuckets.TabIndex = 5;
			this.txtBuckets.Text = "10";
			this.txtBuckets.TextChanged += new System.EventHandler(this.txtBuckets_TextChanged);
			// 
			// lblMaxVal
			// 
			this.lblMaxVal.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D;
			this.lblMaxVal.Location = new System.Drawing.Point(112, 44);
			this.lblMaxVal.Name = "lblMaxVal";
			this.lblMaxVal.Size = new System.Drawing.Size(100, 23);
			this.lblMaxVal.TabIndex = 4;
			this.lblMaxVal.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
			// 
			// lblMinVal
			// 
			this.lblMinVal.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D;
			this.lblMinVal.Location = new System.Drawing.Point(112, 20);
			this.lblMinVal.Name = "lblMinVal";
			this.lblMinVal.Size = new System.Drawing.Size(100, 23);
			this.lblMinVal.TabIndex = 3;
			this.lblMinVal.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
			// 
			// label4
			// 
			this.label4.Location = new System.Drawing.Point(8, 68);
			this.label4.Name = "label4";
			this.label4.Size = new System.Drawing.Size(100, 23);
			this.label4.TabIndex = 2;
			this.label4.Text = "Steps";
			this.label4.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
			// 
			// label3
			// 
			this.label3.Location = new System.Drawing.Point(8, 44);
			this.label3.Name = "label3";
			this.label3.Size = new System.Drawing.Size(100, 23);
			this.label3.TabIndex = 1;
			this.label3.Text = "Maximum Value";
			this.label3.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
			// 
			// label2
			// 
			this.label2.Location = new System.Drawing.Point(8, 20);
			this.label2.Name = "label2";
			this.label2.Size = new System.Drawing.Size(100, 23);
			this.label2.TabIndex = 0;
			this.label2.Text = "Minimum Value";
			this.label2.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
			// 
			// grpExtrude
			// 
			this.grpExtrude.Controls.Add(this.grpExtrudeSymbol);
			this.grpExtrude.Controls.Add(this.grpExtrudeHeight);
			this.grpExtrude.Location = new System.Drawing.Point(4, 44);
			this.grpExtrude.Name = "grpExtrude";
			this.grpExtrude.Size = new System.Drawing.Size(304, 208);
			this.grpExtrude.TabIndex = 6;
			this.grpExtrude.TabStop = false;
			this.grpExtrude.Text = "Extruded Polygons";
			this.grpExtrude.Visible = false;
			this.grpExtrude.VisibleChanged += new System.EventHandler(this.grpExtrude_VisibleChanged);
			// 
			// grpExtrudeSymbol
			// 
			this.grpExtrudeSymbol.Controls.Add(this.rdoExtrudeColor);
			this.grpExtrudeSymbol.Controls.Add(this.rdoExtrudeSymbol);
			this.grpExtrudeSymbol.Controls.Add(this.cboExtrudeColor);
			this.grpExtrudeSymbol.Location = new System.Drawing.Point(4, 16);
			this.grpExtrudeSymbol.Name = "grpExtrudeSymbol";
			this.grpExtrudeSymbol.Size = new System.Drawing.Size(296, 84);
			this.grpExtrudeSymbol.TabIndex = 14;
			this.grpExtrudeSymbol.TabStop = false;
			// 
			// rdoExtrudeColor
			// 
			this.rdoExtrudeColor.Location = new System.Drawing.Point(4, 32);
			this.rdoExtrudeColor.Name = "rdoExtrudeColor";
			this.rdoExtrudeColor.Size = new System.Drawing.Size(220, 24);
			this.rdoExtrudeColor.TabIndex = 14;
			this.rdoExtrudeColor.Text = "Specify color";
			this.rdoExtrudeColor.CheckedChanged += new System.EventHandler(this.rdoExtrudeColor_CheckedChanged);
			// 
			// rdoExtrudeSymbol
			// 
			this.rdoExtrudeSymbol.Checked = true;
			this.rdoExtrudeSymbol.Location = new System.Drawing.Point(4, 8);
			this.rdoExtrudeSymbol.Name = "rdoExtrudeSymbol";
			this.rdoExtrudeSymbol.Size = new System.Drawing.Size(220, 24);
			this.rdoExtrudeSymbol.TabIndex = 13;
			this.rdoExtrudeSymbol.TabStop = true;
			this.rdoExtrudeSymbol.Text = "Use layer symbology";
			this.rdoExtrudeSymbol.CheckedChanged += new System.EventHandler(this.rdoExtrudeSymbol_CheckedChanged);
			// 
			// grpExtrudeHeight
			// 
			this.grpExtrudeHeight.Controls.Add(this.rdoExtrudeField);
			this.grpExtrudeHeight.Controls.Add(this.cboExtrudeField);
			this.grpExtrudeHeight.Controls.Add(this.label9);
			this.grpExtrudeHeight.Controls.Add(this.txtExtrudeHeight);
			this.grpExtrudeHeight.Controls.Add(this.rdoExtrudeHeight);
			this.grpExtrudeHeight.Location = new System.Drawing.Point(4, 96);
			this.grpExtrudeHeight.Name = "grpExtrudeHeight";
			this.grpExtrudeHeight.Size = new System.Drawing.Size(296, 108);
			this.grpExtrudeHeight.TabIndex = 13;
			this.grpExtrudeHeight.TabStop = false;
			// 
			// rdoExtrudeField
			// 
			this.rdoExtrudeField.Location = new System.Drawing.Point(4, 56);
			this.rdoExtrudeField.Name = "rdoExtrudeField";
			this.rdoExtrudeField.Size = new System.Drawing.Size(220, 24);
			this.rdoExtrudeField.TabIndex = 7;
			this.rdoExtrudeField.Text = "Get height from attribute";
			this.rdoExtrudeField.CheckedChanged += new System.EventHandler(this.rdoExtrudeField_CheckedChanged);
			// 
			// cboExtrudeField
			// 
			this.cboExtrudeField.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
			this.cboExtrudeField.Enabled = false;
			this.cboExtrudeField.Location = new System.Drawing.Point(24, 80);
			this.cboExtrudeField.Name = "cboExtrudeField";
			this.cboExtrudeField.Size = new System.Drawing.Size(200, 21);
			this.cboExtrudeField.TabIndex = 10;
			this.cboExtrudeField.SelectedIndexChanged += new System.EventHandler(this.cboExtrudeField_SelectedIndexChanged);
			// 
			// label9
			// 
			this.label9.Location = new System.Drawing.Point(124, 32);
			this.label9.Name = "label9";
			this.label9.Size = new System.Drawing.Size(100, 23);
			this.label9.TabIndex = 9;
			this.label9.Text = "meters";
			// 
			// txtExtrudeHeight
			// 
			this.txtExtrudeHeight.Location = new System.Drawing.Point(24, 32);
			this.txtExtrudeHeight.Name = "txtExtrudeHeight";
			this.txtExtrudeHeight.Size = new System.Drawing.Size(100, 20);
			this.txtExtrudeHeight.TabIndex = 8;
			this.txtExtrudeHeight.Text = "10";
			this.txtExtrudeHeight.TextChanged += new System.EventHandler(this.txtExtrudeHeight_TextChanged);
			// 
			// rdoExtrudeHeight
			// 
			this.rdoExtrudeHeight.Checked = true;
			this.rdoExtrudeHeight.Location = new System.Drawing.Point(4, 8);
			this.rdoExtrudeHeight.Name = "rdoExtrudeHeight";
			this.rdoExtrudeHeight.Size = new System.Drawing.Size(220, 24);
			this.rdoExtrudeHeight.TabIndex = 0;
			this.rdoExtrudeHeight.TabStop = true;
			this.rdoExtrudeHeight.Text = "Enter height manually";
			this.rdoExtrudeHeight.CheckedChanged += new System.EventHandler(this.rdoExtrudeHeight_CheckedChanged);
			// 
			// grpLine
			// 
			this.grpLine.Controls.Add(this.label10);
			this.grpLine.Controls.Add(this.udLineWidth);
			this.grpLine.Controls.Add(this.rdoLineSymbol);
			this.grpLine.Controls.Add(this.rdoChooseLineColor);
			this.grpLine.Controls.Add(this.cboLineColor);
			this.grpLine.Location = new System.Drawing.Point(4, 44);
			this.grpLine.Name = "grpLine";
			this.grpLine.Size = new System.Drawing.Size(304, 208);
			this.grpLine.TabIndex = 10;
			this.grpLine.TabStop = false;
			this.grpLine.Text = "Layer Settings";
			this.grpLine.Visible = false;
			this.grpLine.VisibleChanged += new System.EventHandler(this.grpLine_VisibleChanged);
			// 
			// label10
			// 
			this.label10.Location = new System.Drawing.Point(100, 64);
			this.label10.Name = "label10";
			this.label10.Size = new System.Drawing.Size(100, 23);
			this.label10.TabIndex = 16;
			this.label10.Text = "pixels";
			this.label10.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
			// 
			// udLineWidth
			// 
			this.udLineWidth.Enabled = false;
			this.udLineWidth.Location = new System.Drawing.Point(32, 64);
			this.udLineWidth.Minimum = new decimal(new int[] {
            1,
            0,
            0,
            0});
			this.udLineWidth.Name = "udLineWidth";
			this.udLineWidth.Size = new System.Drawing.Size(68, 20);
			this.udLineWidth.TabIndex = 15;
			this.udLineWidth.Value = new decimal(new int[] {
            1,
            0,
            0,
            0});
			this.udLineWidth.ValueChanged += new System.EventHandler(this.udLineWidth_ValueChanged);
			// 
			// rdoLineSymbol
			// 
			this.rdoLineSymbol.Checked = true;
			this.rdoLineSymbol.Location = new System.Drawing.Point(8, 16);
			this.rdoLineSymbol.Name = "rdoLineSymbol";
			this.rdoLineSymbol.Size = new System.Drawing.Size(220, 24);
			this.rdoLineSymbol.TabIndex = 13;
			this.rdoLineSymbol.TabStop = true;
			this.rdoLineSymbol.Text = "Use layer symbology";
			this.rdoLineSymbol.CheckedChanged += new System.EventHandler(this.rdoLineSymbol_CheckedChanged);
			// 
			// rdoChooseLineColor
			// 
			this.rdoChooseLineColor.Location = new System.Drawing.Point(8, 40);
			this.rdoChooseLineColor.Name = "rdoChooseLineColor";
			this.rdoChooseLineColor.Size = new System.Drawing.Size(220, 24);
			this.rdoChooseLineColor.TabIndex = 14;
			this.rdoChooseLineColor.Text = "Specify width and color";
			this.rdoChooseLineColor.CheckedChanged += new System.EventHandler(this.rdoChooseLineColor_CheckedChanged);
			// 
			// cboLineColor
			// 
			this.cboLineColor.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed;
			this.cboLineColor.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
			this.cboLineColor.Enabled = false;
			this.cboLineColor.ForeColor = System.Drawing.Color.Black;
			this.cboLineColor.Items.AddRange(new object[] {
            "",
            "",
            "",
            "",
            "",
            "",
            "",
            "",
            "",
            "",
            "",
            "",
            "",
            "",
            "",
            "",
            "",
            "",
            "",
            "Custom..."});
			this.cboLineColor.Location = new System.Drawing.Point(32, 88);
			this.cboLineColor.Name = "cboLineColor";
			this.cboLineColor.SelectedColor = System.Drawing.Color.White;
			this.cboLineColor.Size = new System.Drawing.Size(136, 21);
			this.cboLineColor.TabIndex = 12;
			this.cboLineColor.SelectedIndexChanged += new System.EventHandler(this.cboLineColor_SelectedIndexChanged);
			// 
			// grpPolygon
			// 
			this.grpPolygon.Controls.Add(this.rdoPolygonSymbol);
			this.grpPolygon.Controls.Add(this.rdoChoosePolygonColor);
			this.grpPolygon.Controls.Add(this.cboPolyColor);
			this.grpPolygon.Location = new System.Drawing.Point(4, 44);
			this.grpPolygon.Name = "grpPolygon";
			this.grpPolygon.Size = new System.Drawing.Size(304, 208);
			this.grpPolygon.TabIndex = 9;
			this.grpPolygon.TabStop = false;
			this.grpPolygon.Text = "Layer Settings";
			this.grpPolygon.Visible = false;
			this.grpPolygon.VisibleChanged += new System.EventHandler(this.grpPolygon_VisibleChanged);
			// 
			// rdoPolygonSymbol
			// 
			this.rdoPolygonSymbol.Checked = true;
			this.rdoPolygonSymbol.Location = new System.Drawing.Point(8, 16);
			this.rdoPolygonSymbol.Name = "rdoPolygonSymbol";
			this.rdoPolygonSymbol.Size = new System.Drawing.Size(220, 24);
			this.rdoPolygonSymbol.TabIndex = 13;
			this.rdoPolygonSymbol.TabStop = true;
			this.rdoPolygonSymbol.Text = "Use layer symbology";
			this.rdoPolygonSymbol.CheckedChanged += new System.EventHandler(this.rdoPolygonSymbol_CheckedChanged);
			// 
			// rdoChoosePolygonColor
			// 
			this.rdoChoosePolygonColor.Location = new System.Drawing.Point(8, 40);
			this.rdoChoosePolygonColor.Name = "rdoChoosePolygonColor";
			this.rdoChoosePolygonColor.Size = new System.Drawing.Size(220, 24);
			this.rdoChoosePolygonColor.TabIndex = 14;
			this.rdoChoosePolygonColor.Text = "Specify color";
			this.rdoChoosePolygonColor.CheckedChanged += new System.EventHandler(this.rdoChoosePolygonColor_CheckedChanged);
			// 
			// cboPolyColor
			// 
			this.cboPolyColor.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed;
			this.cboPolyColor.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
			this.cboPolyColor.Enabled = false;
			this.cboPolyColor.ForeColor = System.Drawing.Color.Black;
			this.cboPolyColor.Items.AddRange(new object[] {
            "",
            "",
            "",
            "",
            "",
            "",
            "",
            "",
            "",
            "",
            "",
            "",
            "",
            "",
            "",
            "",
            "",
            "",
            "",
            "Custom..."});
			this.cboPolyColor.Location = new System.Drawing.Point(32, 64);
			this.cboPolyColor.Name = "cboPolyColor";
			this.cboPolyColor.SelectedColor = System.Drawing.Color.White;
			this.cboPolyColor.Size = new System.Drawing.Size(136, 21);
			this.cboPolyColor.TabIndex = 12;
			this.cboPolyColor.SelectedIndexChanged += new System.EventHandler(this.cboPolyColor_SelectedIndexChanged);
			// 
			// grpImage
			// 
			this.grpImage.Anchor = ((System.Windows.Forms.AnchorStyles)((((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom) 
            | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
			this.grpImage.Controls.Add(this.label6);
			this.grpImage.Controls.Add(this.udHeight);
			this.grpImage.Controls.Add(this.lblWidth);
			this.grpImage.Controls.Add(this.udWidth);
			this.grpImage.Controls.Add(this.chkLayerAspect);
			this.grpImage.Controls.Add(this.chkUseRasterRes);
			this.grpImage.Location = new System.Drawing.Point(4, 44);
			this.grpImage.Name = "grpImage";
			this.grpImage.Size = new System.Drawing.Size(304, 208);
			this.grpImage.TabIndex = 6;
			this.grpImage.TabStop = false;
			this.grpImage.Text = "Image Settings";
			this.grpImage.Visible = false;
			this.grpImage.VisibleChanged += new System.EventHandler(this.grpImage_VisibleChanged);
			// 
			// label6
			// 
			this.label6.Location = new System.Drawing.Point(8, 48);
			this.label6.Name = "label6";
			this.label6.Size = new System.Drawing.Size(48, 23);
			this.label6.TabIndex = 5;
			this.label6.Text = "Height";
			this.label6.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
			// 
			// udHeight
			// 
			this.udHeight.Location = new System.Drawing.Point(60, 48);
			this.udHeight.Maximum = new decimal(new int[] {
            1000000,
            0,
            0,
            0});
			this.udHeight.Name = "udHeight";
			this.udHeight.Size = new System.Drawing.Size(60, 20);
			this.udHeight.TabIndex = 4;
			this.udHeight.ValueChanged += new System.EventHandler(this.udHeight_ValueChanged);
			this.udHeight.KeyUp += new System.Windows.Forms.KeyEventHandler(this.udHeight_KeyUp);
			// 
			// lblWidth
			// 
			this.lblWidth.Location = new System.Drawing.Point(8, 20);
			this.lblWidth.Name = "lblWidth";
			this.lblWidth.Size = new System.Drawing.Size(48, 23);
			this.lblWidth.TabIndex = 3;
			this.lblWidth.Text = "Width";
			this.lblWidth.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
			// 
			// udWidth
			// 
			this.udWidth.Location = new System.Drawing.Point(60, 24);
			this.udWidth.Maximum = new decimal(new int[] {
            1000000,
            0,
            0,
            0});
			this.udWidth.Name = "udWidth";
			this.udWidth.Size = new System.Drawing.Size(60, 20);
			this.udWidth.TabIndex = 2;
			this.udWidth.ValueChanged += new System.EventHandler(this.udWidth_ValueChanged);
			this.udWidth.KeyUp += new System.Windows.Forms.KeyEventHandler(this.udWidth_KeyUp);
			// 
			// chkLayerAspect
			// 
			this.chkLayerAspect.Location = new System.Drawing.Point(124, 20);
			this.chkLayerAspect.Name = "chkLayerAspect";
			this.chkLayerAspect.Size = new System.Drawing.Size(104, 52);
			this.chkLayerAspect.TabIndex = 1;
			this.chkLayerAspect.Text = "Use Layer Extent Aspect Ratio";
			this.chkLayerAspect.CheckedChanged += new System.EventHandler(this.chkLayerAspect_CheckedChanged);
			// 
			// chkUseRasterRes
			// 
			this.chkUseRasterRes.Location = new System.Drawing.Point(8, 76);
			this.chkUseRasterRes.Name = "chkUseRasterRes";
			this.chkUseRasterRes.Size = new System.Drawing.Size(220, 24);
			this.chkUseRasterRes.TabIndex = 0;
			this.chkUseRasterRes.Text = "Use Raster Resolution";
			this.chkUseRasterRes.CheckedChanged += new System.EventHandler(this.chkUseRasterRes_CheckedChanged);
			// 
			// ModelFileImages
			// 
			this.ModelFileImages.ImageStream = ((System.Windows.Forms.ImageListStreamer)(resources.GetObject("ModelFileImages.ImageStream")));
			this.ModelFileImages.TransparentColor = System.Drawing.Color.Transparent;
			this.ModelFileImages.Images.SetKeyName(0, "");
			this.ModelFileImages.Images.SetKeyName(1, "");
			// 
			// grpLocation
			// 
			this.grpLocation.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
			this.grpLocation.Controls.Add(this.btnBrowseFile);
			this.grpLocation.Controls.Add(this.lblFileName);
			this.grpLocation.Location = new System.Drawing.Point(4, 8);
			this.grpLocation.Name = "grpLocation";
			this.grpLocation.Size = new System.Drawing.Size(480, 48);
			this.grpLocation.TabIndex = 4;
			this.grpLocation.TabStop = false;
			this.grpLocation.Text = "Export File Name";
			// 
			// btnBrowseFile
			// 
			this.btnBrowseFile.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right)));
			this.btnBrowseFile.Image = ((System.Drawing.Image)(resources.GetObject("btnBrowseFile.Image")));
			this.btnBrowseFile.Location = new System.Drawing.Point(448, 12);
			this.btnBrowseFile.Name = "btnBrowseFile";
			this.btnBrowseFile.Size = new System.Drawing.Size(28, 28);
			this.btnBrowseFile.TabIndex = 1;
			this.btnBrowseFile.Click += new System.EventHandler(this.btnBrowseFile_Click);
			// 
			// lblFileName
			// 
			this.lblFileName.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
			this.lblFileName.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D;
			this.lblFileName.Location = new System.Drawing.Point(4, 16);
			this.lblFileName.Name = "lblFileName";
			this.lblFileName.Size = new System.Drawing.Size(440, 24);
			this.lblFileName.TabIndex = 2;
			this.lblFileName.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
			// 
			// Tabs
			// 
			this.Tabs.Anchor = ((System.Windows.Forms.AnchorStyles)((((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom) 
            | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
			this.Tabs.Controls.Add(this.tabGeneral);
			this.Tabs.Controls.Add(this.tabScenarios);
			this.Tabs.Controls.Add(this.tabLayers);
			this.Tabs.Controls.Add(this.tabTimeScope);
			this.Tabs.Controls.Add(this.tabCharts);
			this.Tabs.Location = new System.Drawing.Point(0, 0);
			this.Tabs.Name = "Tabs";
			this.Tabs.SelectedIndex = 0;
			this.Tabs.Size = new System.Drawing.Size(496, 318);
			this.Tabs.TabIndex = 5;
			// 
			// tabGeneral
			// 
			this.tabGeneral.Controls.Add(this.chkOpenGE);
			this.tabGeneral.Controls.Add(this.grpLocation);
			this.tabGeneral.Location = new System.Drawing.Point(4, 22);
			this.tabGeneral.Name = "tabGeneral";
			this.tabGeneral.Size = new System.Drawing.Size(488, 292);
			this.tabGeneral.TabIndex = 3;
			this.tabGeneral.Text = "General";
			// 
			// chkOpenGE
			// 
			this.chkOpenGE.Location = new System.Drawing.Point(8, 64);
			this.chkOpenGE.Name = "chkOpenGE";
			this.chkOpenGE.Size = new System.Drawing.Size(460, 24);
			this.chkOpenGE.TabIndex = 5;
			this.chkOpenGE.Text = "View in Google Earth after exporting.";
			// 
			// tabScenarios
			// 
			this.tabScenarios.Controls.Add(this.label5);
			this.tabScenarios.Controls.Add(this.lstScenarios);
			this.tabScenarios.Location = new System.Drawing.Point(4, 22);
			this.tabScenarios.Name = "tabScenarios";
			this.tabScenarios.Size = new System.Drawing.Size(488, 292);
			this.tabScenarios.TabIndex = 1;
			this.tabScenarios.Text = "Scenarios";
			// 
			// label5
			// 
			this.label5.Location = new System.Drawing.Point(4, 4);
			this.label5.Name = "label5";
			this.label5.Size = new System.Drawing.Size(464, 28);
			this.label5.TabIndex = 1;
			this.label5.Text = "Select the scenarios you want to export.";
			this.label5.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
			// 
			// lstScenarios
			// 
			this.lstScenarios.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom) 
            | System.Windows.Forms.AnchorStyles.Left)));
			this.lstScenarios.CheckBoxes = true;
			this.lstScenarios.Columns.AddRange(new System.Windows.Forms.ColumnHeader[] {
            this.colScenarioName});
			this.lstScenarios.FullRowSelect = true;
			this.lstScenarios.HeaderStyle = System.Windows.Forms.ColumnHeaderStyle.None;
			this.lstScenarios.Location = new System.Drawing.Point(4, 32);
			this.lstScenarios.MultiSelect = false;
			this.lstScenarios.Name = "lstScenarios";
			this.lstScenarios.Size = new System.Drawing.Size(236, 258);
			this.lstScenarios.TabIndex = 0;
			this.lstScenarios.UseCompatibleStateImageBehavior = false;
			this.lstScenarios.View = System.Windows.Forms.View.Details;
			this.lstScenarios.ItemCheck += new System.Windows.Forms.ItemCheckEventHandler(this.lstScenarios_ItemCheck);
			// 
			// colScenarioName
			// 
			this.colScenarioName.Text = "Scenario";
			this.colScenarioName.Width = 208;
			// 
			// tabLayers
			// 
			this.tabLayers.Controls.Add(this.grpLayer);
			this.tabLayers.Controls.Add(this.lstLayers);
			this.tabLayers.Controls.Add(this.label7);
			this.tabLayers.Location = new System.Drawing.Point(4, 22);
			this.tabLayers.Name = "tabLayers";
			this.tabLayers.Size = new System.Drawing.Size(488, 292);
			this.tabLayers.TabIndex = 0;
			this.tabLayers.Text = "Layers";
			// 
			// lstLayers
			// 
			this.lstLayers.CheckBoxes = true;
			this.lstLayers.Columns.AddRange(new System.Windows.Forms.ColumnHeader[] {
            this.colLayerName});
			this.lstLayers.FullRowSelect = true;
			this.lstLayers.HeaderStyle = System.Windows.Forms.ColumnHeaderStyle.Nonclickable;
			this.lstLayers.HideSelection = false;
			this.lstLayers.Location = new System.Drawing.Point(4, 32);
			this.lstLayers.MultiSelect = false;
			this.lstLayers.Name = "lstLayers";
			this.lstLayers.Size = new System.Drawing.Size(168, 256);
			this.lstLayers.Sorting = System.Windows.Forms.SortOrder.Ascending;
			this.lstLayers.TabIndex = 5;
			this.lstLayers.UseCompatibleStateImageBehavior = false;
			this.lstLayers.View = System.Windows.Forms.View.Details;
			this.lstLayers.ItemCheck += new System.Windows.Forms.ItemCheckEventHandler(this.lstLayers_ItemCheck);
			this.lstLayers.SelectedIndexChanged += new System.EventHandler(this.lstLayers_SelectedIndexChanged);
			// 
			// colLayerName
			// 
			this.colLayerName.Text = "Layer";
			this.colLayerName.Width = 144;
			// 
			// label7
			// 
			this.label7.Location = new System.Drawing.Point(4, 4);
			this.label7.Name = "label7";
			this.label7.Size = new System.Drawing.Size(480, 28);
			this.label7.TabIndex = 4;
			this.label7.Text = "Select and configure the layers you want to export.";
			this.label7.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
			// 
			// tabTimeScope
			// 
			this.tabTimeScope.Controls.Add(this.lstTSLayers);
			this.tabTimeScope.Controls.Add(this.label12);
			this.tabTimeScope.Location = new System.Drawing.Point(4, 22);
			this.tabTimeScope.Name = "tabTimeScope";
			this.tabTimeScope.Size = new System.Drawing.Size(488, 292);
			this.tabTimeScope.TabIndex = 4;
			this.tabTimeScope.Text = "TimeScope";
			// 
			// lstTSLayers
			// 
			this.lstTSLayers.CheckBoxes = true;
			this.lstTSLayers.Columns.AddRange(new System.Windows.Forms.ColumnHeader[] {
            this.columnHeader1});
			this.lstTSLayers.FullRowSelect = true;
			this.lstTSLayers.HeaderStyle = System.Windows.Forms.ColumnHeaderStyle.Nonclickable;
			this.lstTSLayers.HideSelection = false;
			this.lstTSLayers.Location = new System.Drawing.Point(124, 56);
			this.lstTSLayers.MultiSelect = false;
			this.lstTSLayers.Name = "lstTSLayers";
			this.lstTSLayers.Size = new System.Drawing.Size(252, 232);
			this.lstTSLayers.TabIndex = 6;
			this.lstTSLayers.UseCompatibleStateImageBehavior = false;
			this.lstTSLayers.View = System.Windows.Forms.View.Details;
			this.lstTSLayers.ItemCheck += new System.Windows.Forms.ItemCheckEventHandler(this.lstTSLayers_ItemCheck);
			// 
			// columnHeader1
			// 
			this.columnHeader1.Text = "Layer";
			this.columnHeader1.Width = 226;
			// 
			// label12
			// 
			this.label12.Location = new System.Drawing.Point(8, 8);
			this.label12.Name = "label12";
			this.label12.Size = new System.Drawing.Size(472, 44);
			this.label12.TabIndex = 0;
			this.label12.Text = "The following layers contain TimeScope information that can be exported to Google " +
                "Earth.  Place a check mark next to the layers for which you want to export TimeS" +
                "cope information.";
			// 
			// tabCharts
			// 
			this.tabCharts.Controls.Add(this.label8);
			this.tabCharts.Controls.Add(this.lstCharts);
			this.tabCharts.Location = new System.Drawing.Point(4, 22);
			this.tabCharts.Name = "tabCharts";
			this.tabCharts.Size = new System.Drawing.Size(488, 292);
			this.tabCharts.TabIndex = 2;
			this.tabCharts.Text = "Charts";
			// 
			// label8
			// 
			this.label8.Location = new System.Drawing.Point(4, 4);
			this.label8.Name = "label8";
			this.label8.Size = new System.Drawing.Size(464, 28);
			this.label8.TabIndex = 5;
			this.label8.Text = "Select the charts you want to export.";
			this.label8.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
			// 
			// lstCharts
			// 
			this.lstCharts.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom) 
            | System.Windows.Forms.AnchorStyles.Left)));
			this.lstCharts.CheckBoxes = true;
			this.lstCharts.Columns.AddRange(new System.Windows.Forms.ColumnHeader[] {
            this.colChartName});
			this.lstCharts.FullRowSelect = true;
			this.lstCharts.HeaderStyle = System.Windows.Forms.ColumnHeaderStyle.None;
			this.lstCharts.Location = new System.Drawing.Point(4, 32);
			this.lstCharts.MultiSelect = false;
			this.lstCharts.Name = "lstCharts";
			this.lstCharts.Size = new System.Drawing.Size(236, 256);
			this.lstCharts.Sorting = System.Windows.Forms.SortOrder.Ascending;
			this.lstCharts.TabIndex = 0;
			this.lstCharts.UseCompatibleStateImageBehavior = false;
			this.lstCharts.View = System.Windows.Forms.View.Details;
			this.lstCharts.ItemCheck += new System.Windows.Forms.ItemCheckEventHandler(this.lstCharts_ItemCheck);
			// 
			// colChartName
			// 
			this.colChartName.Text = "Chart";
			this.colChartName.Width = 198;
			// 
			// btnExportNow
			// 
			this.btnExportNow.Anchor = System.Windows.Forms.AnchorStyles.Bottom;
			this.btnExportNow.Location = new System.Drawing.Point(108, 324);
			this.btnExportNow.Name = "btnExportNow";
			this.btnExportNow.Size = new System.Drawing.Size(96, 24);
			this.btnExportNow.TabIndex = 6;
			this.btnExportNow.Text = "Export Now";
			this.btnExportNow.Click += new System.EventHandler(this.btnExportNow_Click);
			// 
			// btnHelp
			// 
			this.btnHelp.Image = ((System.Drawing.Image)(resources.GetObject("btnHelp.Image")));
			this.btnHelp.Location = new System.Drawing.Point(4, 320);
			this.btnHelp.Name = "btnHelp";
			this.btnHelp.Size = new System.Drawing.Size(28, 28);
			this.btnHelp.TabIndex = 7;
			this.btnHelp.Click += new System.EventHandler(this.btnHelp_Click);
			// 
			// ExportSettingsDlg
			// 
			this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
			this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
			this.AutoSize = true;
			this.CancelButton = this.btnCancel;
			this.ClientSize = new System.Drawing.Size(494, 352);
			this.Controls.Add(this.btnHelp);
			this.Controls.Add(this.btnExportNow);
			this.Controls.Add(this.btnOK);
			this.Controls.Add(this.btnCancel);
			this.Controls.Add(this.Tabs);
			this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog;
			this.MaximizeBox = false;
			this.MinimizeBox = false;
			this.MinimumSize = new System.Drawing.Size(500, 338);
			this.Name = "ExportSettingsDlg";
			this.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent;
			this.Text = "Google™ Earth Export Settings";
			this.grpLayer.ResumeLayout(false);
			this.grpModels.ResumeLayout(false);
			this.pnlOrient.ResumeLayout(false);
			((System.ComponentModel.ISupportInitialize)(this.udOrient)).EndInit();
			this.pnlModelField.ResumeLayout(false);
			this.pnlModelFiles.ResumeLayout(false);
			this.grpPropSym.ResumeLayout(false);
			this.grpPropSym.PerformLayout();
			this.grpExtrude.ResumeLayout(false);
			this.grpExtrudeSymbol.ResumeLayout(false);
			this.grpExtrudeHeight.ResumeLayout(false);
			this.grpExtrudeHeight.PerformLayout();
			this.grpLine.ResumeLayout(false);
			((System.ComponentModel.ISupportInitialize)(this.udLineWidth)).EndInit();
			this.grpPolygon.ResumeLayout(false);
			this.grpImage.ResumeLayout(false);
			((System.ComponentModel.ISupportInitialize)(this.udHeight)).EndInit();
			((System.ComponentModel.ISupportInitialize)(this.udWidth)).EndInit();
			this.grpLocation.ResumeLayout(false);
			this.Tabs.ResumeLayout(false);
			this.tabGeneral.ResumeLayout(false);
			this.tabScenarios.ResumeLayout(false);
			this.tabLayers.ResumeLayout(false);
			this.tabTimeScope.ResumeLayout(false);
			this.tabCharts.ResumeLayout(false);
			this.ResumeLayout(false);

		}
		#endregion

		#region Properties
		/// <summary>
		/// Settings to preload before the dialog is shown, and the result of MakeSettings
		/// afterwards. OnLoad clears a preloaded value after showing it, so only a MakeSettings
		/// call fills it again.
		/// </summary>
		public KmlExportSettings Settings
		{
			get { return _Settings; }
			set { _Settings = value; }
		}

		/// <summary>
		/// Checks the file name and optionally confirms an overwrite, then builds a new
		/// KmlExportSettings from the current list state. It returns false, which keeps the dialog
		/// open, when the user declines or a check fails.
		/// </summary>
		private bool MakeSettings()
		{
			string fileName = lblFileName.Text;

			// ---- Check filename ----
			if (fileName == "")
			{
				System.Windows.Forms.MessageBox.Show(this,
					"You must specify a file name.",
					"KMZ Export",
					MessageBoxButtons.OK,
					MessageBoxIcon.Information);
				return false;
			}

			// ---- Confirm overwrite ----
			if (this._ConfirmOverwrite)
			{
				// File.Exists returns false for a missing or unreadable path, so no prompt appears
				// in that case.
				if (File.Exists(fileName))
				{
					if (System.Windows.Forms.MessageBox.Show(this,
						"The file '" + fileName + "' already exists.  Are you sure you want to overwrite it?",
						"KMZ Export",
						MessageBoxButtons.YesNo,
						MessageBoxIcon.Question) == DialogResult.No)
					{
						return false;
					}
				}
			}

			// ---- Create settings ----
			this._Settings = new KmlExportSettings(this._Analysis);
			_Settings.FileName = fileName;
			_Settings.OpenGEAfterExport = this.chkOpenGE.Checked;

			// ---- Layers ----
			foreach (ListViewItem item in lstLayers.Items)
			{
				// Every listed layer is added, with Export taken from its check box, so unchecked
				// layers still go into the settings, marked as not exported.
				KmlExportNode node = (KmlExportNode)item.Tag;
				node.Export = item.Checked;
				_Settings.Nodes.Add(node);
			}

			// ---- TimeScope ----
			foreach (ListViewItem item in lstTSLayers.Items)
			{
				// TimeScope items share their node object with the layer item, so this flag lands
				// on a node already added to Nodes above.
				KmlExportNode node = (KmlExportNode)item.Tag;
				node.UseTimeScope = item.Checked;
			}
			
			// ---- Scenarios ----
			foreach (ListViewItem item in this.lstScenarios.Items)
			{
				if (item.Checked)
				{
					// Only checked scenarios are kept; the Tag is the scenario object from the
					// analysis.
					_Settings.Scenarios.Add(item.Tag);
				}
			}

			// ---- Charts ----
			foreach (ListViewItem item in this.lstCharts.Items)
			{
				if (item.Checked)
				{
					_Settings.Charts.Add(item.Tag);
				}
			}

			// Scenarios are checked first, so with nothing selected anywhere the scenario message
			// is the one shown.
			if (_Settings.Scenarios.Count == 0)
			{
				System.Windows.Forms.MessageBox.Show(this,
					"Please select at least one scenario.",
					"KMZ Export",
					MessageBoxButtons.OK,
					MessageBoxIcon.Information);
				return false;
			}

			// Because every listed layer was added above, this fails only when lstLayers is empty.
			if (_Settings.Nodes.Count == 0)
			{
				System.Windows.Forms.MessageBox.Show(this,
					"Please select at least one layer.",
					"KMZ Export",
					MessageBoxButtons.OK,
					MessageBoxIcon.Information);
				return false;
			}
			
			return true;
		}

		/// <summary>
		/// True after Export Now closed the dialog; Save Settings leaves it false.
		/// </summary>
		public bool ExportNow
		{
			get { return _ExportNow; }
		}
		#endregion

		#region Event Handlers

		#region Button Handlers
		/// <summary>
		/// Lays saved settings over the lists that ShowAnalysis has already filled. Saved layers
		/// with no matching item are skipped, and scenario and chart checks follow membership in
		/// the saved lists.
		/// </summary>
		private void ShowSettings(KmlExportSettings settings)
		{
			// ---- Settings ----
			this.chkOpenGE.Checked = settings.OpenGEAfterExport;

			// ---- Filename ----
			if (settings.FileName != "" && settings.FileName != null)
			{
				this.lblFileName.Text = settings.FileName;
				// The saved file name was picked earlier, so the overwrite prompt is turned off.
				this._ConfirmOverwrite = false;
			}

			// ---- Layers ----
			foreach (KmlExportNode node in settings.Nodes)
			{

				if (node.Layer != null)
				{
					ListViewItem item = FindLayerItem(lstLayers, node.Layer);
					if (item != null)
					{
						// The clone replaces the node that ShowAnalysis made, and the same clone
						// goes into the TimeScope item, so both lists keep sharing one node.
						KmlExportNode _node = node.Clone();
						item.Tag = _node;
						item.Checked = _node.Export;
						
						item = FindLayerItem(lstTSLayers, node.Layer);
						if(item != null)
						{
							item.Tag = _node;
							item.Checked = _node.UseTimeScope;
						}
						
					}
				}
			}

			// ---- Scenarios ----
			foreach (ListViewItem item in this.lstScenarios.Items)
			{
				// Items missing from the saved list end up unchecked, replacing the default check
				// that ShowAnalysis set.
				item.Checked = settings.Scenarios.Contains(item.Tag);
			}

			// ---- Charts ----
			foreach (ListViewItem item in this.lstCharts.Items)
			{
				item.Checked = settings.Charts.Contains(item.Tag);
			}
		}

		/// <summary>
		/// Fills the four lists from the analysis. Scenarios, layers and charts start checked and
		/// TimeScope layers start unchecked, and the first layer is selected so its settings
		/// appear.
		/// </summary>
		private void ShowAnalysis(ICVAnalysis analysis)
		{
			KmlExportNode node;

			// ---- Scenarios ----
			foreach (ICVScenario scenario in analysis.Scenarios)
			{
				ListViewItem item = this.lstScenarios.Items.Add(scenario.Name);
				item.Tag = scenario;
				item.Checked = true;
			}
			this.lstScenarios.Sort();

			// ---- TimeScope ----
            object tsAnalysis = null;
            object tsLayers = null;
            // TimeScope data is reached by reflection through GEUtil; without a TimeScope
            // analysis, tsLayers stays null and no TimeScope items are listed.
            tsAnalysis = GEUtil.GetTSAnalysis(analysis);
            if (tsAnalysis != null)
            {
                tsLayers = GEUtil.GetProperty(tsAnalysis, "Layers");
            }

			foreach (ICVLayer layer in analysis.Layers)
			{
				// A layer that throws while being listed is skipped, so it does not stop the rest
				// from loading.
				try
				{
                    // Relationship tables are not offered for export.
                    if (layer.SourceType != ecv_DatasetType.RelationshipTable)
                    {
                        node = new KmlExportNode(layer);

                        ListViewItem item = lstLayers.Items.Add(layer.Name);
                        item.Tag = node;
                        item.Checked = true;

                        // The layer's ArcLayerID is passed to the TimeScope collection's
                        // Contains(int). Any failure here leaves the layer out of the TimeScope
                        // list but keeps it in the layer list.
                        try
                        {
                            // ---- TimeScope Layers ----
                            if (tsLayers != null
                                && (bool)GEUtil.InvokeMethod(tsLayers, "Contains", new Type[] { typeof(int) }, new object[] { layer.ArcLayerID }))
                            {
                                ListViewItem itemTS = lstTSLayers.Items.Add(layer.Name);
                                // Shares the node with the layer item, so the UseTimeScope flag
                                // set in MakeSettings reaches the exported node.
                                itemTS.Tag = node;
                                itemTS.Checked = false;
                            }
                        }
                        catch { }
                    }
				}
				catch (Exception)
				{
				}
			}

			// Sorted after all items exist, so Items[0] below is the first layer by name.
			this.lstLayers.Sort();
			
			// ---- Charts ----
			foreach (ICVChart chart in analysis.Charts)
			{
				ListViewItem item = this.lstCharts.Items.Add(chart.Name);
				item.Tag = chart;
				item.Checked = true;
			}
			this.lstCharts.Sort();
			
			// Selecting it raises SelectedIndexChanged, which runs ShowNode and sets _Selected.
			if (this.lstLayers.Items.Count > 0)
				this.lstLayers.Items[0].Selected = true;
		}

		/// <summary>
		/// Compares each item's node Layer by reference and returns the first match, or null when
		/// there is none.
		/// </summary>
		private ListViewItem FindLayerItem(ListView list, ICVLayer layer)
		{
			foreach (ListViewItem item in list.Items)
			{
				if (((KmlExportNode)item.Tag).Layer == layer)
				{
                    return item;
				}
			}
			return null;
		}

		/// <summary>
		/// In geometry mode a proportional symbol renderer gets its own panel. Otherwise points
		/// show no panel, and polygons and lines show their symbology panels.
		/// </summary>
		private void ShowGeometrySettings(KmlExportNode node)
		{
			// Setting the text raises SelectedIndexChanged. With the guard on, that handler only
			// records the mode and does not hide and rebuild the panels.
			this._IgnoreControls = true;
			cboExportType.Text = EXPORT_GEOMETRY;
			this._IgnoreControls = false;

			if (((IGeoFeatureLayer)(IFeatureLayer)node.Layer.GetArcLayer("")).Renderer is IProportionalSymbolRenderer)
			{
				ShowPropSymSettings(node);
				return;
			}

			if (node.Layer.GeometryType == ecv_GeometryType.Point)
			{
                HideAllGroups();
			}
			else if (node.Layer.GeometryType == ecv_GeometryType.Polygon)
			{
				ShowPolygonSettings(node);
			}
			else if (node.Layer.GeometryType == ecv_GeometryType.Polyline)
			{
				ShowLineSettings(node);
			}
		}

		/// <summary>
		/// Only reveals the panel; its VisibleChanged handler hides the polygon, extrude, image and
		/// line panels.
		/// </summary>
		private void ShowPropSymSettings(KmlExportNode node)
		{
			grpPropSym.Visible = true;
		}

		/// <summary>
		/// Picks the symbology option only when the node asks for it and the layer's renderer can
		/// be exported. Otherwise it falls back to a fixed color and leaves the symbology option
		/// disabled when the renderer cannot be exported.
		/// </summary>
		private void ShowPolygonSettings(KmlExportNode node)
		{
			// The radio handlers do not check the guard, so choosing the color option here also
			// sets UseSymbol to false on the node.
			this._IgnoreControls = true;
			grpPolygon.Visible = true;

			if (node.UseSymbol && CanExportSymbology(node.Layer))
			{
				this.rdoPolygonSymbol.Enabled = true;
				this.rdoPolygonSymbol.Checked = true;
			}
			else
			{
				this.rdoPolygonSymbol.Enabled = CanExportSymbology(node.Layer);
				this.rdoChoosePolygonColor.Checked = true;
			}

			this.cboPolyColor.SelectedColor = node.Color;
			this._IgnoreControls = false;
		}

		/// <summary>
		/// Same choice as the polygon panel, with a line width added to the color option.
		/// </summary>
		private void ShowLineSettings(KmlExportNode node)
		{
			this._IgnoreControls = true;
			grpLine.Visible = true;
			if (node.UseSymbol && CanExportSymbology(node.Layer))
			{
				this.rdoLineSymbol.Enabled = true;
				this.rdoLineSymbol.Checked = true;
			}
			else
			{
				this.rdoLineSymbol.Enabled = CanExportSymbology(node.Layer);
				this.rdoChooseLineColor.Checked = true;
			}

			this.cboLineColor.SelectedColor = node.Color;
			// udLineWidth has a minimum of 1, so a node width below 1 makes this assignment throw.
			this.udLineWidth.Value = node.Width;
			_IgnoreControls = false;
		}

		/// <summary>
		/// Lists numeric attributes as height fields and selects the node's field, or the first one
		/// if there is no match. It then sets the height mode and the symbol or color option from
		/// the node.
		/// </summary>
		private void ShowExtrudeSettings(KmlExportNode node)
		{
			this._IgnoreControls = true;
			this.cboExportType.Text = EXPORT_EXTRUDE;
			this.grpExtrude.Visible = true;

			this.cboExtrudeField.Items.Clear();
			foreach (ICVAttribute att in node.Layer.Attributes)
			{
				if (att.DataType == ecv_FieldType.Single
					|| att.DataType == ecv_FieldType.Double
					|| att.DataType == ecv_FieldType.Integer
					|| att.DataType == ecv_FieldType.SmallInteger)
				{
					this.cboExtrudeField.Items.Add(new ComboItem(att, att.Name));
				}
			}

			// Changing the selection runs cboExtrudeField's handler, which is not guarded, so the
			// chosen field, including the first-field fallback below, is written into the node.
			ComboItem.SelectItem(this.cboExtrudeField, node.ExtrudeField);

			if (this.cboExtrudeField.SelectedIndex == -1 && this.cboExtrudeField.Items.Count > 0)
				this.cboExtrudeField.SelectedIndex = 0;

			// txtExtrudeHeight's handler parses this text back into ExtrudeHeight.
			this.txtExtrudeHeight.Text = node.ExtrudeHeight.ToString();
			// Only the Field and Manual modes set a radio button; any other value leaves the
			// previous choice in place.
			if (node.Extrude == ExtrudeMode.Field)
			{
				this.rdoExtrudeField.Checked = true;
			}
			else if (node.Extrude == ExtrudeMode.Manual)
			{
				this.rdoExtrudeHeight.Checked = true;
			}

			this.cboExtrudeColor.SelectedColor = node.Color;

			if (node.UseSymbol && CanExportSymbology(node.Layer))
			{
				this.rdoExtrudeSymbol.Enabled = true;
				this.rdoExtrudeSymbol.Checked = true;
			}
			else
			{
				this.rdoExtrudeSymbol.Enabled = CanExportSymbology(node.Layer);
				this.rdoExtrudeColor.Checked = true;
			}

			this.cboExtrudeColor.SelectedColor = node.Color;
			this._IgnoreControls = false;
		}

		/// <summary>
		/// Fills width and height from the node, then sets the raster resolution and aspect check
		/// boxes so their handlers update the size controls.
		/// </summary>
		private void ShowImageSettings(KmlExportNode node)
		{
			grpImage.Visible = true;

			this._IgnoreControls = true;
			cboExportType.Text = EXPORT_IMAGE;

			// The ValueChanged handlers still copy these values into ImageHeight and ImageWidth;
			// the guard suppresses only the aspect recalculation.
			this.udHeight.Value = node.ImageSize.Height;
			this.udWidth.Value = node.ImageSize.Width;

			if (node.Layer.SourceType == ecv_DatasetType.Raster)
			{
				// If the check box already holds the wanted value, setting it would raise no
				// CheckedChanged, so the handler is called directly to refresh the enabled states
				// and sizes.
				if (this.chkUseRasterRes.Checked == node.UseRasterResoltion)
                {
					this.chkUseRasterRes_CheckedChanged(this.chkUseRasterRes, EventArgs.Empty);
				}
				else
				{
					this.chkUseRasterRes.Checked = node.UseRasterResoltion;
				}
				this.chkUseRasterRes.Enabled = true;
			}
			else
			{
				// Only raster layers can use their own resolution.
				this.chkUseRasterRes.Checked = false;
				this.chkUseRasterRes.Enabled = false;
			}

			if (!node.UseRasterResoltion)
			{
				// Same trick as above, so the aspect handler runs even when the check state does
				// not change.
				if (this.chkLayerAspect.Checked == node.UseLayerAspect)
				{
					this.chkLayerAspect_CheckedChanged(this.chkLayerAspect, EventArgs.Empty);
				}
				else
				{
					this.chkLayerAspect.Checked = node.UseLayerAspect;
				}
				this.chkLayerAspect.Enabled = true;
			}
			else
			{
				// With raster resolution in use, the aspect box stays disabled, but its check
				// still follows the node.
				this.chkLayerAspect.Checked = node.UseLayerAspect;
			}

			this._IgnoreControls = false;
		}

		/// <summary>
		/// Sorts the layer's attributes: numeric ones can hold an orientation and string ones a
		/// model file name. A field option is disabled, and the node is switched away from it, when
		/// the layer has no suitable attribute.
		/// </summary>
		private void ShowModelSettings(KmlExportNode node)
		{
			this._IgnoreControls = true;
			this.cboExportType.Text = EXPORT_MODELS;
			this.grpModels.Visible = true;

            this.cboModelField.Items.Clear();
			this.cboOrientField.Items.Clear();
			foreach (ICVAttribute att in node.Layer.Attributes)
            {
				switch (att.DataType)
                {
					case ecv_FieldType.Single:
					case ecv_FieldType.Double:
					case ecv_FieldType.Integer:
					case ecv_FieldType.SmallInteger:
						this.cboOrientField.Items.Add(new ComboItem(att, att.Name));
						break;
					case ecv_FieldType.String:
						this.cboModelField.Items.Add(new ComboItem(att, att.Name));
						break;
                }
			}

			// cboModelField's handler is not guarded, so this selection and the first-item
			// fallback are written into the node's ModelField.
			ComboItem.SelectItem(this.cboModelField, node.ModelField);
			if (this.cboModelField.SelectedIndex == -1 && this.cboModelField.Items.Count > 0)
				this.cboModelField.SelectedIndex = 0;

			ComboItem.SelectItem(this.cboOrientField, node.OrientField);
			if (this.cboOrientField.SelectedIndex == -1 && this.cboOrientField.Items.Count > 0)
				this.cboOrientField.SelectedIndex = 0;

			if (this.cboModelField.Items.Count == 0)
			{
				// Forces the node onto the file list when the layer has no string field to read
				// from.
				node.UseModelField = false;
				this.rdoUseModelField.Enabled = false;
			}
			else
			{
				this.rdoUseModelField.Enabled = true;
			}

			if (this.cboOrientField.Items.Count == 0)
			{
				node.UseOrientField = false;
				this.rdoUseOrientField.Enabled = false;
			}
			else
			{
				this.rdoUseOrientField.Enabled = true;
			}

			this.lstModels.Items.Clear();
			foreach (string file in node.ModelFiles)
			{
				this.lstModels.Items.Add(file);
			}

			try
			{
				// udOrient allows 0 to 359; a value outside that range throws, is ignored here,
				// and the control keeps its previous value.
				this.udOrient.Value = (decimal)node.Orientation;
			}
			catch { }

			// Checking one button of each pair runs its handler, which swaps the visible panel or
			// enabled control and stores the same choice back in the node.
			this.rdoUseModelField.Checked = node.UseModelField;
			this.rdoUseModelFiles.Checked = !node.UseModelField;

			this.rdoUseOrientField.Checked = node.UseOrientField;
			this.rdoManualOrient.Checked = !node.UseOrientField;

			this._IgnoreControls = false;
		}

		/// <summary>
		/// Makes the node current and recomputes the extent ratio, then offers only the export
		/// types the layer supports before showing the panel for its stored mode.
		/// </summary>
		private void ShowNode(KmlExportNode node)
		{
			_Selected = node;
			CalcExtentRatio(node);

			HideAllGroups();

			grpLayer.Text = node.Name;

			cboExportType.Items.Clear();
			// Geometry is offered for feature and table classes, extrusion for polygons and models
			// for points, while image export is added for every layer.
			if (node.Layer.SourceType == ecv_DatasetType.FeatureClass || node.Layer.SourceType == ecv_DatasetType.TableClass)
			{
				cboExportType.Items.Add(EXPORT_GEOMETRY);
			}

			if (node.Layer.GeometryType == ecv_GeometryType.Polygon)
			{
				cboExportType.Items.Add(EXPORT_EXTRUDE);
			}

			if (node.Layer.GeometryType == ecv_GeometryType.Point)
			{
				cboExportType.Items.Add(EXPORT_MODELS);
			}

			cboExportType.Items.Add(EXPORT_IMAGE);

			// A mode that matches none of these branches leaves all panels hidden.
			if (node.Mode == ExportMode.Extrude)
			{
				ShowExtrudeSettings(node);
			}
			else if (node.Mode == ExportMode.Geometry)
			{
				ShowGeometrySettings(node);
			}
			else if (node.Mode == ExportMode.Image)
			{
				ShowImageSettings(node);
			}
			else if (node.Mode == ExportMode.Models)
            {
				ShowModelSettings(node);
            }
		}

		/// <summary>
		/// Returns null when the layer is not a geo feature layer or the lookup throws;
		/// CanExportSymbology then reports false.
		/// </summary>
		private IFeatureRenderer GetFeatureRenderer(ICVLayer layer)
		{
			try
			{
				return ((IGeoFeatureLayer)layer.GetArcLayer("")).Renderer;
			}
			catch
			{
				return null;
			}
		}

		private bool CanExportSymbology(ICVLayer layer)
		{
			return CanExportSymbology(GetFeatureRenderer(layer));
		}

		/// <summary>
		/// A unique value renderer passes only if every value's symbol converts. A simple renderer
		/// tests its one symbol and a proportional renderer its minimum symbol, while class breaks
		/// pass without a symbol check. Any other renderer, null, or an exception gives false.
		/// </summary>
		private bool CanExportSymbology(IFeatureRenderer render)
		{
			try
			{
				if (render is IUniqueValueRenderer)
				{
					IUniqueValueRenderer u = (IUniqueValueRenderer)render;
					for (int i = 0; i < u.ValueCount; i++)
					{
						string value = u.get_Value(i);
						if (!CanExportSymbol(u.get_Symbol(value)))
						{
							return false;
						}
					}
					return true;
				}
				else if (render is ISimpleRenderer)
				{
					ISimpleRenderer s = (ISimpleRenderer)render;
					return CanExportSymbol(s.Symbol);
				}
				else if (render is IProportionalSymbolRenderer)
				{
					IProportionalSymbolRenderer p = (IProportionalSymbolRenderer)render;
					return CanExportSymbol(p.MinSymbol);
				}
				else if (render is IClassBreaksRenderer)
				{
					return true;
				}
				return false;
			}
			catch
			{
				return false;
			}
		}

		/// <summary>
		/// Hides every per-layer panel, including the model panel, which the VisibleChanged
		/// handlers never touch.
		/// </summary>
		private void HideAllGroups()
		{
			grpExtrude.Visible = false;
			grpImage.Visible = false;
			grpLine.Visible = false;
			grpPolygon.Visible = false;
			grpPropSym.Visible = false;
			grpModels.Visible = false;
		}

		/// <summary>
		/// A symbol counts as exportable when GEUtil returns an exportable form of it.
		/// </summary>
		private bool CanExportSymbol(ISymbol sym)
		{
			return GEUtil.GetExportableSymbol(sym) != null;
		}

		private void CalcExtentRatio(KmlExportNode node)
		{
			IEnvelope env = (node.Layer.GetArcLayer("") as IGeoDataset).Extent;
			// Width over height of the layer extent. For example, 2000 by 1000 map units gives
			// 2.0. This must run before the image settings are shown, because the aspect handlers
			// read it.
			// An extent with no width or no height, such as a single point, uses a square ratio.
			if (env.Width > 0 && env.Height > 0)
				this._ExtentRatio = env.Width / env.Height;
			else
				this._ExtentRatio = 1.0;
		}

		/// <summary>
		/// Rebuilds the node's model list from the list view text, so the node matches what is
		/// shown after each add or remove.
		/// </summary>
		private void StoreModelFiles()
        {
			this._Selected.ModelFiles.Clear();
			foreach (ListViewItem item in this.lstModels.Items)
            {
				this._Selected.ModelFiles.Add(item.Text);
            }
        }

		/// <summary>
		/// Lists each model file name that GEUtil finds inside the archive, not the archive path
		/// itself.
		/// </summary>
		private void ListKmzModels(ListView list, string filename)
		{
            foreach (string file in GEUtil.GetModelFilesInZip(filename))
            {
				list.Items.Add(file);
            }
		}
		#endregion Button Handlers

		#region Control Handlers
		/// <summary>
		/// Builds the default file name from the directory of the application's second template
		/// path plus the analysis name and .kmz; for a template in C:\Templates and an analysis
		/// named Flood, the default is C:\Templates\Flood.kmz. Preloaded settings with a file name
		/// replace it.
		/// </summary>
		protected override void OnLoad(EventArgs e)
		{
			base.OnLoad(e);

			// ---- Default file name ----
			string path = _App.Templates[1];
			string fileName = _Analysis.Name + ".kmz";
			path = System.IO.Path.GetDirectoryName(path);
			path = System.IO.Path.Combine(path, fileName);
			this.lblFileName.Text = path;

			// ShowSettings must come after ShowAnalysis because it looks up the items that
			// ShowAnalysis created.
			this.ShowAnalysis(_Analysis);
			if (_Settings != null)
			{
				this.ShowSettings(_Settings);
				_Settings = null;
			}
		}

		private void lstLayers_SelectedIndexChanged(object sender, System.EventArgs e)
		{
			// MultiSelect is off, so the count is 0 or 1. Clearing the selection hides the panel
			// but leaves _Selected on the previous node.
			if (lstLayers.SelectedItems.Count == 1)
			{
				grpLayer.Visible = true;
				KmlExportNode node = (KmlExportNode)lstLayers.SelectedItems[0].Tag;
				ShowNode(node);
			}
			else
			{
				grpLayer.Visible = false;
			}
		}

		private void btnOK_Click(object sender, System.EventArgs e)
		{
			// The dialog stays open when validation fails.
			if (MakeSettings())
			{
				DialogResult = DialogResult.OK;
				this.Close();
			}
		}

		private void btnExportNow_Click(object sender, System.EventArgs e)
		{
			if (MakeSettings())
			{
				// Set before closing, so ExportNow is already true when the dialog returns.
				this._ExportNow = true;
				DialogResult = DialogResult.OK;
				this.Close();
			}
		}

		private void btnBrowseFile_Click(object sender, System.EventArgs e)
		{
			SaveFileDialog dlg = new SaveFileDialog();
			// The current path seeds the dialog; a path that cannot be split is ignored and the
			// dialog opens with its defaults.
			try
			{
				dlg.InitialDirectory = Path.GetDirectoryName(lblFileName.Text);
				dlg.FileName = Path.GetFileName(lblFileName.Text);
			}
			catch { }

			dlg.Filter = "KMZ files (*.kmz)|*.kmz|All Files (*.*)|*.*";
			dlg.AddExtension = true;
			dlg.DefaultExt = ".kmz";
			dlg.OverwritePrompt = true;
			dlg.ValidateNames = true;
			if (dlg.ShowDialog(this) == DialogResult.OK)
			{
				lblFileName.Text = dlg.FileName;
				// The save dialog has already asked about overwriting, so MakeSettings does not
				// ask again.
				this._ConfirmOverwrite = false;
			}
		}

		private void txtBuckets_TextChanged(object sender, System.EventArgs e)
		{
			// Text that is not an integer stores 1 step; for example, "abc" gives 1 and "25" gives
			// 25.
			int bucket = 1;
			try
			{
				bucket = int.Parse(txtBuckets.Text);
			}
			catch { }
			_Selected.ProprtionalSymbolBuckets = bucket;
		}

		/// <summary>
		/// The chosen mode is always recorded on _Selected. Only a user change, with the guard off,
		/// hides the panels and shows the new mode's settings, because the Show methods set this
		/// text themselves under the guard.
		/// </summary>
		private void cboExportType_SelectedIndexChanged(object sender, System.EventArgs e)
		{
			if (!this._IgnoreControls)
			{
				HideAllGroups();
			}

			if (cboExportType.Text == EXPORT_GEOMETRY)
			{
				this._Selected.Mode = ExportMode.Geometry;
				if (!_IgnoreControls)
				{
					ShowGeometrySettings(_Selected);
				}
			}
			else if (cboExportType.Text == EXPORT_IMAGE)
			{
				this._Selected.Mode = ExportMode.Image;
				if (!_IgnoreControls)
				{
					ShowImageSettings(this._Selected);
				}
			}
			else if (cboExportType.Text == EXPORT_EXTRUDE)
			{
				this._Selected.Mode = ExportMode.Extrude;
				if (!_IgnoreControls)
				{
					ShowExtrudeSettings(this._Selected);
				}
			}
			else if (cboExportType.Text == EXPORT_MODELS)
			{
				this._Selected.Mode = ExportMode.Models;
				if (!this._IgnoreControls)
                {
					ShowModelSettings(this._Selected);
                }
			}
		}

		private void udWidth_ValueChanged(object sender, System.EventArgs e)
		{
			// Stores the width. When aspect locking is on and the change comes from the user, it
			// derives the height as width divided by the ratio, so a ratio of 2.0 and a width of
			// 800 give 400. The guard stops the height handler from recomputing the width in turn.
			this._Selected.ImageWidth = (int)this.udWidth.Value;
			if (!_IgnoreControls && this.chkLayerAspect.Checked)
			{
				this._IgnoreControls = true;
				// The height handler still stores its value, truncated to int: with a ratio of
				// 3.0, a width of 1000 gives 333.33 and an ImageHeight of 333.
				this.udHeight.Value = Convert.ToDecimal((double)this.udWidth.Value / this._ExtentRatio);
				this._IgnoreControls = false;
			}
		}

		private void udHeight_ValueChanged(object sender, System.EventArgs e)
		{
			// Mirror of the width handler: width is height times the ratio, so a height of 400
			// with a ratio of 2.0 gives 800.
			this._Selected.ImageHeight = (int)this.udHeight.Value;
			if (!this._IgnoreControls && this.chkLayerAspect.Checked)
			{
				this._IgnoreControls = true;
				this.udWidth.Value = Convert.ToDecimal((double)this.udHeight.Value * this._ExtentRatio);
				this._IgnoreControls = false;
			}
		}

		/// <summary>
		/// Stores the choice on a user change. Under the guard it then either fills the size from
		/// GetLayerImageSize and disables the aspect box, or re-enables the aspect box with the
		/// node's stored choice. Width and height can be edited only without raster resolution.
		/// </summary>
		private void chkUseRasterRes_CheckedChanged(object sender, System.EventArgs e)
		{
			if (!this._IgnoreControls)
			{
				this._Selected.UseRasterResoltion = this.chkUseRasterRes.Checked;
			}
			
			// The previous guard value is restored rather than reset, because ShowImageSettings
			// calls this while the guard is already set.
			bool old = this._IgnoreControls;
			this._IgnoreControls = true;
			if (this.chkUseRasterRes.Checked)
			{
				this.chkLayerAspect.Enabled = false;
				Size size = KmlExporter.GetLayerImageSize(_Selected);
				this.udHeight.Value = Convert.ToDecimal(size.Height);
				this.udWidth.Value = Convert.ToDecimal(size.Width);
			}
			else
			{
				this.chkLayerAspect.Enabled = true;
				this.chkLayerAspect.Checked = _Selected.UseLayerAspect;
			}
			this.udHeight.Enabled = !this.chkUseRasterRes.Checked;
			this.udWidth.Enabled = !this.chkUseRasterRes.Checked;
			this._IgnoreControls = old;
		}

		/// <summary>
		/// Stores the choice on a user change, then recomputes the height from the current width
		/// when aspect locking is on.
		/// </summary>
		private void chkLayerAspect_CheckedChanged(object sender, System.EventArgs e)
		{
			if (!this._IgnoreControls)
			{
				this._Selected.UseLayerAspect = this.chkLayerAspect.Checked;
			}

			bool old = this._IgnoreControls;
			// With the guard on, udWidth_ValueChanged would skip the height recalculation, so the
			// guard is cleared for that call and restored afterwards.
			this._IgnoreControls = false;

			if (this.chkLayerAspect.Checked)
			{
				this.udWidth_ValueChanged(this.udWidth, EventArgs.Empty);
			}

			this._IgnoreControls = old;
		}

		private void udHeight_KeyUp(object sender, System.Windows.Forms.KeyEventArgs e)
		{
			// Runs the value handler on each key release, so typed digits reach the node and the
			// other dimension while they are being entered.
			this.udHeight_ValueChanged(sender, EventArgs.Empty);
		}

		private void udWidth_KeyUp(object sender, System.Windows.Forms.KeyEventArgs e)
		{
			this.udWidth_ValueChanged(sender, EventArgs.Empty);
		}

		private void rdoExtrudeHeight_CheckedChanged(object sender, System.EventArgs e)
		{
			// Both buttons of the pair raise CheckedChanged; each one enables its own input, and
			// only the newly checked one writes the mode.
			this.txtExtrudeHeight.Enabled = this.rdoExtrudeHeight.Checked;
			if (this.rdoExtrudeHeight.Checked)
			{
				_Selected.Extrude = ExtrudeMode.Manual;
			}
		}

		private void rdoExtrudeField_CheckedChanged(object sender, System.EventArgs e)
		{
			this.cboExtrudeField.Enabled = this.rdoExtrudeField.Checked;
			if (this.rdoExtrudeField.Checked)
			{
				_Selected.Extrude = ExtrudeMode.Field;
			}
		}

		private void txtExtrudeHeight_TextChanged(object sender, System.EventArgs e)
		{
			// Text that does not parse, including an empty box, leaves ExtrudeHeight at its
			// previous value.
			try
			{
				this._Selected.ExtrudeHeight = double.Parse(this.txtExtrudeHeight.Text);
			}
			catch { }
		}

		private void cboExtrudeField_SelectedIndexChanged(object sender, System.EventArgs e)
		{
			// GetSelectedValue yields the attribute stored in the chosen ComboItem.
			this._Selected.ExtrudeField = (ICVAttribute)ComboItem.GetSelectedValue(cboExtrudeField);
		}

		private void cboExtrudeColor_SelectedIndexChanged(object sender, System.EventArgs e)
		{
			// Guarded so that showing the node's own color does not write back while the panel is
			// being built.
			if (!this._IgnoreControls)
			{
				this._Selected.Color = this.cboExtrudeColor.SelectedColor;
			}
		}

		private void grpPolygon_VisibleChanged(object sender, System.EventArgs e)
		{
			// Each panel's VisibleChanged hides the other four non-model panels when it is shown,
			// so at most one of them is visible; grpModels is hidden only by HideAllGroups.
			if (grpPolygon.Visible)
            {
				this.grpPropSym.Visible = false;
				this.grpExtrude.Visible = false;
				this.grpImage.Visible = false;
				this.grpLine.Visible = false;
			}
		}

		private void grpPropSym_VisibleChanged(object sender, System.EventArgs e)
		{
			if (grpPropSym.Visible)
			{
				this.grpPolygon.Visible = false;
				this.grpExtrude.Visible = false;
				this.grpImage.Visible = false;
				this.grpLine.Visible = false;
			}
		}

		private void grpImage_VisibleChanged(object sender, System.EventArgs e)
		{
			if (grpImage.Visible)
			{
				this.grpPolygon.Visible = false;
				this.grpExtrude.Visible = false;
				this.grpPropSym.Visible = false;
				this.grpLine.Visible = false;
			}
		}

		private void grpExtrude_VisibleChanged(object sender, System.EventArgs e)
		{
			if (grpExtrude.Visible)
			{
				this.grpPolygon.Visible = false;
				this.grpImage.Visible = false;
				this.grpPropSym.Visible = false;
				this.grpLine.Visible = false;
			}
		}

		private void grpLine_VisibleChanged(object sender, System.EventArgs e)
		{
			if (grpLine.Visible)
			{
				this.grpPolygon.Visible = false;
				this.grpImage.Visible = false;
				this.grpPropSym.Visible = false;
				this.grpExtrude.Visible = false;
			}
		}

		private void rdoPolygonSymbol_CheckedChanged(object sender, System.EventArgs e)
		{
			// The symbology and color pairs set UseSymbol from whichever button becomes checked;
			// they are not guarded, so checks made by the Show methods also write it.
			if (this.rdoPolygonSymbol.Checked)
			{
				this._Selected.UseSymbol = true;
			}
		}

		private void rdoChoosePolygonColor_CheckedChanged(object sender, System.EventArgs e)
		{
			if (rdoChoosePolygonColor.Checked)
			{
				this._Selected.UseSymbol = false;
			}

			// The color combo can be used only while the color option is chosen.
			this.cboPolyColor.Enabled = rdoChoosePolygonColor.Checked;
		}

		private void cboPolyColor_SelectedIndexChanged(object sender, System.EventArgs e)
		{
			if (!this._IgnoreControls)
			{
				this._Selected.Color = this.cboPolyColor.SelectedColor;
			}
		}

		private void rdoChooseLineColor_CheckedChanged(object sender, System.EventArgs e)
		{
			if (rdoChooseLineColor.Checked)
			{
				this._Selected.UseSymbol = false;
			}
			// Width and color can both be edited only under the color option.
			this.udLineWidth.Enabled = rdoChooseLineColor.Checked;
			this.cboLineColor.Enabled = rdoChooseLineColor.Checked;
		}

		private void udLineWidth_ValueChanged(object sender, System.EventArgs e)
		{
			// Not guarded, so ShowLineSettings also writes the node's own width back.
			this._Selected.Width = (int)this.udLineWidth.Value;
		}

		private void cboLineColor_SelectedIndexChanged(object sender, System.EventArgs e)
		{
			if (!this._IgnoreControls)
			{
				this._Selected.Color = this.cboLineColor.SelectedColor;
			}
		}

		private void rdoLineSymbol_CheckedChanged(object sender, System.EventArgs e)
		{
			if (rdoLineSymbol.Checked)
			{
				this._Selected.UseSymbol = true;
			}
		}

		private void rdoExtrudeSymbol_CheckedChanged(object sender, System.EventArgs e)
		{
			if (rdoExtrudeSymbol.Checked)
			{
				this._Selected.UseSymbol = true;
			}
		}

		private void rdoExtrudeColor_CheckedChanged(object sender, System.EventArgs e)
		{
			if (rdoExtrudeColor.Checked)
			{
				this._Selected.UseSymbol = false;
			}
			this.cboExtrudeColor.Enabled = rdoExtrudeColor.Checked;
		}

		private void lstLayers_ItemCheck(object sender, System.Windows.Forms.ItemCheckEventArgs e)
		{
			// Holding Ctrl while clicking a check box applies its new state (e.NewValue) to every
			// item. The guard stops the nested ItemCheck events from looping back here.
			if (!this._IgnoreControls && Control.ModifierKeys == Keys.Control)
			{
				this._IgnoreControls = true;
				foreach (ListViewItem item in this.lstLayers.Items)
				{
					item.Checked = (e.NewValue == CheckState.Checked);
				}
				this._IgnoreControls = false;
			}
		}

		private void lstCharts_ItemCheck(object sender, System.Windows.Forms.ItemCheckEventArgs e)
		{
			// Same Ctrl-click behavior to check or uncheck all charts.
			if (!this._IgnoreControls && Control.ModifierKeys == Keys.Control)
			{
				this._IgnoreControls = true;
				foreach (ListViewItem item in this.lstCharts.Items)
				{
					item.Checked = (e.NewValue == CheckState.Checked);
				}
				this._IgnoreControls = false;
			}
		}

		private void lstScenarios_ItemCheck(object sender, System.Windows.Forms.ItemCheckEventArgs e)
		{
			// Same Ctrl-click behavior to check or uncheck all scenarios.
			if (!this._IgnoreControls && Control.ModifierKeys == Keys.Control)
			{
				this._IgnoreControls = true;
				foreach (ListViewItem item in this.lstScenarios.Items)
				{
					item.Checked = (e.NewValue == CheckState.Checked);
				}
				this._IgnoreControls = false;
			}
		}

		private void lstTSLayers_ItemCheck(object sender, System.Windows.Forms.ItemCheckEventArgs e)
		{
			// Same Ctrl-click behavior to check or uncheck all TimeScope layers.
			if (!this._IgnoreControls && Control.ModifierKeys == Keys.Control)
			{
				this._IgnoreControls = true;
				foreach (ListViewItem item in this.lstTSLayers.Items)
				{
					item.Checked = (e.NewValue == CheckState.Checked);
				}
				this._IgnoreControls = false;
			}
		}
        #endregion Control Handlers

		#endregion Event Handlers

        private void btnHelp_Click(object sender, EventArgs e)
        {
            // Opens the help topic by its number.
            CVHtmlHelper.DisplayTopic(124);
        }

        private void btnDeleteModelFile_Click(object sender, EventArgs e)
        {
			// Copies the selection first, because removing items changes SelectedItems while it is
			// being walked. The node's list is then rebuilt from the items that remain.
			ArrayList selectedItems = new ArrayList(this.lstModels.SelectedItems);
			this.lstModels.SelectedItems.Clear();
			foreach (ListViewItem item in selectedItems)
            {
				this.lstModels.Items.Remove(item);
            }
			this.StoreModelFiles();
        }

        private void btnBrowseModelFile_Click(object sender, EventArgs e)
        {
			OpenFileDialog dlg = new OpenFileDialog();
			dlg.Title = "Select Model Files";
			dlg.Filter = "Kmz Files (*.kmz)|*.kmz|Collada Interchange Format (*.dae)|*.dae|All Files (*.*)|*.*";
			dlg.FilterIndex = 1;
			dlg.Multiselect = true;
            if (dlg.ShowDialog(this) == DialogResult.OK)
            {
                foreach (string file in dlg.FileNames)
                {
					// Archives are opened and their model files listed one by one, while other
					// files are listed by path. The extension test is case-sensitive, so a file
					// ending in .KMZ is listed as a plain path.
					if (file.EndsWith(".kmz"))
                    {
						this.ListKmzModels(this.lstModels, file);
                    }
					else
                    {
						lstModels.Items.Add(file);
					}
				}
            }
			// Also runs when the dialog is cancelled, which just rewrites the unchanged list into
			// the node.
			this.StoreModelFiles();
		}

        private void rdoUseModelFiles_CheckedChanged(object sender, EventArgs e)
        {
			// Both model panels sit in the same place, so one is shown and the other hidden, and
			// the choice is stored.
			if (this.rdoUseModelFiles.Checked)
            {
				this.pnlModelFiles.Visible = true;
				this.pnlModelField.Visible = false;
				this._Selected.UseModelField = false;
            }
        }

        private void rdoUseModelField_CheckedChanged(object sender, EventArgs e)
        {
			if (this.rdoUseModelField.Checked)
            {
				this.pnlModelField.Visible = true;
				this.pnlModelFiles.Visible = false;
				this._Selected.UseModelField = true;
            }
        }

        private void cboModelField_SelectedIndexChanged(object sender, EventArgs e)
        {
			this._Selected.ModelField = (ICVAttribute)ComboItem.GetSelectedValue(cboModelField);
        }

        private void lstModels_SelectedIndexChanged(object sender, EventArgs e)
        {
			// Delete is enabled only while at least one file is selected.
			this.btnDeleteModelFile.Enabled = (this.lstModels.SelectedItems.Count > 0);
        }

        private void rdoManualOrient_CheckedChanged(object sender, EventArgs e)
        {
			// Manual orientation enables the degree box and disables the field combo; the field
			// option below does the reverse.
			if (this.rdoManualOrient.Checked)
            {
				this.udOrient.Enabled = true;
				this.cboOrientField.Enabled = false;
				this._Selected.UseOrientField = false;
            }
        }

        private void rdoUseOrientField_CheckedChanged(object sender, EventArgs e)
        {
			if (this.rdoUseOrientField.Checked)
            {
				this.udOrient.Enabled = false;
				this.cboOrientField.Enabled = true;
				this._Selected.UseOrientField = true;
            }
        }

        private void udOrient_ValueChanged(object sender, EventArgs e)
        {
			// The control limits this to 0 through 359 with two decimals.
			_Selected.Orientation = (double)(this.udOrient.Value);
        }

        private void cboOrientField_SelectedIndexChanged(object sender, EventArgs e)
        {
			// Not guarded, so the selection made in ShowModelSettings is also stored in the node.
			_Selected.OrientField = (ICVAttribute)ComboItem.GetSelectedValue(cboOrientField);
		}
    }
}
