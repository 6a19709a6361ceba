/*
 * Runs a modal wizard that gathers the settings for a new analysis: how to start it, its name and
 * folder, and, for a blank analysis only, a base scenario name, description and coordinate system.
 * The caller sets the public properties and then calls one of the ShowDialog overloads, which maps
 * Method onto the radio buttons and fills the text boxes. W2CoordControls and W3CoordControls
 * recompute whether Next is allowed, and error text on the path and folder boxes blocks leaving a
 * page. When the analysis is not blank, Next on the name page jumps straight to the finish page,
 * and Back from the finish page jumps to the name page. The Finish handler copies the boxes and
 * the chosen method back into the fields, which the caller then reads.
 */
using System;
using System.Drawing;
using System.ComponentModel;
using System.Windows.Forms;
using System.IO;
using ActiproSoftware.Wizard;
using ESRI.ArcGIS.CatalogUI;
using ESRI.ArcGIS.Geometry;
using ESRI.ArcGIS.esriSystem;
using ESRI.ArcGIS.Framework;
using ESRI.ArcGIS.Geodatabase;
using ESRI.ArcGIS.Geoprocessing;
using RenmeLix.Analysis;
using RenmeLix.BasicUI;
using RenmeLix.Utility;
using MessageBoxButtons = System.Windows.Forms.MessageBoxButtons;
using MessageBoxIcon = System.Windows.Forms.MessageBoxIcon;

namespace RenmeLix.AnalysisUI
{
	/// <summary>
	/// The public properties hold the caller's input until Finish; after that, they hold what the
	/// user entered. Cancel closes the form without touching them.
	/// </summary>
	public class NewAnalysisWizard : System.Windows.Forms.Form
	{
		#region Variables
		private System.ComponentModel.IContainer components;
		internal ActiproSoftware.Wizard.Wizard wzdNewAnalysis;

		internal System.Windows.Forms.Label Label4;
		internal System.Windows.Forms.Label Label5;
		internal System.Windows.Forms.Label Label6;
		internal System.Windows.Forms.Label Label7;

		internal ActiproSoftware.Wizard.WizardPage wzdMethod;
		internal ActiproSoftware.Wizard.WizardPage wzdProps;
		internal ActiproSoftware.Wizard.WizardPage wzdBaseScenario;
		internal System.Windows.Forms.RadioButton rdoW2CopyMapDoc;
		internal System.Windows.Forms.RadioButton rdoW2CopyAnalysis;
		internal System.Windows.Forms.RadioButton rdoW2CreateNew;
		internal System.Windows.Forms.RadioButton rdoW2UseCurrent;
		internal System.Windows.Forms.Button btnW2MapDocBrowse;
		internal System.Windows.Forms.TextBox txtW2MapDocPath;
		internal System.Windows.Forms.Button btnW2AnalysisBrowse;
		internal System.Windows.Forms.TextBox txtW2AnalysisPath;

		internal System.Windows.Forms.Button btnW3Browse;
		internal System.Windows.Forms.TextBox txtW3Folder;
		internal System.Windows.Forms.ErrorProvider ErrorProvider1;

		internal ActiproSoftware.Wizard.WizardPage wzdFinish;
		internal System.Windows.Forms.TextBox txtW3AnalysisDescript;
		internal System.Windows.Forms.TextBox txtW3AnalysisName;
		internal System.Windows.Forms.LinkLabel lnkW4WhatIsBase;

		internal System.Windows.Forms.TextBox txtW4BaseName;
		internal System.Windows.Forms.Label lblBaseScenarioName;
		internal System.Windows.Forms.Label lblBaseScenarioDescription;
		internal System.Windows.Forms.Label lblFinish1;
		internal System.Windows.Forms.Label lblFinish2;
		internal System.Windows.Forms.TextBox txtW4BaseDescript;
		internal System.Windows.Forms.RadioButton rdoCreateFromTemplate;
		internal System.Windows.Forms.Panel Panel1;
		internal System.Windows.Forms.Label lblSummary;
		internal System.Windows.Forms.TextBox txtSummary;
		internal System.Windows.Forms.ToolTip ToolTip1;
		internal System.Windows.Forms.Panel Panel2;
		internal System.Windows.Forms.LinkLabel lnkWhatIsAnAnalysis;
		internal System.Windows.Forms.TextBox txtCoordSystem;
		internal System.Windows.Forms.Button btnSelectCoordSystem;
		internal System.Windows.Forms.Label lblCoordinateSystem;

		private CVState _CVState = CVState.Instance();
		/// <summary>
		/// Finish sets this to true in every case, so the FileGeodatabase setter has no lasting
		/// effect once the user finishes.
		/// </summary>
		private bool _bFileGDB = true;
		/// <summary>
		/// Picks which of the two resource strings below labels the "use current" radio button when
		/// the dialog is shown.
		/// </summary>
		private bool _bAnalysisDoc = true;
		private string _sFolder = @"c:\";
		/// <summary>
		/// The parameterless ShowDialog runs this default through MakeUniqueAnalysisName before
		/// showing it.
		/// </summary>
		private string _sAnalysisName = CVResourceLoader.LoadString("str_DefaultAnalysisName");
		private string _sBaseName = CVResourceLoader.LoadString("str_DefaultBaseName");
		private string _sDescript = "";
		private string _sBaseDescript = "";
		private string _sIsAnalysis = CVResourceLoader.LoadString("str_CopyOpenAnalysis");
		private string _sIsMap = CVResourceLoader.LoadString("str_CopyOpenMxd");
		/// <summary>
		/// Read once by ShowDialog to choose the starting radio button, then overwritten by Finish
		/// with the method the user actually chose.
		/// </summary>
		private ecv_NewAnalysisMethod _method = ecv_NewAnalysisMethod.NewBlank;
		/// <summary>
		/// Filled only by Finish when copying from an analysis. Otherwise it keeps its earlier
		/// value, which starts as null.
		/// </summary>
		private string _sAnalysisPath;
		/// <summary>
		/// Filled only by Finish when copying from a map document. Otherwise it keeps its earlier
		/// value.
		/// </summary>
		private string _sMapPath;
		/// <summary>
		/// True only when the dialog opened with UseCurrentMap. It changes only the heading of the
		/// finish-page summary.
		/// </summary>
		private bool _SaveAs;
		/// <summary>
		/// Null until the user picks a known coordinate system. A cancelled dialog or an unknown
		/// system resets it to null.
		/// </summary>
		private ISpatialReference _BaseCoordinateSystem;
		#endregion
		/// <summary>
		/// InitializeComponent must run first, because Initialize writes to controls that it
		/// creates.
		/// </summary>
		public NewAnalysisWizard()
		{
			//
			// Required for Windows Form Designer support
			//
			InitializeComponent();
			// Replaces the designer's icon, images, colors, label texts and tooltips with values
			// from CVResourceLoader.
			Initialize();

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
			System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(NewAnalysisWizard));
			this.wzdNewAnalysis = new ActiproSoftware.Wizard.Wizard();
			this.wzdMethod = new ActiproSoftware.Wizard.WizardPage();
			this.Panel2 = new System.Windows.Forms.Panel();
			this.lnkWhatIsAnAnalysis = new System.Windows.Forms.LinkLabel();
			this.btnW2MapDocBrowse = new System.Windows.Forms.Button();
			this.txtW2MapDocPath = new System.Windows.Forms.TextBox();
			this.rdoW2CopyMapDoc = new System.Windows.Forms.RadioButton();
			this.btnW2AnalysisBrowse = new System.Windows.Forms.Button();
			this.txtW2AnalysisPath = new System.Windows.Forms.TextBox();
			this.rdoW2CopyAnalysis = new System.Windows.Forms.RadioButton();
			this.rdoW2UseCurrent = new System.Windows.Forms.RadioButton();
			this.Panel1 = new System.Windows.Forms.Panel();
			this.rdoW2CreateNew = new System.Windows.Forms.RadioButton();
			this.rdoCreateFromTemplate = new System.Windows.Forms.RadioButton();
			this.wzdProps = new ActiproSoftware.Wizard.WizardPage();
			this.btnW3Browse = new System.Windows.Forms.Button();
			this.Label7 = new System.Windows.Forms.Label();
			this.txtW3Folder = new System.Windows.Forms.TextBox();
			this.Label6 = new System.Windows.Forms.Label();
			this.txtW3AnalysisDescript = new System.Windows.Forms.TextBox();
			this.Label5 = new System.Windows.Forms.Label();
			this.Label4 = new System.Windows.Forms.Label();
			this.txtW3AnalysisName = new System.Windows.Forms.TextBox();
			this.wzdBaseScenario = new ActiproSoftware.Wizard.WizardPage();
			this.btnSelectCoordSystem = new System.Windows.Forms.Button();
			this.txtCoordSystem = new System.Windows.Forms.TextBox();
			this.lblCoordinateSystem = new System.Windows.Forms.Label();
			this.txtW4BaseDescript = new System.Windows.Forms.TextBox();
			this.lblBaseScenarioDescription = new System.Windows.Forms.Label();
			this.lnkW4WhatIsBase = new System.Windows.Forms.LinkLabel();
			this.txtW4BaseName = new System.Windows.Forms.TextBox();
			this.lblBaseScenarioName = new System.Windows.Forms.Label();
			this.wzdFinish = new ActiproSoftware.Wizard.WizardPage();
			this.txtSummary = new System.Windows.Forms.TextBox();
			this.lblSummary = new System.Windows.Forms.Label();
			this.lblFinish2 = new System.Windows.Forms.Label();
			this.lblFinish1 = new System.Windows.Forms.Label();
			this.ErrorProvider1 = new System.Windows.Forms.ErrorProvider(this.components);
			this.ToolTip1 = new System.Windows.Forms.ToolTip(this.components);
			this.wzdNewAnalysis.SuspendLayout();
			this.wzdMethod.SuspendLayout();
			this.Panel2.SuspendLayout();
			this.Panel1.SuspendLayout();
			this.wzdProps.SuspendLayout();
			this.wzdBaseScenario.SuspendLayout();
			this.wzdFinish.SuspendLayout();
			((System.ComponentModel.ISupportInitialize)(this.ErrorProvider1)).BeginInit();
			this.SuspendLayout();
			// 
			// wzdNewAnalysis
			// 
			this.wzdNewAnalysis.BackButtonBackColor = System.Drawing.SystemColors.Control;
			this.wzdNewAnalysis.BackButtonTabIndex = 100;
			this.wzdNewAnalysis.BackButtonText = "< &Back";
			this.wzdNewAnalysis.BackColor = System.Drawing.SystemColors.ControlLightLight;
			this.wzdNewAnalysis.ButtonAreaBackColor = System.Drawing.SystemColors.ControlLight;
			this.wzdNewAnalysis.ButtonFlatStyle = System.Windows.Forms.FlatStyle.System;
			this.wzdNewAnalysis.CancelButtonBackColor = System.Drawing.SystemColors.Control;
			this.wzdNewAnalysis.CancelButtonTabIndex = 102;
			this.wzdNewAnalysis.CausesValidation = false;
			this.wzdNewAnalysis.Controls.Add(this.wzdMethod);
			this.wzdNewAnalysis.Controls.Add(this.wzdProps);
			this.wzdNewAnalysis.Controls.Add(this.wzdBaseScenario);
			this.wzdNewAnalysis.Controls.Add(this.wzdFinish);
			this.wzdNewAnalysis.FinishButtonBackColor = System.Drawing.SystemColors.Control;
			this.wzdNewAnalysis.FinishButtonTabIndex = 101;
			this.wzdNewAnalysis.FinishButtonText = "&Finish";
			this.wzdNewAnalysis.FormAcceptButton = ActiproSoftware.Wizard.WizardAcceptButtonDefault.Next;
			this.wzdNewAnalysis.FormCancelButton = ActiproSoftware.Wizard.WizardCancelButtonDefault.Cancel;
			this.wzdNewAnalysis.HeaderImage = ((System.Drawing.Image)(resources.GetObject("wzdNewAnalysis.HeaderImage")));
			this.wzdNewAnalysis.HelpButtonAlignLeft = true;
			this.wzdNewAnalysis.HelpButtonBackColor = System.Drawing.SystemColors.Control;
			this.wzdNewAnalysis.HelpButtonTabIndex = 103;
			this.wzdNewAnalysis.Location = new System.Drawing.Point(0, 0);
			this.wzdNewAnalysis.Name = "wzdNewAnalysis";
			this.wzdNewAnalysis.NextButtonBackColor = System.Drawing.SystemColors.Control;
			this.wzdNewAnalysis.NextButtonTabIndex = 101;
			this.wzdNewAnalysis.NextButtonText = "&Next >";
			this.wzdNewAnalysis.PageCaptionFont = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((System.Byte)(0)));
			this.wzdNewAnalysis.Pages.AddRange(new ActiproSoftware.Wizard.WizardPage[] {
            this.wzdMethod,
            this.wzdProps,
            this.wzdBaseScenario,
            this.wzdFinish});
			this.wzdNewAnalysis.Size = new System.Drawing.Size(448, 324);
			this.wzdNewAnalysis.TabIndex = 0;
			this.wzdNewAnalysis.AfterPageSelect += new System.EventHandler(this.wzdNewAnalysis_AfterPageSelect);
			this.wzdNewAnalysis.CancelButtonClick += new System.EventHandler(this.wzdNewAnalysis_CancelButtonClick);
			this.wzdNewAnalysis.FinishButtonClick += new System.EventHandler(this.wzdNewAnalysis_FinishButtonClick);
			// 
			// wzdMethod
			// 
			this.wzdMethod.BackColor = System.Drawing.SystemColors.ControlLightLight;
			this.wzdMethod.Controls.Add(this.Panel2);
			this.wzdMethod.Controls.Add(this.btnW2MapDocBrowse);
			this.wzdMethod.Controls.Add(this.txtW2MapDocPath);
			this.wzdMethod.Controls.Add(this.rdoW2CopyMapDoc);
			this.wzdMethod.Controls.Add(this.btnW2AnalysisBrowse);
			this.wzdMethod.Controls.Add(this.txtW2AnalysisPath);
			this.wzdMethod.Controls.Add(this.rdoW2CopyAnalysis);
			this.wzdMethod.Controls.Add(this.rdoW2UseCurrent);
			this.wzdMethod.Controls.Add(this.Panel1);
			this.wzdMethod.HelpButtonVisible = false;
			this.ErrorProvider1.SetIconAlignment(this.wzdMethod, System.Windows.Forms.ErrorIconAlignment.MiddleLeft);
			this.wzdMethod.Location = new System.Drawing.Point(17, 76);
			this.wzdMethod.Name = "wzdMethod";
			this.wzdMethod.PageCaption = "Welcome to the New Analysis Wizard";
			this.wzdMethod.PageDescription = "How would you like to start this analysis?";
			this.wzdMethod.PageTitleBarText = "New Analysis Wizard - Page 2 of 5";
			this.wzdMethod.Size = new System.Drawing.Size(414, 193);
			this.wzdMethod.TabIndex = 15;
			this.wzdMethod.NextButtonClick += new ActiproSoftware.Wizard.WizardPageCancelEventHandler(this.W2_NextButtonClick);
			// 
			// Panel2
			// 
			this.Panel2.Controls.Add(this.lnkWhatIsAnAnalysis);
			this.Panel2.Location = new System.Drawing.Point(8, 147);
			this.Panel2.Name = "Panel2";
			this.Panel2.Size = new System.Drawing.Size(408, 48);
			this.Panel2.TabIndex = 11;
			// 
			// lnkWhatIsAnAnalysis
			// 
			this.lnkWhatIsAnAnalysis.Location = new System.Drawing.Point(18, 4);
			this.lnkWhatIsAnAnalysis.Name = "lnkWhatIsAnAnalysis";
			this.lnkWhatIsAnAnalysis.Size = new System.Drawing.Size(136, 23);
			this.lnkWhatIsAnAnalysis.TabIndex = 0;
			this.lnkWhatIsAnAnalysis.TabStop = true;
			this.lnkWhatIsAnAnalysis.Text = "What is an analysis?";
			this.lnkWhatIsAnAnalysis.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
			this.lnkWhatIsAnAnalysis.LinkClicked += new System.Windows.Forms.LinkLabelLinkClickedEventHandler(this.lnkWhatIsAnAnalysis_LinkClicked);
			// 
			// btnW2MapDocBrowse
			// 
			this.btnW2MapDocBrowse.AccessibleDescription = "Browse to select an existing map document to copy as a new analysis";
			this.btnW2MapDocBrowse.AccessibleName = "Browse for existing map document";
			this.btnW2MapDocBrowse.AccessibleRole = System.Windows.Forms.AccessibleRole.PushButton;
			this.btnW2MapDocBrowse.BackColor = System.Drawing.SystemColors.Control;
			this.btnW2MapDocBrowse.Cursor = System.Windows.Forms.Cursors.Default;
			this.btnW2MapDocBrowse.Image = ((System.Drawing.Image)(resources.GetObject("btnW2MapDocBrowse.Image")));
			this.btnW2MapDocBrowse.Location = new System.Drawing.Point(390, 96);
			this.btnW2MapDocBrowse.Name = "btnW2MapDocBrowse";
			this.btnW2MapDocBrowse.Size = new System.Drawing.Size(24, 24);
			this.btnW2MapDocBrowse.TabIndex = 8;
			this.btnW2MapDocBrowse.UseVisualStyleBackColor = false;
			this.btnW2MapDocBrowse.Click += new System.EventHandler(this.btnW2MapDocBrowse_Click);
			// 
			// txtW2MapDocPath
			// 
			this.txtW2MapDocPath.BackColor = System.Drawing.SystemColors.Window;
			this.ErrorProvider1.SetIconAlignment(this.txtW2MapDocPath, System.Windows.Forms.ErrorIconAlignment.MiddleLeft);
			this.txtW2MapDocPath.Location = new System.Drawing.Point(188, 98);
			this.txtW2MapDocPath.Name = "txtW2MapDocPath";
			this.txtW2MapDocPath.Size = new System.Drawing.Size(200, 20);
			this.txtW2MapDocPath.TabIndex = 7;
			this.txtW2MapDocPath.TextChanged += new System.EventHandler(this.W2_FolderTextChanged);
			// 
			// rdoW2CopyMapDoc
			// 
			this.rdoW2CopyMapDoc.Location = new System.Drawing.Point(24, 96);
			this.rdoW2CopyMapDoc.Name = "rdoW2CopyMapDoc";
			this.rdoW2CopyMapDoc.Size = new System.Drawing.Size(180, 24);
			this.rdoW2CopyMapDoc.TabIndex = 3;
			this.rdoW2CopyMapDoc.Text = "Another map document";
			this.rdoW2CopyMapDoc.CheckedChanged += new System.EventHandler(this.rdoW2CopyMapDoc_CheckedChanged);
			// 
			// btnW2AnalysisBrowse
			// 
			this.btnW2AnalysisBrowse.AccessibleDescription = "Browse to select an existing Scenario 360 analysis to copy as a new analysis";
			this.btnW2AnalysisBrowse.AccessibleName = "Browse for existing RenmeLix analysis";
			this.btnW2AnalysisBrowse.AccessibleRole = System.Windows.Forms.AccessibleRole.PushButton;
			this.btnW2AnalysisBrowse.BackColor = System.Drawing.SystemColors.Control;
			this.btnW2AnalysisBrowse.Cursor = System.Windows.Forms.Cursors.Default;
			this.btnW2AnalysisBrowse.Image = ((System.Drawing.Image)(resources.GetObject("btnW2AnalysisBrowse.Image")));
			this.btnW2AnalysisBrowse.Location = new System.Drawing.Point(390, 72);
			this.btnW2AnalysisBrowse.Name = "btnW2AnalysisBrowse";
			this.btnW2AnalysisBrowse.Size = new System.Drawing.Size(24, 24);
			this.btnW2AnalysisBrowse.TabIndex = 6;
			this.btnW2AnalysisBrowse.UseVisualStyleBackColor = false;
			this.btnW2AnalysisBrowse.Click += new System.EventHandler(this.btnW2AnalysisBrowse_Click);
			// 
			// txtW2AnalysisPath
			// 
			this.txtW2AnalysisPath.BackColor = System.Drawing.SystemColors.Window;
			this.txtW2AnalysisPath.Enabled = false;
			this.ErrorProvider1.SetIconAlignment(this.txtW2AnalysisPath, System.Windows.Forms.ErrorIconAlignment.MiddleLeft);
			this.txtW2AnalysisPath.Location = new System.Drawing.Point(188, 74);
			this.txtW2AnalysisPath.Name = "txtW2AnalysisPath";
			this.txtW2AnalysisPath.Size = new System.Drawing.Size(200, 20);
			this.txtW2AnalysisPath.TabIndex = 5;
			this.txtW2AnalysisPath.TextChanged += new System.EventHandler(this.W2_FolderTextChanged);
			// 
			// rdoW2CopyAnalysis
			// 
			this.rdoW2CopyAnalysis.Location = new System.Drawing.Point(24, 72);
			this.rdoW2CopyAnalysis.Name = "rdoW2CopyAnalysis";
			this.rdoW2CopyAnalysis.Size = new System.Drawing.Size(174, 24);
			this.rdoW2CopyAnalysis.TabIndex = 2;
			this.rdoW2CopyAnalysis.Text = "Another analysis";
			this.rdoW2CopyAnalysis.CheckedChanged += new System.EventHandler(this.rdoW2CopyAnalysis_CheckedChanged);
			// 
			// rdoW2UseCurrent
			// 
			this.rdoW2UseCurrent.Checked = true;
			this.rdoW2UseCurrent.Location = new System.Drawing.Point(24, 48);
			this.rdoW2UseCurrent.Name = "rdoW2UseCurrent";
			this.rdoW2UseCurrent.Size = new System.Drawing.Size(474, 24);
			this.rdoW2UseCurrent.TabIndex = 1;
			this.rdoW2UseCurrent.TabStop = true;
			this.rdoW2UseCurrent.Text = "Use map document [current doc] or analysis [current analysis]";
			this.rdoW2UseCurrent.CheckedChanged += new System.EventHandler(this.rdoW2UseCurrent_CheckedChanged);
			// 
			// Panel1
			// 
			this.Panel1.Controls.Add(this.rdoW2CreateNew);
			this.Panel1.Controls.Add(this.rdoCreateFromTemplate);
			this.Panel1.Location = new System.Drawing.Point(0, 0);
			this.Panel1.Name = "Panel1";
			this.Panel1.Size = new System.Drawing.Size(256, 48);
			this.Panel1.TabIndex = 0;
			// 
			// rdoW2CreateNew
			// 
			this.rdoW2CreateNew.Checked = true;
			this.rdoW2CreateNew.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((System.Byte)(0)));
			this.rdoW2CreateNew.Location = new System.Drawing.Point(6, 0);
			this.rdoW2CreateNew.Name = "rdoW2CreateNew";
			this.rdoW2CreateNew.Size = new System.Drawing.Size(468, 24);
			this.rdoW2CreateNew.TabIndex = 0;
			this.rdoW2CreateNew.TabStop = true;
			this.rdoW2CreateNew.Text = "Create new empty analysis";
			this.rdoW2CreateNew.CheckedChanged += new System.EventHandler(this.rdoW2CreateNew_CheckedChanged);
			// 
			// rdoCreateFromTemplate
			// 
			this.rdoCreateFromTemplate.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((System.Byte)(0)));
			this.rdoCreateFromTemplate.Location = new System.Drawing.Point(6, 24);
			this.rdoCreateFromTemplate.Name = "rdoCreateFromTemplate";
			this.rdoCreateFromTemplate.Size = new System.Drawing.Size(346, 24);
			this.rdoCreateFromTemplate.TabIndex = 1;
			this.rdoCreateFromTemplate.Text = "Create new analysis from...";
			this.rdoCreateFromTemplate.CheckedChanged += new System.EventHandler(this.rdoW2FromTemplate_CheckedChanged);
			// 
			// wzdProps
			// 
			this.wzdProps.Controls.Add(this.btnW3Browse);
			this.wzdProps.Controls.Add(this.Label7);
			this.wzdProps.Controls.Add(this.txtW3Folder);
			this.wzdProps.Controls.Add(this.Label6);
			this.wzdProps.Controls.Add(this.txtW3AnalysisDescript);
			this.wzdProps.Controls.Add(this.Label5);
			this.wzdProps.Controls.Add(this.Label4);
			this.wzdProps.Controls.Add(this.txtW3AnalysisName);
			this.wzdProps.HelpButtonVisible = false;
			this.wzdProps.Location = new System.Drawing.Point(17, 76);
			this.wzdProps.Name = "wzdProps";
			this.wzdProps.PageCaption = "Analysis Name and Location";
			this.wzdProps.PageDescription = "If you are going to share this analysis with other people, be sure to save it in" +
				" a location that they can access.";
			this.wzdProps.PageTitleBarText = "New Analysis Wizard - Page 3 of 5";
			this.wzdProps.Size = new System.Drawing.Size(414, 193);
			this.wzdProps.TabIndex = 14;
			this.wzdProps.NextButtonClick += new ActiproSoftware.Wizard.WizardPageCancelEventHandler(this.wzdProps_NextButtonClick);
			this.wzdProps.BackButtonClick += new ActiproSoftware.Wizard.WizardPageCancelEventHandler(this.wzdProps_BackButtonClick);
			this.wzdProps.Enter += new System.EventHandler(this.wzdProps_Enter);
			// 
			// btnW3Browse
			// 
			this.btnW3Browse.AccessibleDescription = "Browse to select a folder for saving the new analysis";
			this.btnW3Browse.AccessibleName = "Browse for analysis save folder";
			this.btnW3Browse.AccessibleRole = System.Windows.Forms.AccessibleRole.PushButton;
			this.btnW3Browse.BackColor = System.Drawing.SystemColors.Control;
			this.btnW3Browse.Image = ((System.Drawing.Image)(resources.GetObject("btnW3Browse.Image")));
			this.btnW3Browse.Location = new System.Drawing.Point(391, 157);
			this.btnW3Browse.Name = "btnW3Browse";
			this.btnW3Browse.Size = new System.Drawing.Size(24, 24);
			this.btnW3Browse.TabIndex = 15;
			this.btnW3Browse.UseVisualStyleBackColor = false;
			this.btnW3Browse.Click += new System.EventHandler(this.btnW3Browse_Click);
			// 
			// Label7
			// 
			this.Label7.Location = new System.Drawing.Point(6, 124);
			this.Label7.Name = "Label7";
			this.Label7.Size = new System.Drawing.Size(406, 30);
			this.Label7.TabIndex = 7;
			this.Label7.Text = "Analyses may contain large files, including maps and 3-D images. Click Browse to" +
				" change the location to save the analysis files.";
			this.Label7.UseMnemonic = false;
			// 
			// txtW3Folder
			// 
			this.ErrorProvider1.SetIconAlignment(this.txtW3Folder, System.Windows.Forms.ErrorIconAlignment.MiddleLeft);
			this.txtW3Folder.Location = new System.Drawing.Point(116, 159);
			this.txtW3Folder.Name = "txtW3Folder";
			this.txtW3Folder.Size = new System.Drawing.Size(274, 20);
			this.txtW3Folder.TabIndex = 14;
			this.txtW3Folder.Text = @"C:\CVFiles";
			this.txtW3Folder.TextChanged += new System.EventHandler(this.txtW3Folder_FolderTextChanged);
			// 
			// Label6
			// 
			this.Label6.Location = new System.Drawing.Point(6, 162);
			this.Label6.Name = "Label6";
			this.Label6.Size = new System.Drawing.Size(130, 23);
			this.Label6.TabIndex = 4;
			this.Label6.Text = "Analysis Folder";
			// 
			// txtW3AnalysisDescript
			// 
			this.txtW3AnalysisDescript.AcceptsReturn = true;
			this.txtW3AnalysisDescript.Location = new System.Drawing.Point(116, 35);
			this.txtW3AnalysisDescript.Multiline = true;
			this.txtW3AnalysisDescript.Name = "txtW3AnalysisDescript";
			this.txtW3AnalysisDescript.ScrollBars = System.Windows.Forms.ScrollBars.Vertical;
			this.txtW3AnalysisDescript.Size = new System.Drawing.Size(298, 56);
			this.txtW3AnalysisDescript.TabIndex = 13;
			// 
			// Label5
			// 
			this.Label5.Location = new System.Drawing.Point(6, 37);
			this.Label5.Name = "Label5";
			this.Label5.Size = new System.Drawing.Size(78, 23);
			this.Label5.TabIndex = 2;
			this.Label5.Text = "Description";
			// 
			// Label4
			// 
			this.Label4.Location = new System.Drawing.Point(6, 5);
			this.Label4.Name = "Label4";
			this.Label4.Size = new System.Drawing.Size(92, 20);
			this.Label4.TabIndex = 1;
			this.Label4.Text = "Analysis Name";
			// 
			// txtW3AnalysisName
			// 
			this.ErrorProvider1.SetIconAlignment(this.txtW3AnalysisName, System.Windows.Forms.ErrorIconAlignment.MiddleLeft);
			this.txtW3AnalysisName.Location = new System.Drawing.Point(116, 2);
			this.txtW3AnalysisName.Name = "txtW3AnalysisName";
			this.txtW3AnalysisName.Size = new System.Drawing.Size(298, 20);
			this.txtW3AnalysisName.TabIndex = 12;
			this.txtW3AnalysisName.Text = "Analysis 1";
			this.txtW3AnalysisName.TextChanged += new System.EventHandler(this.txtW3AnalysisName_NameTextChanged);
			// 
			// wzdBaseScenario
			// 
			this.wzdBaseScenario.Controls.Add(this.btnSelectCoordSystem);
			this.wzdBaseScenario.Controls.Add(this.txtCoordSystem);
			this.wzdBaseScenario.Controls.Add(this.lblCoordinateSystem);
			this.wzdBaseScenario.Controls.Add(this.txtW4BaseDescript);
			this.wzdBaseScenario.Controls.Add(this.lblBaseScenarioDescription);
			this.wzdBaseScenario.Controls.Add(this.lnkW4WhatIsBase);
			this.wzdBaseScenario.Controls.Add(this.txtW4BaseName);
			this.wzdBaseScenario.Controls.Add(this.lblBaseScenarioName);
			this.wzdBaseScenario.HelpButtonVisible = false;
			this.wzdBaseScenario.Location = new System.Drawing.Point(17, 76);
			this.wzdBaseScenario.Name = "wzdBaseScenario";
			this.wzdBaseScenario.PageCaption = "Create Base Scenario";
			this.wzdBaseScenario.PageDescription = "Create the base scenario for this analysis. You can create additional alternativ" +
				"e scenarios after completing this wizard.";
			this.wzdBaseScenario.PageTitleBarText = "New Analysis Wizard - Page 4 of 5";
			this.wzdBaseScenario.Size = new System.Drawing.Size(414, 193);
			this.wzdBaseScenario.TabIndex = 16;
			this.wzdBaseScenario.NextButtonClick += new ActiproSoftware.Wizard.WizardPageCancelEventHandler(this.wzdBaseScenario_NextButtonClick);
			this.wzdBaseScenario.BackButtonClick += new ActiproSoftware.Wizard.WizardPageCancelEventHandler(this.wzdBaseScenario_BackButtonClick);
			// 
			// btnSelectCoordSystem
			// 
			this.btnSelectCoordSystem.BackColor = System.Drawing.SystemColors.Control;
			this.btnSelectCoordSystem.Location = new System.Drawing.Point(388, 92);
			this.btnSelectCoordSystem.Name = "btnSelectCoordSystem";
			this.btnSelectCoordSystem.Size = new System.Drawing.Size(24, 24);
			this.btnSelectCoordSystem.TabIndex = 21;
			this.btnSelectCoordSystem.Text = "...";
			this.ToolTip1.SetToolTip(this.btnSelectCoordSystem, "Select Coordinate System");
			this.btnSelectCoordSystem.UseVisualStyleBackColor = false;
			this.btnSelectCoordSystem.Click += new System.EventHandler(this.btnSelectCoordSystem_Click);
			// 
			// txtCoordSystem
			// 
			this.txtCoordSystem.Location = new System.Drawing.Point(116, 96);
			this.txtCoordSystem.Name = "txtCoordSystem";
			this.txtCoordSystem.ReadOnly = true;
			this.txtCoordSystem.Size = new System.Drawing.Size(268, 20);
			this.txtCoordSystem.TabIndex = 20;
			this.txtCoordSystem.Text = "<none>";
			// 
			// lblCoordinateSystem
			// 
			this.lblCoordinateSystem.Location = new System.Drawing.Point(8, 96);
			this.lblCoordinateSystem.Name = "lblCoordinateSystem";
			this.lblCoordinateSystem.Size = new System.Drawing.Size(108, 20);
			this.lblCoordinateSystem.TabIndex = 19;
			this.lblCoordinateSystem.Text = "Coordinate System";
			this.lblCoordinateSystem.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
			// 
			// txtW4BaseDescript
			// 
			this.txtW4BaseDescript.Location = new System.Drawing.Point(116, 32);
			this.txtW4BaseDescript.Multiline = true;
			this.txtW4BaseDescript.Name = "txtW4BaseDescript";
			this.txtW4BaseDescript.ScrollBars = System.Windows.Forms.ScrollBars.Vertical;
			this.txtW4BaseDescript.Size = new System.Drawing.Size(298, 56);
			this.txtW4BaseDescript.TabIndex = 17;
			// 
			// lblBaseScenarioDescription
			// 
			this.lblBaseScenarioDescription.Location = new System.Drawing.Point(6, 34);
			this.lblBaseScenarioDescription.Name = "lblBaseScenarioDescription";
			this.lblBaseScenarioDescription.Size = new System.Drawing.Size(98, 23);
			this.lblBaseScenarioDescription.TabIndex = 2;
			this.lblBaseScenarioDescription.Text = "Description";
			// 
			// lnkW4WhatIsBase
			// 
			this.lnkW4WhatIsBase.Location = new System.Drawing.Point(7, 165);
			this.lnkW4WhatIsBase.Name = "lnkW4WhatIsBase";
			this.lnkW4WhatIsBase.Size = new System.Drawing.Size(140, 23);
			this.lnkW4WhatIsBase.TabIndex = 18;
			this.lnkW4WhatIsBase.TabStop = true;
			this.lnkW4WhatIsBase.Text = "What is a base scenario?";
			this.lnkW4WhatIsBase.LinkClicked += new System.Windows.Forms.LinkLabelLinkClickedEventHandler(this.lnkW4WhatIsBase_LinkClicked);
			// 
			// txtW4BaseName
			// 
			this.txtW4BaseName.Location = new System.Drawing.Point(116, -3);
			this.txtW4BaseName.Name = "txtW4BaseName";
			this.txtW4BaseName.Size = new System.Drawing.Size(298, 20);
			this.txtW4BaseName.TabIndex = 16;
			this.txtW4BaseName.Text = "Base Scenario";
			this.txtW4BaseName.TextChanged += new System.EventHandler(this.txtW4BaseName_TextChanged);
			// 
			// lblBaseScenarioName
			// 
			this.lblBaseScenarioName.Location = new System.Drawing.Point(6, 0);
			this.lblBaseScenarioName.Name = "lblBaseScenarioName";
			this.lblBaseScenarioName.Size = new System.Drawing.Size(118, 23);
			this.lblBaseScenarioName.TabIndex = 0;
			this.lblBaseScenarioName.Text = "Base Scenario Name";
			// 
			// wzdFinish
			// 
			this.wzdFinish.Controls.Add(this.txtSummary);
			this.wzdFinish.Controls.Add(this.lblSummary);
			this.wzdFinish.Controls.Add(this.lblFinish2);
			this.wzdFinish.Controls.Add(this.lblFinish1);
			this.wzdFinish.FinishButtonVisible = false;
			this.wzdFinish.HelpButtonVisible = false;
			this.wzdFinish.Location = new System.Drawing.Point(17, 76);
			this.wzdFinish.Name = "wzdFinish";
			this.wzdFinish.PageCaption = "Finish Creating New Analysis";
			this.wzdFinish.PageDescription = "Next Steps";
			this.wzdFinish.PageTitleBarText = "New Analysis Wizard - Page 5 of 5";
			this.wzdFinish.Size = new System.Drawing.Size(414, 193);
			this.wzdFinish.TabIndex = 17;
			this.wzdFinish.BackButtonClick += new ActiproSoftware.Wizard.WizardPageCancelEventHandler(this.wzdFinish_BackButtonClick);
			// 
			// txtSummary
			// 
			this.txtSummary.Location = new System.Drawing.Point(8, 20);
			this.txtSummary.Multiline = true;
			this.txtSummary.Name = "txtSummary";
			this.txtSummary.ReadOnly = true;
			this.txtSummary.ScrollBars = System.Windows.Forms.ScrollBars.Vertical;
			this.txtSummary.Size = new System.Drawing.Size(400, 84);
			this.txtSummary.TabIndex = 1;
			this.txtSummary.TabStop = false;
			this.txtSummary.Text = "1\r\n2\r\n3\r\n4\r\n5\r\n6";
			// 
			// lblSummary
			// 
			this.lblSummary.Location = new System.Drawing.Point(6, 0);
			this.lblSummary.Name = "lblSummary";
			this.lblSummary.Size = new System.Drawing.Size(111, 14);
			this.lblSummary.TabIndex = 0;
			this.lblSummary.Text = "Analysis Summary";
			// 
			// lblFinish2
			// 
			this.lblFinish2.Location = new System.Drawing.Point(6, 150);
			this.lblFinish2.Name = "lblFinish2";
			this.lblFinish2.Size = new System.Drawing.Size(402, 44);
			this.lblFinish2.TabIndex = 3;
			this.lblFinish2.Text = resources.GetString("lblFinish2.Text");
			// 
			// lblFinish1
			// 
			this.lblFinish1.Location = new System.Drawing.Point(6, 112);
			this.lblFinish1.Name = "lblFinish1";
			this.lblFinish1.Size = new System.Drawing.Size(400, 41);
			this.lblFinish1.TabIndex = 2;
			this.lblFinish1.Text = "When you click Finish, Scenario 360 will create a new analysis. The Scenario 360 " +
				"Contents window will appear in its last open location.";
			// 
			// ErrorProvider1
			// 
			this.ErrorProvider1.ContainerControl = this;
			this.ErrorProvider1.DataMember = "";
			// 
			// NewAnalysisWizard
			// 
			this.AutoScaleBaseSize = new System.Drawing.Size(5, 13);
			this.BackColor = System.Drawing.Color.FromArgb(((System.Byte)(224)), ((System.Byte)(224)), ((System.Byte)(224)));
			this.ClientSize = new System.Drawing.Size(448, 324);
			this.Controls.Add(this.wzdNewAnalysis);
			this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle;
			this.HelpButton = true;
			this.KeyPreview = true;
			this.MaximizeBox = false;
			this.MinimizeBox = false;
			this.Name = "NewAnalysisWizard";
			this.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen;
			this.Text = "New Scenario 360 Analysis";
			this.KeyDown += new System.Windows.Forms.KeyEventHandler(this.NewAnalysisWizard_KeyDown);
			this.wzdNewAnalysis.ResumeLayout(false);
			this.wzdNewAnalysis.PerformLayout();
			this.wzdMethod.ResumeLayout(false);
			this.wzdMethod.PerformLayout();
			this.Panel2.ResumeLayout(false);
			this.Panel1.ResumeLayout(false);
			this.wzdProps.ResumeLayout(false);
			this.wzdProps.PerformLayout();
			this.wzdBaseScenario.ResumeLayout(false);
			this.wzdBaseScenario.PerformLayout();
			this.wzdFinish.ResumeLayout(false);
			this.wzdFinish.PerformLayout();
			((System.ComponentModel.ISupportInitialize)(this.ErrorProvider1)).EndInit();
			this.ResumeLayout(false);

		}
		#endregion

		#region Private Methods
		private void Initialize()
		{
			this.Icon = CVResourceLoader.LoadIcon("CV.ico");
			this.BackColor = CVResourceLoader.GetColor("formbg");
			this.wzdNewAnalysis.HeaderImage = CVResourceLoader.LoadBitmap("CV-Logo-2-Tone-32.gif");
			this.btnW2AnalysisBrowse.Image = CVResourceLoader.LoadBitmap("FolderOpen-16.gif");
			// All three browse buttons share the single bitmap loaded for the analysis browse
			// button.
			this.btnW2MapDocBrowse.Image = btnW2AnalysisBrowse.Image;
			this.btnW3Browse.Image = btnW2AnalysisBrowse.Image;
			this.lblFinish1.Text = CVResourceLoader.LoadString("str_finish1");
			this.lblFinish2.Text = CVResourceLoader.LoadString("str_finish2");
			this.lnkWhatIsAnAnalysis.Text = CVResourceLoader.LoadString("lnk_whatisanalysis");
			this.lnkW4WhatIsBase.Text = CVResourceLoader.LoadString("lnk_whatisbase");
			this.ToolTip1.SetToolTip(btnW2AnalysisBrowse, CVResourceLoader.LoadString("tip_browse"));
			this.ToolTip1.SetToolTip(btnW2MapDocBrowse, CVResourceLoader.LoadString("tip_browse"));
			this.ToolTip1.SetToolTip(btnW3Browse, CVResourceLoader.LoadString("tip_browse"));
			this.ToolTip1.SetToolTip(btnSelectCoordSystem, CVResourceLoader.LoadString("tip_selectcoordinatesystem"));
			this.lblCoordinateSystem.Text = CVResourceLoader.LoadString("str_coordinatesystem");
		}
		#endregion

		#region Public Methods
		/// <summary>
		/// Read only when the dialog is shown, to set the label of the "use current" option.
		/// </summary>
		public bool IsAnalysis
		{
			get
			{
				return _bAnalysisDoc;
			}
			set
			{
				_bAnalysisDoc = value;
			}
		}

		/// <summary>
		/// Seeds the folder box when the dialog is shown. After Finish it holds the folder box
		/// text.
		/// </summary>
		public string Folder
		{
			get
			{
				return _sFolder;
			}
			set
			{
				_sFolder = value;
			}
		}

		public string AnalysisName
		{
			get
			{
				return _sAnalysisName;
			}
			set
			{
				_sAnalysisName = value;
			}
		}

		public string BaseName
		{
			get
			{
				return _sBaseName;
			}
			set
			{
				_sBaseName = value;
			}
		}

		public string Description
		{
			get
			{
				return _sDescript;
			}
			set
			{
				_sDescript = value;
			}
		}

		/// <summary>
		/// Finish forces the field to true, so after Finish this always reads true.
		/// </summary>
		public bool FileGeodatabase
		{
			get
			{
				return _bFileGDB;
			}
			set
			{
				_bFileGDB = value;
			}
		}

		public string BaseDescript
		{
			get
			{
				return _sBaseDescript;
			}
			set
			{
				_sBaseDescript = value;
			}
		}

		/// <summary>
		/// As input it picks the starting radio button. After Finish it holds the method derived
		/// from the checked and enabled radio buttons. If none matched, it keeps the input value.
		/// </summary>
		public ecv_NewAnalysisMethod Method
		{
			get
			{
				return _method;
			}
			set
			{
				_method = value;
			}
		}

		public string AnalysisPath
		{
			get
			{
				return _sAnalysisPath;
			}
			set
			{
				_sAnalysisPath = value;
			}
		}

		public string MapPath
		{
			get
			{
				return _sMapPath;
			}
			set
			{
				_sMapPath = value;
			}
		}

		/// <summary>
		/// Read-only. Set only through the coordinate system button on the base scenario page.
		/// </summary>
		public ISpatialReference BaseScenarioCoordinateSystem
		{
			get
			{
				return _BaseCoordinateSystem;
			}

		}
		#endregion
		#region Scenario360 Analysis Dialogs Events

		/// <summary>
		/// Declared with new, so this setup runs only when the call is made through a
		/// NewAnalysisWizard reference. A call through a Form reference goes straight to
		/// Form.ShowDialog and skips it.
		/// </summary>
		public new DialogResult ShowDialog()
		{
			if (_method == ecv_NewAnalysisMethod.UseCurrentMap)
			{
				// Checking the template radio unchecks create-new, because they share Panel1.
				// Create-new's change handler then re-enables the source options before "use
				// current" is checked.
				this.rdoCreateFromTemplate.Checked = true;
				this.rdoW2UseCurrent.Checked = true;
				this.rdoW2UseCurrent.Focus();
				// Opens directly on the name and location page and turns Back on so the user can
				// still reach the method page.
				this.wzdNewAnalysis.SelectedIndex = 1;
				this.wzdNewAnalysis.SelectedPage.BackButtonEnabled = WizardButtonEnabledDefault.True;
				this.Text = "Save Analysis As";
				this._SaveAs = true;
			}
			else if (_method == ecv_NewAnalysisMethod.NewBlank)
			{
				this.rdoW2CreateNew.Checked = true;
				this.rdoW2CreateNew.Focus();
			}
			else if (_method == ecv_NewAnalysisMethod.CopyFromAnalysis)
			{
				this.rdoCreateFromTemplate.Checked = true;
				this.rdoW2CopyAnalysis.Checked = true;
				this.rdoW2CopyAnalysis.Focus();
			}
			else if (_method == ecv_NewAnalysisMethod.CopyFromMapDoc)
			{
				this.rdoCreateFromTemplate.Checked = true;
				this.rdoW2CopyMapDoc.Checked = true;
				this.rdoW2CopyMapDoc.Focus();
			}
			if (this._bAnalysisDoc)
			{
				this.rdoW2UseCurrent.Text = this._sIsAnalysis;
			}
			else
			{
				this.rdoW2UseCurrent.Text = this._sIsMap;
			}
			this.txtW3Folder.Text = this._sFolder;
			this.txtW3AnalysisName.Text = this._sAnalysisName;
			// Replaces the name with one that is unique in the folder. Only this overload does
			// this before showing the form.
			string uniquename = CVFolder.MakeUniqueAnalysisName(this._sFolder, this._sAnalysisName);
			this.txtW3AnalysisName.Text = uniquename;
			this.txtW4BaseName.Text = this._sBaseName;
			// Brings Next and the source controls in line with the radio states set above.
			W2CoordControls();
			return base.ShowDialog();
		}

		/// <summary>
		/// Same setup as the parameterless overload, except the name is shown as given. Uniqueness
		/// is enforced later by the name page's Next handler.
		/// </summary>
		public new DialogResult ShowDialog(System.Windows.Forms.IWin32Window owner)
		{
			if (_method == ecv_NewAnalysisMethod.UseCurrentMap)
			{
				this.rdoCreateFromTemplate.Checked = true;
				this.rdoW2UseCurrent.Checked = true;
				this.rdoW2UseCurrent.Focus();
				this.wzdNewAnalysis.SelectedIndex = 1;
				this.wzdNewAnalysis.SelectedPage.BackButtonEnabled = WizardButtonEnabledDefault.True;
				this.Text = "Save Analysis As";
				this._SaveAs = true;
			}
			else if (_method == ecv_NewAnalysisMethod.NewBlank)
			{
				this.rdoW2CreateNew.Checked = true;
				this.rdoW2CreateNew.Focus();
			}
			else if (_method == ecv_NewAnalysisMethod.CopyFromAnalysis)
			{
				this.rdoCreateFromTemplate.Checked = true;
				this.rdoW2CopyAnalysis.Checked = true;
				this.rdoW2CopyAnalysis.Focus();
			}
			else if (_method == ecv_NewAnalysisMethod.CopyFromMapDoc)
			{
				this.rdoCreateFromTemplate.Checked = true;
				this.rdoW2CopyMapDoc.Checked = true;
				this.rdoW2CopyMapDoc.Focus();
			}
			if (this._bAnalysisDoc)
			{
				this.rdoW2UseCurrent.Text = this._sIsAnalysis;
			}
			else
			{
				this.rdoW2UseCurrent.Text = this._sIsMap;
			}
			// Setting the folder text fires W3CoordControls. That rewrites the name box, but the
			// next line overwrites it with the stored name.
			this.txtW3Folder.Text = this._sFolder;
			this.txtW3AnalysisName.Text = this._sAnalysisName;
			this.txtW4BaseName.Text = this._sBaseName;
			W2CoordControls();
			return base.ShowDialog(owner);
		}
		#endregion
		#region Wizard Control Events
		/// <summary>
		/// Close on a modal form leaves DialogResult as Cancel, so the caller can tell this apart
		/// from Finish.
		/// </summary>
		private void wzdNewAnalysis_CancelButtonClick(object sender, System.EventArgs e)
		{
			this.Close();
		}
		#endregion
		#region Wizard Pages events

		#region Wizard Choose Source (wzdMethod)
		/// <summary>
		/// Example: "another analysis" is checked and its path box is empty, so Next is off. Typing
		/// one character turns it on.
		/// </summary>
		private void W2CoordControls() //This centralizes handling of wzdMethod.NextButtonEnabled
		{
			//if current or new, no path needed.
			//if either option button for browse is checked, box path must be > 0
			bool bEnableNext = false;
			bEnableNext = (rdoW2UseCurrent.Checked || rdoW2CreateNew.Checked ||
				(rdoW2CopyAnalysis.Checked && txtW2AnalysisPath.Text.Length > 0) ||
				(rdoW2CopyMapDoc.Checked && txtW2MapDocPath.Text.Length > 0));
			if (bEnableNext)
			{
				wzdMethod.NextButtonEnabled = WizardButtonEnabledDefault.True;
			}
			else
			{
				wzdMethod.NextButtonEnabled = WizardButtonEnabledDefault.False;
			}

			// Set at both page and wizard level so the button already on screen changes at once.
			wzdNewAnalysis.NextButtonEnabled = bEnableNext;

			//setting stuff in wzdMethod
			if (this.rdoW2CreateNew.Checked == true)
			{
				rdoW2UseCurrent.Enabled = false;
				rdoW2CopyMapDoc.Enabled = false;
				rdoW2CopyAnalysis.Enabled = false;
			}
			else
			{
				rdoW2UseCurrent.Enabled = true;
				rdoW2CopyMapDoc.Enabled = true;
				rdoW2CopyAnalysis.Enabled = true;
			}

			btnW2MapDocBrowse.Enabled = rdoW2CopyMapDoc.Checked && rdoW2CopyMapDoc.Enabled;
			btnW2AnalysisBrowse.Enabled = rdoW2CopyAnalysis.Checked && rdoW2CopyAnalysis.Enabled;
			txtW2MapDocPath.Enabled = rdoW2CopyMapDoc.Checked && rdoW2CopyMapDoc.Enabled;
			txtW2AnalysisPath.Enabled = rdoW2CopyAnalysis.Checked && rdoW2CopyAnalysis.Enabled;
			// Validation reruns here only while an error is already showing, so the error can
			// clear as the user edits.
			if (ErrorProvider1.GetError(txtW2AnalysisPath) != "" || ErrorProvider1.GetError(txtW2MapDocPath) != "")
			{
				W2SetErrorProvider();
			}
		}

		/// <summary>
		/// An empty error string means valid. Callers compare against "" to allow navigation. A box
		/// is checked only when its radio is checked and its text is non-empty; otherwise its error
		/// is cleared. The ref msg may be filled by the check and is prefixed to the error.
		/// </summary>
		private void W2SetErrorProvider()
		{
			string msg = null;
			//see if the analysis, if supplied, is of the correct form
			if (rdoW2CopyAnalysis.Checked && txtW2AnalysisPath.Text != "")
			{
				if (CVFolder.IsAnalysisFolder(txtW2AnalysisPath.Text, ref msg) == false)
				{
					msg = "Not a valid Scenario 360 analysis path." + Environment.NewLine + msg;
					ErrorProvider1.SetError(txtW2AnalysisPath, msg);
				}
				else
				{
					ErrorProvider1.SetError(txtW2AnalysisPath, "");
				}

			}
			else
			{
				ErrorProvider1.SetError(txtW2AnalysisPath, "");
			}

			//see if the mxd, if supplied, is of the correct form
			if (rdoW2CopyMapDoc.Checked && txtW2MapDocPath.Text != "")
			{
				if (CVFolder.IsValidMxd(txtW2MapDocPath.Text, ref msg) == false)
				{
					msg = "Not a valid map document." + Environment.NewLine + msg;
					ErrorProvider1.SetError(txtW2MapDocPath, msg);
				}
				else
				{
					ErrorProvider1.SetError(txtW2MapDocPath, "");
				}
			}
			else
			{
				ErrorProvider1.SetError(txtW2MapDocPath, "");
			}
		}

		/// <summary>
		/// CheckedChanged fires on both the radio losing the check and the one gaining it. Focus
		/// moves only to the one being checked, but the controls are recomputed either way.
		/// </summary>
		private void rdoW2UseCurrent_CheckedChanged(object sender, System.EventArgs e)
		{
			//focus on the radio button for acc testing
			if (this.rdoW2UseCurrent.Checked == true)
			{
				this.rdoW2UseCurrent.Focus();
			}
			W2CoordControls();
		}

		private void rdoW2CreateNew_CheckedChanged(object sender, System.EventArgs e)
		{
			//focus on the radio button for acc testing
			if (this.rdoW2CreateNew.Checked == true)
			{
				this.rdoW2CreateNew.Focus();
			}
			W2CoordControls();
		}

		private void rdoW2FromTemplate_CheckedChanged(object sender, System.EventArgs e)
		{
			//focus on the radio button for acc testing
			if (this.rdoCreateFromTemplate.Checked == true)
			{
				this.rdoCreateFromTemplate.Focus();
			}
			W2CoordControls();
		}
		private void rdoW2CopyAnalysis_CheckedChanged(object sender, System.EventArgs e)
		{
			//focus on the radio button for acc testing
			if (this.rdoW2CopyAnalysis.Checked == true)
			{
				this.rdoW2CopyAnalysis.Focus();
			}
			W2CoordControls();
		}
		private void rdoW2CopyMapDoc_CheckedChanged(object sender, System.EventArgs e)
		{
			//focus on the radio button for acc testing
			if (this.rdoW2CopyMapDoc.Checked == true)
			{
				this.rdoW2CopyMapDoc.Focus();
			}
			W2CoordControls();
		}

		/// <summary>
		/// Shared by both path boxes. The tooltip shows the full path when it is wider than the
		/// box.
		/// </summary>
		private void W2_FolderTextChanged(object sender, System.EventArgs e)
		{
			W2CoordControls();
			TextBox tb = (TextBox)sender;
			ToolTip1.SetToolTip(tb, tb.Text);
		}

		/// <summary>
		/// Cancelling the event keeps the wizard on this page while either path box shows an error.
		/// </summary>
		private void W2_NextButtonClick(object sender, ActiproSoftware.Wizard.WizardPageCancelEventArgs e)
		{
			W2SetErrorProvider();
			//can't go any further when error provider has set an error
			if (ErrorProvider1.GetError(txtW2AnalysisPath) != "" || ErrorProvider1.GetError(txtW2MapDocPath) != "")
			{
				e.Cancel = true;
			}
			// The name page's Enter handler recomputes this anyway through W3CoordControls.
			wzdProps.NextButtonEnabled = WizardButtonEnabledDefault.True;
		}

		/// <summary>
		/// Browsing starts from the typed path, or from the default analysis folder if the box is
		/// empty. A null result leaves the box unchanged.
		/// </summary>
		private void btnW2AnalysisBrowse_Click(object sender, System.EventArgs e)
		{
			string folder = null;
			folder = txtW2AnalysisPath.Text;
			if (folder == "")
			{
				folder = Sequencer.GetDefaultAnalysisFolder();
			}
			folder = FolderBrowser.Browse(this, folder, RenmeLix.BasicUI.ecv_FolderBrowserMode.Analyses);
			if (folder != null)
			{
				txtW2AnalysisPath.Text = folder;
			}
		}

		private void btnW2MapDocBrowse_Click(object sender, System.EventArgs e)
		{
			OpenFileDialog fileDlg = new OpenFileDialog();
			fileDlg.Title = "Browse for Map Document";
			if (txtW2MapDocPath.Text != "")
			{
				fileDlg.InitialDirectory = txtW2MapDocPath.Text;
			}
			else
			{
				fileDlg.InitialDirectory = @"c:\";
			}
			// Limits the picker to .mxd files. RestoreDirectory puts back the process's current
			// directory afterwards.
			fileDlg.Filter = "mxd files (*.mxd)|*.mxd";
			fileDlg.FilterIndex = 1;
			fileDlg.RestoreDirectory = true;
			if (fileDlg.ShowDialog(this) == System.Windows.Forms.DialogResult.OK)
			{
				txtW2MapDocPath.Text = fileDlg.FileName;
			}
		}
		#endregion

		#region Wizard Set Properties (wzdProps)

		/// <summary>
		/// Browses in WritableNonAnalysisFolders mode, starting from the current folder box text. A
		/// null result keeps the old text.
		/// </summary>
		private void btnW3Browse_Click(object sender, System.EventArgs e)
		{
			string folder = null;
			folder = txtW3Folder.Text;
			folder = FolderBrowser.Browse(this, folder, RenmeLix.BasicUI.ecv_FolderBrowserMode.WritableNonAnalysisFolders);
			if (folder != null)
			{
				txtW3Folder.Text = folder;
			}
		}

		/// <summary>
		/// Next needs both a name and a folder. Example: an empty name with any folder turns Next
		/// off.
		/// </summary>
		private void W3CoordControls()
		{
			bool bEValid = false;
			bEValid = (this.txtW3AnalysisName.Text.Length > 0 && this.txtW3Folder.Text.Length > 0);

			//check for unique name
			string name = txtW3AnalysisName.Text;
			string folder = txtW3Folder.Text;
			// The name is made unique only when the folder already validates. Writing it back
			// fires the name box's empty handler, so this does not recurse.
			if (CVFolder.IsValidFolder(folder))
			{
				name = CVFolder.MakeUniqueAnalysisName(folder, name);
				txtW3AnalysisName.Text = name;
			}

			//enable nextbutton if appropriate
			if (bEValid)
			{
				wzdProps.NextButtonEnabled = WizardButtonEnabledDefault.True;
			}
			else
			{
				wzdProps.NextButtonEnabled = WizardButtonEnabledDefault.False;
			}
			wzdNewAnalysis.NextButtonEnabled = bEValid;

			//when we return to this page after a prior error, the error provider blocks nav if
			//not re-evaluated.
			if (ErrorProvider1.GetError(txtW3Folder) != "")
			{
				W3SetErrorProvider();
			}
		}

		/// <summary>
		/// An invalid folder triggers an offer to create it. No leaves an error that blocks Next.
		/// Yes tries to create it and clears or sets the error according to the result.
		/// </summary>
		private void W3SetErrorProvider()
		{
			string msg = "";
			if (CVFolder.IsValidFolder(txtW3Folder.Text, ref msg) == false)
			{
				//offer to create folder
				DirectoryInfo dInfo = null;
				dInfo = new DirectoryInfo(txtW3Folder.Text);
				if (RenmeLix.BasicUI.MessageBox.Show(this, CVResourceLoader.CreateString("msg_confirmfoldercreate", this.txtW3Folder.Text), CVResourceLoader.LoadString("title_foldernotfound"), MessageBoxButtons.YesNo, MessageBoxIcon.Question) == DialogResult.No)
				{
					//switch to error state so wizard won't proceed without getting folder name
					msg = "Not a valid location." + Environment.NewLine + msg;
					ErrorProvider1.SetError(txtW3Folder, msg);
				}
				else //create the folder
				{
					// This creates any missing parent folders too. A path that cannot be created
					// leaves its reason on the folder box, which keeps Next blocked.
					try
					{
						dInfo.Create();
						ErrorProvider1.SetError(txtW3Folder, "");
					}
					catch (Exception ex)
					{
						ErrorProvider1.SetError(txtW3Folder, "Not a valid location." + Environment.NewLine + ex.Message);
					}
				}
			}
			else
			{
				ErrorProvider1.SetError(txtW3Folder, "");
			}
		}

		/// <summary>
		/// Checks run in a fixed order: folder, then uniqueness, then characters. Each failure
		/// shows a message, replaces the name and cancels, so the user sees the change and must
		/// click Next again. Example: a name already in the folder is swapped for a unique one on
		/// the first click, and the second click passes that check.
		/// </summary>
		private void wzdProps_NextButtonClick(object sender, ActiproSoftware.Wizard.WizardPageCancelEventArgs e)
		{
			string msg = null;
			string mbcaption = null;

			W3SetErrorProvider();
			//can't go any further when error provider has set an error
			if (ErrorProvider1.GetError(txtW3Folder) != "")
			{
				e.Cancel = true;
				return;
			}
			//make name unique in folder
			string folder = this.txtW3Folder.Text;
			string name = this.txtW3AnalysisName.Text;
			name = CVFolder.MakeUniqueAnalysisName(folder, name);
			if (this.txtW3AnalysisName.Text != name)
			{
				msg = CVResourceLoader.CreateErrorString("err_newanalysisuniquename", this.txtW3AnalysisName.Text, folder);
				mbcaption = CVResourceLoader.CreateErrorString("title_newanalysisuniquename");
				RenmeLix.BasicUI.MessageBox.Show(this, msg, mbcaption, MessageBoxButtons.OK, MessageBoxIcon.Information);
				this.txtW3AnalysisName.Text = name;
				e.Cancel = true;
				return;

			}
			// remove odd characters
			name = this.txtW3AnalysisName.Text;
			name = StringMod.ValidateName(name);
			if (this.txtW3AnalysisName.Text != name)
			{
				msg = CVResourceLoader.CreateErrorString("err_newanalysisinvalidname", this.txtW3AnalysisName.Text, folder);
				mbcaption = CVResourceLoader.CreateErrorString("title_newanalysisinvalidname");
				RenmeLix.BasicUI.MessageBox.Show(this, msg, mbcaption, MessageBoxButtons.OK, MessageBoxIcon.Information);
				this.txtW3AnalysisName.Text = name;
				e.Cancel = true;
				return;

			}

			// Only a blank analysis uses the base scenario page. The other methods cancel the
			// normal step and jump straight to the finish page.
			if (rdoW2CreateNew.Checked != true)
			{
				e.Cancel = true;
				wzdNewAnalysis.SelectedPage = wzdFinish;
			}
		}
		private void txtW3Folder_FolderTextChanged(object sender, System.EventArgs e)
		{
			W3CoordControls();
			TextBox tb = (TextBox)sender;
			ToolTip1.SetToolTip(tb, tb.Text);
		}

		/// <summary>
		/// Editing the name does not recompute Next. Only folder edits and entering this page do.
		/// </summary>
		private void txtW3AnalysisName_NameTextChanged(object sender, System.EventArgs e)
		{
		}

		/// <summary>
		/// Forced on because returning to the method page does not rerun W2CoordControls.
		/// </summary>
		private void wzdProps_BackButtonClick(object sender, ActiproSoftware.Wizard.WizardPageCancelEventArgs e)
		{
			wzdNewAnalysis.NextButtonEnabled = true;
		}

		/// <summary>
		/// Without this, Next could keep a state left by another page until the folder text
		/// changed.
		/// </summary>
		private void wzdProps_Enter(object sender, System.EventArgs e)
		{
			// force it to reset nextbutton before focusing on next control
			W3CoordControls();
		}

		private void wzdDBType_BackButtonClick(object sender, ActiproSoftware.Wizard.WizardPageCancelEventArgs e)
		{
			wzdNewAnalysis.NextButtonEnabled = true;
		}

		private void wzdDBType_NextButtonClick(object sender, ActiproSoftware.Wizard.WizardPageCancelEventArgs e)
		{
			if (rdoW2CreateNew.Checked != true)
			{
				e.Cancel = true;
				wzdNewAnalysis.SelectedPage = wzdFinish;
			}
		}

		#endregion
		#region Wizard Base Scenario (wzdBaseScenario)
		private void wzdBaseScenario_NextButtonClick(object sender, ActiproSoftware.Wizard.WizardPageCancelEventArgs e)
		{

		}

		/// <summary>
		/// An empty base scenario name disables Next at wizard level only. The page-level setting
		/// is left as it is.
		/// </summary>
		private void txtW4BaseName_TextChanged(object sender, System.EventArgs e)
		{
			if (txtW4BaseName.Text == "")
			{
				wzdNewAnalysis.NextButtonEnabled = false;
			}
			else
			{
				wzdNewAnalysis.NextButtonEnabled = true;
			}
		}

		private void lnkW4WhatIsBase_LinkClicked(object sender, System.Windows.Forms.LinkLabelLinkClickedEventArgs e)
		{
			CVHtmlHelper.DisplayTopic(22);
		}

		private void wzdBaseScenario_BackButtonClick(object sender, ActiproSoftware.Wizard.WizardPageCancelEventArgs e)
		{

		}
		private void btnSelectCoordSystem_Click(object sender, System.EventArgs e)
		{
			//invoke the standard dialog; return the selection
			// --Note, passing the valid estimate of the base's estimate via var _BaseCoordinateSystem would make 
			// the dialog much more confusing as the annotation would disapear while the dialog was refreshing...
			ISpatialReferenceDialog2 dlg = new SpatialReferenceDialogClass();
			ISpatialReference SR = dlg.DoModalCreate(true, true, true, this.Handle.ToInt32());
			// A cancelled dialog or an unknown coordinate system clears any earlier choice instead
			// of keeping it.
			if (SR != null && !(SR is IUnknownCoordinateSystem))
			{
				_BaseCoordinateSystem = SR;
				this.txtCoordSystem.Text = SR.Name;

			}
			else
			{
				_BaseCoordinateSystem = null;
				this.txtCoordSystem.Text = "<none>";
			}
		}

		#endregion
		#region Wizard Finish (wzdFinish)

		#region text control for wzdFinish
		//Need to be able to get back from finish page if methodology has changed
		private void wzdFinish_BackButtonClick(object sender, ActiproSoftware.Wizard.WizardPageCancelEventArgs e)
		{
			wzdNewAnalysis.NextButtonEnabled = true;
			// For non-blank methods the base scenario page was skipped on the way forward. Back
			// therefore returns to the name page at index 1 instead.
			if (rdoW2CreateNew.Checked != true)
			{
				e.Cancel = true;
				wzdNewAnalysis.SelectedIndex = 1;
			}

		}
		#endregion
		/// <summary>
		/// The method follows the same precedence as the summary. Create-new wins, then the first
		/// source option that is both checked and enabled. Disabled options are ignored, because
		/// they keep their Checked state.
		/// </summary>
		private void wzdNewAnalysis_FinishButtonClick(object sender, System.EventArgs e)
		{
			//update all the new params
			_bFileGDB = true;
			_sFolder = txtW3Folder.Text;
			_sAnalysisName = txtW3AnalysisName.Text;
			_sDescript = txtW3AnalysisDescript.Text;
			_sBaseName = txtW4BaseName.Text;
			_sBaseDescript = txtW4BaseDescript.Text;

			if (rdoW2CreateNew.Checked == true)
			{
				_method = ecv_NewAnalysisMethod.NewBlank;
			}
			else if (rdoW2UseCurrent.Checked == true && rdoW2UseCurrent.Enabled == true)
			{
				_method = ecv_NewAnalysisMethod.UseCurrentMap;
			}
			else if (rdoW2CopyAnalysis.Checked == true && rdoW2CopyAnalysis.Enabled == true)
			{
				_method = ecv_NewAnalysisMethod.CopyFromAnalysis;
				// The path is copied only for the matching method. For every other method, the
				// path property keeps its earlier value.
				_sAnalysisPath = txtW2AnalysisPath.Text;
			}
			else if (rdoW2CopyMapDoc.Checked == true && rdoW2CopyMapDoc.Enabled == true)
			{
				_method = ecv_NewAnalysisMethod.CopyFromMapDoc;
				_sMapPath = txtW2MapDocPath.Text;
			}
			//finally
			DialogResult = DialogResult.OK;
			// DialogResult was set to OK just before this, so ShowDialog returns OK instead of
			// Cancel.
			Close();
		}

		#endregion

		#endregion

		#region Additional Events
		/// <summary>
		/// KeyPreview lets the form see Enter before the focused control. Next is preferred, and
		/// Finish is used only when Next is off.
		/// </summary>
		private void NewAnalysisWizard_KeyDown(System.Object sender, System.Windows.Forms.KeyEventArgs e)
		{
			// pretend that user clicked Next or Finish when enter is bitten
			if (e.KeyCode == Keys.Return)
			{
				if (wzdNewAnalysis.NextButtonEnabled == true)
				{
					wzdNewAnalysis.PerformNextButtonClick();
					e.Handled = true;
				}
				else if (wzdNewAnalysis.FinishButtonEnabled == true)
				{
					wzdNewAnalysis.PerformFinishButtonClick();
					e.Handled = true;
				}
			}
		}

		private void wzdNewAnalysis_AfterPageSelect(object sender, System.EventArgs e)
		{
			// The summary is rebuilt each time this page is shown, so it reflects changes made
			// after going Back. Clearing the selection stops the text from showing highlighted.
			if (this.wzdNewAnalysis.SelectedPage == this.wzdFinish)
			{
				this.txtSummary.Text = MakeFinalSummary();
				this.txtSummary.SelectionLength = 0;
				this.wzdFinish.Focus();
			}
		}

		// "generate summary"
		private string MakeFinalSummary()
		{
			string sSummary = null;
			string sHead = null;
			// Uses the same radio precedence as the Finish handler, so the heading matches the
			// method Finish will report. "???" appears only when no option qualifies.
			if (rdoW2CreateNew.Checked == true)
			{
				sHead = "  -- New Empty Analysis --";
			}
			else if (rdoW2UseCurrent.Checked == true && rdoW2UseCurrent.Enabled == true)
			{
				if (_SaveAs == true)
				{
					sHead = "  -- Save Analysis As --";
				}
				else
				{
					sHead = "  -- New Analysis From Current Map Document --";
				}
			}
			else if (rdoW2CopyAnalysis.Checked == true && rdoW2CopyAnalysis.Enabled == true)
			{
				sHead = "  -- New Analysis From Existing Analysis --";
				sHead = sHead + Environment.NewLine + "Existing Analysis: " + txtW2AnalysisPath.Text;
			}
			else if (rdoW2CopyMapDoc.Checked == true && rdoW2CopyMapDoc.Enabled == true)
			{
				sHead = "  -- New Analysis From Existing Map Document --";
				sHead = sHead + Environment.NewLine + "Map Document: " + txtW2MapDocPath.Text;
			}
			else
			{
				sHead = "  -- ??? --";
			}

			sSummary = sHead + Environment.NewLine + "Name: " + txtW3AnalysisName.Text + Environment.NewLine + "Location: " + txtW3Folder.Text + Environment.NewLine + "Description: " + txtW3AnalysisDescript.Text;
			// Only a blank analysis visits the base scenario page, so only then are the base
			// fields and the database type listed. The database type is fixed to match the Finish
			// handler.
			if (rdoW2CreateNew.Checked == true)
			{
				sSummary = sSummary + Environment.NewLine + "Database Type: ";
				sSummary = sSummary + "File Geodatabase";
				sSummary = sSummary + Environment.NewLine + "Base Scenario Name: " + txtW4BaseName.Text + Environment.NewLine + "Base Scenario Description: " + txtW4BaseDescript.Text;
			}
			return sSummary;
		}

		private void lnkWhatIsAnAnalysis_LinkClicked(object sender, System.Windows.Forms.LinkLabelLinkClickedEventArgs e)
		{
			CVHtmlHelper.DisplayTopic(153);
		}

		private void lnkConvertOldScenario_LinkClicked(object sender, System.Windows.Forms.LinkLabelLinkClickedEventArgs e)
		{
			CVHtmlHelper.DisplayTopic(27);
		}
		#endregion
	}
}
