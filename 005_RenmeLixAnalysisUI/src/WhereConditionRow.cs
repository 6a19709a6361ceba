/*
 * Panel that edits one clause of a condition through four combo boxes: an optional AND/OR linkage,
 * an attribute, a comparison operator and a value. Setting Attributes fills the attribute list
 * and, through the attribute selection handler, sets the current attribute and refills the value
 * list with sample values read from the layer's field plus entries that open assumption, indicator
 * or attribute dialogs. GetWhereCondition assembles the boxes into text such as "[
 * Attribute:Parcels:Area ] >= 5", and SetWhereCondition splits such text back into the boxes.
 * Attributes must be set before anything reads the current attribute. Changes in any box raise
 * WhereConditionChanged, value edits recompute validity and raise ValidChanged when it flips, and
 * clicking the row raises SelectedChanged.
 */
using System;
using System.Windows.Forms;
using System.Collections;
using System.Drawing;
using ESRI.ArcGIS.Geodatabase;
using RenmeLix.Analysis;
using RenmeLix.Utility;

namespace RenmeLix.AnalysisUI
{
    /// <summary>
    /// Summary description for WhereConditionRow.
    /// </summary>
    public class WhereConditionRow : Panel
    {
        private ComboBox cboLinkage = new ComboBox();
        private ComboBox cboAttribute = new ComboBox();
        private ComboBox cboOperator = new ComboBox();
        private ComboBox cboValue = new ComboBox();

        /// <summary>
        /// Bracketed reference text chosen in a dialog, written into the value box by the timer
        /// tick after the commit handler has returned.
        /// </summary>
        private string _sSetText = "";
        /// <summary>
        /// One-shot timer started by cboValue_SelectionChangeCommitted and disabled on its first
        /// tick.
        /// </summary>
        private System.Windows.Forms.Timer _TextTimer = new System.Windows.Forms.Timer();

        /// <summary>
        /// When true, GetWhereCondition writes the attribute reference with its layer name.
        /// </summary>
        private bool _bIncludeLayer = true;

        /// <summary>
        /// Layer that owns this row; an attribute picked from this same layer is referenced without
        /// its layer name.
        /// </summary>
        private string _sHostLayer = "";

        public event SelectedChangedEventHandler SelectedChanged;
        public event ValidChangedEventHandler ValidChanged;
        public event WhereConditionChangedEventHandler WhereConditionChanged;

        public delegate void SelectedChangedEventHandler(object sender, System.EventArgs e);
        public delegate void ValidChangedEventHandler(object sender, System.EventArgs e);
        public delegate void WhereConditionChangedEventHandler(object sender, System.EventArgs e);

        public bool IncludeLayer {
            get {
                return _bIncludeLayer;
            }
            set {
                _bIncludeLayer = value;
            }
        }

        /// <summary>
        /// A hidden linkage box means None. The setter hides the box for None but does not show it
        /// again for And or Or; it only selects index 0 or 1, matching the str_and and str_or items
        /// added in the constructor.
        /// </summary>
        public WhereConditionLinkage Linkage {
            get {
                if (!cboLinkage.Visible)
                    return WhereConditionLinkage.None;

                switch (cboLinkage.SelectedIndex) {
                    case 0:
                        return WhereConditionLinkage.And;
                    case 1:
                        return WhereConditionLinkage.Or;
                    default:
                        return WhereConditionLinkage.None;
                }
            }
            set {
                switch (value) {
                    case WhereConditionLinkage.And: 
                        cboLinkage.SelectedIndex = 0;
                        break;
                    case WhereConditionLinkage.Or:
                        cboLinkage.SelectedIndex = 1;
                        break;
                    case WhereConditionLinkage.None:
                        cboLinkage.Visible = false;
                        break;
                }
            }
        }

    
        /// <summary>
        /// _Attributes holds the filtered list; _AttributesHash maps each kept name to its
        /// attribute so the attribute box's text can be looked up.
        /// </summary>
        private ArrayList _Attributes;
        private Hashtable _AttributesHash;

        /// <summary>
        /// Setting the list filters and replaces it in PopulateAttributes, so reading it back
        /// returns only the attribute types the row can use.
        /// </summary>
        public ArrayList Attributes {
            get {
                return _Attributes;
            }
            set {
                _Attributes = value;
                PopulateAttributes();
            }
        }

        private bool _bSelected;

        /// <summary>
        /// Each set repaints the row and raises SelectedChanged, even when the value is unchanged.
        /// </summary>
        public bool Selected {
            get {
                return _bSelected;
            }
            set {
                _bSelected = value;
                if (_bSelected)
                    this.BackColor = Color.DarkBlue;
                else
                    this.BackColor = Color.LightGray;

                if (SelectedChanged != null)
                    SelectedChanged(this, EventArgs.Empty);
            }
        }

        /// <summary>
        /// Clicking only ever selects the row; deselecting is left to callers through Selected.
        /// </summary>
        protected override void OnClick(EventArgs e) {
            base.OnClick (e);
            this.Selected = true;
        }

        /// <summary>
        /// Current attribute, taken from _AttributesHash by the selected name; null until
        /// Attributes is set, and IsValid, GetWhereCondition and the value handlers all dereference
        /// it.
        /// </summary>
        private RenmeLix.Analysis.ICVAttribute _Attribute;


        /// <summary>
        /// Checked only for numeric field types; string and date attributes are always valid here.
        /// </summary>
        public bool IsValid {
            get {
                if (_Attribute.FieldProps.DataType == ecv_FieldType.Double || 
                    _Attribute.FieldProps.DataType == ecv_FieldType.Single || 
                    _Attribute.FieldProps.DataType == ecv_FieldType.Integer ||
                    _Attribute.FieldProps.DataType == ecv_FieldType.Integer) {
                    // A bracketed value looks up an assumption, indicator or attribute, as in
                    // cboValue_TextChanged. A yes/no attribute takes any text, as in
                    // GetWhereCondition.
                    if (!_Attribute.IsBoolean && !Microsoft.VisualBasic.Information.IsNumeric(cboValue.Text) && (!cboValue.Text.StartsWith("[") || !cboValue.Text.EndsWith("]")))
                        return false;
                }

                return true;
            }
        }
        private bool _bValid;

        /// <summary>
        /// Raises ValidChanged only when the value actually changes; it starts false.
        /// </summary>
        private bool Valid {
            get {
                return _bValid;
            }
            set {
                if (_bValid != value) {
                    _bValid = value;
                    if (ValidChanged != null)
                        ValidChanged(this, EventArgs.Empty);
                }
            }
        }


        public string HostLayerName {
            set
            {
                _sHostLayer = value;
            }
            get
            {
                return _sHostLayer;
            }
        }

        private bool _bSuccess;

        /// <summary>
        /// Result of the last SetWhereCondition call: true only when every part was parsed and
        /// written.
        /// </summary>
        public bool Success {
            get {
                return _bSuccess;
            }
        }

        /// <summary>
        /// Distinct sample values already listed in the value box, used to skip duplicates across
        /// pages.
        /// </summary>
        private ArrayList _Values = new ArrayList();

        /// <summary>
        /// Paging offset for ShowMoreValues: set to 20 after the first page and raised by 20 after
        /// each further page that leaves rows behind.
        /// </summary>
        private int _iFirstRecord;
        /// <summary>
        /// True when the cursor still had rows after the last page, meaning the last value item is
        /// "Show More Values...".
        /// </summary>
        private bool _bMore;
        private ICVAnalysis _Analysis;
        private RenmeLix.Analysis.ICVFormsManager _FormsMgr;

        /// <summary>
        /// Builds the fixed layout and wires the handlers; no attribute is chosen yet, so
        /// Attributes must be set before the row is used.
        /// </summary>
        public WhereConditionRow(RenmeLix.Analysis.ICVFormsManager formsmgr) {
            _FormsMgr = formsmgr;
            _Analysis = formsmgr.Analysis;
            // 100 ms delay between a dialog pick and writing its reference into the value box.
            _TextTimer.Interval = 100;

            cboLinkage.DropDownStyle = ComboBoxStyle.DropDownList;
            cboAttribute.DropDownStyle = ComboBoxStyle.DropDownList;
            cboAttribute.Sorted = true;
            cboOperator.DropDownStyle = ComboBoxStyle.DropDownList;
            cboValue.DropDownStyle = ComboBoxStyle.DropDown;

            cboLinkage.Location = new Point(4, 5);
            cboLinkage.Size = new Size(43, 23);
            cboLinkage.Items.Add(CVResourceLoader.LoadString("str_and"));
            cboLinkage.Items.Add(CVResourceLoader.LoadString("str_or"));

            cboAttribute.Location = new Point(50, 5);
            cboAttribute.Size = new Size(113, 23);

            cboOperator.Location = new Point(167, 5);
            cboOperator.Size = new Size(34, 23);
           
            cboValue.Location = new Point(206, 5);
            cboValue.Size = new Size(150, 23);
            cboValue.DropDownWidth = 250;
            // Index 0 is "=", which PopulateAttributes selects by default.
            cboOperator.Items.AddRange(new object[]{"=", "<>", "<", "<=", ">", ">="});

            this.Controls.AddRange(new Control[]{cboLinkage, cboAttribute, cboOperator, cboValue});

            cboAttribute.SelectedIndexChanged += new EventHandler(cboAttribute_SelectedIndexChanged);
            cboValue.TextChanged += new EventHandler(cboValue_TextChanged);
            cboValue.SelectionChangeCommitted += new EventHandler(cboValue_SelectionChangeCommitted);
            _TextTimer.Tick+= new EventHandler(_TextTimer_Tick);
            cboOperator.SelectedIndexChanged += new EventHandler(cboOperator_SelectedIndexChanged);
            cboLinkage.SelectedIndexChanged += new EventHandler(cboLinkage_SelectedIndexChanged);
        }

        /// <summary>
        /// Stops the timer before dropping it so no further tick writes into the value box.
        /// </summary>
        public void Dispose() {
            _Attributes = null;
            _AttributesHash = null;
            _Attribute = null;

            if (_TextTimer != null)
                _TextTimer.Stop();

            _TextTimer = null;

            base.Dispose ();
        }

        /// <summary>
        /// Example with the linkage hidden, IncludeLayer true, layer Parcels, attribute Area,
        /// operator &gt;= and value 5 on a non-boolean numeric field: "[ Attribute:Parcels:Area ]
        /// &gt;= " followed by 5 as formatted by StringMod.NumberAsFormattedString. A visible
        /// linkage adds its displayed text and a space in front.
        /// </summary>
        public string GetWhereCondition() {
            string sCondition = "";

            if (cboLinkage.Visible) {
                sCondition = cboLinkage.Text + " ";
            }

            if (_bIncludeLayer) {
                sCondition = sCondition + "[ Attribute:" + _Attribute.Layer.Name + ":" + cboAttribute.Text + " ] ";
            } else {
                sCondition = sCondition + "[ Attribute:" + cboAttribute.Text + " ] ";
            }
            sCondition = sCondition + cboOperator.Text + " ";
            // A bracketed reference from a dialog is copied as is, whatever the field type.
            if (cboValue.Text.StartsWith("[") && cboValue.Text.EndsWith("]")) {
                sCondition = sCondition + cboValue.Text;
            } else if (_Attribute.FieldProps.DataType == ecv_FieldType.Date || 
                _Attribute.FieldProps.DataType == ecv_FieldType.String ||
                _Attribute.FieldProps.DataType == ecv_FieldType.String) {
                // Dates and strings are wrapped in double quotes with the text inserted unchanged.
                sCondition = sCondition + "\"" + cboValue.Text + "\"";
            } else if (_Attribute.FieldProps.DataType == ecv_FieldType.Double || 
                        _Attribute.FieldProps.DataType == ecv_FieldType.Single || 
                        _Attribute.FieldProps.DataType == ecv_FieldType.Integer ||
                        _Attribute.FieldProps.DataType == ecv_FieldType.Integer ||
                        _Attribute.FieldProps.DataType == ecv_FieldType.Double) {
                // Yes/no attributes keep the four recognised words in a fixed capitalisation,
                // accept numbers, and turn any other text into True; example: "YES" gives Yes and
                // "maybe" gives True.
                if (_Attribute.IsBoolean) {
                    if (cboValue.Text.ToLower() == "true" ) {
                        sCondition += "True";
                    } else if (cboValue.Text.ToLower() == "false") {
                        sCondition+= "False";
                    } else if (cboValue.Text.ToLower() == "yes") {
                        sCondition += "Yes";
                    } else if (cboValue.Text.ToLower() == "no") {
                        sCondition += "No";
                    } else if (Microsoft.VisualBasic.Information.IsNumeric(cboValue.Text)) {
                        sCondition += StringMod.NumberAsFormattedString(cboValue.Text);
                    } else {
                        sCondition += "True";
                    }
                } else {
                    // Non-numeric text on a plain numeric field is written as 0, so the clause
                    // always ends with a value.
                    if (!Microsoft.VisualBasic.Information.IsNumeric(cboValue.Text)) {
                        sCondition += "0";
                    } else {
                        sCondition +=StringMod.NumberAsFormattedString(cboValue.Text);
                    }
                }
            } else if (_Attribute.FieldProps.DataType == ecv_FieldType.String) {
                sCondition+= "\"" + cboValue.Text + "\"";
            }

            return sCondition;
        }

        /// <summary>
        /// Expects the layout GetWhereCondition produces; early returns leave Success false, but
        /// Linkage may already have been changed by then.
        /// </summary>
        public void SetWhereCondition(string sCond) {
            int iTemp = 0;
            int iWcLength = 0;
            string sSecond;
            string sLayer;
            string sFirst;

            _bSuccess = false;

            // Get Value portion
            if (sCond.EndsWith("\"")) {
                // Quoted value: from after the first quote to before the closing one; example: "[
                // Attribute:Name ] = \"abc\"" gives abc.
                iTemp = sCond.IndexOf("\"") + 1;
                iWcLength = sCond.Length - iTemp - 1;
            } else if (sCond.EndsWith("]")) {
                // Bracketed value: from the last "[" to the end, keeping the brackets so it can be
                // written back unchanged.
                iTemp = sCond.LastIndexOf("[");
                iWcLength = sCond.Length - iTemp;
            } else {
                // Plain value: the text after the last space; example: "[ Attribute:Parcels:Area ]
                // >= 5" gives 5.
                iTemp = sCond.LastIndexOf(" ") + 1;
                iWcLength = sCond.Length - iTemp;
            }
            
            sSecond = sCond.Substring(iTemp, iWcLength);

            // Check for Linkage;
            if (!sCond.StartsWith("[")) {
                // Compared case-insensitively on the first three or two characters; any other
                // leading text leaves Linkage unchanged.
                if (sCond.Substring(0, 3).ToLower() == "and")
                    Linkage = WhereConditionLinkage.And;
                else if (sCond.Substring(0, 2).ToLower() == "or")
                    Linkage = WhereConditionLinkage.Or;
            } else {
                Linkage = WhereConditionLinkage.None;
            }

            
            // Get Attribute Portion
            iTemp = sCond.IndexOf("[");
            if (iTemp == -1)
                return;

            iWcLength = sCond.IndexOf("]") - iTemp;
            if (iWcLength == -1)
                return;

            // Takes the first bracket up to but not including "]"; the name is whatever follows
            // its last colon, so "[ Attribute:Parcels:Area ]" and "[ Attribute:Area ]" both give
            // Area and the layer part is dropped.
            sLayer = sCond.Substring(iTemp, iWcLength);
            iTemp = sLayer.LastIndexOf(":");
            if (iTemp == -1)
                return;

            sLayer = sLayer.Substring(iTemp + 1).Trim();           
          
        
            // Get Operator Portion
            sFirst = sCond.Substring(sCond.IndexOf("]") + 1).TrimStart();
            
            // The operator is read from the text after the first "]"; a second character of >, <
            // or = makes it two characters, so ">= 5" gives >= and "= 5" gives =.
            if (sFirst[1] == '>'|| sFirst[1] == '<' || sFirst[1] == '=')
                sFirst = sFirst.Substring(0, 2);
            else
                sFirst = sFirst.Substring(0, 1);

            if (sFirst != "<" && sFirst != ">" && sFirst != "<>" && sFirst != "=" && sFirst != "<=" && sFirst != ">=")
                return;

            // The attribute is set first because selecting it can refill the value list; the value
            // text is written after that refill.
            cboAttribute.Text = sLayer;
            cboOperator.Text = sFirst;     
            cboValue.Text = sSecond;
            _bSuccess = true;
        }

        /// <summary>
        /// Keeps only string, double, single and integer attributes, in the list, the combo box and
        /// the name-keyed table; Hashtable.Add throws if two kept attributes share a name, and at
        /// least one must qualify since index 0 is selected below.
        /// </summary>
        private void PopulateAttributes() {
            ArrayList Temp = new ArrayList();

            _AttributesHash = new Hashtable();
            cboAttribute.Items.Clear();

            foreach (RenmeLix.Analysis.ICVAttribute attr in _Attributes) {
                if (attr.FieldProps.DataType == ecv_FieldType.String || 
                    attr.FieldProps.DataType == ecv_FieldType.Double || 
                    attr.FieldProps.DataType == ecv_FieldType.Single || 
                    attr.FieldProps.DataType == ecv_FieldType.Double || 
                    attr.FieldProps.DataType == ecv_FieldType.Integer ||
                    attr.FieldProps.DataType == ecv_FieldType.Integer ||
                    attr.FieldProps.DataType == ecv_FieldType.String) {
                    cboAttribute.Items.Add(attr.Name);
                    Temp.Add(attr);
                    _AttributesHash.Add(attr.Name, attr);
                }
            }

            _Attributes = Temp;
            // The combo box is sorted and its handler already wired, so this selects the
            // alphabetically first name and runs cboAttribute_SelectedIndexChanged, which sets
            // _Attribute before IsValid reads it.
            cboAttribute.SelectedIndex = 0;
            cboOperator.SelectedIndex = 0;

            Valid = IsValid;

            // Called directly as well, so the value list is rebuilt and WhereConditionChanged
            // raised a second time.
            cboAttribute_SelectedIndexChanged(cboAttribute, System.EventArgs.Empty);
        }

        /// <summary>
        /// Rebuilds the value list: dates and strings get no items at all, yes/no attributes get
        /// Yes and No, and other fields get up to 20 distinct non-null values read from the layer.
        /// </summary>
        private void PopulateValues() {
            int iMaxWidth;
            int iCount = 0;
            object value = null;

            ICursor query = null;
            IRow row;
            Graphics g = null;
            SizeF objSize = new SizeF();

            _bMore = false;

            cboValue.Items.Clear();
            _Values.Clear();
            if (_Attribute.FieldProps.DataType == ecv_FieldType.Date || _Attribute.FieldProps.DataType == ecv_FieldType.String) {
                return;
            } else if (_Attribute.IsBoolean) {
                _Values.Add("Yes");
                _Values.Add("No");
            } else {

                query = ArcHelper.QueryDataset(_Attribute.Layer.GetArcLayer(), "", _Attribute.FieldName, true);
                if (query != null) {
                    int iFieldId = query.FindField(_Attribute.FieldName);

                    row = query.NextRow();
                    // Stops after 20 distinct values; duplicates and nulls are skipped without
                    // counting.
                    while (row != null && iCount < 20) {
                        value = row.get_Value(iFieldId);
                        if (value != null && !Convert.IsDBNull(value)) {
                            if (!_Values.Contains(value)) {
                                _Values.Add(value);
                                iCount++;
                            }
                        }

                        row = query.NextRow();
                    }

                    // Any row left over sets _bMore; example: with 20 values found and rows
                    // remaining, paging starts at 20, even if those rows only repeat values
                    // already shown.
                    if (row != null) {
                        _bMore = true;
                        _iFirstRecord = 20;
                    }
                    // Releases the cursor's COM object right away instead of waiting for garbage
                    // collection.
                    System.Runtime.InteropServices.Marshal.ReleaseComObject(query);
                }
            }

            // These three entries sit at indices 0 to 2 whenever this point is reached, which
            // cboValue_SelectionChangeCommitted relies on.
            cboValue.Items.Add(CVResourceLoader.LoadString("str_assumption") + "...");
            cboValue.Items.Add(CVResourceLoader.LoadString("str_indicator") + "...");
            cboValue.Items.Add(CVResourceLoader.LoadString("str_attribute") + "...");

            g = cboValue.CreateGraphics();
            iMaxWidth = cboValue.Width;
            // The drop-down grows to the widest value text, never narrower than the box, and is
            // capped at 500 pixels below.
            foreach(object val in _Values) {
                value = val;
                objSize = g.MeasureString(val.ToString(), cboValue.Font);
                if (objSize.Width > iMaxWidth)
                    iMaxWidth = Convert.ToInt32(objSize.Width);

                cboValue.Items.Add(val.ToString());
            }

            if (_bMore) {
                cboValue.Items.Add("Show More Values...");
            }

            if (iMaxWidth > 500)
                iMaxWidth = 500;

            cboValue.DropDownWidth = iMaxWidth;
            g.Dispose();
            g = null;
        }

        /// <summary>
        /// Re-runs the query from the start, skips rows until _iFirstRecord rows carrying
        /// already-listed values have been seen, then appends up to 20 more distinct values.
        /// </summary>
        private void ShowMoreValues() {
            int iMaxWidth;
            int iCount = 0;
            int iTemp = 0;
            int iFieldId = 0;
            ArrayList Temp = new ArrayList();
            object value = null;
            ICursor query = null;
            IRow row = null;

            Graphics g = null;
            SizeF objSize = new SizeF();

            query = ArcHelper.QueryDataset(_Attribute.Layer.GetArcLayer(), "", _Attribute.FieldName, true);
            _bMore = false;
            if (query != null) {
                iFieldId = query.FindField(_Attribute.FieldName);

                row = query.NextRow();
                while (row != null && iCount < _iFirstRecord)
                {
                    value = row.get_Value(iFieldId);
                    if (value != null && !Convert.IsDBNull(value)){
                        if (_Values.Contains(value)) {
                            iCount++;
                        }
                    }
                    row = query.NextRow(); 
                }
            
                while (row != null && iTemp < 20) {
                    value = row.get_Value(iFieldId);
                    if (value != null && !Convert.IsDBNull(value)) {
                        if (!_Values.Contains(value)) {
                            _Values.Add(value);
                            Temp.Add(value);
                            iTemp++;
                        }
                    }
                    row = query.NextRow();
                }

                if (row != null) {
                    // The offset advances by 20 only when rows remain after this page.
                    _iFirstRecord += 20;
                    _bMore = true;
                }
                System.Runtime.InteropServices.Marshal.ReleaseComObject(query);
            }

            
            // Drops the last item, which is the "Show More Values..." entry whenever this method
            // runs, before the new values are appended.
            cboValue.Items.RemoveAt(cboValue.Items.Count-1);
            g = cboValue.CreateGraphics();
            iMaxWidth = cboValue.Width;
            foreach(object val in Temp) {
                value = val;
                objSize = g.MeasureString(val.ToString(), cboValue.Font);
                if (objSize.Width > iMaxWidth)
                    iMaxWidth = Convert.ToInt32(objSize.Width);

                cboValue.Items.Add(val.ToString());
            }

            if (_bMore) {
                cboValue.Items.Add("Show More Values...");
            }
        }

        private void cboAttribute_SelectedIndexChanged(object sender, System.EventArgs e) {
            // Looks the attribute up by its displayed name, then rebuilds the value list for the
            // new field's type.
            _Attribute = (RenmeLix.Analysis.ICVAttribute) _AttributesHash[cboAttribute.SelectedItem.ToString()];
            PopulateValues();
            if (WhereConditionChanged != null)
                WhereConditionChanged(this, EventArgs.Empty);
        }
   
        /// <summary>
        /// Unlike IsValid, every non-string type here, dates and yes/no attributes included, needs
        /// numeric or bracketed text to be valid.
        /// </summary>
        private void cboValue_TextChanged(object sender, System.EventArgs e) {
            // Do some validation in here
            if (_Attribute.FieldProps.DataType  != ecv_FieldType.String) {
                if (!Microsoft.VisualBasic.Information.IsNumeric(cboValue.Text)) {
                    if (!cboValue.Text.StartsWith("[") || !cboValue.Text.EndsWith("]")) {
                        Valid = false;
                    } else {
                        Valid = true;
                    }
                } else {
                    Valid = true;
                }
            }  else {
                Valid = true;
            }

            if (WhereConditionChanged != null)
                WhereConditionChanged(this, EventArgs.Empty);
        }

        private void cboValue_SelectionChangeCommitted(object sender, System.EventArgs e) {

            // Indices 0, 1 and 2 are the assumption, indicator and attribute entries added by
            // PopulateValues; the chosen reference is stored in _sSetText and applied later by the
            // timer.
            if (cboValue.SelectedIndex < 3) {
                // Assumption Selected
                if (cboValue.SelectedIndex == 0) {
                    cboValue.SelectedIndex = -1;
                    SelectAssumption sa = new SelectAssumption(_FormsMgr);
                    if (sa.ShowDialog(_FormsMgr.AppWindow) == DialogResult.OK) {
                        _sSetText = "[ Assumption:" + sa.AssumptionName + " ]";
                    } else {
                        _sSetText = "";
                    }
                } else if (cboValue.SelectedIndex ==1 ) { 
                    // Indicator Selected
                    SelectIndicator si = new SelectIndicator(_FormsMgr);
                    if (si.ShowDialog(_FormsMgr.AppWindow) == DialogResult.OK) {
                        cboValue.SelectedIndex = -1;
                        _sSetText = "[ Indicator:" + si.IndicatorName + " ]";
                    }
                } else if (cboValue.SelectedIndex == 2) {
                    SelectCalculatedAttribute sc = new SelectCalculatedAttribute(_FormsMgr);
                    if (sc.ShowDialog(_FormsMgr.AppWindow) == DialogResult.OK) {
                        cboValue.SelectedIndex = -1;
                        // Attributes from the host layer omit the layer name, in the same form
                        // GetWhereCondition uses when IncludeLayer is false.
                        if (sc.AttributeLayer == _sHostLayer) {
                            _sSetText = "[ Attribute:" + sc.AttributeName + " ]";
                        } else {
                            _sSetText = "[ Attribute:" + sc.AttributeLayer + ":" + sc.AttributeName + " ]";
                        }
                    }
                }
                // Starts for any of the three entries, even after a cancelled dialog, and the tick
                // writes whatever _sSetText holds by then.
                _TextTimer.Start();
            } else {
                // The last item is the "Show More Values..." entry only while _bMore is true.
                if (_bMore && cboValue.SelectedIndex == cboValue.Items.Count-1)
                    ShowMoreValues();
            }
 
        }

        private void _TextTimer_Tick(object sender, System.EventArgs e) {
            // Disabling first makes each start produce a single write.
            _TextTimer.Enabled = false;
            cboValue.Text = _sSetText;
        }

        private void cboOperator_SelectedIndexChanged(object sender, System.EventArgs e) {
            if (WhereConditionChanged != null)
                WhereConditionChanged(this, EventArgs.Empty);
        }

        private void cboLinkage_SelectedIndexChanged(object sender, System.EventArgs e) {
            if (WhereConditionChanged != null)
                WhereConditionChanged(this, EventArgs.Empty);
        }

        /// <summary>
        /// Write-only; for this drop-down-list box the text selects a matching item, and a new
        /// attribute selection can refill the value list.
        /// </summary>
        public string Attribute {
            set {
                cboAttribute.Text = value;
            }
        }
        
        public string Operator {
            set {
                cboOperator.Text = value;
            }
        }

        /// <summary>
        /// Writing the text fires cboValue_TextChanged, which recomputes validity and raises
        /// WhereConditionChanged.
        /// </summary>
        public string Value {
            set {
                cboValue.Text = value;
            }
        }

    }
}
