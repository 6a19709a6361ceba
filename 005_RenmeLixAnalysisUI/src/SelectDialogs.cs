/*
 * Provides a base list dialog for picking analysis components by name; subclasses supply the names
 * with GetNames and map a name back to a component with Find. On Load the selection mode is set
 * from MultiSelect, the sorted list is filled, and its first item is selected. OK or a double
 * click closes the form with OK only when something is selected. Subclasses expose the selected
 * names, and GetElement turns the first one into a component through Find. SelectScript is a
 * separate text dialog that accepts a script name only when the analysis's document has a custom
 * script of that name.
 */
using System;
using System.Collections;
using System.Windows.Forms;
using RenmeLix.Analysis;
using RenmeLix.Utility;

namespace RenmeLix.AnalysisUI
{
    /// <summary>
    /// Picks one or several components of an analysis from a list of their names.
    /// </summary>
    public class SelectElementDialog : Form
    {
        protected ICVFormsManager _FormsMgr;
        protected ListBox lstItems;
        private bool _bMultiSelect = false;

        public SelectElementDialog(ICVFormsManager formsmgr, string sTitleKey)
        {
            _FormsMgr = formsmgr;
            DialogLayout layout = new DialogLayout(this, CVResourceLoader.LoadString(sTitleKey), 320);
            lstItems = new ListBox();
            lstItems.Height = 260;
            // Sorted makes the list alphabetical whatever order GetNames returns, and the
            // selection properties follow that list order.
            lstItems.Sorted = true;
            lstItems.DoubleClick += new EventHandler(lstItems_DoubleClick);
            layout.Add("", lstItems);
            // OK uses a Click handler rather than a DialogResult, so the form stays open when
            // nothing is selected.
            layout.OK.Click += new EventHandler(btnOK_Click);
            layout.Done();
            this.Load += new EventHandler(SelectElementDialog_Load);
        }

        public bool MultiSelect
        {
            get { return _bMultiSelect; }
            set { _bMultiSelect = value; }
        }

        protected ICVAnalysis Analysis
        {
            get { return _FormsMgr.Analysis; }
        }

        /// <summary>
        /// The names listed.
        /// </summary>
        protected virtual IEnumerable GetNames()
        {
            // The base dialog lists nothing, and its Find gives null.
            return new string[0];
        }

        /// <summary>
        /// The component of a listed name.
        /// </summary>
        protected virtual ICVAnalysisComponent Find(string sName)
        {
            return null;
        }

        private void SelectElementDialog_Load(object sender, EventArgs e)
        {
            // The mode is read only here, so MultiSelect must be set before the form loads.
            lstItems.SelectionMode = _bMultiSelect ? SelectionMode.MultiExtended : SelectionMode.One;
            foreach (string sName in GetNames())
                lstItems.Items.Add(sName);
            // Selecting the first item lets OK work at once; an empty list leaves nothing
            // selected.
            if (lstItems.Items.Count > 0) lstItems.SelectedIndex = 0;
        }

        private void lstItems_DoubleClick(object sender, EventArgs e)
        {
            // A double click acts like OK, including its refusal when nothing is selected.
            btnOK_Click(sender, e);
        }

        private void btnOK_Click(object sender, EventArgs e)
        {
            if (lstItems.SelectedItems.Count == 0) return;
            this.DialogResult = DialogResult.OK;
            this.Close();
        }

        /// <summary>
        /// The first name chosen, or null.
        /// </summary>
        protected string SelectedName
        {
            // With several items selected, this is the first one in list order.
            get { return lstItems.SelectedItems.Count > 0 ? (string)lstItems.SelectedItems[0] : null; }
        }

        protected string[] SelectedNames
        {
            get
            {
                string[] names = new string[lstItems.SelectedItems.Count];
                // CopyTo into a string array works because only name strings are added to the
                // list.
                lstItems.SelectedItems.CopyTo(names, 0);
                return names;
            }
        }

        /// <summary>
        /// The component chosen, or null.
        /// </summary>
        public ICVElement GetElement()
        {
            // The Find result is cast with "as", so a component that is not an ICVElement also
            // gives null.
            return SelectedName == null ? null : Find(SelectedName) as ICVElement;
        }
    }

    public class SelectIndicator : SelectElementDialog
    {
        public SelectIndicator(ICVFormsManager formsmgr)
            : base(formsmgr, "title_selectindicator")
        {
        }

        public string IndicatorName
        {
            get { return SelectedName; }
        }

        public string[] IndicatorNames
        {
            get { return SelectedNames; }
        }

        protected override IEnumerable GetNames()
        {
            ArrayList names = new ArrayList();
            foreach (ICVIndicator indicator in Analysis.Indicators) names.Add(indicator.Name);
            return names;
        }

        protected override ICVAnalysisComponent Find(string sName)
        {
            return Analysis.Indicators[sName];
        }
    }

    /// <summary>
    /// Picks assumptions; with OnlyNumeric, only those with number values.
    /// </summary>
    public class SelectAssumption : SelectElementDialog
    {
        private bool _bOnlyNumeric = false;

        public SelectAssumption(ICVFormsManager formsmgr)
            : base(formsmgr, "title_selectassumption")
        {
        }

        public bool OnlyNumeric
        {
            get { return _bOnlyNumeric; }
            set { _bOnlyNumeric = value; }
        }

        public string AssumptionName
        {
            get { return SelectedName; }
        }

        public string[] AssumptionNames
        {
            get { return SelectedNames; }
        }

        protected override IEnumerable GetNames()
        {
            ArrayList names = new ArrayList();
            foreach (ICVAssumption assumption in Analysis.Assumptions)
            {
                // An assumption without a Range is treated as Continuous, so OnlyNumeric still
                // offers it.
                ecv_RangeType type = assumption.Range == null ? ecv_RangeType.Continuous : assumption.Range.Type;
                // OnlyNumeric keeps only Continuous and ChoiceNumber assumptions; otherwise every
                // assumption is listed.
                if (!_bOnlyNumeric || type == ecv_RangeType.Continuous || type == ecv_RangeType.ChoiceNumber)
                    names.Add(assumption.Name);
            }
            return names;
        }

        protected override ICVAnalysisComponent Find(string sName)
        {
            return Analysis.Assumptions[sName];
        }
    }

    /// <summary>
    /// Picks a calculated attribute, listed as "layer : attribute"; with OnlyNumeric, only those
    /// with number values.
    /// </summary>
    public class SelectCalculatedAttribute : SelectElementDialog
    {
        private bool _bOnlyNumeric = false;
        private bool _bAllowNew = true;
        private ICVLayer _ForceLayer = null;
        private const string _Separator = " : ";

        public SelectCalculatedAttribute(ICVFormsManager formsmgr)
            : base(formsmgr, "title_selectattribute")
        {
        }

        public bool OnlyNumeric
        {
            get { return _bOnlyNumeric; }
            set { _bOnlyNumeric = value; }
        }

        /// <summary>
        /// Kept for the callers; this list offers no new attribute.
        /// </summary>
        public bool AllowNew
        {
            get { return _bAllowNew; }
            set { _bAllowNew = value; }
        }

        /// <summary>
        /// When set, only the attributes of this layer are offered.
        /// </summary>
        public ICVLayer ForceLayer
        {
            get { return _ForceLayer; }
            set { _ForceLayer = value; }
        }

        public string AttributeLayer
        {
            // The selected name is split at the first " : ". For example, "Parcels : Area" gives
            // layer "Parcels" here and attribute "Area" below.
            get { return SelectedName == null ? null : SelectedName.Substring(0, SelectedName.IndexOf(_Separator)); }
        }

        public string AttributeName
        {
            get { return SelectedName == null ? null : SelectedName.Substring(SelectedName.IndexOf(_Separator) + _Separator.Length); }
        }

        protected override IEnumerable GetNames()
        {
            ArrayList names = new ArrayList();
            foreach (ICVLayer layer in Analysis.Layers)
            {
                // ForceLayer is matched by reference against the analysis's layers.
                if (_ForceLayer != null && layer != _ForceLayer) continue;
                foreach (ICVAttribute attribute in layer.Attributes)
                {
                    // Only attributes with a formula are offered.
                    if (!attribute.HasFormula) continue;
                    // OnlyNumeric drops boolean attributes and attributes of string type.
                    if (_bOnlyNumeric && (attribute.IsBoolean || attribute.DataType == ecv_FieldType.String)) continue;
                    names.Add(layer.Name + _Separator + attribute.Name);
                }
            }
            return names;
        }

        protected override ICVAnalysisComponent Find(string sName)
        {
            // The lookup ignores sName and parses the selected name through AttributeLayer and
            // AttributeName; GetElement passes that same selected name. A layer that is not found
            // gives null.
            ICVLayer layer = Analysis.Layers[AttributeLayer];
            return layer == null ? null : layer.Attributes[AttributeName];
        }
    }

    /// <summary>
    /// Asks for the name of a custom script and checks that the document knows it.
    /// </summary>
    public class SelectScript : Form
    {
        private ICVAnalysis _Analysis;
        private TextBox txtScriptName;

        public SelectScript(ICVAnalysis analysis)
        {
            _Analysis = analysis;
            DialogLayout layout = new DialogLayout(this, CVResourceLoader.LoadString("title_selectscript"), 360);
            txtScriptName = layout.Add(CVResourceLoader.LoadString("lbl_scriptname"), new TextBox());
            layout.OK.Click += new EventHandler(btnOK_Click);
            layout.Done();
        }

        public string ScriptName
        {
            // The name is trimmed before it is checked and before the caller reads it.
            get { return txtScriptName.Text.Trim(); }
        }

        private void btnOK_Click(object sender, EventArgs e)
        {
            // An empty name or an unknown script is refused through DialogLayout.Refuse with a
            // message naming what was typed, and the dialog stays open.
            if (ScriptName.Length == 0 || _Analysis.Document.GetCustomScript(ScriptName) == null)
            {
                DialogLayout.Refuse(this, txtScriptName, CVResourceLoader.CreateString("msg_scriptnotfound", ScriptName));
                return;
            }
            this.DialogResult = DialogResult.OK;
            this.Close();
        }
    }
}
