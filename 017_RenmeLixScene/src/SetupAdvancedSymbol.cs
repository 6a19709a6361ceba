/*
 * A four-page wizard dialog that sets up 3D symbology for a feature layer. The user picks a layer
 * from the scene, a string attribute holding model file paths, an optional numeric orientation
 * attribute with geographic or arithmetic rotation, and a symbol size. The layer's renderer is
 * then replaced by a unique-value renderer that draws each distinct path as a 3D marker. Loading
 * fills the layer combo, selecting a layer fills both field combos, and selecting a field previews
 * up to 100 of its distinct values. Leaving the first page pre-selects fields from any existing
 * unique-value renderer, and Finish passes the choices to the static CreateSymbology, which can
 * also be called without showing the form.
 */
using System;
using System.Drawing;
using System.Collections;
using System.Collections.Generic;
using System.ComponentModel;
using System.Windows.Forms;
using ESRI.ArcGIS.Analyst3D;
using ESRI.ArcGIS.ArcScene;
using ESRI.ArcGIS.Carto;
using ESRI.ArcGIS.Display;
using ESRI.ArcGIS.Geometry;
using ESRI.ArcGIS.Geodatabase;
using RenmeLix.Analysis;
using RenmeLix.BasicUI;
using MessageBoxButtons = RenmeLix.BasicUI.MessageBoxButtons;
using MessageBoxIcon = RenmeLix.BasicUI.MessageBoxIcon;
using RenmeLix.Utility;

namespace RenmeLix.Scene
{
    public class SetupAdvancedSymbol : System.Windows.Forms.Form
    {
        /// <summary>
        /// Maps the int index returned by cboLayer.Items.Add to the layer shown at that index;
        /// cboLayer_SelectedIndexChanged looks layers up by SelectedIndex, so combo items must keep
        /// the order in which they were added.
        /// </summary>
        private Hashtable _Layers = new Hashtable();
        private IScene _Scene;
        private ISxDocument _Doc;
        /// <summary>
        /// Layer currently chosen in cboLayer; it stays null until a selection is made and is read
        /// by the field previews, ShowCurrentSymbol and Finish.
        /// </summary>
        private IFeatureLayer _Layer;
        private ICVAnalysis _Analysis;
        internal System.Windows.Forms.ComboBox cboField;
        internal System.Windows.Forms.ComboBox cboAngle;
        internal System.Windows.Forms.ColumnHeader colValue;
        internal System.Windows.Forms.ListView lstValues;
        internal ActiproSoftware.Wizard.Wizard wzdSymbol;
        internal ActiproSoftware.Wizard.WizardPage wzdStart;
        internal ActiproSoftware.Wizard.WizardPage wzdModel;
        internal ActiproSoftware.Wizard.WizardPage wzdOrient;
        internal ActiproSoftware.Wizard.WizardPage wzdFinish;
        internal System.Windows.Forms.ComboBox cboLayer;
        internal System.Windows.Forms.Label Label5;
        internal System.Windows.Forms.ListView lstOrientValues;
        internal System.Windows.Forms.ColumnHeader ColumnHeader1;
        internal System.Windows.Forms.Label Label7;
        internal System.Windows.Forms.GroupBox grpOrientType;
        internal System.Windows.Forms.RadioButton rdoArithmetic;
        internal System.Windows.Forms.RadioButton rdoGeographic;
        internal System.Windows.Forms.GroupBox grpOrientField;
        internal System.Windows.Forms.GroupBox grpOrientValues;
        internal System.Windows.Forms.GroupBox grpModelValues;
        internal System.Windows.Forms.Label Label2;
        internal System.Windows.Forms.GroupBox grpModelField;
        internal System.Windows.Forms.Label Label3;
        internal System.Windows.Forms.GroupBox grpLayer;
        internal System.Windows.Forms.Label Label1;
        internal System.Windows.Forms.Label Label4;
        internal System.Windows.Forms.Label Label6;
        internal System.Windows.Forms.Label Label8;
        internal System.Windows.Forms.Label Label13;
        internal System.Windows.Forms.Label lblLayer;
        internal System.Windows.Forms.Label lblModelField;
        internal System.Windows.Forms.Label lblOrientField;
        internal System.Windows.Forms.Label lblOrientType;
        internal NumericUpDown udSize;
        internal Label Label9;
        internal Button btnHelp;

        /// <summary>
        /// Required designer variable.
        /// </summary>
        private System.ComponentModel.IContainer components = null;

        public SetupAdvancedSymbol(ICVAnalysis analysis)
        {
            _Analysis = analysis;
            // A direct cast, so a document that is not an ISxDocument throws InvalidCastException
            // here before the form is built.
            _Doc = (ISxDocument)analysis.Document.Document;
            _Scene = _Doc.Scene;
            //
            // Required for Windows Form Designer support
            //
            InitializeComponent();

            this.Icon = Resources.LoadIcon("CV.ico");

            // Handlers are attached after InitializeComponent because the controls do not exist
            // before it runs; attaching here also means the designer's initial Checked state
            // raises no handler.
            cboLayer.SelectedIndexChanged += new System.EventHandler(cboLayer_SelectedIndexChanged);
            cboField.SelectedIndexChanged += new System.EventHandler(cboField_SelectedIndexChanged);
            cboAngle.SelectedIndexChanged += new System.EventHandler(cboAngle_SelectedIndexChanged);

            lstValues.SizeChanged += new System.EventHandler(lstValues_SizeChanged);
            wzdSymbol.FinishButtonClick += new System.EventHandler(wzdSymbol_FinishButtonClick);
            wzdSymbol.CancelButtonClick += new System.EventHandler(wzdSymbol_CancelButtonClick);
            rdoArithmetic.CheckedChanged += new System.EventHandler(rdoArithmetic_CheckedChanged);
            rdoGeographic.CheckedChanged += new System.EventHandler(rdoGeographic_CheckedChanged);

            this.wzdStart.NextButtonClick += new ActiproSoftware.Wizard.WizardPageCancelEventHandler(this.wzdStart_NextButtonClick);
            this.btnHelp.Click += new System.EventHandler(this.btnHelp_Click);
        }

        /// <summary>
        /// Clean up any resources being used.
        /// </summary>
        protected override void Dispose(bool disposing)
        {
            if (disposing)
            {
                if (components != null)
                {
                    components.Dispose();
                }
            }
            base.Dispose(disposing);
        }

        #region Windows Form Designer generated code
        /// <summary>
        /// Required method for Designer support - do not modify
        /// the contents of this method with the code editor.
        /// </summary>
        private void InitializeComponent()
        {
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(SetupAdvancedSymbol));
            this.cboField = new System.Windows.Forms.ComboBox();
            this.cboAngle = new System.Windows.Forms.ComboBox();
            this.lstValues = new System.Windows.Forms.ListView();
            this.colValue = new System.Windows.Forms.ColumnHeader();
            this.wzdSymbol = new ActiproSoftware.Wizard.Wizard();
            this.btnHelp = new System.Windows.Forms.Button();
            this.wzdStart = new ActiproSoftware.Wizard.WizardPage();
            this.grpLayer = new System.Windows.Forms.GroupBox();
            this.cboLayer = new System.Windows.Forms.ComboBox();
            this.Label3 = new System.Windows.Forms.Label();
            this.Label5 = new System.Windows.Forms.Label();
            this.wzdModel = new ActiproSoftware.Wizard.WizardPage();
            this.Label2 = new System.Windows.Forms.Label();
            this.grpModelValues = new System.Windows.Forms.GroupBox();
            this.grpModelField = new System.Windows.Forms.GroupBox();
            this.wzdOrient = new ActiproSoftware.Wizard.WizardPage();
            this.grpOrientValues = new System.Windows.Forms.GroupBox();
            this.lstOrientValues = new System.Windows.Forms.ListView();
            this.ColumnHeader1 = new System.Windows.Forms.ColumnHeader();
            this.grpOrientField = new System.Windows.Forms.GroupBox();
            this.Label7 = new System.Windows.Forms.Label();
            this.grpOrientType = new System.Windows.Forms.GroupBox();
            this.rdoArithmetic = new System.Windows.Forms.RadioButton();
            this.rdoGeographic = new System.Windows.Forms.RadioButton();
            this.wzdFinish = new ActiproSoftware.Wizard.WizardPage();
            this.Label9 = new System.Windows.Forms.Label();
            this.udSize = new System.Windows.Forms.NumericUpDown();
            this.Label13 = new System.Windows.Forms.Label();
            this.lblOrientType = new System.Windows.Forms.Label();
            this.lblOrientField = new System.Windows.Forms.Label();
            this.lblModelField = new System.Windows.Forms.Label();
            this.lblLayer = new System.Windows.Forms.Label();
            this.Label8 = new System.Windows.Forms.Label();
            this.Label6 = new System.Windows.Forms.Label();
            this.Label4 = new System.Windows.Forms.Label();
            this.Label1 = new System.Windows.Forms.Label();
            this.wzdSymbol.SuspendLayout();
            this.wzdStart.SuspendLayout();
            this.grpLayer.SuspendLayout();
            this.wzdModel.SuspendLayout();
            this.grpModelValues.SuspendLayout();
            this.grpModelField.SuspendLayout();
            this.wzdOrient.SuspendLayout();
            this.grpOrientValues.SuspendLayout();
            this.grpOrientField.SuspendLayout();
            this.grpOrientType.SuspendLayout();
            this.wzdFinish.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.udSize)).BeginInit();
            this.SuspendLayout();
            // 
            // cboField
            // 
            this.cboField.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.cboField.Location = new System.Drawing.Point(8, 16);
            this.cboField.Name = "cboField";
            this.cboField.Size = new System.Drawing.Size(272, 21);
            this.cboField.TabIndex = 3;
            // 
            // cboAngle
            // 
            this.cboAngle.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.cboAngle.Location = new System.Drawing.Point(8, 16);
            this.cboAngle.Name = "cboAngle";
            this.cboAngle.Size = new System.Drawing.Size(272, 21);
            this.cboAngle.TabIndex = 5;
            // 
            // lstValues
            // 
            this.lstValues.BackColor = System.Drawing.SystemColors.Control;
            this.lstValues.Columns.AddRange(new System.Windows.Forms.ColumnHeader[] {
            this.colValue});
            this.lstValues.HeaderStyle = System.Windows.Forms.ColumnHeaderStyle.Nonclickable;
            this.lstValues.Location = new System.Drawing.Point(4, 16);
            this.lstValues.MultiSelect = false;
            this.lstValues.Name = "lstValues";
            this.lstValues.Size = new System.Drawing.Size(480, 132);
            this.lstValues.TabIndex = 10;
            this.lstValues.UseCompatibleStateImageBehavior = false;
            this.lstValues.View = System.Windows.Forms.View.Details;
            // 
            // colValue
            // 
            this.colValue.Text = "Value";
            this.colValue.Width = 454;
            // 
            // wzdSymbol
            // 
            this.wzdSymbol.BackButtonBackColor = System.Drawing.SystemColors.Control;
            this.wzdSymbol.ButtonFlatStyle = System.Windows.Forms.FlatStyle.System;
            this.wzdSymbol.CancelButtonBackColor = System.Drawing.SystemColors.Control;
            this.wzdSymbol.CausesValidation = false;
            this.wzdSymbol.Controls.Add(this.btnHelp);
            this.wzdSymbol.Controls.Add(this.wzdStart);
            this.wzdSymbol.Controls.Add(this.wzdModel);
            this.wzdSymbol.Controls.Add(this.wzdOrient);
            this.wzdSymbol.Controls.Add(this.wzdFinish);
            this.wzdSymbol.Dock = System.Windows.Forms.DockStyle.Fill;
            this.wzdSymbol.FinishButtonBackColor = System.Drawing.SystemColors.Control;
            this.wzdSymbol.HeaderImage = ((System.Drawing.Image)(resources.GetObject("wzdSymbol.HeaderImage")));
            this.wzdSymbol.HelpButtonBackColor = System.Drawing.SystemColors.Control;
            this.wzdSymbol.Location = new System.Drawing.Point(0, 0);
            this.wzdSymbol.Name = "wzdSymbol";
            this.wzdSymbol.NextButtonBackColor = System.Drawing.SystemColors.Control;
            this.wzdSymbol.PageCaptionFont = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.wzdSymbol.Pages.AddRange(new ActiproSoftware.Wizard.WizardPage[] {
            this.wzdStart,
            this.wzdModel,
            this.wzdOrient,
            this.wzdFinish});
            this.wzdSymbol.Size = new System.Drawing.Size(536, 390);
            this.wzdSymbol.TabIndex = 11;
            // 
            // btnHelp
            // 
            this.btnHelp.Image = ((System.Drawing.Image)(resources.GetObject("btnHelp.Image")));
            this.btnHelp.Location = new System.Drawing.Point(8, 356);
            this.btnHelp.Name = "btnHelp";
            this.btnHelp.Size = new System.Drawing.Size(28, 28);
            this.btnHelp.TabIndex = 17;
            // 
            // wzdStart
            // 
            this.wzdStart.Controls.Add(this.grpLayer);
            this.wzdStart.Controls.Add(this.Label3);
            this.wzdStart.Controls.Add(this.Label5);
            this.wzdStart.HelpButtonVisible = false;
            this.wzdStart.Location = new System.Drawing.Point(17, 76);
            this.wzdStart.Name = "wzdStart";
            this.wzdStart.PageCaption = "Welcome to the 3D Symbology Wizard";
            this.wzdStart.PageDescription = "";
            this.wzdStart.Size = new System.Drawing.Size(502, 259);
            this.wzdStart.TabIndex = 13;
            // 
            // grpLayer
            // 
            this.grpLayer.Controls.Add(this.cboLayer);
            this.grpLayer.Location = new System.Drawing.Point(8, 108);
            this.grpLayer.Name = "grpLayer";
            this.grpLayer.Size = new System.Drawing.Size(284, 44);
            this.grpLayer.TabIndex = 4;
            this.grpLayer.TabStop = false;
            this.grpLayer.Text = "Layer";
            // 
            // cboLayer
            // 
            this.cboLayer.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.cboLayer.ItemHeight = 13;
            this.cboLayer.Location = new System.Drawing.Point(4, 16);
            this.cboLayer.Name = "cboLayer";
            this.cboLayer.Size = new System.Drawing.Size(272, 21);
            this.cboLayer.TabIndex = 0;
            // 
            // Label3
            // 
            this.Label3.Location = new System.Drawing.Point(8, 84);
            this.Label3.Name = "Label3";
            this.Label3.Size = new System.Drawing.Size(488, 20);
            this.Label3.TabIndex = 3;
            this.Label3.Text = "First, select the feature layer whose symbology you want to change.";
            // 
            // Label5
            // 
            this.Label5.Location = new System.Drawing.Point(8, 4);
            this.Label5.Name = "Label5";
            this.Label5.Size = new System.Drawing.Size(488, 40);
            this.Label5.TabIndex = 2;
            this.Label5.Text = "This wizard will set up the symbology for a layer with attributes that contain mo" +
                "del file locations and feature orientations.";
            // 
            // wzdModel
            // 
            this.wzdModel.Controls.Add(this.Label2);
            this.wzdModel.Controls.Add(this.grpModelValues);
            this.wzdModel.Controls.Add(this.grpModelField);
            this.wzdModel.HelpButtonVisible = false;
            this.wzdModel.Location = new System.Drawing.Point(17, 76);
            this.wzdModel.Name = "wzdModel";
            this.wzdModel.PageCaption = "Model File Attribute";
            this.wzdModel.PageDescription = "";
            this.wzdModel.Size = new System.Drawing.Size(502, 259);
            this.wzdModel.TabIndex = 14;
            // 
            // Label2
            // 
            this.Label2.Location = new System.Drawing.Point(8, 4);
            this.Label2.Name = "Label2";
            this.Label2.Size = new System.Drawing.Size(488, 40);
            this.Label2.TabIndex = 21;
            this.Label2.Text = "Select the attribute that contains the model file for each feature.  If the layer" +
                " does not have a model file attribute, select (none).";
            // 
            // grpModelValues
            // 
            this.grpModelValues.Controls.Add(this.lstValues);
            this.grpModelValues.Location = new System.Drawing.Point(8, 104);
            this.grpModelValues.Name = "grpModelValues";
            this.grpModelValues.Size = new System.Drawing.Size(488, 152);
            this.grpModelValues.TabIndex = 12;
            this.grpModelValues.TabStop = false;
            this.grpModelValues.Text = "Preview of Attribute Values";
            // 
            // grpModelField
            // 
            this.grpModelField.Controls.Add(this.cboField);
            this.grpModelField.Location = new System.Drawing.Point(8, 52);
            this.grpModelField.Name = "grpModelField";
            this.grpModelField.Size = new System.Drawing.Size(284, 44);
            this.grpModelField.TabIndex = 11;
            this.grpModelField.TabStop = false;
            this.grpModelField.Text = "Model File Attribute";
            // 
            // wzdOrient
            // 
            this.wzdOrient.Controls.Add(this.grpOrientValues);
            this.wzdOrient.Controls.Add(this.grpOrientField);
            this.wzdOrient.Controls.Add(this.Label7);
            this.wzdOrient.Controls.Add(this.grpOrientType);
            this.wzdOrient.HelpButtonVisible = false;
            this.wzdOrient.Location = new System.Drawing.Point(17, 76);
            this.wzdOrient.Name = "wzdOrient";
            this.wzdOrient.PageCaption = "Orientation Attribute";
            this.wzdOrient.PageDescription = "";
            this.wzdOrient.Size = new System.Drawing.Size(502, 259);
            this.wzdOrient.TabIndex = 15;
            // 
            // grpOrientValues
            // 
            this.grpOrientValues.Controls.Add(this.lstOrientValues);
            this.grpOrientValues.Location = new System.Drawing.Point(304, 52);
            this.grpOrientValues.Name = "grpOrientValues";
            this.grpOrientValues.Size = new System.Drawing.Size(192, 204);
            this.grpOrientValues.TabIndex = 23;
            this.grpOrientValues.TabStop = false;
            this.grpOrientValues.Text = "Preview of Field Values";
            // 
            // lstOrientValues
            // 
            this.lstOrientValues.BackColor = System.Drawing.SystemColors.Control;
            this.lstOrientValues.Columns.AddRange(new System.Windows.Forms.ColumnHeader[] {
            this.ColumnHeader1});
            this.lstOrientValues.FullRowSelect = true;
            this.lstOrientValues.HeaderStyle = System.Windows.Forms.ColumnHeaderStyle.None;
            this.lstOrientValues.Location = new System.Drawing.Point(4, 16);
            this.lstOrientValues.MultiSelect = false;
            this.lstOrientValues.Name = "lstOrientValues";
            this.lstOrientValues.Size = new System.Drawing.Size(184, 180);
            this.lstOrientValues.TabIndex = 11;
            this.lstOrientValues.UseCompatibleStateImageBehavior = false;
            this.lstOrientValues.View = System.Windows.Forms.View.Details;
            // 
            // ColumnHeader1
            // 
            this.ColumnHeader1.Text = "Value";
            this.ColumnHeader1.Width = 162;
            // 
            // grpOrientField
            // 
            this.grpOrientField.Controls.Add(this.cboAngle);
            this.grpOrientField.Location = new System.Drawing.Point(8, 52);
            this.grpOrientField.Name = "grpOrientField";
            this.grpOrientField.Size = new System.Drawing.Size(284, 44);
            this.grpOrientField.TabIndex = 22;
            this.grpOrientField.TabStop = false;
            this.grpOrientField.Text = "Orientation Attribute";
            // 
            // Label7
            // 
            this.Label7.Location = new System.Drawing.Point(8, 4);
            this.Label7.Name = "Label7";
            this.Label7.Size = new System.Drawing.Size(488, 40);
            this.Label7.TabIndex = 20;
            this.Label7.Text = "Select the attribute that contains orientation information for each feature.  The" +
                " orientation value must be in degrees.  If the layer does not have an orientation" +
                " attribute, select (none).";
            // 
            // grpOrientType
            // 
            this.grpOrientType.Controls.Add(this.rdoArithmetic);
            this.grpOrientType.Controls.Add(this.rdoGeographic);
            this.grpOrientType.Location = new System.Drawing.Point(8, 104);
            this.grpOrientType.Name = "grpOrientType";
            this.grpOrientType.Size = new System.Drawing.Size(284, 108);
            this.grpOrientType.TabIndex = 21;
            this.grpOrientType.TabStop = false;
            this.grpOrientType.Text = "Orientation Type";
            // 
            // rdoArithmetic
            // 
            this.rdoArithmetic.Location = new System.Drawing.Point(8, 60);
            this.rdoArithmetic.Name = "rdoArithmetic";
            this.rdoArithmetic.Size = new System.Drawing.Size(268, 44);
            this.rdoArithmetic.TabIndex = 21;
            this.rdoArithmetic.Text = "Arithmetic: Counter-clockwise rotation with 0 degrees at the positive x-axis.";
            // 
            // rdoGeographic
            // 
            this.rdoGeographic.Checked = true;
            this.rdoGeographic.Location = new System.Drawing.Point(8, 16);
            this.rdoGeographic.Name = "rdoGeographic";
            this.rdoGeographic.Size = new System.Drawing.Size(268, 44);
            this.rdoGeographic.TabIndex = 20;
            this.rdoGeographic.TabStop = true;
            this.rdoGeographic.Text = "Geographic: Clockwise rotation with 0 degrees at the positive y-axis.";
            // 
            // wzdFinish
            // 
            this.wzdFinish.Controls.Add(this.Label9);
            this.wzdFinish.Controls.Add(this.udSize);
            this.wzdFinish.Controls.Add(this.Label13);
            this.wzdFinish.Controls.Add(this.lblOrientType);
            this.wzdFinish.Controls.Add(this.lblOrientField);
            this.wzdFinish.Controls.Add(this.lblModelField);
            this.wzdFinish.Controls.Add(this.lblLayer);
            this.wzdFinish.Controls.Add(this.Label8);
            this.wzdFinish.Controls.Add(this.Label6);
            this.wzdFinish.Controls.Add(this.Label4);
            this.wzdFinish.Controls.Add(this.Label1);
            this.wzdFinish.HelpButtonVisible = false;
            this.wzdFinish.Location = new System.Drawing.Point(17, 76);
            this.wzdFinish.Name = "wzdFinish";
            this.wzdFinish.NextButtonVisible = false;
            this.wzdFinish.PageCaption = "Confirm Settings";
            this.wzdFinish.PageDescription = "";
            this.wzdFinish.Size = new System.Drawing.Size(502, 259);
            this.wzdFinish.TabIndex = 16;
            // 
            // Label9
            // 
            this.Label9.Location = new System.Drawing.Point(16, 44);
            this.Label9.Name = "Label9";
            this.Label9.Size = new System.Drawing.Size(100, 20);
            this.Label9.TabIndex = 10;
            this.Label9.Text = "Symbol Size";
            this.Label9.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // udSize
            // 
            this.udSize.Location = new System.Drawing.Point(148, 44);
            this.udSize.Minimum = new decimal(new int[] {
            1,
            0,
            0,
            0});
            this.udSize.Name = "udSize";
            this.udSize.Size = new System.Drawing.Size(88, 20);
            this.udSize.TabIndex = 9;
            this.udSize.Value = new decimal(new int[] {
            8,
            0,
            0,
            0});
            // 
            // Label13
            // 
            this.Label13.Location = new System.Drawing.Point(16, 12);
            this.Label13.Name = "Label13";
            this.Label13.Size = new System.Drawing.Size(480, 23);
            this.Label13.TabIndex = 8;
            this.Label13.Text = "Verify the settings, and click Finish to apply the symbology.";
            // 
            // lblOrientType
            // 
            this.lblOrientType.Location = new System.Drawing.Point(148, 156);
            this.lblOrientType.Name = "lblOrientType";
            this.lblOrientType.Size = new System.Drawing.Size(340, 20);
            this.lblOrientType.TabIndex = 7;
            this.lblOrientType.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // lblOrientField
            // 
            this.lblOrientField.Location = new System.Drawing.Point(148, 128);
            this.lblOrientField.Name = "lblOrientField";
            this.lblOrientField.Size = new System.Drawing.Size(340, 20);
            this.lblOrientField.TabIndex = 6;
            this.lblOrientField.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // lblModelField
            // 
            this.lblModelField.Location = new System.Drawing.Point(148, 100);
            this.lblModelField.Name = "lblModelField";
            this.lblModelField.Size = new System.Drawing.Size(340, 20);
            this.lblModelField.TabIndex = 5;
            this.lblModelField.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // lblLayer
            // 
            this.lblLayer.Location = new System.Drawing.Point(148, 72);
            this.lblLayer.Name = "lblLayer";
            this.lblLayer.Size = new System.Drawing.Size(340, 20);
            this.lblLayer.TabIndex = 4;
            this.lblLayer.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // Label8
            // 
            this.Label8.Location = new System.Drawing.Point(16, 156);
            this.Label8.Name = "Label8";
            this.Label8.Size = new System.Drawing.Size(128, 20);
            this.Label8.TabIndex = 3;
            this.Label8.Text = "Orientation Type";
            this.Label8.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // Label6
            // 
            this.Label6.Location = new System.Drawing.Point(16, 128);
            this.Label6.Name = "Label6";
            this.Label6.Size = new System.Drawing.Size(128, 20);
            this.Label6.TabIndex = 2;
            this.Label6.Text = "Orientation Attribute";
            this.Label6.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // Label4
            // 
            this.Label4.Location = new System.Drawing.Point(16, 100);
            this.Label4.Name = "Label4";
            this.Label4.Size = new System.Drawing.Size(128, 20);
            this.Label4.TabIndex = 1;
            this.Label4.Text = "Model File Attribute";
            this.Label4.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // Label1
            // 
            this.Label1.Location = new System.Drawing.Point(16, 72);
            this.Label1.Name = "Label1";
            this.Label1.Size = new System.Drawing.Size(128, 20);
            this.Label1.TabIndex = 0;
            this.Label1.Text = "Layer";
            this.Label1.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // SetupAdvancedSymbol
            // 
            this.AutoScaleBaseSize = new System.Drawing.Size(5, 13);
            this.ClientSize = new System.Drawing.Size(536, 390);
            this.Controls.Add(this.wzdSymbol);
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.Name = "SetupAdvancedSymbol";
            this.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent;
            this.Text = "3D Symbology Wizard";
            this.wzdSymbol.ResumeLayout(false);
            this.wzdSymbol.PerformLayout();
            this.wzdStart.ResumeLayout(false);
            this.grpLayer.ResumeLayout(false);
            this.wzdModel.ResumeLayout(false);
            this.grpModelValues.ResumeLayout(false);
            this.grpModelField.ResumeLayout(false);
            this.wzdOrient.ResumeLayout(false);
            this.grpOrientValues.ResumeLayout(false);
            this.grpOrientField.ResumeLayout(false);
            this.grpOrientType.ResumeLayout(false);
            this.wzdFinish.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.udSize)).EndInit();
            this.ResumeLayout(false);

        }
        #endregion

        #region Symbol Wizard Functions

        #region Static Symbol Creation Functions

        /// <summary>
        /// Same as the full overload with geographic rotation.
        /// </summary>
        public static void CreateSymbology(ICVAnalysis an, IFeatureLayer layer, String modelfield, double size, String anglefield)
        {
            CreateSymbology(an, layer, modelfield, size, anglefield, esriSymbolRotationType.esriRotateSymbolGeographic);
        }

        /// <summary>
        /// Passes an empty angle field, which makes the full overload skip all rotation setup.
        /// </summary>
        public static void CreateSymbology(ICVAnalysis an, IFeatureLayer layer, String modelfield, double size)
        {
            CreateSymbology(an, layer, modelfield, size, "", esriSymbolRotationType.esriRotateSymbolGeographic);
        }

        /// <summary>
        /// Builds a one-field unique-value renderer on modelfield and gives each distinct value a
        /// 3D marker loaded from the file that value names. A value that fails to load gets a black
        /// circle marker instead, and one message is shown afterwards. The renderer is assigned to
        /// the layer only after every value has been processed.
        /// </summary>
        public static void CreateSymbology(ICVAnalysis an, IFeatureLayer layer, String modelfield, double size, String anglefield, esriSymbolRotationType rotationtype)
        {
            IImport3DFile modelfile = null;
            IGeoFeatureLayer geolayer = null;
            IFeatureRenderer renderer = null;
            IUniqueValueRenderer overridden = null;
            IMarker3DSymbol markersymbol = null;
            Thumbnail thumb = null;
            // Set when any value fell back to the circle marker; it triggers the single warning
            // after the loop.
            bool not = false;
            String cur = null;
            // Lowercased paths that failed to load; a later value equal to one of them ignoring
            // case skips the try body and gets no renderer entry.
            ArrayList invalid = new ArrayList();

            not = false;

            geolayer = (IGeoFeatureLayer)layer;
            modelfile = new Import3DFileClass();

            renderer = new UniqueValueRendererClass();
            overridden = (IUniqueValueRenderer)renderer;
            overridden.FieldCount = 1;
            overridden.set_Field(0, modelfield);
            // Marks field 0 as a string field, matching the string attributes offered by cboField.
            overridden.set_FieldType(0, true);
            // Features whose value has no class get no fallback symbol.
            overridden.UseDefaultSymbol = false;

            // Rotation is applied through the renderer's IRotationRenderer interface only when an
            // angle field is named; null and empty both skip it.
            if (!String.IsNullOrEmpty(anglefield))
            {
                ((IRotationRenderer)renderer).RotationField = anglefield;
                ((IRotationRenderer)renderer).RotationType = rotationtype;
            }

            // List unique values as ArrayList
            foreach (object value in RenmeLix.Analysis.ArcHelper.GetUniqueValues((ITable)layer.FeatureClass, modelfield, -1))
            {
                try
                {
                    cur = Convert.ToString(value);
                    // if it's not in the list of invalid model files, use it
                    if (!invalid.Contains(cur.ToLower()))
                    {
                        // One Import3DFile instance is reused for every value, so its Geometry
                        // must be read before the next CreateFromFile call replaces it.
                        modelfile.CreateFromFile(cur);
                        thumb = new Thumbnail(cur);

                        markersymbol = new Marker3DSymbolClass();
                        markersymbol.Shape = modelfile.Geometry;

                        IMultiPatch multipatch = (IMultiPatch)(modelfile.Geometry);

                        // The thumbnail image is optional; the marker is still added without one.
                        if (thumb.Image != null)
                        {
                            markersymbol.Thumbnail = ImageConverter.GetIPictureFromBitmap(thumb.Image.GetHbitmap());
                        }
                        ((IMarker3DPlacement)markersymbol).Size = size;

                        // The value string is both the class key and the match against feature
                        // attributes, with an empty label.
                        overridden.AddValue(cur, "", (ISymbol)markersymbol);
                        overridden.set_Label(cur, "");
                    }
                }

                catch (Exception)
                {
                    // Any failure while loading or building the marker lands here, and the path is
                    // recorded so case variants are not retried.
                    invalid.Add(cur.ToLower());

                    // Create default symbol
                    ISimpleMarkerSymbol Sym = null;
                    IColor color = null;
                    Sym = new SimpleMarkerSymbolClass();
                    color = new RgbColorClass();
                    // RGB 0 is black.
                    color.RGB = 0;
                    Sym.Color = color;
                    Sym.Style = esriSimpleMarkerStyle.esriSMSCircle;
                    Sym.Size = size;
                    Sym.Outline = false;

                    overridden.AddValue(cur, "", (ISymbol)Sym);
                    overridden.set_Label(cur, "");
                    not = true;
                }
            }

            if (not)
            {
                // Shown once, however many models failed.
                RenmeLix.BasicUI.MessageBox.Show(an.Application.FormsManager.AppWindow,
                    "One or more of the model files could not be loaded.  Some of the features have use a default symbol.",
                    "Create Symbology", MessageBoxButtons.OK, MessageBoxIcon.Asterisk, MessageBoxDefaultButton.Button1,
                    (string)null, 300, true);
            }

            // Assigning the renderer, then refreshing the view and the table of contents and
            // marking the document dirty makes the change visible and saveable.
            geolayer.Renderer = renderer;
            an.Document.RefreshView(geolayer);
            an.Document.RefreshTOC(geolayer);
            an.Document.Dirty = true;
        }

        #endregion

        /// <summary>
        /// List the unique values from the specified field
        /// </summary>
        private void ListValues(ITable layer, string sFieldName, ListView list)
        {
            // Fills the list with the distinct values of one field, read through DataStatistics
            // over a full-table cursor, skipping null and DBNull. It stops after 100 added values;
            // skipped nulls do not count toward that cap. For example, values null, "a" and "b"
            // give two rows.
            ICursor cursor = null;
            IQueryFilter query = null;
            object value = null;
            System.Collections.IEnumerator iEnum = null;
            int iValues = 0;

            query = new QueryFilterClass();
            query.WhereClause = "";
            query.SubFields = "*";

            // Recycling cursor; DataStatistics consumes it once through UniqueValues.
            cursor = layer.Search(query, true);

            IDataStatistics stats = new DataStatisticsClass();
            stats.Cursor = cursor;
            stats.Field = sFieldName;

            // The old preview is cleared first, so each call replaces rather than appends.
            list.Items.Clear();
            list.SuspendLayout();

            iEnum = stats.UniqueValues;

            iValues = 0;
            while (iEnum.MoveNext() &&
                iValues < 100)
            {
                value = iEnum.Current;

                if (value != null &&
                    !Convert.IsDBNull(value))
                {
                    list.Items.Add(value.ToString());
                    iValues++;
                }
            }

            list.ResumeLayout();
        }

        /// <summary>
        /// list all of the layers in the map
        /// </summary>
        private void ListLayers(IScene scene)
        {
            ArrayList layers = null;

            // The map and the combo are rebuilt together so their indices stay aligned.
            _Layers.Clear();

            layers = ArcHelper.GetFeatureLayers((IBasicMap)scene);

            cboLayer.Items.Clear();
            foreach (ILayer l in layers)
            {
                // The index returned by Add becomes the key used when the selection changes.
                _Layers[cboLayer.Items.Add(l.Name)] = l;
            }

            cboField.Items.Clear();
            if (cboLayer.Items.Count > 0)
            {
                // Setting the index raises cboLayer_SelectedIndexChanged, which sets _Layer and
                // fills the field combos; with no layers nothing is selected and _Layer stays
                // null.
                cboLayer.SelectedIndex = 0;
            }
        }

        /// <summary>
        /// list all of the fields in the layer
        /// </summary>
        private void ListFields(ITable layer)
        {
            // Rebuilds both field combos. String fields go to the model combo and small-integer,
            // integer, single and double fields go to the angle combo; all other field types are
            // left out.
            IField field = null;
            int ii = 0;

            cboField.Items.Clear();
            // Index 0 is always "(none)", which is why the handlers and Finish treat only indices
            // above 0 as real fields.
            cboField.Items.Add("(none)");

            cboAngle.Items.Clear();
            cboAngle.Items.Add("(none)");

            for (ii = 0; ii < layer.Fields.FieldCount; ii++)
            {
                field = layer.Fields.get_Field(ii);

                switch (field.Type)
                {
                    case esriFieldType.esriFieldTypeString:
                        cboField.Items.Add(new ObjectComboItem(field.AliasName, field.Name));
                        break;

                    case esriFieldType.esriFieldTypeSmallInteger:
                    case esriFieldType.esriFieldTypeInteger:
                    case esriFieldType.esriFieldTypeSingle:
                    case esriFieldType.esriFieldTypeDouble:
                        cboAngle.Items.Add(new ObjectComboItem(field.AliasName, field.Name));
                        break;
                }
            }
            // Selecting "(none)" raises the handlers, which then only copy the text to the summary
            // labels.
            cboField.SelectedIndex = 0;
            cboAngle.SelectedIndex = 0;
        }

        /// <summary>
        /// If the layer already uses a unique-value renderer, selects its value field and rotation
        /// field in the combos and sets the orientation radio buttons from its rotation type.
        /// </summary>
        private void ShowCurrentSymbol(IFeatureLayer layer)
        {
            try
            {
                if (layer is IGeoFeatureLayer)
                {
                    IFeatureRenderer renderer = null;
                    renderer = ((IGeoFeatureLayer)layer).Renderer;
                    if (renderer is IUniqueValueRenderer)
                    {
                        IUniqueValueRenderer unirend = (IUniqueValueRenderer)renderer;
                        IRotationRenderer rotrend;
                        int fieldnum;

                        fieldnum = layer.FeatureClass.Fields.FindFieldByAliasName(unirend.get_Field(0));
                        // Setting Text on these drop-down-list combos selects the item with that
                        // display text, which raises the field handlers and refreshes the previews
                        // and summary labels.
                        cboField.Text = layer.FeatureClass.Fields.get_Field(fieldnum).AliasName;

                        rotrend = (IRotationRenderer)renderer;

                        fieldnum = layer.FeatureClass.Fields.FindFieldByAliasName(rotrend.RotationField);
                        cboAngle.Text = layer.FeatureClass.Fields.get_Field(fieldnum).AliasName;

                        if (rotrend.RotationType == esriSymbolRotationType.esriRotateSymbolArithmetic)
                        {
                            rdoArithmetic.Checked = true;
                        }
                        else if (rotrend.RotationType == esriSymbolRotationType.esriRotateSymbolGeographic)
                        {
                            rdoArithmetic.Checked = false;
                        }
                        // The geographic button always ends up opposite the arithmetic one; any
                        // other rotation type leaves the current arithmetic state unchanged.
                        rdoGeographic.Checked = !rdoArithmetic.Checked;
                    }
                }
            }
            catch (Exception) { }
        }
        #endregion

        #region Event Handlers
        protected override void OnLoad(EventArgs e)
        {
            base.OnLoad(e);
            // The layer list is filled on load, which cascades through the selection handlers to
            // fill the field combos.
            ListLayers(_Scene);
        }

        private void cboLayer_SelectedIndexChanged(object sender, EventArgs e)
        {
            // if we're changing layers
            if (cboLayer.SelectedIndex >= 0)
            {
                // List fields
                _Layer = (IFeatureLayer)_Layers[cboLayer.SelectedIndex];
                ListFields((ITable)_Layer);
            }

            lblLayer.Text = cboLayer.Text;
        }

        private void cboField_SelectedIndexChanged(object sender, EventArgs e)
        {
            // Index 0 is "(none)", so only real fields are previewed; the summary label still
            // shows "(none)" when it is chosen.
            if (cboField.SelectedIndex > 0)
            {
                string field = null;
                field = Convert.ToString(((ObjectComboItem)cboField.SelectedItem).Object);
                ListValues((ITable)_Layer, field, lstValues);
            }

            lblModelField.Text = cboField.Text;
        }

        private void cboAngle_SelectedIndexChanged(object sender, EventArgs e)
        {
            if (cboAngle.SelectedIndex > 0)
            {
                string field = null;
                field = Convert.ToString(((ObjectComboItem)cboAngle.SelectedItem).Object);
                ListValues((ITable)_Layer, field, lstOrientValues);
            }
            lblOrientField.Text = cboAngle.Text;
        }

        private void lstValues_SizeChanged(object sender, EventArgs e)
        {
            if (lstValues.Columns.Count > 0)
            {
                // Keeps the single column 20 pixels narrower than the list.
                lstValues.Columns[0].Width = lstValues.Width - 20;
            }
        }

        /// <summary>
        /// Collects the wizard's choices and applies them through CreateSymbology. Rotation is set
        /// only when an orientation field is chosen, and with "(none)" as the model field the layer
        /// is left unchanged. The dialog closes with OK even when applying fails, after the error
        /// has been shown.
        /// </summary>
        private void wzdSymbol_FinishButtonClick(object sender, EventArgs e)
        {
            string strModel = null;
            string strAngle = null;
            double size = 0;
            esriSymbolRotationType rottype = esriSymbolRotationType.esriRotateSymbolGeographic;

            if (cboAngle.SelectedIndex > 0)
            {
                strAngle = Convert.ToString(((ObjectComboItem)cboAngle.SelectedItem).Object);

                if (rdoArithmetic.Checked)
                {
                    rottype = esriSymbolRotationType.esriRotateSymbolArithmetic;
                }
                else
                {
                    rottype = esriSymbolRotationType.esriRotateSymbolGeographic;
                }
            }

            // udSize has a minimum of 1 and a default of 8.
            size = Convert.ToDouble(udSize.Value);

            try
            {

                Cursor.Current = Cursors.WaitCursor;

                if (cboField.SelectedIndex > 0)
                {
                    strModel = Convert.ToString(((ObjectComboItem)cboField.SelectedItem).Object);
                    CreateSymbology(_Analysis, _Layer, strModel, size, strAngle, rottype);
                }

                Cursor.Current = Cursors.Default;
            }
            catch (Exception ex)
            {
                Cursor.Current = Cursors.Default;
                Util.ShowError(ex);
            }

            // Reached on both success and failure, so callers cannot tell from the result whether
            // symbology was applied.
            DialogResult = System.Windows.Forms.DialogResult.OK;
            Close();
        }

        private void wzdSymbol_CancelButtonClick(object sender, System.EventArgs e)
        {
            DialogResult = System.Windows.Forms.DialogResult.Cancel;
            Close();
        }

        private void rdoArithmetic_CheckedChanged(object sender, System.EventArgs e)
        {
            if (rdoArithmetic.Checked)
            {
                lblOrientType.Text = "Arithmetic";
            }
        }

        private void rdoGeographic_CheckedChanged(object sender, System.EventArgs e)
        {
            if (rdoGeographic.Checked)
            {
                lblOrientType.Text = "Geographic";
            }
        }
        #endregion

        /// <summary>
        /// Runs as the user leaves the first page, so the later pages start from the chosen layer's
        /// current renderer settings.
        /// </summary>
        private void wzdStart_NextButtonClick(object sender, ActiproSoftware.Wizard.WizardPageCancelEventArgs e)
        {
            this.ShowCurrentSymbol(_Layer);
        }

        private void btnHelp_Click(object sender, EventArgs e)
        {
            CVHtmlHelper.DisplayTopic(@"3D\ArcScene\Working_with_the_3D_Symbology_Wizard_in_ArcScene.htm");
        }
    }
}
