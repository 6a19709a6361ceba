/*
 * Imports styles into a destination layer through a three-page wizard: settings, field matching,
 * then choosing the styles. The static Show overloads build the dialog from a DataTable, from a
 * file the user picks, or from a file name. They return the checked styles only when Finish
 * succeeds. OnLoad loads either an XML style file, which skips straight to field matching, or a
 * CSV file turned into a DataTable. That table is reshaped into a preview table whose column 0
 * holds style names, then into a StyleCollection. Field renaming by the user's matches comes next,
 * and the final check list ends in name validation.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.ComponentModel;
using System.Data;
using System.Drawing;
using System.Runtime;
using System.Text;
using System.Windows.Forms;
using ActiproSoftware.Wizard;

using ESRI.ArcGIS;
using ESRI.ArcGIS.Geometry;
using RenmeLix.Analysis;
using RenmeLix.AnalysisUI;
using RenmeLix.BasicUI;
using RenmeLix.Utility;
using MessageBox = RenmeLix.BasicUI.MessageBox;
using MessageBoxButtons = System.Windows.Forms.MessageBoxButtons;
using MessageBoxIcon = System.Windows.Forms.MessageBoxIcon;

namespace RenmeLix.Sketch
{
    /// <summary>
    /// Summary description for StyleImportDialog.
    /// </summary>
    public class StyleImportDialog : System.Windows.Forms.Form
    {
        private ActiproSoftware.Wizard.Wizard wzdImport;
        private ActiproSoftware.Wizard.WizardPage wzdSettings;
        private ActiproSoftware.Wizard.WizardPage wzdFinish;
        private System.Windows.Forms.DataGrid dgPreview;
        private System.Windows.Forms.CheckBox chkFirstRowContainsField;
        private System.Windows.Forms.GroupBox groupBox1;
        private System.Windows.Forms.RadioButton rdoNamesInColumn;
        private System.Windows.Forms.RadioButton rdoManualNames;
        private System.Windows.Forms.Label label1;
        private System.Windows.Forms.ComboBox cboStyleNameColumn;
        private ActiproSoftware.Wizard.WizardPage wzdStyles;
        private System.Windows.Forms.Label label2;
        private RenmeLix.Sketch.StyleListView lstAllStyles;
        private ActiproSoftware.Wizard.WizardPage wzdFields;

        private System.ComponentModel.Container components;
        /// <summary>
        /// Rows as read from the CSV file or passed in. When the first row holds headings, it is
        /// still stored here as a data row.
        /// </summary>
        private DataTable _Data;
        /// <summary>
        /// Detected type per column of _Data, keyed by its column name, or the types stored in a
        /// style file.
        /// </summary>
        private Dictionary<string, FieldType> _FileFieldTypes;
        /// <summary>
        /// Reshaped copy of _Data built by CreatePreviewTable. Column 0 is the style name and
        /// columns 1..n mirror the source columns; it feeds both the preview grid and
        /// MakeStyleCollection.
        /// </summary>
        private DataTable _Preview;
        /// <summary>
        /// Styles with their source field names. Kept unrenamed so that each pass through the field
        /// page can clone and rename afresh.
        /// </summary>
        private StyleCollection _FileStyles;
        /// <summary>
        /// Clone of _FileStyles after RenameFields applied the user's field matches; shown on the
        /// styles page.
        /// </summary>
        private StyleCollection _MatchedStyles;
        /// <summary>
        /// Only the styles checked on the last page; this is what Styles returns.
        /// </summary>
        private StyleCollection _ImportStyles;
        /// <summary>
        /// Types keyed by style field name, used by the match grid's combo column to offer suitable
        /// layer fields.
        /// </summary>
        private Dictionary<string, FieldType> _StyleFieldTypes;
        private string _FileName;
        private System.Windows.Forms.DataGrid dgFieldMatch;
        private ICVLayer _DestLayer;
        /// <summary>
        /// One entry per style field. It survives Back/Next so earlier choices are kept, and
        /// ListImportFields creates it lazily.
        /// </summary>
        private FieldMatchItemCollection _FieldMatch;
        private const string _NoImportValue = "(do not import)";
        private const string _NewFieldValue = "(create new field)";
        /// <summary>
        /// Set while ListColumns refills the combo so that each index change does not rebuild the
        /// preview; the caller rebuilds it once afterwards.
        /// </summary>
        private bool _IgnoreColumnCombo;
        /// <summary>
        /// Becomes true at the end of OnLoad; the checkbox handler ignores events raised earlier,
        /// such as those from the ShowFirstRowFieldNamesCheckbox setter, when no field types exist
        /// yet.
        /// </summary>
        private bool _Loaded;
        private System.Windows.Forms.Label lblMatchFields;

        /// <summary>
        /// Runs the wizard over data already loaded into a table, so OnLoad skips file reading.
        /// Returns null when the user cancels or an exception reaches this method, which reports it
        /// as a critical error.
        /// </summary>
        public static StyleCollection Show(IWin32Window owner, ICVLayer destLayer, DataTable data, bool showFirstRowFieldNamesBox)
        {
            StyleCollection result = null;

            StyleImportDialog dialog = new StyleImportDialog();
            dialog.Data = data;
            dialog.DestinationLayer = destLayer;
            // False hides and unchecks the box, so the table's own column names become the field
            // names.
            dialog.ShowFirstRowFieldNamesCheckbox = showFirstRowFieldNamesBox;

            try
            {
                if (dialog.ShowDialog(owner) == DialogResult.OK)
                {
                    result = dialog.Styles;
                }
            }
            catch(Exception e)
            {
                CVError.ShowError(owner, "Error: " + e.Message, e, ecv_ErrorLevel.Critical);
            }
            dialog.Dispose();
            return result;
        }

        /// <summary>
        /// Asks for a file, then hands it to the file-name overload. Returns null if the user
        /// cancels the picker or an exception is caught here.
        /// </summary>
        public static StyleCollection Show(IWin32Window owner, ICVLayer destLayer)
        {
            OpenFileDialog openFile = new OpenFileDialog();
            openFile.Filter = "Scenario 360 Style Files (*.s3s)|*.s3s|Comma-Delimited Text Files (*.csv)|*.csv|All Files (*.*)|*.*";
            openFile.Title = "Select File to Import";
            openFile.Multiselect = false;
            try
            {
                if (openFile.ShowDialog(owner) == DialogResult.OK)
                {
                    return Show(owner, destLayer, openFile.FileName);
                }
            }
            catch (Exception e)
            {
                CVError.ShowError(owner, "Error: " + e.Message, e, ecv_ErrorLevel.Critical);
            }

            openFile.Dispose();
            return null;
        }

        /// <summary>
        /// OnLoad reads the file named here, since no table is set. The dialog is disposed after
        /// the result is read, so the returned collection is the only thing that outlives it.
        /// </summary>
        public static StyleCollection Show(IWin32Window owner, ICVLayer destLayer, string importFileName)
        {
            StyleCollection result = null;

            StyleImportDialog dialog = new StyleImportDialog();
            dialog.ImportFileName = importFileName;
            dialog.DestinationLayer = destLayer;
            try
            {
                if (dialog.ShowDialog(owner) == DialogResult.OK)
                {
                    result = dialog.Styles;
                }
            }
            catch (Exception e)
            {
                CVError.ShowError(owner, "Error: " + e.Message, e, ecv_ErrorLevel.Critical);
            }

            dialog.Dispose();
            return result;
        }

		public StyleImportDialog()
		{
			//
			// Required for Windows Form Designer support
			//
			InitializeComponent();
		}

		/// <summary>
		/// Clean up any resources being used.
		/// </summary>
		protected override void Dispose( bool disposing )
		{
			// Only a managed dispose releases the designer's component container; the base class
			// handles the form itself in both cases.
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
            System.Resources.ResourceManager resources = new System.Resources.ResourceManager(typeof(StyleImportDialog));
            this.wzdImport = new ActiproSoftware.Wizard.Wizard();
            this.wzdSettings = new ActiproSoftware.Wizard.WizardPage();
            this.groupBox1 = new System.Windows.Forms.GroupBox();
            this.label1 = new System.Windows.Forms.Label();
            this.cboStyleNameColumn = new System.Windows.Forms.ComboBox();
            this.rdoManualNames = new System.Windows.Forms.RadioButton();
            this.rdoNamesInColumn = new System.Windows.Forms.RadioButton();
            this.chkFirstRowContainsField = new System.Windows.Forms.CheckBox();
            this.dgPreview = new System.Windows.Forms.DataGrid();
            this.wzdFields = new ActiproSoftware.Wizard.WizardPage();
            this.lblMatchFields = new System.Windows.Forms.Label();
            this.dgFieldMatch = new System.Windows.Forms.DataGrid();
            this.wzdStyles = new ActiproSoftware.Wizard.WizardPage();
            this.lstAllStyles = new RenmeLix.Sketch.StyleListView();
            this.label2 = new System.Windows.Forms.Label();
            this.wzdFinish = new ActiproSoftware.Wizard.WizardPage();
            this.wzdImport.SuspendLayout();
            this.wzdSettings.SuspendLayout();
            this.groupBox1.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.dgPreview)).BeginInit();
            this.wzdFields.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.dgFieldMatch)).BeginInit();
            this.wzdStyles.SuspendLayout();
            this.SuspendLayout();
            // 
            // wzdImport
            // 
            this.wzdImport.BackButtonBackColor = System.Drawing.SystemColors.Control;
            this.wzdImport.ButtonFlatStyle = System.Windows.Forms.FlatStyle.System;
            this.wzdImport.CancelButtonBackColor = System.Drawing.SystemColors.Control;
            this.wzdImport.CausesValidation = false;
            this.wzdImport.Controls.Add(this.wzdSettings);
            this.wzdImport.Controls.Add(this.wzdFields);
            this.wzdImport.Controls.Add(this.wzdStyles);
            this.wzdImport.FinishButtonBackColor = System.Drawing.SystemColors.Control;
            this.wzdImport.FormAcceptButton = ActiproSoftware.Wizard.WizardAcceptButtonDefault.Next;
            this.wzdImport.FormCancelButton = ActiproSoftware.Wizard.WizardCancelButtonDefault.Cancel;
            this.wzdImport.HeaderImage = ((System.Drawing.Image)(resources.GetObject("wzdImport.HeaderImage")));
            this.wzdImport.HelpButtonBackColor = System.Drawing.SystemColors.Control;
            this.wzdImport.Location = new System.Drawing.Point(0, 0);
            this.wzdImport.Name = "wzdImport";
            this.wzdImport.NextButtonBackColor = System.Drawing.SystemColors.Control;
            this.wzdImport.PageCaptionFont = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.wzdImport.Pages.AddRange(new ActiproSoftware.Wizard.WizardPage[] {
            this.wzdSettings,
            this.wzdFields,
            this.wzdStyles});
            this.wzdImport.Size = new System.Drawing.Size(532, 388);
            this.wzdImport.TabIndex = 0;
            // 
            // wzdSettings
            // 
            this.wzdSettings.Controls.Add(this.groupBox1);
            this.wzdSettings.Controls.Add(this.chkFirstRowContainsField);
            this.wzdSettings.Controls.Add(this.dgPreview);
            this.wzdSettings.HelpButtonVisible = false;
            this.wzdSettings.Location = new System.Drawing.Point(17, 76);
            this.wzdSettings.Name = "wzdSettings";
            this.wzdSettings.PageCaption = "Import Settings";
            this.wzdSettings.PageDescription = "Specify the format of the imported data.";
            this.wzdSettings.Size = new System.Drawing.Size(498, 257);
            this.wzdSettings.TabIndex = 14;
            this.wzdSettings.NextButtonClick += new ActiproSoftware.Wizard.WizardPageCancelEventHandler(this.wzdSettings_NextButtonClick);
            // 
            // groupBox1
            // 
            this.groupBox1.Controls.Add(this.label1);
            this.groupBox1.Controls.Add(this.cboStyleNameColumn);
            this.groupBox1.Controls.Add(this.rdoManualNames);
            this.groupBox1.Controls.Add(this.rdoNamesInColumn);
            this.groupBox1.Location = new System.Drawing.Point(8, 36);
            this.groupBox1.Name = "groupBox1";
            this.groupBox1.Size = new System.Drawing.Size(484, 100);
            this.groupBox1.TabIndex = 2;
            this.groupBox1.TabStop = false;
            this.groupBox1.Text = "Style Names";
            // 
            // label1
            // 
            this.label1.Location = new System.Drawing.Point(24, 44);
            this.label1.Name = "label1";
            this.label1.Size = new System.Drawing.Size(108, 24);
            this.label1.TabIndex = 3;
            this.label1.Text = "Style name column:";
            // 
            // cboStyleNameColumn
            // 
            this.cboStyleNameColumn.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.cboStyleNameColumn.Location = new System.Drawing.Point(132, 40);
            this.cboStyleNameColumn.Name = "cboStyleNameColumn";
            this.cboStyleNameColumn.Size = new System.Drawing.Size(160, 21);
            this.cboStyleNameColumn.TabIndex = 2;
            this.cboStyleNameColumn.SelectedIndexChanged += new System.EventHandler(this.cboStyleNameColumn_SelectedIndexChanged);
            // 
            // rdoManualNames
            // 
            this.rdoManualNames.Location = new System.Drawing.Point(8, 68);
            this.rdoManualNames.Name = "rdoManualNames";
            this.rdoManualNames.Size = new System.Drawing.Size(472, 24);
            this.rdoManualNames.TabIndex = 1;
            this.rdoManualNames.Text = "I will enter style names manually later";
            // 
            // rdoNamesInColumn
            // 
            this.rdoNamesInColumn.Checked = true;
            this.rdoNamesInColumn.Location = new System.Drawing.Point(8, 16);
            this.rdoNamesInColumn.Name = "rdoNamesInColumn";
            this.rdoNamesInColumn.Size = new System.Drawing.Size(472, 24);
            this.rdoNamesInColumn.TabIndex = 0;
            this.rdoNamesInColumn.TabStop = true;
            this.rdoNamesInColumn.Text = "Style names are contained in an imported column";
            this.rdoNamesInColumn.CheckedChanged += new System.EventHandler(this.rdoNamesInColumn_CheckedChanged);
            // 
            // chkFirstRowContainsField
            // 
            this.chkFirstRowContainsField.Checked = true;
            this.chkFirstRowContainsField.CheckState = System.Windows.Forms.CheckState.Checked;
            this.chkFirstRowContainsField.Location = new System.Drawing.Point(8, 8);
            this.chkFirstRowContainsField.Name = "chkFirstRowContainsField";
            this.chkFirstRowContainsField.Size = new System.Drawing.Size(484, 24);
            this.chkFirstRowContainsField.TabIndex = 1;
            this.chkFirstRowContainsField.Text = "First row contains field names";
            this.chkFirstRowContainsField.CheckedChanged += new System.EventHandler(this.chkFirstRowContainsField_CheckedChanged);
            // 
            // dgPreview
            // 
            this.dgPreview.CaptionVisible = false;
            this.dgPreview.DataMember = "";
            this.dgPreview.HeaderForeColor = System.Drawing.SystemColors.ControlText;
            this.dgPreview.Location = new System.Drawing.Point(4, 140);
            this.dgPreview.Name = "dgPreview";
            this.dgPreview.ReadOnly = true;
            this.dgPreview.RowHeadersVisible = false;
            this.dgPreview.Size = new System.Drawing.Size(492, 116);
            this.dgPreview.TabIndex = 0;
            // 
            // wzdFields
            // 
            this.wzdFields.Controls.Add(this.lblMatchFields);
            this.wzdFields.Controls.Add(this.dgFieldMatch);
            this.wzdFields.HelpButtonVisible = false;
            this.wzdFields.Location = new System.Drawing.Point(17, 76);
            this.wzdFields.Name = "wzdFields";
            this.wzdFields.PageCaption = "Imported Style Attributes";
            this.wzdFields.PageDescription = "Match attributes in the imported styles to attributes in the destination layer.";
            this.wzdFields.Size = new System.Drawing.Size(498, 257);
            this.wzdFields.TabIndex = 17;
            this.wzdFields.NextButtonClick += new ActiproSoftware.Wizard.WizardPageCancelEventHandler(this.wzdFields_NextButtonClick);
            // 
            // lblMatchFields
            // 
            this.lblMatchFields.Location = new System.Drawing.Point(4, 4);
            this.lblMatchFields.Name = "lblMatchFields";
            this.lblMatchFields.Size = new System.Drawing.Size(488, 48);
            this.lblMatchFields.TabIndex = 19;
            this.lblMatchFields.Text = "For each attribute in the imported styles, select that attribute in {0} that matc" +
                "hes the style attribute.  You may also choose not to import some style attribute" +
                "s.";
            // 
            // dgFieldMatch
            // 
            this.dgFieldMatch.CaptionVisible = false;
            this.dgFieldMatch.DataMember = "";
            this.dgFieldMatch.HeaderForeColor = System.Drawing.SystemColors.ControlText;
            this.dgFieldMatch.Location = new System.Drawing.Point(72, 52);
            this.dgFieldMatch.Name = "dgFieldMatch";
            this.dgFieldMatch.RowHeadersVisible = false;
            this.dgFieldMatch.Size = new System.Drawing.Size(356, 204);
            this.dgFieldMatch.TabIndex = 18;
            // 
            // wzdStyles
            // 
            this.wzdStyles.Controls.Add(this.lstAllStyles);
            this.wzdStyles.Controls.Add(this.label2);
            this.wzdStyles.HelpButtonVisible = false;
            this.wzdStyles.Location = new System.Drawing.Point(17, 76);
            this.wzdStyles.Name = "wzdStyles";
            this.wzdStyles.NextButtonVisible = false;
            this.wzdStyles.PageCaption = "Choose Styles to Import";
            this.wzdStyles.PageDescription = "Choose which styles you want to import into your analysis and edit the style name" +
                "s";
            this.wzdStyles.Size = new System.Drawing.Size(498, 257);
            this.wzdStyles.TabIndex = 15;
            this.wzdStyles.FinishButtonClick += new System.EventHandler(this.wzdStyles_FinishButtonClick);
            // 
            // lstAllStyles
            // 
            this.lstAllStyles.AllowNoSelection = true;
            this.lstAllStyles.CheckBoxes = true;
            this.lstAllStyles.FullRowSelect = true;
            this.lstAllStyles.HeaderStyle = System.Windows.Forms.ColumnHeaderStyle.Clickable;
            this.lstAllStyles.HideSelection = false;
            this.lstAllStyles.LabelEdit = true;
            this.lstAllStyles.Layer = null;
            this.lstAllStyles.Location = new System.Drawing.Point(3, 40);
            this.lstAllStyles.Name = "lstAllStyles";
            this.lstAllStyles.SelectedStyle = null;
            this.lstAllStyles.ShowStyleValues = true;
            this.lstAllStyles.Size = new System.Drawing.Size(488, 212);
            this.lstAllStyles.StyleColumnWidth = 150;
            this.lstAllStyles.TabIndex = 4;
            this.lstAllStyles.View = System.Windows.Forms.View.Details;
            // 
            // label2
            // 
            this.label2.Location = new System.Drawing.Point(3, 4);
            this.label2.Name = "label2";
            this.label2.Size = new System.Drawing.Size(492, 32);
            this.label2.TabIndex = 3;
            this.label2.Text = "Place a check mark next to the styles that you want to import.  You may also edit " +
                "the names of the imported styles.";
            // 
            // wzdFinish
            // 
            this.wzdFinish.HelpButtonVisible = false;
            this.wzdFinish.Location = new System.Drawing.Point(17, 76);
            this.wzdFinish.Name = "wzdFinish";
            this.wzdFinish.NextButtonVisible = false;
            this.wzdFinish.Size = new System.Drawing.Size(498, 257);
            this.wzdFinish.TabIndex = 16;
            // 
            // StyleImportDialog
            // 
            this.AutoScaleBaseSize = new System.Drawing.Size(5, 13);
            this.ClientSize = new System.Drawing.Size(532, 386);
            this.Controls.Add(this.wzdImport);
            this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog;
            this.Icon = ((System.Drawing.Icon)(resources.GetObject("$this.Icon")));
            this.Name = "StyleImportDialog";
            this.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent;
            this.Text = "Import Styles";
            this.wzdImport.ResumeLayout(false);
            this.wzdSettings.ResumeLayout(false);
            this.groupBox1.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.dgPreview)).EndInit();
            this.wzdFields.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.dgFieldMatch)).EndInit();
            this.wzdStyles.ResumeLayout(false);
            this.ResumeLayout(false);
        }
		#endregion

        /// <summary>
        /// Raw imported rows. When set before showing, OnLoad does not read a file.
        /// </summary>
        public DataTable Data
        {
            get
            {
                return _Data;
            }
            set
            {
                _Data = value;
            }
        }

        /// <summary>
        /// Read by OnLoad only when Data is null; GetFileType sniffs its first characters to choose
        /// the loader.
        /// </summary>
        public string ImportFileName
        {
            get
            {
                return _FileName;
            }
            set
            {
                _FileName = value;
            }
        }

        /// <summary>
        /// Must be set before the form loads: OnLoad, field matching, renaming and name validation
        /// all dereference it.
        /// </summary>
        public ICVLayer DestinationLayer
        {
            get
            {
                return _DestLayer;
            }
            set
            {
                _DestLayer = value;
            }
        }

        /// <summary>
        /// Setting it also sets Checked, which raises the checkbox handler. That handler does
        /// nothing before OnLoad has finished, so setting this before showing is harmless.
        /// </summary>
        public bool ShowFirstRowFieldNamesCheckbox
        {
            get
            {
                return this.chkFirstRowContainsField.Visible;
            }
            set
            {
                if (value)
                {
                    this.chkFirstRowContainsField.Checked = true;
                    this.chkFirstRowContainsField.Visible = true;
                }
                else
                {
                    this.chkFirstRowContainsField.Checked = false;
                    this.chkFirstRowContainsField.Visible = false;
                }
            }
        }

        /// <summary>
        /// Null until Finish passes name validation, so callers that cancel get null from Show.
        /// </summary>
        public StyleCollection Styles
        {
            get
            {
                return _ImportStyles;
            }
        }

        /// <summary>
        /// Builds one Style per table row. Column 0 is always the name, and the other columns
        /// become field values or the shape. This relies on the layout from CreatePreviewTable,
        /// where column 0 is "Style", or "(Style)" when the file has a column "Style".
        /// </summary>
        private StyleCollection MakeStyleCollection(DataTable table, FieldMatchItemCollection fields, Dictionary<string, FieldType> fieldTypes)
        {
            int i;
            FieldType type;
            DataColumn col;
            FieldType[] columnTypes;
            string colName;
            object val;
            Style newStyle;

            StyleCollection style = new StyleCollection();
            //
            // indicate the type of each column
            //
            columnTypes = new FieldType[table.Columns.Count];
            // A type known from the map is used as is; any other column, including the name
            // column, is detected from its values.
            for (i = 0; i < table.Columns.Count; i++)
            {
                colName = table.Columns[i].ColumnName;
                if (fieldTypes.ContainsKey(colName))
                {
                    columnTypes[i] = fieldTypes[colName];
                }
                else
                {
                    columnTypes[i] = GetColumnType(table, i);
                }
            }

            //
            // add all styles to the style collection
            //
            foreach (DataRow row in table.Rows)
            {
                // Every table row yields exactly one style, even one whose values are all empty.
                newStyle = new Style();
                //
                // name always comes from the first column
                //
                newStyle.Name = Convert.ToString(row[0]);

                //
                // now convert the rest of the columns
                //
                for (i = 1; i < table.Columns.Count; i++)
                {
                    col = table.Columns[i];
                    type = columnTypes[i];
                    if (type == FieldType.Geometry)
                    {
                        // Every non-empty geometry value overwrites Shape, so the last one in the row wins.
                        if (row[i] != null && !Convert.IsDBNull(row[i]))
                        {
                            newStyle.Shape = (IGeometry)row[i];
                        }
                    }
                    else
                    {
                        //
                        // here, the value is a non-geometry: hang on to it
                        //
                        if (fields == null)
                        {
                            colName = col.ColumnName;
                        }
                        else
                        {
                            // Fields are looked up through the match collection when one is given;
                            // this dialog passes null and renames later in RenameFields.
                            colName = fields.GetLayerField(col.ColumnName);
                        }
                        // If ConvertValue throws, for example when Int16.Parse meets "abc", the
                        // empty catch drops just that value. Neither SetFieldValue nor
                        // SetFieldIncluded runs for it, and the rest of the row still imports.
                        try
                        {
                            val = row[i];
                            if (!Convert.IsDBNull(val) && val != null)// IsNull is handled by SetFieldIncluded == false
                            {
                                newStyle.SetFieldValue(colName, ConvertValue(row[i], type));
                                newStyle.SetFieldIncluded(colName, true);
                            }
                        }
                        catch
                        {
                        }
                    }
                }
                style.Add(newStyle);
            }
            return style;
        }

        /// <summary>
        /// Trusts the column's declared type unless it maps to Null or Unknown. Only then are the
        /// values scanned, keeping the smallest FieldType enum value that GetValueType reports for
        /// any non-empty cell. The scan stops early on Geometry or Null. An all-empty column keeps
        /// the declared Null or Unknown.
        /// </summary>
        private FieldType GetColumnType(DataTable table, int column)
        {
            FieldType columnType = Util.GetFieldType(table.Columns[column].DataType);
            if (columnType == FieldType.Null || columnType == FieldType.Unknown)
            {
                int nValues = 0;
                foreach (DataRow row in table.Rows)
                {
                    object value = row[column];
                    if (value != null && !Convert.IsDBNull(value))
                    {
                        FieldType type = GetValueType(value);
                        if (type < columnType)
                        {
                            columnType = type;
                        }
                        nValues++;
                        //
                        // if the type is known to be geometry (as this must be the
                        // last possible type in the list) don't bother checking further
                        //
                        if (columnType == FieldType.Geometry)
                        {
                            break;
                        }
                        //
                        // if the type is the simplest possible two avoid wasting time
                        // avoid further parsing and bail out
                        //
                        if (columnType == FieldType.Null)
                        {
                            break;
                        }
                    }
                }
            }
            return columnType;
        }

        /// <summary>
        /// Builds the name-keyed type map used for _FileFieldTypes; each column is typed
        /// independently by GetColumnType.
        /// </summary>
        private Dictionary<string, FieldType> GetColumnTypeTable(DataTable table)
        {
            int i;
            Dictionary<string, FieldType> types = new Dictionary<string, FieldType>();

            for (i = 0; i < table.Columns.Count; i++)
            {
                types[table.Columns[i].ColumnName] = GetColumnType(table, i);
            }
            return types;
        }

        /// <summary>
        /// Same detection as GetColumnTypeTable, returned positionally instead of by name.
        /// </summary>
        private FieldType[] GetColumnTypes(DataTable table)
        {
            int i;
            FieldType[] columnType = new FieldType[table.Columns.Count];

            for (i = 0; i < table.Columns.Count; i++)
            {
                columnType[i] = GetColumnType(table, i);
            }
            return columnType;
        }

        /// <summary>
        /// Positional types where names found in the hashtable win and the rest are detected; it
        /// mirrors the first loop of MakeStyleCollection.
        /// </summary>
        private FieldType[] GetColumnTypes(DataTable table, Hashtable fieldTypeTable)
        {
            int i;
            string colName;
            FieldType columnType;
            FieldType[] columnTypes = new FieldType[table.Columns.Count];
            for (i = 0; i < table.Columns.Count; i++)
            {
                colName = table.Columns[i].ColumnName;
                if (fieldTypeTable.ContainsKey(colName))
                {
                    columnType = (FieldType)fieldTypeTable[colName];
                }
                else
                {
                    columnType = GetColumnType(table, i);
                }
                columnTypes[i] = columnType;
            }
            return columnTypes;
        }

        /// <summary>
        /// Boxed numeric and geometry values map directly. Anything else is parsed from its text
        /// from narrowest to widest, so "12" gives Short, "40000" gives Integer (above Int16's
        /// 32767), "1.5" gives Float, and "abc" falls through to String.
        /// </summary>
        private FieldType GetValueType(object value)
        {
            // check for short
            if (value is short)
            {
                return FieldType.Short;
            }

            // check for integer
            if (value is int)
            {
                return FieldType.Integer;
            }

            // check for single
            if (value is float)
            {
                return FieldType.Float;
            }

            // check for double
            if (value is double)
            {
                return FieldType.Double;
            }

            // check for geometry
            if (value is IGeometry)
            {
                return FieldType.Geometry;
            }

            // check the string value
            string text = Convert.ToString(value);

            // check for short
            short shortValue;
            if (short.TryParse(text, out shortValue))
            {
                return FieldType.Short;
            }

            // check for integer
            int intValue;
            if (int.TryParse(text, out intValue))
            {
                return FieldType.Integer;
            }

            // check for single
            Single sValue;
            if (Single.TryParse(text, out sValue))
            {
                return FieldType.Float;
            }

            // check for double
            Double dValue;
            if (Double.TryParse(text, out dValue))
            {
                return FieldType.Double;
            }

            // last but not least, return string
            return FieldType.String;
        }

        /// <summary>
        /// Parses the text form of the value into the CLR type for the field type; any other type,
        /// String included, returns the text unchanged. Parse failures throw, and
        /// MakeStyleCollection relies on that to skip the value. Geometry never gets here, since
        /// MakeStyleCollection handles it before calling this method.
        /// </summary>
        private object ConvertValue(object value, FieldType type)
        {
            if (value == null)
            {
                return null;
            }

            string s = Convert.ToString(value);
            switch (type)
            {
                case FieldType.Double:
                    return Double.Parse(s);

                case FieldType.Float:
                    return Single.Parse(s);

                case FieldType.Integer:
                    return Int32.Parse(s);

                case FieldType.Short:
                    return Int16.Parse(s);

                default:
                    return s;
            }
        }

        /// <summary>
        /// Rebuilds _Preview from the current settings and binds it to the grid. The combo item's
        /// Value is a column index in _Data, or -1 is passed when names will be typed by hand,
        /// which yields "Style 1", "Style 2" and so on.
        /// </summary>
        private void ShowPreview()
        {
            if (_Data != null)
            {
                int styleNameColumn = -1;
                if (rdoNamesInColumn.Checked)
                {
                    styleNameColumn = (int)((ComboItem)cboStyleNameColumn.SelectedItem).Value;
                }
                _Preview = CreatePreviewTable(_Data, chkFirstRowContainsField.Checked, styleNameColumn);
                dgPreview.SetDataBinding(_Preview, null);
            }
        }

        /// <summary>
        /// Lists only the columns whose detected type is at or below String in the FieldType order
        /// as name candidates. Their labels come from the first row's cells when that row holds
        /// headings, otherwise from the column name or "Column i". Each item carries the real _Data
        /// column index, so hidden non-text columns do not shift the indices used by
        /// CreatePreviewTable.
        /// </summary>
        private void ListColumns()
        {
            int i;
            int lastIndex = cboStyleNameColumn.SelectedIndex;
            string colName;
            DataRow firstRow;
            FieldType fieldType;

            cboStyleNameColumn.Items.Clear();
            if (chkFirstRowContainsField.Checked)
            {
                // Reading the heading row requires _Data to have at least one row when the box is
                // checked.
                firstRow = _Data.Rows[0];
                for (i = 0; i < _Data.Columns.Count; i++)
                {
                    colName = _Data.Columns[i].ColumnName;
                    fieldType = _FileFieldTypes[colName];
                    if (fieldType <= FieldType.String)
                    {
                        cboStyleNameColumn.Items.Add(new ComboItem(i, Convert.ToString(firstRow[i])));
                    }
                }
            }
            else
            {
                for (i = 0; i < _Data.Columns.Count; i++)
                {
                    colName = _Data.Columns[i].ColumnName;
                    fieldType = _FileFieldTypes[colName];
                    if (fieldType <= FieldType.String)
                    {
                        if (_Data.Columns[i].ColumnName != "")
                        {
                            cboStyleNameColumn.Items.Add(new ComboItem(i, _Data.Columns[i].ColumnName));
                        }
                        else
                        {
                            cboStyleNameColumn.Items.Add(new ComboItem(i, string.Format("Column {0}", i)));
                        }
                    }
                }
            }
            // Keeps the previous position across a refill, so toggling the heading box keeps the
            // same slot selected. The first fill, from OnLoad, selects index 0, and that selection
            // change builds the initial preview.
            if (lastIndex >= 0)
            {
                cboStyleNameColumn.SelectedIndex = lastIndex;
            }
            else
            {
                cboStyleNameColumn.SelectedIndex = 0;
            }
        }

        /// <summary>
        /// Merges rather than rebuilds the matches. Fields already matched keep the user's choice,
        /// new style fields are added, and matches for fields no longer present are dropped. A new
        /// match is preselected to a layer field only when the layer has a field with the exact
        /// same name.
        /// </summary>
        private void ListImportFields()
        {
            string fieldName;
            FieldMatchItem item;

            // check for first call from Show() and create missing field mapping
            if (_FieldMatch == null)
            {
                _FieldMatch = new FieldMatchItemCollection();
            }

            // create mapping for new styles fields
            ArrayList fieldNames = new ArrayList(_FileStyles.GetAllFields());
            // The field list is copied into an ArrayList so that the later Contains checks and
            // both loops use one snapshot.
            foreach (string styleField in fieldNames)
            {
                if (!_FieldMatch.ContainsStyleField(styleField))
                {
                    item = new FieldMatchItem(styleField, _DestLayer);
                    _FieldMatch.Add(item);
                    if (_DestLayer.Attributes.GetByFieldName(styleField) != null)
                    {
                        item.LayerFieldName = styleField;
                    }
                }
            }

            // create mask array and remove unknown fields in field collection from map
            ArrayList removeQueue = new ArrayList();
            // Removal is deferred to a second loop because removing from _FieldMatch while
            // enumerating it would invalidate the enumerator.
            foreach (FieldMatchItem mapItem in _FieldMatch)
            {
                if (!fieldNames.Contains(mapItem.StyleFieldName))
                {
                    removeQueue.Add(mapItem);
                }
            }

            // remove unkown fields from map
            foreach (FieldMatchItem removeItem in removeQueue)
            {
                _FieldMatch.Remove(removeItem);
            }

            _FieldMatch.Sort();

            // update visual controls
            dgFieldMatch.TableStyles.Clear();
            dgFieldMatch.TableStyles.Add(CreateFieldMatchTableStyle(_StyleFieldTypes));
            dgFieldMatch.SetDataBinding(_FieldMatch, "");
        }

        /// <summary>
        /// Relists the renamed styles while keeping what the user did on this page, matched by item
        /// index. Names typed earlier and check marks are reapplied after ListStyles refills the
        /// view. When the view starts empty, as after any settings change clears it, every style
        /// comes in checked with its generated name.
        /// </summary>
        private void ListMatchedStyles()
        {
            ArrayList checkItems = null;
            ArrayList names = null;
            if (lstAllStyles.Items.Count > 0)
            {
                checkItems = new ArrayList();
                names = new ArrayList();
                foreach (ListViewItem item in lstAllStyles.Items)
                {
                    names.Add(item.Text);
                    if (item.Checked)
                    {
                        checkItems.Add(item.Index);
                    }
                }
            }
            lstAllStyles.ListStyles(_MatchedStyles, (ESRI.ArcGIS.Carto.IFeatureLayer)_DestLayer.GetArcLayer(""), false);
            foreach (ListViewItem item in lstAllStyles.Items)
            {
                if (names != null)
                {
                    item.Text = (string)names[item.Index];
                }
                item.Checked = (checkItems == null || checkItems.Contains(item.Index));
            }
        }

        /// <summary>
        /// Copies the checked styles into a new collection, so a later Finish attempt never appends
        /// to an earlier result.
        /// </summary>
        private void CollectImportStyles()
        {
            _ImportStyles = new StyleCollection();
            _ImportStyles.AddRange(lstAllStyles.CheckedStyles);
        }

        /// <summary>
        /// Checks checked rows only, stopping at the first failure with a warning. The order is:
        /// blank name, then the same name on another checked row (case-insensitive), then
        /// Style.IsValidName, then a name the destination layer already has. The cursor is reset
        /// before each message because the Finish handler sets a wait cursor.
        /// </summary>
        private bool ValidateNames()
        {
            StyleCollection existing = SketchDecisionTool.GetSketchTool(_DestLayer.Analysis).StyleManager.GetStyles(_DestLayer);
            foreach (ListViewItem item in lstAllStyles.Items)
            {
                if (item.Checked)
                {
                    if (item.Text.Trim() == "")
                    {
                        Cursor.Current = Cursors.Default;
                        MessageBox.Show(this, Resources.GetString("msg_EmptySetNames"), Resources.GetString("title_ImportStyles"), MessageBoxButtons.OK, MessageBoxIcon.Warning);
                        return false;
                    }
                    if (HasDuplicateName(lstAllStyles, item))
                    {
                        Cursor.Current = Cursors.Default;
                        MessageBox.Show(this, Resources.FormatString("msg_ImportDuplicateNameInList", item.Text), Resources.GetString("title_ImportStyles"), MessageBoxButtons.OK, MessageBoxIcon.Warning);
                        return false;
                    }
                    if (!Style.IsValidName(item.Text))
                    {
                        Cursor.Current = Cursors.Default;
                        MessageBox.Show(this, Resources.FormatString("msg_InvalidSetName", item.Text), Resources.GetString("title_ImportStyles"), MessageBoxButtons.OK, MessageBoxIcon.Warning);
                        return false;
                    }
                    if (existing.Contains(item.Text))
                    {
                        Cursor.Current = Cursors.Default;
                        MessageBox.Show(this, Resources.FormatString("msg_ImportDuplicateNameInLayer", item.Text, _DestLayer.Name), Resources.GetString("title_ImportStyles"), MessageBoxButtons.OK, MessageBoxIcon.Warning);
                        return false;
                    }
                }
            }
            return true;
        }

        /// <summary>
        /// Passes when at least one field is imported and no two imported, non-new matches share a
        /// layer field. "(create new field)" rows are exempt from the duplicate check because
        /// RenameFields gives each of them its own valid name.
        /// </summary>
        private bool ValidateFields()
        {
            bool match = false;
            foreach (FieldMatchItem item in _FieldMatch)
            {
                if (!item.NoImport)
                {
                    if (!item.NewField)
                    {
                        // check for duplicate fields
                        foreach (FieldMatchItem item2 in _FieldMatch)
                        {
                            if (item != item2 && item.LayerFieldName == item2.LayerFieldName)
                            {
                                MessageBox.Show(this, Resources.FormatString("msg_FieldMatchDuplicates", _DestLayer.Name), Resources.GetString("title_ImportStyles"), MessageBoxButtons.OK, MessageBoxIcon.Warning);
                                return false;
                            }
                        }
                    }
                    match = true;
                }
            }
            if (!match)
            {
                MessageBox.Show(this, Resources.GetString("msg_NoFieldsMatched"), Resources.GetString("title_ImportStyles"), MessageBoxButtons.OK, MessageBoxIcon.Warning);
                return false;
            }
            return true;
        }

        /// <summary>
        /// A match is another checked item with the same lower-cased text, so "Park" and "park"
        /// clash but an unchecked "park" does not.
        /// </summary>
        private bool HasDuplicateName(ListView list, ListViewItem item)
        {
            foreach (ListViewItem item2 in list.Items)
            {
                if (item != item2 && item2.Checked && item2.Text.ToLower() == item.Text.ToLower())
                {
                    return true;
                }
            }

            return false;
        }

        /// <summary>
        /// Output column 0 is the style name, and source column j lands at j + 1. Example: with
        /// headings on, a first row "Name","Height" and styleNameColumn 0, the columns become
        /// Style, Name, Height, and a row "Oak","12" becomes "Oak","Oak","12". Without a name
        /// column, rows are numbered "Style 1", "Style 2" by the count of data rows.
        /// </summary>
        private DataTable CreatePreviewTable(DataTable source, bool firstRowFieldNames, int styleNameColumn)
        {
            int i, j;
            int cnt = 0;
            DataRow srcRow;
            DataRow dstRow;
            DataTable preview = new DataTable();
            preview.Columns.Add("Style");

            if (firstRowFieldNames && source.Rows.Count > 0)
            {
                // get values from first row
                srcRow = source.Rows[0];
                for (i = 0; i < source.Columns.Count; i++)
                {
                    // A file column headed "Style" keeps its name as a style field, and the name
                    // column gives way as "(Style)", which no layer field name can be.
                    if (Convert.ToString(srcRow[i]) == preview.Columns[0].ColumnName)
                    {
                        preview.Columns[0].ColumnName = "(Style)";
                    }
                    // Heading-named columns are added untyped, which DataTable makes string, so
                    // numeric types are later detected from the values.
                    preview.Columns.Add(Convert.ToString(srcRow[i]));
                }
            }
            else
            {
                // get values from column names
                for (i = 0, j = 1; i < source.Columns.Count; i++)
                {
                    if (source.Columns[i].ColumnName == "")
                    {
                        // An unnamed source column at position i is called "Field i+1", so the
                        // third column becomes "Field 3".
                        preview.Columns.Add(string.Format("Field {0}", j), source.Columns[i].DataType);
                    }
                    else
                    {
                        preview.Columns.Add(source.Columns[i].ColumnName, source.Columns[i].DataType);
                    }
                    j++;
                }
            }

            // start at row index 1 if we are using the first row for field names
            for (i = (firstRowFieldNames ? 1 : 0); i < source.Rows.Count; i++)
            {
                cnt++;
                srcRow = source.Rows[i];
                dstRow = preview.NewRow();
                if (styleNameColumn >= 0)
                {
                    dstRow[0] = Convert.ToString(srcRow[styleNameColumn]);
                }
                else
                {
                    dstRow[0] = string.Format("Style {0}", cnt);
                }
                for (j = 0; j < source.Columns.Count; j++)
                {
                    dstRow[j + 1] = srcRow[j];
                }
                preview.Rows.Add(dstRow);
            }

            return preview;
        }

        /// <summary>
        /// Rewrites the type map after headings replace generated names. A key beginning with
        /// "Column" must end in an integer, which is used as an index into the given columns, and
        /// that column's name becomes the new key. Example: "Column3" maps to
        /// columns[3].ColumnName. Other keys pass through unchanged, and if two keys land on the
        /// same name, the later one wins.
        /// </summary>
        private Dictionary<string, FieldType> RenameFieldsInMap(Dictionary<string, FieldType> fieldTypeMap, DataColumnCollection columns)
        {
            int index;
            string newName;
            Dictionary<string, FieldType> renamedMap = new Dictionary<string, FieldType>();
            foreach (string colName in fieldTypeMap.Keys)
            {
                if (colName.StartsWith("Column"))
                {
                    index = int.Parse(colName.Substring(6));
                    newName = columns[index].ColumnName;
                }
                else
                {
                    newName = colName;
                }

                renamedMap[newName] = fieldTypeMap[colName];
            }
            return renamedMap;
        }

        /// <summary>
        /// Reads at most the first eight characters. Exactly "&lt;Styles&gt;" means a style file;
        /// anything else, even an empty file, is treated as CSV. Any read error yields "", which
        /// OnLoad reports as a file it cannot open.
        /// </summary>
        private string GetFileType(string filename)
        {
            // this isn't a great algorithm, but an easy one: check whether the file starts
            // with the styles tag, otherwise assume the file is of CSV type
            try
            {
                System.IO.StreamReader rdr = new System.IO.StreamReader(filename);
                char[] chars = new char[8];
                rdr.Read(chars, 0, chars.Length);
                rdr.Close();
                if (new string(chars) == "<Styles>")
                {
                    return "s3s";
                }
                return "csv";
            }
            catch
            {
                return "";
            }
        }

        /// <summary>
        /// Binds the match grid: a read-only column showing each item's StyleFieldName and a combo
        /// column editing LayerFieldName. DataGrid applies a table style to a bound list by the
        /// list's type name, so the MappingName must match the collection class.
        /// </summary>
        private DataGridTableStyle CreateFieldMatchTableStyle(Dictionary<string, FieldType> styleFieldTypes)
        {
            DataGridTableStyle tableStyle = new DataGridTableStyle();

            DataGridStaticColumn column1 = new DataGridStaticColumn();
            column1.HeaderText = "Source Style Field";
            column1.Width = 150;
            column1.MappingName = "StyleFieldName";

            DataGridComboBoxColumn column2 = new DataGridFieldMatchColumn(_DestLayer, styleFieldTypes);
            column2.HeaderText = "Destination Layer Field";
            column2.Width = 175;
            column2.MappingName = "LayerFieldName";

            tableStyle.GridColumnStyles.Add(column1);
            tableStyle.GridColumnStyles.Add(column2);
            tableStyle.MappingName = "FieldMatchItemCollection";
            tableStyle.RowHeadersVisible = false;

            return tableStyle;
        }

        /// <summary>
        /// Renames in two passes so matches that swap or chain names cannot collide. Example: A→B
        /// and B→A first become "!@#$0" and "!@#$1", then the real names, so neither rename
        /// overwrites a field still waiting to move. In the second pass, "do not import" removes
        /// the field, "create new field" asks the layer for a valid name based on the source name,
        /// and every other match takes the chosen layer field.
        /// </summary>
        private void RenameFields(StyleCollection styles, FieldMatchItemCollection matches)
        {
            int i;
            string source;
            string temp;
            string dest;
            Hashtable fieldsMask = new Hashtable();
            //
            // create a unique monkier for all fields in the matches collection
            //
            ArrayList fields = new ArrayList(styles.GetAllFields());
            i = 0;
            foreach (string field in fields)
            {
                temp = string.Format("!@#${0}", i);
                fieldsMask[field] = temp;
                styles.RenameField(field, temp);
                i++;
            }
            //
            // now rename the monkiers back to the real field names or remove them
            //
            foreach (FieldMatchItem item in matches)
            {
                source = item.StyleFieldName;
                temp = (string)fieldsMask[source];
                if (item.NoImport)
                {
                    styles.RemoveField(temp);
                }
                else if (item.NewField)
                {
                    // create new field    
                    dest = _DestLayer.Attributes.GetValidName(source, 0);
                    styles.RenameField(temp, dest);
                }
                else
                {
                    // use existing field
                    styles.RenameField(temp, item.LayerFieldName);
                }
            }
        }

        /// <summary>
        /// The caption and instructions use _DestLayer, so it must be set before the form is shown.
        /// </summary>
        protected override void OnLoad(EventArgs e)
        {
            this.Text = "Import Styles into " + this._DestLayer.Name;
            this.lblMatchFields.Text = Resources.FormatString("msg_MatchFieldsInstructions", _DestLayer.Name);
            
            string fileType;
            
            //
            // there is no primary data, load from xml or csv
            //
            if (_Data == null)
            {
                // A style file already holds typed styles, so its branch goes straight to the
                // field page and hides Back. The settings page only applies to tabular data.
                fileType = GetFileType(_FileName);
                if (fileType == "s3s")
                {
                    Cursor.Current = Cursors.WaitCursor;
                    try
                    {
                        StyleFile styles = new StyleFile(_FileName);
                        // A shape type that differs from the layer only produces a warning, and
                        // the import continues.
                        if (styles.ShapeType != ecv_GeometryType.Null && styles.ShapeType != _DestLayer.GeometryType)
                        {
                            MessageBox.Show(this, Resources.FormatString("msg_ImportWrongShape", _DestLayer.Name), Resources.GetString("title_ImportStyles"), MessageBoxButtons.OK, MessageBoxIcon.Warning);
                        }
                        _FileStyles = styles.Styles;
                        wzdFields.BackButtonVisible = false;
                        wzdImport.SelectedPage = wzdFields;
                        _FileFieldTypes = _FileStyles.GetFieldTypes();
                        _StyleFieldTypes = _FileFieldTypes;
                        ListImportFields();
                    }
                    catch (Exception xmlError)
                    {
                        MessageBox.Show(this, "An error occured while opening the style file: " + xmlError.Message, "Import Styles Error", MessageBoxButtons.OK, MessageBoxIcon.Error);
                        // Setting DialogResult during load closes the form as cancelled, so Show
                        // returns null.
                        DialogResult = DialogResult.Cancel;
                    }
                    finally
                    {
                        Cursor.Current = Cursors.Default;
                    }
                }
                else if (fileType == "csv")
                {
                    _Data = CSVFile.ReadCSVFile(_FileName);
                }
                else
                {
                    MessageBox.Show(this, Resources.FormatString("msg_CantOpenFile", _FileName), Resources.GetString("title_ImportStyles"), MessageBoxButtons.OK, MessageBoxIcon.Error);
                    DialogResult = DialogResult.Cancel;
                    return;
                }
            }
            // For CSV files, or a table passed in, column types are detected once. ListColumns
            // then fills the name combo, and its first selection builds the preview.
            if (_Data != null)
            {
                Cursor.Current = Cursors.WaitCursor;
                _FileFieldTypes = GetColumnTypeTable(_Data);
                Cursor.Current = Cursors.Default;
                ListColumns();
            }
            base.OnLoad (e);
            // Set last so handlers raised while loading skip their work.
            _Loaded = true;
        }

        /// <summary>
        /// A heading toggle changes column labels and row count. The combo is refilled without
        /// per-change previews, the preview is rebuilt once, and the style list is cleared so the
        /// last page treats the styles as new.
        /// </summary>
        private void chkFirstRowContainsField_CheckedChanged(object sender, System.EventArgs e)
        {
            if (_Loaded)
            {
                _IgnoreColumnCombo = true;
                ListColumns();
                _IgnoreColumnCombo = false;
    
                ShowPreview();
                lstAllStyles.Items.Clear();
            }
        }

        /// <summary>
        /// Fires for both check and uncheck; either way the name column changes, so the preview is
        /// rebuilt and old style list edits are discarded.
        /// </summary>
        private void rdoNamesInColumn_CheckedChanged(object sender, System.EventArgs e)
        {
            ShowPreview();
            lstAllStyles.Items.Clear();
        }

        private void cboStyleNameColumn_SelectedIndexChanged(object sender, System.EventArgs e)
        {
            if (!_IgnoreColumnCombo)
            {
                ShowPreview();
                lstAllStyles.Items.Clear();
            }
        }

        /// <summary>
        /// Builds the styles from the current preview. The fallback covers the case where no type
        /// map was made at load.
        /// </summary>
        private void wzdSettings_NextButtonClick(object sender, ActiproSoftware.Wizard.WizardPageCancelEventArgs e)
        {
            if (_FileFieldTypes == null)
            {
                _FileFieldTypes = GetColumnTypeTable(_Preview);
            }

            // The type map is keyed by source column names. A preview column whose heading does
            // not match a key is detected from its values inside MakeStyleCollection.
            _FileStyles = MakeStyleCollection(_Preview, null, _FileFieldTypes);
            if (chkFirstRowContainsField.Checked)
            {
                // With headings in use, style fields carry heading names, so the type map is
                // rekeyed to match before the field grid asks for types.
                _StyleFieldTypes = RenameFieldsInMap(_FileFieldTypes, _Preview.Columns);
            }
            else
            {
                _StyleFieldTypes = _FileFieldTypes;
            }
            ListImportFields();
        }

        /// <summary>
        /// Setting e.Cancel keeps the wizard on the field page. Cloning on each pass means going
        /// Back and changing matches always renames from the original field names, not from an
        /// earlier renaming.
        /// </summary>
        private void wzdFields_NextButtonClick(object sender, ActiproSoftware.Wizard.WizardPageCancelEventArgs e)
        {
            Cursor.Current = Cursors.WaitCursor;
            if (ValidateFields())
            {
                // add matches to styles
                _MatchedStyles = _FileStyles.Clone();
                RenameFields(_MatchedStyles, _FieldMatch);                
                ListMatchedStyles();
            }
            else
            {
                e.Cancel = true;
            }
            Cursor.Current = Cursors.Default;
        }

        /// <summary>
        /// On failed validation, DialogResult is left unset, so the dialog stays open on the last
        /// page. Only a passing check collects the styles and closes with OK.
        /// </summary>
        private void wzdStyles_FinishButtonClick(object sender, System.EventArgs e)
        {
            try
            {
                Cursor.Current = Cursors.WaitCursor;
    
                if (ValidateNames())
                {
                    CollectImportStyles();
                    this.DialogResult = DialogResult.OK;
                }
            }
            finally
            {
                Cursor.Current = Cursors.Default;
            }
         }
    }
}
