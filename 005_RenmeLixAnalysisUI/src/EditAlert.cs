/*
 * Edits one alert in a modal form and, on a successful OK, writes the entered settings back onto
 * the same GUITempAlert object. The Load handler first settles which alert is edited: either a new
 * one named from the analysis, or the supplied one, whose attach fields then override the Element,
 * ElementType, ElementName and LayerName properties. It then fills the combo boxes from the
 * analysis. The type and layer combos drive FillElements, and FindElement resolves the chosen
 * names back to an analysis component. The OK handler derives the component's range type,
 * validates the name and the values, and only then copies every control into the alert.
 */
using System;
using System.Collections;
using System.Drawing;
using System.Windows.Forms;
using RenmeLix.Analysis;
using RenmeLix.Utility;

namespace RenmeLix.AnalysisUI
{
    /// <summary>
    /// Edits the settings of an alert (a GUITempAlert; AlertsGrid.MakeAlert applies them to the
    /// analysis): its name, the component it watches, the condition as one or two comparisons, the
    /// message, and how it is shown. Without an Alert set it starts a new one. Alerts, when set,
    /// holds the alerts made so far (in a wizard) whose names are taken too.
    /// </summary>
    public class EditAlert : Form
    {
        private ICVFormsManager _FormsMgr;
        private GUITempAlert _Alert;
        private ICVElement _Element;
        /// <summary>
        /// Used until Load or the type combo says otherwise; SelectedElementType falls back to it
        /// while no type is selected.
        /// </summary>
        private ecv_ComponentType _ElementType = ecv_ComponentType.Assumption;
        private string _sElementName = "";
        private string _sLayerName = "";
        private bool _bAllowElementChange = true;
        private ArrayList _Alerts;
        /// <summary>
        /// Tells a RangeType given by the caller apart from the Continuous default; btnOK_Click
        /// only keeps _RangeType for an unresolved component when this is true.
        /// </summary>
        private bool _bRangeTypeSet = false;
        private ecv_RangeType _RangeType = ecv_RangeType.Continuous;
        /// <summary>
        /// Choices offered when the component is not a discrete assumption of the analysis.
        /// </summary>
        private ArrayList _Values;

        private TextBox txtName;
        private ComboBox cboElementType;
        private ComboBox cboLayer;
        private ComboBox cboElement;
        private ComboBox cboOperator;
        private ComboBox cboValue;
        private ComboBox cboOperator2;
        private TextBox txtValue2;
        private TextBox txtDescription;
        private TextBox txtMessage;
        private CheckBox chkColor;
        private Button btnColor;
        private CheckBox chkIcon;
        private TextBox txtMediaFile;

        /// <summary>
        /// The order here is the order of cboElementType's items, so an index into the combo is an
        /// index into this array.
        /// </summary>
        private static readonly ecv_ComponentType[] _ElementTypes = { ecv_ComponentType.Assumption, ecv_ComponentType.Indicator, ecv_ComponentType.Attribute };

        public EditAlert(ICVFormsManager formsmgr)
        {
            _FormsMgr = formsmgr;
            InitializeComponent();
        }

        private void InitializeComponent()
        {
            DialogLayout layout = new DialogLayout(this, CVResourceLoader.LoadString("title_editalert"), 420);
            txtName = layout.Add(CVResourceLoader.LoadString("lbl_name"), new TextBox());
            cboElementType = layout.Add(CVResourceLoader.LoadString("lbl_componenttype"), DialogLayout.DropDown());
            foreach (ecv_ComponentType type in _ElementTypes)
                cboElementType.Items.Add(GUIHelper.GetComponentTypeString(type, true));
            cboElementType.SelectedIndexChanged += new EventHandler(cboElementType_SelectedIndexChanged);
            cboLayer = layout.Add(CVResourceLoader.LoadString("lbl_layer"), DialogLayout.DropDown());
            cboLayer.SelectedIndexChanged += new EventHandler(cboLayer_SelectedIndexChanged);
            cboElement = layout.Add(CVResourceLoader.LoadString("lbl_component"), DialogLayout.DropDown());
            cboOperator = layout.Add(CVResourceLoader.LoadString("lbl_condition"), DialogLayout.DropDown());
            cboValue = layout.Add(CVResourceLoader.LoadString("lbl_value"), new ComboBox());
            cboOperator2 = layout.Add(CVResourceLoader.LoadString("lbl_andcondition"), DialogLayout.DropDown());
            txtValue2 = layout.Add(CVResourceLoader.LoadString("lbl_value"), new TextBox());
            foreach (AlertOperator op in Enum.GetValues(typeof(AlertOperator)))
            {
                if (op != AlertOperator.Blank) cboOperator.Items.Add(op);
                cboOperator2.Items.Add(op);
            }
            txtDescription = layout.Add(CVResourceLoader.LoadString("lbl_description"), DialogLayout.MultiLine(40));
            txtMessage = layout.Add(CVResourceLoader.LoadString("lbl_message"), DialogLayout.MultiLine(40));
            chkColor = layout.Add("", new CheckBox());
            chkColor.Text = CVResourceLoader.LoadString("str_alertcolor");
            btnColor = layout.Add(CVResourceLoader.LoadString("lbl_color"), new Button());
            btnColor.Click += new EventHandler(btnColor_Click);
            chkIcon = layout.Add("", new CheckBox());
            chkIcon.Text = CVResourceLoader.LoadString("str_alerticon");
            txtMediaFile = layout.Add(CVResourceLoader.LoadString("lbl_mediafile"), new TextBox());
            layout.OK.Click += new EventHandler(btnOK_Click);
            layout.Done();
            this.Name = "EditAlert";
            this.Load += new EventHandler(EditAlert_Load);
        }

        #region Properties
        /// <summary>
        /// The alert's settings; after OK, the settings entered.
        /// </summary>
        public GUITempAlert Alert
        {
            get { return _Alert; }
            set { _Alert = value; }
        }

        /// <summary>
        /// The component the alert watches.
        /// </summary>
        public ICVElement Element
        {
            get { return _Element; }
            set
            {
                // Setting a null element keeps the type, name and layer set before; only a
                // non-null element overwrites them.
                _Element = value;
                if (_Element != null)
                {
                    _ElementType = _Element.ComponentType;
                    _sElementName = _Element.Name;
                    // Only attributes belong to a layer; for other components the layer name keeps
                    // its previous value.
                    if (_Element is ICVAttribute) _sLayerName = ((ICVAttribute)_Element).Layer.Name;
                }
            }
        }

        public ecv_ComponentType ElementType
        {
            get { return _ElementType; }
            set { _ElementType = value; }
        }

        public string ElementName
        {
            get { return _sElementName; }
            set { _sElementName = value ?? ""; }
        }

        public string LayerName
        {
            get { return _sLayerName; }
            set { _sLayerName = value ?? ""; }
        }

        public bool AllowElementChange
        {
            get { return _bAllowElementChange; }
            set { _bAllowElementChange = value; }
        }

        /// <summary>
        /// Alerts not in the analysis yet whose names are taken (GUITempAlert items).
        /// </summary>
        public ArrayList Alerts
        {
            get { return _Alerts; }
            set { _Alerts = value; }
        }

        /// <summary>
        /// The kind of values of the component when it is not in the analysis yet.
        /// </summary>
        public ecv_RangeType RangeType
        {
            get { return _RangeType; }
            set
            {
                _RangeType = value;
                _bRangeTypeSet = true;
            }
        }

        /// <summary>
        /// The values to choose from when the component is not in the analysis yet.
        /// </summary>
        public ArrayList Values
        {
            get { return _Values; }
            set { _Values = value; }
        }

        private ICVAnalysis Analysis
        {
            get { return _FormsMgr.Analysis; }
        }
        #endregion

        private void EditAlert_Load(object sender, EventArgs e)
        {
            if (_Alert == null)
            {
                _Alert = new GUITempAlert();
                // GetValidName returns a name derived from the default text that the analysis can
                // use.
                _Alert.Name = Analysis.Alerts.GetValidName(CVResourceLoader.LoadString("str_newalert"));
                _Alert.AttachType = _ElementType;
                _Alert.AttachElement = _sElementName;
                _Alert.AttachLayer = _sLayerName;
            }
            else
            {
                // An alert being edited wins over any Element, ElementName or LayerName set by the
                // caller.
                _ElementType = _Alert.AttachType;
                _sElementName = _Alert.AttachElement;
                _sLayerName = _Alert.AttachLayer;
            }
            foreach (ICVLayer layer in Analysis.Layers)
                cboLayer.Items.Add(layer.Name);

            txtName.Text = _Alert.Name;
            int iType = Array.IndexOf(_ElementTypes, _ElementType);
            // A type not in _ElementTypes falls back to the first entry, Assumption.
            cboElementType.SelectedIndex = iType < 0 ? 0 : iType;
            cboLayer.Text = _sLayerName;
            // Filled again after the layer text is set, because attribute names depend on the
            // chosen layer.
            FillElements();
            // Set after filling, so the name is in the list even for a component the analysis
            // lacks.
            cboElement.Text = _sElementName;
            // Blank is not an item of cboOperator, so an alert without an operator shows Greater
            // instead.
            cboOperator.SelectedItem = _Alert.Operator == AlertOperator.Blank ? AlertOperator.Greater : _Alert.Operator;
            cboValue.Text = _Alert.Value;
            cboOperator2.SelectedItem = _Alert.Operator2;
            txtValue2.Text = _Alert.Value2;
            txtDescription.Text = _Alert.Description;
            txtMessage.Text = _Alert.Message;
            chkColor.Checked = _Alert.bColor;
            btnColor.BackColor = _Alert.Color;
            chkIcon.Checked = _Alert.bIcon;
            txtMediaFile.Text = _Alert.MediaFile;

            cboElementType.Enabled = _bAllowElementChange;
            cboLayer.Enabled = _bAllowElementChange;
            cboElement.Enabled = _bAllowElementChange;
            // Runs last, because it reads the type, layer and element chosen in the controls
            // above.
            FillValues();
        }

        private ecv_ComponentType SelectedElementType
        {
            get { return cboElementType.SelectedIndex < 0 ? _ElementType : _ElementTypes[cboElementType.SelectedIndex]; }
        }

        private void cboElementType_SelectedIndexChanged(object sender, EventArgs e)
        {
            // The layer only matters for attributes; for assumptions and indicators it stays
            // disabled.
            cboLayer.Enabled = _bAllowElementChange && SelectedElementType == ecv_ComponentType.Attribute;
            FillElements();
        }

        private void cboLayer_SelectedIndexChanged(object sender, EventArgs e)
        {
            FillElements();
        }

        /// <summary>
        /// Rebuilds the component list for the selected type; for an attribute, cboLayer.Text must
        /// name an analysis layer, or the list holds only _sElementName.
        /// </summary>
        private void FillElements()
        {
            cboElement.Items.Clear();
            ICollection elements = null;
            switch (SelectedElementType)
            {
                case ecv_ComponentType.Assumption:
                    elements = Analysis.Assumptions;
                    break;
                case ecv_ComponentType.Indicator:
                    elements = Analysis.Indicators;
                    break;
                case ecv_ComponentType.Attribute:
                    ICVLayer layer = Analysis.Layers[cboLayer.Text];
                    if (layer != null) elements = layer.Attributes;
                    break;
            }
            if (elements != null)
            {
                foreach (ICVAnalysisComponent element in elements)
                    cboElement.Items.Add(element.Name);
            }
            // A component not in the analysis yet (one a wizard is making) is offered as well.
            if (_sElementName.Length > 0 && !cboElement.Items.Contains(_sElementName))
                cboElement.Items.Add(_sElementName);
        }

        /// <summary>
        /// A component with a list of values offers its values.
        /// </summary>
        private void FillValues()
        {
            cboValue.Items.Clear();
            // A discrete assumption's own choices replace the values given by the caller.
            ArrayList values = _Values;
            ICVElement element = FindElement();
            if (element is ICVAssumption && ((ICVAssumption)element).Range is ICVDiscreteRange)
                values = ((ICVDiscreteRange)((ICVAssumption)element).Range).Choices;
            if (values != null)
            {
                // Yes/no values are written as 1 and 0, as AlertsGrid.MakeAlert reads them.
                foreach (object value in values)
                    cboValue.Items.Add(value is bool ? ((bool)value ? "1" : "0") : Convert.ToString(value));
            }
        }

        private ICVElement FindElement()
        {
            // Reads the typed or chosen texts rather than a stored element, so it follows whatever
            // the combos currently show.
            string sName = cboElement.Text;
            switch (SelectedElementType)
            {
                case ecv_ComponentType.Assumption:
                    return Analysis.Assumptions[sName];
                case ecv_ComponentType.Indicator:
                    return Analysis.Indicators[sName];
                case ecv_ComponentType.Attribute:
                    ICVLayer layer = Analysis.Layers[cboLayer.Text];
                    return layer == null ? null : layer.Attributes[sName];
            }
            // Reached only for a component type outside the three in _ElementTypes.
            return null;
        }

        private void btnColor_Click(object sender, EventArgs e)
        {
            ColorDialog dlg = new ColorDialog();
            dlg.Color = btnColor.BackColor;
            if (dlg.ShowDialog(this) == DialogResult.OK)
                btnColor.BackColor = dlg.Color;
        }

        /// <summary>
        /// Checks a new name against the analysis and against the caller's unsaved alerts; the
        /// alert itself is skipped by reference.
        /// </summary>
        private bool NameTaken(string sName)
        {
            // Keeping the alert's original name is never a clash, even though the analysis still
            // holds an alert by that name.
            if (sName == _Alert.OriginalName) return false;
            if (Analysis.Alerts.Contains(sName)) return true;
            if (_Alerts != null)
            {
                foreach (GUITempAlert other in _Alerts)
                {
                    if (other != _Alert && other.Name == sName) return true;
                }
            }
            return false;
        }

        private void btnOK_Click(object sender, EventArgs e)
        {
            // Leading and trailing blanks are dropped, so a name of only spaces counts as empty.
            string sName = txtName.Text.Trim();
            if (sName.Length == 0)
            {
                DialogLayout.Refuse(this, txtName, CVResourceLoader.LoadString("msg_entername"));
                return;
            }
            if (NameTaken(sName))
            {
                DialogLayout.Refuse(this, txtName, CVResourceLoader.CreateString("msg_nameexists", sName));
                return;
            }
            if (cboElement.Text.Length == 0)
            {
                DialogLayout.Refuse(this, cboElement, CVResourceLoader.LoadString("msg_selectcomponent"));
                return;
            }

            // Example: an assumption takes its range's type, a yes/no attribute becomes
            // ChoiceBoolean, a text attribute becomes ChoiceString, and an indicator or numeric
            // attribute becomes Continuous. A component the analysis does not hold keeps the
            // RangeType set by the caller, or becomes Continuous if none was set.
            ecv_RangeType rangeType = _RangeType;
            ICVElement element = FindElement();
            if (element is ICVAssumption)
                rangeType = ((ICVAssumption)element).Range.Type;
            else if (element is ICVAttribute && ((ICVAttribute)element).IsBoolean)
                rangeType = ecv_RangeType.ChoiceBoolean;
            else if (element is ICVAttribute && ((ICVAttribute)element).DataType == ecv_FieldType.String)
                rangeType = ecv_RangeType.ChoiceString;
            else if (element != null || !_bRangeTypeSet)
                rangeType = ecv_RangeType.Continuous;

            // No second operator selected is treated as Blank.
            AlertOperator op2 = cboOperator2.SelectedItem == null ? AlertOperator.Blank : (AlertOperator)cboOperator2.SelectedItem;
            // Only numeric ranges need numbers; choice values such as text or the 1/0 of yes/no
            // are accepted as typed.
            if (rangeType == ecv_RangeType.Continuous || rangeType == ecv_RangeType.ChoiceNumber)
            {
                double d;
                if (!double.TryParse(cboValue.Text, out d))
                {
                    DialogLayout.Refuse(this, cboValue, CVResourceLoader.LoadString("msg_enternumber"));
                    return;
                }
                // The second value is checked only when a second comparison is chosen. Example: ">
                // 5" alone passes even when txtValue2 holds text.
                if (op2 != AlertOperator.Blank && !double.TryParse(txtValue2.Text, out d))
                {
                    DialogLayout.Refuse(this, txtValue2, CVResourceLoader.LoadString("msg_enternumber"));
                    return;
                }
            }

            // Nothing is written to the alert until every check above passes, so a refused OK
            // leaves the alert unchanged.
            _Alert.Name = sName;
            _Alert.AttachType = SelectedElementType;
            _Alert.AttachElement = cboElement.Text;
            // Only attributes keep a layer; other types store an empty layer name.
            _Alert.AttachLayer = SelectedElementType == ecv_ComponentType.Attribute ? cboLayer.Text : "";
            _Alert.RangeType = rangeType;
            _Alert.Operator = (AlertOperator)cboOperator.SelectedItem;
            _Alert.Value = cboValue.Text;
            // A second comparison is kept only for Continuous ranges; ChoiceNumber and the other
            // choice types drop it even when one was selected.
            _Alert.Operator2 = rangeType == ecv_RangeType.Continuous ? op2 : AlertOperator.Blank;
            // Value2 is cleared whenever the second operator ends up Blank, including when the
            // range type dropped it.
            _Alert.Value2 = _Alert.Operator2 == AlertOperator.Blank ? "" : txtValue2.Text;
            _Alert.Description = txtDescription.Text;
            _Alert.Message = txtMessage.Text;
            _Alert.bColor = chkColor.Checked;
            _Alert.Color = btnColor.BackColor;
            _Alert.bIcon = chkIcon.Checked;
            _Alert.MediaFile = txtMediaFile.Text;
            // An alert counts as a media alert exactly when a media file name was entered.
            _Alert.IsMediaAlert = txtMediaFile.Text.Length > 0;
            this.DialogResult = DialogResult.OK;
            this.Close();
        }
    }
}
