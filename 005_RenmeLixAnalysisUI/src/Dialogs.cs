/*
 * Dialogs for renaming or creating an analysis's scenarios, categories and layers, plus option
 * dialogs for saving charts and exporting the log, a where-condition editor and a formula preview.
 * Most build their fields with DialogLayout and check input in an OK Click handler: the trimmed
 * name must not be empty and, where it differs from the current name, must not already exist. A
 * failed check goes through DialogLayout.Refuse and leaves the dialog open; otherwise the change
 * is applied to the analysis, DialogResult becomes OK and the form closes. Dialogs that read their
 * subject in Load need the caller to set it (ScenarioName, Layer, Formula) after construction and
 * before showing.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.IO;
using System.Windows.Forms;
using System.Drawing.Imaging;
using RenmeLix.Analysis;
using RenmeLix.Utility;

using MessageBox = RenmeLix.BasicUI.MessageBox;

namespace RenmeLix.AnalysisUI
{
    /// <summary>
    /// Renames a scenario (set ScenarioName to its name) and changes its description.
    /// </summary>
    public class EditScenario : Form
    {
        private ICVAnalysis _Analysis;
        /// <summary>
        /// The key used to look the scenario up in both Load and OK; it is replaced by the new name
        /// after a rename, so ScenarioName then returns the scenario's current name.
        /// </summary>
        private string _sScenarioName;
        private TextBox txtName;
        private TextBox txtDescription;

        public EditScenario(ICVAnalysis analysis)
        {
            _Analysis = analysis;
            DialogLayout layout = new DialogLayout(this, CVResourceLoader.LoadString("title_editscenario"), 360);
            txtName = layout.Add(CVResourceLoader.LoadString("lbl_name"), new TextBox());
            txtDescription = layout.Add(CVResourceLoader.LoadString("lbl_description"), DialogLayout.MultiLine(64));
            layout.OK.Click += new EventHandler(btnOK_Click);
            layout.Done();
            this.Load += new EventHandler(EditScenario_Load);
        }

        public string ScenarioName
        {
            get { return _sScenarioName; }
            set { _sScenarioName = value; }
        }

        private void EditScenario_Load(object sender, EventArgs e)
        {
            // Looks the scenario up by name, so ScenarioName must be set before the dialog is
            // shown.
            ICVScenario scenario = _Analysis.Scenarios[_sScenarioName];
            txtName.Text = scenario.Name;
            txtDescription.Text = scenario.Description;
        }

        private void btnOK_Click(object sender, EventArgs e)
        {
            ICVScenario scenario = _Analysis.Scenarios[_sScenarioName];
            string sName = txtName.Text.Trim();
            if (sName.Length == 0)
            {
                DialogLayout.Refuse(this, txtName, CVResourceLoader.LoadString("msg_entername"));
                return;
            }
            // The comparison is ordinal, so a change of letter case alone counts as a rename and
            // goes through the existence check.
            if (sName != scenario.Name)
            {
                if (_Analysis.Scenarios.Contains(sName))
                {
                    DialogLayout.Refuse(this, txtName, CVResourceLoader.CreateString("msg_nameexists", sName));
                    return;
                }
                _Analysis.Scenarios.RenameScenario(scenario, sName, true);
                // Updated only after RenameScenario returns, so a rename that throws leaves the
                // old key in place.
                _sScenarioName = sName;
            }
            scenario.Description = txtDescription.Text;
            // Raised after the rename and the description change, including when neither value
            // actually differs.
            _Analysis.RaiseComponentChanged(new ComponentEventArgs(scenario));
            this.DialogResult = DialogResult.OK;
            this.Close();
        }
    }

    /// <summary>
    /// Renames a category.
    /// </summary>
    public class EditCategory : Form
    {
        private ICVCategory _Category;
        private TextBox txtName;

        public EditCategory(ICVCategory category)
        {
            _Category = category;
            DialogLayout layout = new DialogLayout(this, CVResourceLoader.LoadString("title_editcategory"), 320);
            txtName = layout.Add(CVResourceLoader.LoadString("lbl_name"), new TextBox());
            // Filled in the constructor from the category itself, so no Load handler is needed.
            txtName.Text = category.Name;
            layout.OK.Click += new EventHandler(btnOK_Click);
            layout.Done();
        }

        private void btnOK_Click(object sender, EventArgs e)
        {
            string sName = txtName.Text.Trim();
            // The analysis is reached through the category, so this dialog needs no analysis
            // argument.
            ICVAnalysis analysis = _Category.Analysis;
            if (sName.Length == 0)
            {
                DialogLayout.Refuse(this, txtName, CVResourceLoader.LoadString("msg_entername"));
                return;
            }
            if (sName != _Category.Name)
            {
                if (analysis.Categories.Contains(sName))
                {
                    DialogLayout.Refuse(this, txtName, CVResourceLoader.CreateString("msg_nameexists", sName));
                    return;
                }
                // The rename is addressed by the category's old name, read before it changes.
                analysis.Categories.RenameCategory(_Category.Name, sName);
            }
            this.DialogResult = DialogResult.OK;
            this.Close();
        }
    }

    /// <summary>
    /// Adds a category named as the user enters (CategoryName gives the starting name).
    /// </summary>
    public class NewCategory : Form
    {
        private ICVAnalysis _Analysis;
        private TextBox txtName;

        public NewCategory(ICVAnalysis analysis)
        {
            _Analysis = analysis;
            DialogLayout layout = new DialogLayout(this, CVResourceLoader.LoadString("title_newcategory"), 320);
            txtName = layout.Add(CVResourceLoader.LoadString("lbl_name"), new TextBox());
            layout.OK.Click += new EventHandler(btnOK_Click);
            layout.Done();
        }

        public string CategoryName
        {
            // Returns the raw text, untrimmed; the category itself is created under the trimmed
            // name.
            get { return txtName.Text; }
            set { txtName.Text = value; }
        }

        private void btnOK_Click(object sender, EventArgs e)
        {
            string sName = txtName.Text.Trim();
            if (sName.Length == 0)
            {
                DialogLayout.Refuse(this, txtName, CVResourceLoader.LoadString("msg_entername"));
                return;
            }
            // Unlike the rename dialogs, there is no current name to compare with, so any name
            // already in use is refused.
            if (_Analysis.Categories.Contains(sName))
            {
                DialogLayout.Refuse(this, txtName, CVResourceLoader.CreateString("msg_nameexists", sName));
                return;
            }
            _Analysis.Categories.NewCategory(sName);
            this.DialogResult = DialogResult.OK;
            this.Close();
        }
    }

    /// <summary>
    /// Asks what becomes of the components of a category being deleted: moved to another
    /// category, deleted with it, or left without category. The details list the components.
    /// </summary>
    public class DeleteCategoryConfirmation : Form
    {
        private Label lblMessage;
        private RadioButton rdoMove;
        private ComboBox cboCategory;
        private RadioButton rdoDelete;
        private RadioButton rdoKeep;
        private CheckBox chkDetails;
        private TextBox txtDetails;

        public DeleteCategoryConfirmation()
        {
            // Built with an empty title; the caller's Message and form text supply the wording.
            DialogLayout layout = new DialogLayout(this, "", 400);
            lblMessage = layout.Add("", new Label());
            lblMessage.Height = 48;
            // Rows added with an empty label leave column 0 blank, so the radio buttons and check
            // box line up under the field column.
            rdoMove = layout.Add("", new RadioButton());
            rdoMove.Text = CVResourceLoader.LoadString("str_movecomponents");
            rdoMove.Checked = true;
            cboCategory = layout.Add(CVResourceLoader.LoadString("lbl_category"), DialogLayout.DropDown());
            rdoDelete = layout.Add("", new RadioButton());
            rdoDelete.Text = CVResourceLoader.LoadString("str_deletecomponents");
            rdoKeep = layout.Add("", new RadioButton());
            rdoKeep.Text = CVResourceLoader.LoadString("str_keepcomponents");
            chkDetails = layout.Add("", new CheckBox());
            chkDetails.Text = CVResourceLoader.LoadString("str_showdetails");
            chkDetails.CheckedChanged += new EventHandler(chkDetails_CheckedChanged);
            txtDetails = layout.Add("", DialogLayout.MultiLine(100));
            txtDetails.ReadOnly = true;
            // OK closes the dialog straight through its DialogResult, with no Click handler and no
            // check of the choice.
            layout.OK.DialogResult = DialogResult.OK;
            layout.Done();
        }

        public string Message
        {
            get { return lblMessage.Text; }
            set { lblMessage.Text = value; }
        }

        public List<string> Categories
        {
            set
            {
                // The list replaces any earlier contents, and the first name is preselected as the
                // move target.
                cboCategory.Items.Clear();
                foreach (string sName in value) cboCategory.Items.Add(sName);
                if (cboCategory.Items.Count > 0)
                    cboCategory.SelectedIndex = 0;
                else
                    rdoDelete.Checked = true;
                // Move is disabled whenever the list is empty, so it cannot be chosen again
                // without a target.
                rdoMove.Enabled = cboCategory.Items.Count > 0;
            }
        }

        public string ComponentNames
        {
            set { txtDetails.Text = value; }
        }

        public bool ShowDetails
        {
            get { return chkDetails.Checked; }
            set
            {
                chkDetails.Checked = value;
                // Sets Visible directly because CheckedChanged fires only on a change: setting
                // false while the box is already unchecked still hides the details box, which
                // starts visible.
                txtDetails.Visible = value;
            }
        }

        /// <summary>
        /// When neither MoveComponents nor DeleteAllComponents is true, the keep option was chosen.
        /// </summary>
        public bool MoveComponents
        {
            get { return rdoMove.Checked; }
        }

        public bool DeleteAllComponents
        {
            get { return rdoDelete.Checked; }
        }

        public string SelectedCategory
        {
            // With a DropDownList combo, Text is the selected category's name, or empty when the
            // list is empty.
            get { return cboCategory.Text; }
        }

        private void chkDetails_CheckedChanged(object sender, EventArgs e)
        {
            txtDetails.Visible = chkDetails.Checked;
        }
    }

    /// <summary>
    /// Shows a layer's source and kind, and renames it or changes its description.
    /// </summary>
    public class LayerProperties : Form
    {
        private ICVFormsManager _FormsMgr;
        private ICVLayer _Layer;
        private TextBox txtName;
        private TextBox txtDescription;
        private TextBox txtSource;
        private TextBox txtGeometry;

        public LayerProperties(ICVFormsManager formsmgr)
        {
            // The analysis is taken from the forms manager only when OK is pressed.
            _FormsMgr = formsmgr;
            DialogLayout layout = new DialogLayout(this, CVResourceLoader.LoadString("title_layerproperties"), 420);
            txtName = layout.Add(CVResourceLoader.LoadString("lbl_name"), new TextBox());
            txtDescription = layout.Add(CVResourceLoader.LoadString("lbl_description"), DialogLayout.MultiLine(48));
            txtSource = layout.Add(CVResourceLoader.LoadString("lbl_source"), new TextBox());
            txtSource.ReadOnly = true;
            txtGeometry = layout.Add(CVResourceLoader.LoadString("lbl_geometry"), new TextBox());
            txtGeometry.ReadOnly = true;
            layout.OK.Click += new EventHandler(btnOK_Click);
            layout.Done();
            this.Load += new EventHandler(LayerProperties_Load);
        }

        /// <summary>
        /// Must be set before the dialog is shown, since Load reads every field from it.
        /// </summary>
        public ICVLayer Layer
        {
            get { return _Layer; }
            set { _Layer = value; }
        }

        private void LayerProperties_Load(object sender, EventArgs e)
        {
            txtName.Text = _Layer.Name;
            txtDescription.Text = _Layer.Description;
            // The source kind is shown as its text form in a read-only box.
            txtSource.Text = Convert.ToString(_Layer.SourceType);
            txtGeometry.Text = GUIHelper.GetGeometryTypeString(_Layer);
        }

        private void btnOK_Click(object sender, EventArgs e)
        {
            ICVAnalysis analysis = _FormsMgr.Analysis;
            string sName = txtName.Text.Trim();
            if (sName.Length == 0)
            {
                DialogLayout.Refuse(this, txtName, CVResourceLoader.LoadString("msg_entername"));
                return;
            }
            if (sName != _Layer.Name)
            {
                if (analysis.Layers.Contains(sName))
                {
                    DialogLayout.Refuse(this, txtName, CVResourceLoader.CreateString("msg_nameexists", sName));
                    return;
                }
                analysis.Layers.RenameLayer(_Layer, sName);
            }
            // The description is saved and the change event raised after a rename, as well as when
            // only the description changed.
            _Layer.Description = txtDescription.Text;
            analysis.RaiseComponentChanged(new ComponentEventArgs(_Layer));
            this.DialogResult = DialogResult.OK;
            this.Close();
        }
    }

    /// <summary>
    /// Creates a new empty layer of the analysis: its name, kind of geometry and whether it is
    /// dynamic.
    /// </summary>
    public class NewLayer : Form
    {
        private ICVAnalysis _Analysis;
        private TextBox txtName;
        private ComboBox cboGeometry;
        private CheckBox chkDynamic;

        public NewLayer(ICVAnalysis analysis)
        {
            _Analysis = analysis;
            DialogLayout layout = new DialogLayout(this, CVResourceLoader.LoadString("title_newlayer"), 340);
            txtName = layout.Add(CVResourceLoader.LoadString("lbl_name"), new TextBox());
            // The suggested starting name comes from the analysis's layers, based on the default
            // new-layer text.
            txtName.Text = analysis.Layers.GetValidName(CVResourceLoader.LoadString("str_newlayer"));
            // The combo holds the enum values themselves, so SelectedItem casts straight back to
            // the geometry type; Polygon is preselected.
            cboGeometry = layout.Add(CVResourceLoader.LoadString("lbl_geometry"), DialogLayout.DropDown(
                ecv_GeometryType.Polygon, ecv_GeometryType.Polyline, ecv_GeometryType.Point, ecv_GeometryType.MultiPoint, ecv_GeometryType.Null));
            chkDynamic = layout.Add("", new CheckBox());
            chkDynamic.Text = CVResourceLoader.LoadString("str_dynamic");
            // New layers are dynamic unless the user clears this box.
            chkDynamic.Checked = true;
            layout.OK.Click += new EventHandler(btnOK_Click);
            layout.Done();
        }

        private void btnOK_Click(object sender, EventArgs e)
        {
            string sName = txtName.Text.Trim();
            if (sName.Length == 0)
            {
                DialogLayout.Refuse(this, txtName, CVResourceLoader.LoadString("msg_entername"));
                return;
            }
            if (_Analysis.Layers.Contains(sName))
            {
                DialogLayout.Refuse(this, txtName, CVResourceLoader.CreateString("msg_nameexists", sName));
                return;
            }
            try
            {
                // Creates the layer directly in the analysis from the trimmed name, the chosen
                // geometry and the dynamic flag.
                _Analysis.Layers.NewLayer(sName, (ecv_GeometryType)cboGeometry.SelectedItem, chkDynamic.Checked);
            }
            catch (Exception ex)
            {
                // The stack trace is passed along with the message to be shown with it; the dialog
                // stays open so the input can be changed.
                MessageBox.Show(this, ex.Message, this.Text, System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Exclamation, MessageBoxDefaultButton.Button1, ex.StackTrace);
                return;
            }
            this.DialogResult = DialogResult.OK;
            this.Close();
        }
    }

    /// <summary>
    /// Asks where and how the charts are saved as images: the folder, the text before and after
    /// each chart's name, and the image format.
    /// </summary>
    public class SaveChartsDialog : Form
    {
        private TextBox txtTargetPath;
        private Button btnBrowse;
        private TextBox txtPrefix;
        private TextBox txtSuffix;
        private ComboBox cboImageType;

        public SaveChartsDialog(string sPath)
        {
            DialogLayout layout = new DialogLayout(this, CVResourceLoader.LoadString("title_savecharts"), 400);
            txtTargetPath = layout.Add(CVResourceLoader.LoadString("lbl_folder"), new TextBox());
            // The folder passed in is the starting value; Browse starts from whatever the box
            // holds.
            txtTargetPath.Text = sPath;
            // The Browse button takes its own unlabelled row below the folder box.
            btnBrowse = layout.Add("", new Button());
            btnBrowse.Text = CVResourceLoader.LoadString("btn_browse");
            btnBrowse.Click += new EventHandler(btnBrowse_Click);
            txtPrefix = layout.Add(CVResourceLoader.LoadString("lbl_prefix"), new TextBox());
            txtSuffix = layout.Add(CVResourceLoader.LoadString("lbl_suffix"), new TextBox());
            // The combo holds ImageFormat objects, so SelectedImageType returns one by a cast; Png
            // is preselected.
            cboImageType = layout.Add(CVResourceLoader.LoadString("lbl_imagetype"), DialogLayout.DropDown(
                ImageFormat.Png, ImageFormat.Jpeg, ImageFormat.Bmp, ImageFormat.Gif, ImageFormat.Tiff, ImageFormat.Emf));
            layout.OK.Click += new EventHandler(btnOK_Click);
            layout.Done();
        }

        public string TargetPath
        {
            get { return txtTargetPath.Text; }
        }

        public string FileNamePrefix
        {
            get { return txtPrefix.Text; }
        }

        public string FileNameSuffix
        {
            get { return txtSuffix.Text; }
        }

        public ImageFormat SelectedImageType
        {
            get { return (ImageFormat)cboImageType.SelectedItem; }
        }

        private void btnBrowse_Click(object sender, EventArgs e)
        {
            FolderBrowserDialog dlg = new FolderBrowserDialog();
            // The browser opens at the typed folder, and the box changes only when the user
            // confirms a folder.
            dlg.SelectedPath = txtTargetPath.Text;
            if (dlg.ShowDialog(this) == DialogResult.OK)
                txtTargetPath.Text = dlg.SelectedPath;
        }

        private void btnOK_Click(object sender, EventArgs e)
        {
            // Only the folder is checked; an empty path fails here because no directory has that
            // name. The prefix and suffix may be blank.
            if (!Directory.Exists(txtTargetPath.Text))
            {
                DialogLayout.Refuse(this, txtTargetPath, CVResourceLoader.CreateString("msg_foldernotfound", txtTargetPath.Text));
                return;
            }
            this.DialogResult = DialogResult.OK;
            this.Close();
        }
    }

    /// <summary>
    /// Edits the where conditions of a formula argument in a WhereConditionPanel.
    /// </summary>
    public class EditWhereConditions : Form
    {
        private WhereConditionPanel pnlWhere;
        private CheckBox chkRemove;

        /// <summary>
        /// Laid out by hand rather than with DialogLayout, because the condition panel has to fill
        /// the whole form.
        /// </summary>
        public EditWhereConditions(ICVFormsManager formsmgr)
        {
            this.Text = CVResourceLoader.LoadString("title_editwhere");
            this.StartPosition = FormStartPosition.CenterParent;
            this.ShowInTaskbar = false;
            this.ClientSize = new System.Drawing.Size(560, 320);
            this.BackColor = CVResourceLoader.GetColor("formbg");

            pnlWhere = new WhereConditionPanel(formsmgr);
            pnlWhere.Dock = DockStyle.Fill;
            chkRemove = new CheckBox();
            chkRemove.Text = CVResourceLoader.LoadString("str_removewhere");
            chkRemove.Dock = DockStyle.Bottom;
            // Hidden until the caller sets ShowRemoveWhereClause, so by default the clause can
            // only be edited.
            chkRemove.Visible = false;
            FlowLayoutPanel buttons = new FlowLayoutPanel();
            buttons.Dock = DockStyle.Bottom;
            buttons.FlowDirection = FlowDirection.RightToLeft;
            buttons.Height = 36;
            Button btnCancel = new Button();
            btnCancel.Text = CVResourceLoader.LoadString("btn_cancel");
            btnCancel.DialogResult = DialogResult.Cancel;
            Button btnOK = new Button();
            btnOK.Text = CVResourceLoader.LoadString("btn_ok");
            btnOK.Click += new EventHandler(btnOK_Click);
            buttons.Controls.Add(btnCancel);
            buttons.Controls.Add(btnOK);
            // The panel is added first and the two bottom-docked controls after it, so the buttons
            // are docked at the very bottom, the check box above them, and the panel fills the
            // rest.
            this.Controls.Add(pnlWhere);
            this.Controls.Add(chkRemove);
            this.Controls.Add(buttons);
            this.AcceptButton = btnOK;
            this.CancelButton = btnCancel;
        }

        /// <summary>
        /// The where clause; empty when the user chose to remove it.
        /// </summary>
        public string WhereString
        {
            get { return chkRemove.Checked ? "" : pnlWhere.WhereString; }
            set { pnlWhere.WhereString = value; }
        }

        public string LayerName
        {
            get { return pnlWhere.LayerName; }
            set { pnlWhere.LayerName = value; }
        }

        public string HostLayerName
        {
            get { return pnlWhere.HostLayerName; }
            set { pnlWhere.HostLayerName = value; }
        }

        public bool ShowRemoveWhereClause
        {
            set { chkRemove.Visible = value; }
        }

        private void btnOK_Click(object sender, EventArgs e)
        {
            // The panel's conditions are checked only when the clause is kept; removing it needs
            // no valid condition.
            if (!chkRemove.Checked && !pnlWhere.IsValid)
            {
                MessageBox.Show(this, CVResourceLoader.LoadString("msg_badwhere"), this.Text, System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Exclamation);
                return;
            }
            this.DialogResult = DialogResult.OK;
            this.Close();
        }
    }

    /// <summary>
    /// Shows what a formula gives in each scenario for the element it is written for. A formula of
    /// a layer's attribute gives a value per feature, so only its check result is shown.
    /// </summary>
    public class FormulaPreview : Form
    {
        private ICVAnalysis _Analysis;
        private ICVFormula _Formula;
        private ICVElement _Element;
        private string _sElementName;
        private string _sLayerName;
        /// <summary>
        /// Indicator unless the caller says otherwise; with no layer name and no attribute element,
        /// this means one computed value per scenario.
        /// </summary>
        private ecv_ComponentType _ElementType = ecv_ComponentType.Indicator;
        private int _iDecimals = 2;
        private ListView lstValues;

        public FormulaPreview(ICVAnalysis analysis)
        {
            _Analysis = analysis;
            this.Text = CVResourceLoader.LoadString("title_previewresults");
            this.StartPosition = FormStartPosition.CenterParent;
            this.ShowInTaskbar = false;
            this.ClientSize = new System.Drawing.Size(360, 260);
            lstValues = new ListView();
            lstValues.View = View.Details;
            lstValues.FullRowSelect = true;
            lstValues.Dock = DockStyle.Fill;
            lstValues.Columns.Add(CVResourceLoader.LoadString("grd_Scenario"), 180);
            lstValues.Columns.Add(CVResourceLoader.LoadString("grd_Value"), 150);
            this.Controls.Add(lstValues);
            this.Load += new EventHandler(FormulaPreview_Load);
        }

        public ICVFormula Formula
        {
            get { return _Formula; }
            set { _Formula = value; }
        }

        public ICVElement Element
        {
            get { return _Element; }
            set { _Element = value; }
        }

        public string ElementName
        {
            get { return _sElementName; }
            set { _sElementName = value; }
        }

        public string LayerName
        {
            get { return _sLayerName; }
            set { _sLayerName = value; }
        }

        public ecv_ComponentType ElementType
        {
            get { return _ElementType; }
            set { _ElementType = value; }
        }

        public int Decimals
        {
            get { return _iDecimals; }
            set { _iDecimals = value; }
        }

        private void FormulaPreview_Load(object sender, EventArgs e)
        {
            lstValues.Items.Clear();
            // Any of the three signs is enough to treat the formula as per-feature; in that case
            // it is checked but not run, so every scenario row shows the same text or the same
            // error.
            bool bPerFeature = _ElementType == ecv_ComponentType.Attribute || _Element is ICVAttribute || !string.IsNullOrEmpty(_sLayerName);
            foreach (ICVScenario scenario in _Analysis.Scenarios)
            {
                string sValue;
                try
                {
                    if (bPerFeature)
                    {
                        _Formula.Verify();
                        sValue = CVResourceLoader.LoadString("str_pervalue");
                    }
                    else
                    {
                        // The scenario and the host element are set as local variables before
                        // every run, so each scenario's value is computed against that scenario.
                        _Formula.SetLocalVariable("__scenario", scenario);
                        _Formula.SetLocalVariable("__hostelement", _Element);
                        object value = _Formula.Execute();
                        if (value is double)
                            sValue = Math.Round((double)value, _iDecimals).ToString();
                        else
                            sValue = Convert.ToString(value);
                    }
                }
                catch (Exception ex)
                {
                    // A failure in one scenario puts the error message in that row's value column,
                    // and the other scenarios are still evaluated.
                    sValue = ex.Message;
                }
                ListViewItem item = new ListViewItem(scenario.Name);
                item.SubItems.Add(sValue);
                lstValues.Items.Add(item);
            }
        }
    }

    /// <summary>
    /// Asks where the analysis log is exported and whether the archive is exported too.
    /// </summary>
    public class AnalysisLogExport : Form
    {
        private ICVAnalysis _Analysis;
        private TextBox txtFileName;
        private Button btnBrowse;
        private CheckBox chkExportAll;

        public AnalysisLogExport(ICVAnalysis analysis)
        {
            _Analysis = analysis;
            DialogLayout layout = new DialogLayout(this, CVResourceLoader.LoadString("title_exportlog"), 420);
            txtFileName = layout.Add(CVResourceLoader.LoadString("lbl_file"), new TextBox());
            // The default file is AnalysisLog.csv in the analysis's folder.
            txtFileName.Text = Path.Combine(analysis.Path, "AnalysisLog.csv");
            btnBrowse = layout.Add("", new Button());
            btnBrowse.Text = CVResourceLoader.LoadString("btn_browse");
            btnBrowse.Click += new EventHandler(btnBrowse_Click);
            chkExportAll = layout.Add("", new CheckBox());
            chkExportAll.Text = CVResourceLoader.LoadString("str_exportarchive");
            layout.OK.Click += new EventHandler(btnOK_Click);
            layout.Done();
        }

        /// <summary>
        /// Whether there is an archive to export with the log.
        /// </summary>
        public bool HasArchive
        {
            set
            {
                chkExportAll.Enabled = value;
                // Clearing the box as well as disabling it keeps ExportAll false when there is no
                // archive.
                if (!value) chkExportAll.Checked = false;
            }
        }

        public string ExportFileName
        {
            get { return txtFileName.Text; }
        }

        public bool ExportAll
        {
            get { return chkExportAll.Checked; }
        }

        private void btnBrowse_Click(object sender, EventArgs e)
        {
            SaveFileDialog dlg = new SaveFileDialog();
            dlg.FileName = txtFileName.Text;
            // CSV files are listed first, with all files as the second choice.
            dlg.Filter = "CSV (*.csv)|*.csv|All files (*.*)|*.*";
            if (dlg.ShowDialog(this) == DialogResult.OK)
                txtFileName.Text = dlg.FileName;
        }

        private void btnOK_Click(object sender, EventArgs e)
        {
            // The file name only has to be non-blank here; the folder and the file are not
            // checked.
            if (txtFileName.Text.Trim().Length == 0)
            {
                DialogLayout.Refuse(this, txtFileName, CVResourceLoader.LoadString("msg_enterfilename"));
                return;
            }
            this.DialogResult = DialogResult.OK;
            this.Close();
        }
    }
}
