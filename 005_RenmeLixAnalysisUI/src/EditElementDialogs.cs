/*
 * Three modal dialogs create or change elements of the analysis that the forms manager holds:
 * assumptions with a range of values, indicators with a formula, and calculated attributes on a
 * layer. Each dialog works the same way. The caller sets Mode, an optional element and starting
 * values through write-only properties before showing it. The Load handler fills the controls from
 * the element and then applies new-element overrides. The OK handler checks the name and input,
 * then either creates the element through its collection or renames and updates the existing one,
 * and closes with DialogResult.OK. The indicator and attribute dialogs hand formula and units to a
 * FormulaEditor and copy them back only when it returns OK.
 */
using System;
using System.Collections;
using System.Windows.Forms;
using RenmeLix.Analysis;
using RenmeLix.Utility;

using MessageBox = RenmeLix.BasicUI.MessageBox;

namespace RenmeLix.AnalysisUI
{
    /// <summary>
    /// The part of the assumption dialog that has the focus first: its name and description, or
    /// its range of values.
    /// </summary>
    public enum EditAssumptionTabs
    {
        /// <summary>
        /// Puts the focus on the name box when the dialog loads; this is the field's default.
        /// </summary>
        eatGeneralTab,
        /// <summary>
        /// Puts the focus on the minimum box instead.
        /// </summary>
        eatRangeTab
    }

    /// <summary>
    /// Creates an assumption (Mode NewElement; with Assumption set, a copy of it named
    /// InitialName) or changes one (Mode EditElement): name, category, description, units, fixed or
    /// variable, and its range of values.
    /// </summary>
    public class EditAssumption : Form
    {
        /// <summary>
        /// Supplies Analysis, which InitializeComponent already reads for the category list, so it
        /// must be non-null when the constructor runs.
        /// </summary>
        private ICVFormsManager _FormsMgr;
        /// <summary>
        /// In EditElement mode, OK reads _Assumption.Name, so the caller must set Assumption before
        /// the dialog can be confirmed.
        /// </summary>
        private EditElementMode _Mode = EditElementMode.EditElement;
        /// <summary>
        /// In NewElement mode, a non-null value only prefills the controls and is not changed.
        /// After OK, the field holds the created or edited assumption for the caller to read.
        /// </summary>
        private ICVAssumption _Assumption;
        /// <summary>
        /// Read only in NewElement mode, where it replaces both the template's name and the
        /// generated name.
        /// </summary>
        private string _sInitialName;
        private string _sDefaultCategory;
        private EditAssumptionTabs _InitialTab = EditAssumptionTabs.eatGeneralTab;

        private TextBox txtName;
        private ComboBox cboCategory;
        private TextBox txtDescription;
        private TextBox txtUnits;
        private CheckBox chkFixed;
        private ComboBox cboRangeType;
        private TextBox txtMinimum;
        private TextBox txtMaximum;
        private TextBox txtDefault;
        private TextBox txtIncrement;
        private TextBox txtChoices;

        /// <summary>
        /// The forms manager is stored before InitializeComponent because building the category
        /// list needs its Analysis.
        /// </summary>
        public EditAssumption(ICVFormsManager formsmgr)
        {
            _FormsMgr = formsmgr;
            InitializeComponent();
        }

        /// <summary>
        /// Adds the controls through DialogLayout in display order. The range-type handler is
        /// attached here, so when Load later sets SelectedIndex, ShowRangeFields runs as well. The
        /// order of the four range entries must match RangeIndex and SelectedRangeType.
        /// </summary>
        private void InitializeComponent()
        {
            DialogLayout layout = new DialogLayout(this, CVResourceLoader.LoadString("title_editassumption"), 380);
            txtName = layout.Add(CVResourceLoader.LoadString("lbl_name"), new TextBox());
            cboCategory = layout.Add(CVResourceLoader.LoadString("lbl_category"), DialogLayout.Categories(_FormsMgr.Analysis));
            txtDescription = layout.Add(CVResourceLoader.LoadString("lbl_description"), DialogLayout.MultiLine(48));
            txtUnits = layout.Add(CVResourceLoader.LoadString("lbl_units"), new TextBox());
            chkFixed = layout.Add("", new CheckBox());
            chkFixed.Text = CVResourceLoader.LoadString("str_fixed");
            cboRangeType = layout.Add(CVResourceLoader.LoadString("lbl_rangetype"), DialogLayout.DropDown(
                CVResourceLoader.LoadString("str_range_continuous"), CVResourceLoader.LoadString("str_range_numbers"),
                CVResourceLoader.LoadString("str_range_strings"), CVResourceLoader.LoadString("str_range_yesno")));
            cboRangeType.SelectedIndexChanged += new EventHandler(cboRangeType_SelectedIndexChanged);
            txtMinimum = layout.Add(CVResourceLoader.LoadString("lbl_minimum"), new TextBox());
            txtMaximum = layout.Add(CVResourceLoader.LoadString("lbl_maximum"), new TextBox());
            txtIncrement = layout.Add(CVResourceLoader.LoadString("lbl_increment"), new TextBox());
            txtDefault = layout.Add(CVResourceLoader.LoadString("lbl_default"), new TextBox());
            txtChoices = layout.Add(CVResourceLoader.LoadString("lbl_choices"), DialogLayout.MultiLine(64));
            layout.OK.Click += new EventHandler(btnOK_Click);
            layout.Done();
            this.Name = "EditAssumption";
            this.Load += new EventHandler(EditAssumption_Load);
        }

        public EditElementMode Mode
        {
            get { return _Mode; }
            set { _Mode = value; }
        }

        /// <summary>
        /// After a successful OK, this is the assumption that was created or changed.
        /// </summary>
        public ICVAssumption Assumption
        {
            get { return _Assumption; }
            set { _Assumption = value; }
        }

        public string InitialName
        {
            set { _sInitialName = value; }
        }

        /// <summary>
        /// Applied only for a new assumption with no template.
        /// </summary>
        public string DefaultCategory
        {
            set { _sDefaultCategory = value; }
        }

        public EditAssumptionTabs InitialTab
        {
            set { _InitialTab = value; }
        }

        /// <summary>
        /// Read through the forms manager on each use instead of being cached.
        /// </summary>
        private ICVAnalysis Analysis
        {
            get { return _FormsMgr.Analysis; }
        }

        /// <summary>
        /// The steps run in a fixed order: placeholder values, then the template's values, then
        /// new-element overrides, and last the enabling of the range fields, so that each step can
        /// overwrite the one before.
        /// </summary>
        private void EditAssumption_Load(object sender, EventArgs e)
        {
            // Setting ActiveControl during Load decides which control has the focus when the form
            // first appears.
            this.ActiveControl = _InitialTab == EditAssumptionTabs.eatRangeTab ? (Control)txtMinimum : txtName;
            // These placeholders give a fresh continuous range of 0 to 100 in steps of 1,
            // defaulting to 0. A template's range overwrites them.
            txtMinimum.Text = "0";
            txtMaximum.Text = "100";
            txtIncrement.Text = "1";
            txtDefault.Text = "0";
            if (_Assumption != null)
            {
                txtName.Text = _Assumption.Name;
                cboCategory.Text = _Assumption.Category;
                txtDescription.Text = _Assumption.Description;
                txtUnits.Text = _Assumption.Units;
                chkFixed.Checked = _Assumption.IsFixed;
                // Setting the index fires SelectedIndexChanged, which updates which range fields
                // are enabled.
                cboRangeType.SelectedIndex = RangeIndex(_Assumption.Range.Type);
                // The two interface checks run independently, so whichever the range implements
                // decides which controls get filled.
                ICVContinuousRange continuous = _Assumption.Range as ICVContinuousRange;
                if (continuous != null)
                {
                    txtMinimum.Text = Convert.ToString(continuous.Minimum);
                    txtMaximum.Text = Convert.ToString(continuous.Maximum);
                    txtIncrement.Text = Convert.ToString(continuous.Increment);
                    txtDefault.Text = Convert.ToString(continuous.Default);
                }
                ICVDiscreteRange discrete = _Assumption.Range as ICVDiscreteRange;
                if (discrete != null)
                {
                    ArrayList lines = new ArrayList();
                    // With no choices the array is empty and string.Join gives an empty box.
                    if (discrete.Choices != null)
                        foreach (object choice in discrete.Choices) lines.Add(Convert.ToString(choice));
                    // Shows one choice per line, so the choices Low and High appear as two lines,
                    // which OK splits again through txtChoices.Lines.
                    txtChoices.Text = string.Join(Environment.NewLine, (string[])lines.ToArray(typeof(string)));
                    // For a yes/no range, OK reads this text back: it treats 0 or false as false
                    // and any other text as true.
                    if (discrete.Default != null) txtDefault.Text = discrete.Default.AsString();
                }
            }
            // InitialName wins. Without it and without a template, the collection builds a valid
            // name from the base string. A template with no InitialName leaves the template's
            // name.
            if (_Mode == EditElementMode.NewElement)
            {
                if (_sInitialName != null)
                    txtName.Text = _sInitialName;
                else if (_Assumption == null)
                    txtName.Text = Analysis.Assumptions.GetValidName(CVResourceLoader.LoadString("str_newassumption"));
                // A template's category is kept; the default category only fills a blank new
                // assumption.
                if (_Assumption == null && _sDefaultCategory != null)
                    cboCategory.Text = _sDefaultCategory;
            }
            else
            {
                // The kind of range of an existing assumption stays as it is.
                cboRangeType.Enabled = false;
            }
            // Runs at the end because setting SelectedIndex fires the handler only when the index
            // changes. An index of -1 (nothing chosen) counts as continuous.
            ShowRangeFields();
        }

        /// <summary>
        /// The inverse of SelectedRangeType. Continuous and any type not listed map to position 0.
        /// </summary>
        private static int RangeIndex(ecv_RangeType type)
        {
            switch (type)
            {
                case ecv_RangeType.ChoiceNumber: return 1;
                case ecv_RangeType.ChoiceString: return 2;
                case ecv_RangeType.ChoiceBoolean: return 3;
            }
            return 0;
        }

        /// <summary>
        /// Any index other than 1 to 3, including -1, gives Continuous.
        /// </summary>
        private ecv_RangeType SelectedRangeType
        {
            get
            {
                switch (cboRangeType.SelectedIndex)
                {
                    case 1: return ecv_RangeType.ChoiceNumber;
                    case 2: return ecv_RangeType.ChoiceString;
                    case 3: return ecv_RangeType.ChoiceBoolean;
                }
                return ecv_RangeType.Continuous;
            }
        }

        private void cboRangeType_SelectedIndexChanged(object sender, EventArgs e)
        {
            ShowRangeFields();
        }

        /// <summary>
        /// Minimum, maximum and increment apply only to a continuous range. The choices box serves
        /// number and string lists. Yes/no has fixed choices, so that case leaves both groups
        /// disabled. The default box stays enabled for every type.
        /// </summary>
        private void ShowRangeFields()
        {
            bool bContinuous = SelectedRangeType == ecv_RangeType.Continuous;
            txtMinimum.Enabled = bContinuous;
            txtMaximum.Enabled = bContinuous;
            txtIncrement.Enabled = bContinuous;
            txtChoices.Enabled = SelectedRangeType == ecv_RangeType.ChoiceNumber || SelectedRangeType == ecv_RangeType.ChoiceString;
        }

        /// <summary>
        /// Runs its checks in order: the name is not blank, the name is not a duplicate, and the
        /// range parses and makes sense. Each refusal returns with the dialog still open and
        /// nothing changed, because the assumption is touched only after every check passes.
        /// </summary>
        private void btnOK_Click(object sender, EventArgs e)
        {
            // The trimmed name is used for both the checks and the stored name.
            string sName = txtName.Text.Trim();
            if (sName.Length == 0)
            {
                DialogLayout.Refuse(this, txtName, CVResourceLoader.LoadString("msg_entername"));
                return;
            }
            bool bNew = _Mode == EditElementMode.NewElement;
            // When editing, keeping the same name skips the check, so the assumption does not
            // clash with itself.
            if ((bNew || sName != _Assumption.Name) && Analysis.Assumptions.Contains(sName))
            {
                DialogLayout.Refuse(this, txtName, CVResourceLoader.CreateString("msg_nameexists", sName));
                return;
            }
            // These stay zero for list ranges and are used only if the assumption's range is
            // continuous.
            double dMin = 0, dMax = 0, dIncrement = 0, dDefault = 0;
            ArrayList choices = new ArrayList();
            ecv_RangeType rangeType = SelectedRangeType;
            try
            {
                if (rangeType == ecv_RangeType.Continuous)
                {
                    dMin = Convert.ToDouble(txtMinimum.Text);
                    dMax = Convert.ToDouble(txtMaximum.Text);
                    dIncrement = Convert.ToDouble(txtIncrement.Text);
                    dDefault = Convert.ToDouble(txtDefault.Text);
                    // For example, minimum 0, maximum 100 and default 150 is refused, while
                    // minimum, maximum and default all equal to 5 is accepted. The increment is
                    // not checked.
                    if (dMin > dMax || dDefault < dMin || dDefault > dMax)
                    {
                        DialogLayout.Refuse(this, txtDefault, CVResourceLoader.LoadString("msg_badrange"));
                        return;
                    }
                }
                else if (rangeType == ecv_RangeType.ChoiceBoolean)
                {
                    // A yes/no range always gets exactly these two choices, true then false.
                    choices.Add(true);
                    choices.Add(false);
                }
                else
                {
                    // Blank lines are skipped and every other line is trimmed. For example, the
                    // lines "1", "" and " 2.5 " give the numbers 1 and 2.5. Duplicate lines are
                    // kept.
                    foreach (string sLine in txtChoices.Lines)
                    {
                        if (sLine.Trim().Length == 0) continue;
                        if (rangeType == ecv_RangeType.ChoiceNumber)
                            choices.Add(Convert.ToDouble(sLine.Trim()));
                        else
                            choices.Add(sLine.Trim());
                    }
                    // At least one choice is required, because setting the default later reads
                    // choices[0].
                    if (choices.Count == 0)
                    {
                        DialogLayout.Refuse(this, txtChoices, CVResourceLoader.LoadString("msg_badrange"));
                        return;
                    }
                }
            }
            catch (FormatException)
            {
                // Catches any number that failed to parse in either branch above.
                DialogLayout.Refuse(this, txtMinimum, CVResourceLoader.LoadString("msg_badrange"));
                return;
            }

            // When editing, the existing object is changed in place. For a new assumption,
            // NewAssumption takes only the range type, and its Range is filled in below.
            ICVAssumption assumption = _Assumption;
            if (bNew)
            {
                assumption = Analysis.Assumptions.NewAssumption(sName, rangeType, chkFixed.Checked, cboCategory.Text, txtDescription.Text, txtUnits.Text);
            }
            else
            {
                // Renaming goes through the collection, and only when the trimmed name differs.
                if (sName != assumption.Name)
                    Analysis.Assumptions.RenameAssumption(assumption, sName);
                assumption.Category = cboCategory.Text;
                assumption.Description = txtDescription.Text;
                assumption.Units = txtUnits.Text;
                assumption.IsFixed = chkFixed.Checked;
            }

            // When editing, the range type combo is disabled, so the range's interface matches the
            // type whose values were parsed above.
            ICVContinuousRange continuous = assumption.Range as ICVContinuousRange;
            if (continuous != null)
            {
                continuous.Minimum = dMin;
                continuous.Maximum = dMax;
                continuous.Increment = dIncrement;
                continuous.Default = dDefault;
            }
            ICVDiscreteRange discrete = assumption.Range as ICVDiscreteRange;
            if (discrete != null)
            {
                discrete.Choices = choices;
                object first = choices[0];
                if (rangeType == ecv_RangeType.ChoiceBoolean)
                    discrete.Default = new CVValue(txtDefault.Text != "0" && txtDefault.Text.ToLower() != "false");
                else if (first is double)
                    discrete.Default = new CVValue((double)first);
                else
                    discrete.Default = new CVValue(Convert.ToString(first));
            }
            // A new assumption takes its default values. An edited one raises the change event
            // instead.
            if (bNew)
                assumption.SetValuesToDefault();
            else
                Analysis.RaiseComponentChanged(new ComponentEventArgs(assumption));
            // Stored so the caller can read the result through Assumption.
            _Assumption = assumption;
            this.DialogResult = DialogResult.OK;
            this.Close();
        }
    }

    /// <summary>
    /// Creates an indicator (Mode NewElement; with Indicator set, a copy of it named InitialName)
    /// or changes one (Mode EditElement): name, category, description, units and the formula,
    /// which the formula editor edits.
    /// </summary>
    public class EditIndicator : Form
    {
        private ICVFormsManager _FormsMgr;
        private EditElementMode _Mode = EditElementMode.EditElement;
        /// <summary>
        /// In EditElement mode this must be set, because OK reads its Name. After OK it holds the
        /// created or edited indicator.
        /// </summary>
        private ICVIndicator _Indicator;
        private string _sInitialName;
        private string _sDefaultCategory;
        /// <summary>
        /// Read by the Shown handler and not changed after that.
        /// </summary>
        private bool _bInitialEditFormula = false;

        private TextBox txtName;
        private ComboBox cboCategory;
        private TextBox txtDescription;
        private TextBox txtUnits;
        private TextBox txtFormula;
        private Button btnEditFormula;

        public EditIndicator(ICVFormsManager formsmgr)
        {
            _FormsMgr = formsmgr;
            InitializeComponent();
        }

        /// <summary>
        /// Builds the controls through DialogLayout and attaches Load, which fills the fields, and
        /// Shown, which can open the formula editor straight away.
        /// </summary>
        private void InitializeComponent()
        {
            DialogLayout layout = new DialogLayout(this, CVResourceLoader.LoadString("title_editindicator"), 420);
            txtName = layout.Add(CVResourceLoader.LoadString("lbl_name"), new TextBox());
            cboCategory = layout.Add(CVResourceLoader.LoadString("lbl_category"), DialogLayout.Categories(_FormsMgr.Analysis));
            txtDescription = layout.Add(CVResourceLoader.LoadString("lbl_description"), DialogLayout.MultiLine(48));
            txtUnits = layout.Add(CVResourceLoader.LoadString("lbl_units"), new TextBox());
            txtFormula = layout.Add(CVResourceLoader.LoadString("lbl_formula"), DialogLayout.MultiLine(80));
            btnEditFormula = layout.Add("", new Button());
            btnEditFormula.Text = CVResourceLoader.LoadString("btn_editformula");
            btnEditFormula.Click += new EventHandler(btnEditFormula_Click);
            layout.OK.Click += new EventHandler(btnOK_Click);
            layout.Done();
            this.Name = "EditIndicator";
            this.Load += new EventHandler(EditIndicator_Load);
            this.Shown += new EventHandler(EditIndicator_Shown);
        }

        public EditElementMode Mode
        {
            get { return _Mode; }
            set { _Mode = value; }
        }

        public ICVIndicator Indicator
        {
            get { return _Indicator; }
            set { _Indicator = value; }
        }

        public string InitialName
        {
            set { _sInitialName = value; }
        }

        public string DefaultCategory
        {
            set { _sDefaultCategory = value; }
        }

        /// <summary>
        /// When true the formula editor opens as soon as the dialog shows.
        /// </summary>
        public bool InitialEditFormula
        {
            set { _bInitialEditFormula = value; }
        }

        private ICVAnalysis Analysis
        {
            get { return _FormsMgr.Analysis; }
        }

        /// <summary>
        /// Fills the controls from the indicator, then applies the new-element name and category
        /// rules, which work the same as in EditAssumption.
        /// </summary>
        private void EditIndicator_Load(object sender, EventArgs e)
        {
            if (_Indicator != null)
            {
                txtName.Text = _Indicator.Name;
                cboCategory.Text = _Indicator.Category;
                txtDescription.Text = _Indicator.Description;
                txtUnits.Text = _Indicator.Units;
                txtFormula.Text = _Indicator.FormulaString;
            }
            if (_Mode == EditElementMode.NewElement)
            {
                if (_sInitialName != null)
                    txtName.Text = _sInitialName;
                else if (_Indicator == null)
                    txtName.Text = Analysis.Indicators.GetValidName(CVResourceLoader.LoadString("str_newindicator"));
                if (_Indicator == null && _sDefaultCategory != null)
                    cboCategory.Text = _sDefaultCategory;
            }
        }

        /// <summary>
        /// Shown fires once the dialog is visible, so the formula editor opens over it with this
        /// dialog as its owner.
        /// </summary>
        private void EditIndicator_Shown(object sender, EventArgs e)
        {
            if (_bInitialEditFormula)
                btnEditFormula_Click(this, EventArgs.Empty);
        }

        /// <summary>
        /// When editing, the stored indicator is the editor's host. Otherwise the editor gets the
        /// name typed so far and the element type. The box's current formula and units are passed
        /// in, so edits not yet saved carry over. Cancel leaves both boxes unchanged, and the
        /// editor is disposed in both cases.
        /// </summary>
        private void btnEditFormula_Click(object sender, EventArgs e)
        {
            FormulaEditor fe = new FormulaEditor(_FormsMgr);
            if (_Mode == EditElementMode.EditElement && _Indicator != null)
            {
                fe.HostElement = _Indicator;
            }
            else
            {
                fe.HostElementName = txtName.Text;
                fe.HostElementType = ecv_ComponentType.Indicator;
            }
            fe.FormulaString = txtFormula.Text;
            fe.Units = txtUnits.Text;
            if (fe.ShowDialog(this) == DialogResult.OK)
            {
                txtFormula.Text = fe.FormulaString;
                txtUnits.Text = fe.Units;
            }
            fe.Dispose();
        }

        private void btnOK_Click(object sender, EventArgs e)
        {
            string sName = txtName.Text.Trim();
            if (sName.Length == 0)
            {
                DialogLayout.Refuse(this, txtName, CVResourceLoader.LoadString("msg_entername"));
                return;
            }
            bool bNew = _Mode == EditElementMode.NewElement;
            // The same duplicate rule as in EditAssumption: keeping the current name skips the
            // check.
            if ((bNew || sName != _Indicator.Name) && Analysis.Indicators.Contains(sName))
            {
                DialogLayout.Refuse(this, txtName, CVResourceLoader.CreateString("msg_nameexists", sName));
                return;
            }
            // Any exception from creating, renaming or setting the formula is shown with its stack
            // trace, and the dialog stays open. Changes made before the throw are not undone.
            try
            {
                if (bNew)
                {
                    _Indicator = Analysis.Indicators.NewIndicator(sName, cboCategory.Text, txtDescription.Text, txtUnits.Text, txtFormula.Text);
                }
                else
                {
                    if (sName != _Indicator.Name)
                        Analysis.Indicators.RenameIndicator(_Indicator, sName);
                    _Indicator.Category = cboCategory.Text;
                    _Indicator.Description = txtDescription.Text;
                    _Indicator.Units = txtUnits.Text;
                    // The formula is set again only when its text differs from the stored formula.
                    if (_Indicator.FormulaString != txtFormula.Text)
                        _Indicator.SetFormulaString(txtFormula.Text, true);
                    // Only edits raise the change event. A new indicator is created through
                    // NewIndicator and raises none here.
                    Analysis.RaiseComponentChanged(new ComponentEventArgs(_Indicator));
                }
            }
            catch (Exception ex)
            {
                MessageBox.Show(this, ex.Message, this.Text, System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Exclamation, MessageBoxDefaultButton.Button1, ex.StackTrace);
                return;
            }
            this.DialogResult = DialogResult.OK;
            this.Close();
        }
    }

    /// <summary>
    /// Creates a calculated attribute on a layer (Mode NewElement; with Attribute set, a copy of it
    /// named InitialName) or changes one (Mode EditElement): layer, name, category, description,
    /// units, kind of value and the formula, which the formula editor edits.
    /// </summary>
    public class EditCalculatedAttribute : Form
    {
        private ICVFormsManager _FormsMgr;
        private EditElementMode _Mode = EditElementMode.EditElement;
        private ICVAttribute _Attribute;
        private string _sInitialName;
        private string _sDefaultCategory;
        /// <summary>
        /// Preselects a layer only when no template attribute is given.
        /// </summary>
        private string _sLayerName;
        /// <summary>
        /// Honoured only in NewElement mode; edits always lock the layer.
        /// </summary>
        private bool _bAllowLayerChange = true;
        /// <summary>
        /// Honoured only in NewElement mode; edits always lock the kind of value.
        /// </summary>
        private bool _bAllowDataTypeChange = true;
        /// <summary>
        /// Applied only to a new attribute with no template.
        /// </summary>
        private ecv_NewAttributeDataType _InitialDataType = ecv_NewAttributeDataType.Number;
        private bool _bInitialEditFormula = false;

        private ComboBox cboLayer;
        private TextBox txtName;
        private ComboBox cboCategory;
        private TextBox txtDescription;
        private TextBox txtUnits;
        private ComboBox cboDataType;
        private TextBox txtFormula;
        private Button btnEditFormula;

        public EditCalculatedAttribute(ICVFormsManager formsmgr)
        {
            _FormsMgr = formsmgr;
            InitializeComponent();
        }

        /// <summary>
        /// The layer list is filled once, from the layers present when the dialog is built. The
        /// kind-of-value combo holds the enum values themselves, which Load and OK set and read
        /// through SelectedItem.
        /// </summary>
        private void InitializeComponent()
        {
            DialogLayout layout = new DialogLayout(this, CVResourceLoader.LoadString("title_editattribute"), 420);
            cboLayer = layout.Add(CVResourceLoader.LoadString("lbl_layer"), DialogLayout.DropDown());
            foreach (ICVLayer layer in _FormsMgr.Analysis.Layers)
                cboLayer.Items.Add(layer.Name);
            txtName = layout.Add(CVResourceLoader.LoadString("lbl_name"), new TextBox());
            cboCategory = layout.Add(CVResourceLoader.LoadString("lbl_category"), DialogLayout.Categories(_FormsMgr.Analysis));
            txtDescription = layout.Add(CVResourceLoader.LoadString("lbl_description"), DialogLayout.MultiLine(48));
            txtUnits = layout.Add(CVResourceLoader.LoadString("lbl_units"), new TextBox());
            cboDataType = layout.Add(CVResourceLoader.LoadString("lbl_datatype"), DialogLayout.DropDown(
                ecv_NewAttributeDataType.Number, ecv_NewAttributeDataType.Boolean, ecv_NewAttributeDataType.Text));
            txtFormula = layout.Add(CVResourceLoader.LoadString("lbl_formula"), DialogLayout.MultiLine(80));
            btnEditFormula = layout.Add("", new Button());
            btnEditFormula.Text = CVResourceLoader.LoadString("btn_editformula");
            btnEditFormula.Click += new EventHandler(btnEditFormula_Click);
            layout.OK.Click += new EventHandler(btnOK_Click);
            layout.Done();
            this.Name = "EditCalculatedAttribute";
            this.Load += new EventHandler(EditCalculatedAttribute_Load);
            this.Shown += new EventHandler(EditCalculatedAttribute_Shown);
        }

        public EditElementMode Mode
        {
            get { return _Mode; }
            set { _Mode = value; }
        }

        public ICVAttribute Attribute
        {
            get { return _Attribute; }
            set { _Attribute = value; }
        }

        public string InitialName
        {
            set { _sInitialName = value; }
        }

        public string DefaultCategory
        {
            set { _sDefaultCategory = value; }
        }

        public string LayerName
        {
            get { return _sLayerName; }
            set { _sLayerName = value; }
        }

        public bool AllowLayerChange
        {
            set { _bAllowLayerChange = value; }
        }

        /// <summary>
        /// The kind of value a new attribute starts with.
        /// </summary>
        public ecv_NewAttributeDataType InitialDataType
        {
            set { _InitialDataType = value; }
        }

        public bool AllowDataTypeChange
        {
            set { _bAllowDataTypeChange = value; }
        }

        public bool InitialEditFormula
        {
            set { _bInitialEditFormula = value; }
        }

        private ICVAnalysis Analysis
        {
            get { return _FormsMgr.Analysis; }
        }

        private void EditCalculatedAttribute_Load(object sender, EventArgs e)
        {
            if (_Attribute != null)
            {
                // The template's layer name selects the matching entry, if one exists.
                cboLayer.Text = _Attribute.Layer.Name;
                txtName.Text = _Attribute.Name;
                cboCategory.Text = _Attribute.Category;
                txtDescription.Text = _Attribute.Description;
                txtUnits.Text = _Attribute.Units;
                txtFormula.Text = _Attribute.FormulaString;
                // The boolean flag is checked first because a yes/no attribute is stored in a
                // small-integer field, as OK shows. Other field types leave the combo as it was
                // built.
                if (_Attribute.IsBoolean)
                    cboDataType.SelectedItem = ecv_NewAttributeDataType.Boolean;
                else if (_Attribute.DataType == ecv_FieldType.String)
                    cboDataType.SelectedItem = ecv_NewAttributeDataType.Text;
            }
            else if (_sLayerName != null)
            {
                cboLayer.Text = _sLayerName;
            }
            // Falls back to the first layer when no name was given or the name matched nothing.
            // With no layers, the index stays -1 and OK refuses.
            if (cboLayer.SelectedIndex < 0 && cboLayer.Items.Count > 0)
                cboLayer.SelectedIndex = 0;
            if (_Mode == EditElementMode.NewElement)
            {
                if (_sInitialName != null)
                    txtName.Text = _sInitialName;
                else if (_Attribute == null)
                    txtName.Text = CVResourceLoader.LoadString("str_newattribute");
                if (_Attribute == null && _sDefaultCategory != null)
                    cboCategory.Text = _sDefaultCategory;
                // Without a template, the kind of value comes from InitialDataType, so OK's cast
                // of SelectedItem has a value to read.
                if (_Attribute == null)
                    cboDataType.SelectedItem = _InitialDataType;
                cboLayer.Enabled = _bAllowLayerChange;
                cboDataType.Enabled = _bAllowDataTypeChange;
            }
            else
            {
                // An attribute stays on its layer, and its field keeps its kind.
                cboLayer.Enabled = false;
                cboDataType.Enabled = false;
            }
        }

        private void EditCalculatedAttribute_Shown(object sender, EventArgs e)
        {
            if (_bInitialEditFormula)
                btnEditFormula_Click(this, EventArgs.Empty);
        }

        /// <summary>
        /// Works like the indicator version, but it also passes the chosen layer name when no
        /// stored attribute acts as host.
        /// </summary>
        private void btnEditFormula_Click(object sender, EventArgs e)
        {
            FormulaEditor fe = new FormulaEditor(_FormsMgr);
            if (_Mode == EditElementMode.EditElement && _Attribute != null)
            {
                fe.HostElement = _Attribute;
            }
            else
            {
                fe.HostElementName = txtName.Text;
                fe.HostLayerName = cboLayer.Text;
                fe.HostElementType = ecv_ComponentType.Attribute;
            }
            fe.FormulaString = txtFormula.Text;
            fe.Units = txtUnits.Text;
            if (fe.ShowDialog(this) == DialogResult.OK)
            {
                txtFormula.Text = fe.FormulaString;
                txtUnits.Text = fe.Units;
            }
            fe.Dispose();
        }

        private void btnOK_Click(object sender, EventArgs e)
        {
            string sName = txtName.Text.Trim();
            // The layer is looked up by the combo text and checked before the name, so a missing
            // layer is reported first.
            ICVLayer layer = Analysis.Layers[cboLayer.Text];
            if (layer == null)
            {
                DialogLayout.Refuse(this, cboLayer, CVResourceLoader.LoadString("msg_selectlayer"));
                return;
            }
            if (sName.Length == 0)
            {
                DialogLayout.Refuse(this, txtName, CVResourceLoader.LoadString("msg_entername"));
                return;
            }
            bool bNew = _Mode == EditElementMode.NewElement;
            // Names only need to be unique within the chosen layer.
            if ((bNew || sName != _Attribute.Name) && layer.Attributes[sName] != null)
            {
                DialogLayout.Refuse(this, txtName, CVResourceLoader.CreateString("msg_nameexists", sName));
                return;
            }
            try
            {
                if (bNew)
                {
                    // Number maps to a Double field, Boolean to a SmallInteger field flagged
                    // IsBoolean, and Text to a String field.
                    ecv_NewAttributeDataType dataType = (ecv_NewAttributeDataType)cboDataType.SelectedItem;
                    ecv_FieldType fieldType = ecv_FieldType.Double;
                    if (dataType == ecv_NewAttributeDataType.Boolean) fieldType = ecv_FieldType.SmallInteger;
                    else if (dataType == ecv_NewAttributeDataType.Text) fieldType = ecv_FieldType.String;
                    _Attribute = layer.Attributes.NewAttribute(sName, fieldType);
                    if (dataType == ecv_NewAttributeDataType.Boolean) _Attribute.IsBoolean = true;
                }
                else if (sName != _Attribute.Name)
                {
                    layer.Attributes.RenameAttribute(_Attribute, sName);
                }
                // These updates apply to new and renamed attributes alike. A new attribute's
                // formula is compared against the one it was created with.
                _Attribute.Category = cboCategory.Text;
                _Attribute.Description = txtDescription.Text;
                _Attribute.Units = txtUnits.Text;
                if (_Attribute.FormulaString != txtFormula.Text)
                    _Attribute.SetFormulaString(txtFormula.Text);
                // Raised for both new and edited attributes, unlike in EditIndicator.
                Analysis.RaiseComponentChanged(new ComponentEventArgs(_Attribute));
            }
            catch (Exception ex)
            {
                MessageBox.Show(this, ex.Message, this.Text, System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Exclamation, MessageBoxDefaultButton.Button1, ex.StackTrace);
                return;
            }
            this.DialogResult = DialogResult.OK;
            this.Close();
        }
    }
}
