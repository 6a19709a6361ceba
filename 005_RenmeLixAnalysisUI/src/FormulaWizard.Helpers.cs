/*
 * Supplies the formula wizard's shared helper logic: the finish page that shows the built
 * formula's units and can wrap the formula in a unit conversion, filling combo boxes from the
 * analysis, building bracket lookup formulas, and a stack of frames that records which formula and
 * sub-function each nested wizard step is editing. Pages save their control values into a
 * hashtable stored as the top frame's data, and restore them from the frame data that
 * GetCurrentFrame copies out, so GetCurrentFrame must run before LoadPageState. The _bLoaded flag
 * is turned off while a page is being filled so that change handlers don't rebuild the formula
 * partway through. FormatFormula turns the formula string into an indented preview. Two further
 * classes hold a stack frame and static helpers that manage a temporary list of alerts before
 * changes are written to the analysis.
 */
using System;
using System.Collections;
using System.Windows.Forms;
using RenmeLix.Analysis;
using RenmeLix.BasicUI;
using RenmeLix.Utility;
using MessageBoxButtons = System.Windows.Forms.MessageBoxButtons;
using MessageBoxIcon = System.Windows.Forms.MessageBoxIcon;

namespace RenmeLix.AnalysisUI
{
	/// <summary>
	/// Summary description for FormulaWizard.
	/// </summary>
    public partial class FormulaWizard : Form
    {
        #region GUI
        #region Form Initialization

        #region Pages
        #region shared

        /// <summary>
        /// Prepares the final page in a fixed order: read the top frame, load localized text, work
        /// out the base formula's units, reset the conversion controls, restore saved values, then
        /// render the formula in progress. The units are found by reparsing the base formula's
        /// string with _Parser, not read from the formula object.
        /// </summary>
        private void FinishPageDescriptionAndUnits_Show()
        {
            string sUnits = null;

            // This must come first, because both _BaseFormula and the _FrameData used by
            // LoadPageState further down are read from the top stack frame here.
            GetCurrentFrame();
            this.LoadStrings(this.FinishPageDescriptionAndUnits);
            // Setting the checkbox and combo boxes below raises their change events, and those
            // handlers only rebuild the formula while this flag is on; it is turned back on once
            // LoadPageState has finished.
            _bLoaded = false;	// to avoid calls to make formula, etc.,

            // clear and repopulate the conversion lists in case things have changed
            AddConversions(this.cboFormulaUnits);

            // The units are lower-cased so they can be found by IndexOf among the unit names that
            // AddConversions loaded. An empty string means the formula has no units.
            sUnits = FormulaHelper.GetUnits(_Parser.Parse(_BaseFormula.FormulaString), this._sLayer).ToString().ToLower();

            lblDisplayUnits.Text = sUnits;
            this.chkConvertBothUnits.Checked = false;
            this.chkConvertBothUnits.Enabled = true;
            this.AddConversions(this.cboConvertFrom);
            if (sUnits.Length != 0)
            {
                // Preselects the formula's own units as the conversion source. IndexOf returns -1
                // when the name is not in the list, which leaves nothing selected.
                this.cboConvertFrom.SelectedIndex = this.cboConvertFrom.Items.IndexOf(this.lblDisplayUnits.Text);
            }
            // Both conversion boxes start disabled because the checkbox was just cleared;
            // chkConvertBothUnits_CheckedChanged enables them again when it is checked.
            this.cboConvertFrom.Enabled = false;
            this.cboConvertTo.Enabled = false;

            // customize a few strings after the LoadStrings
            //
            if (this._sLayer == null)
            {
                // A null layer means the formula is for an indicator, not an attribute, so the
                // indicator versions of the description and units label replace the text
                // LoadStrings just set.
                this.FinishPageDescriptionAndUnits.PageDescription = CVResourceLoader.LoadString("str_wzd_desc_FinishPageDescriptionAndUnitsI");
                this.lblUnits.Text = CVResourceLoader.LoadString("str_wzd_lblUnitsI");
            }

            // Only the empty-units case changes the label. Units that are not in the analysis's
            // unit list keep the raw lower-cased text.
            if (sUnits.Length <= 0 || !this.Analysis.Units.Contains(sUnits))
            {
                if (sUnits.Length == 0)
                {
                    this.lblDisplayUnits.Text = CVResourceLoader.LoadString("str_nounits");
                }
            }

            // The formula's own units win over the stored output units. For example, a formula
            // whose units are "feet" shows "feet" even when _sOutputUnits holds "meters"; with no
            // units the stored value is shown.
            if (sUnits.Length > 0)
            {
                this.cboFormulaUnits.Text = sUnits;
            }
            else
            {
                this.cboFormulaUnits.Text = this._sOutputUnits;
            }

            this.txtFormulaDescription.Text = this._BaseFormula.EnglishString;
            // Runs after all the defaults above, so values the user entered on an earlier visit to
            // this page override them.
            this.LoadPageState(this.FinishPageDescriptionAndUnits);
            _bLoaded = true;	// back to normal events
            // Draws the preview once, now that _bLoaded is back on.
            FinishPageDescriptionAndUnits_MakeFormula();
        }
        /// <summary>
        /// Returns the formula the wizard finishes with, and updates the preview with it. When
        /// conversion is both enabled and checked, it builds a new tree: a multiply node whose left
        /// operand is a parenthesis node holding the base formula and whose right operand is a
        /// Conversion lookup, e.g. (base) * [Conversion:feet to meters]. Otherwise the base formula
        /// itself is returned unchanged.
        /// </summary>
        private RenmeLix.Analysis.ICVFormula FinishPageDescriptionAndUnits_MakeFormula()
        {
            if (chkConvertBothUnits.Enabled && chkConvertBothUnits.Checked)
            {
                RenmeLix.Analysis.ICVFormula root = Engine.CreateOperator("*");
                RenmeLix.Analysis.ICVFormula paren = Engine.CreateOperator("(");	// need the parens to end the lookup
                root.SetOperand(0, paren);
                paren.SetOperand(0, this._BaseFormula);
                root.SetOperand(1, MakeConversionLookup(this.cboConvertFrom.Text, this.cboConvertTo.Text));
                this.InProgress(root);
                return root;
            }
            else
            {
                this.InProgress(this._BaseFormula);
                return _BaseFormula;
            }
        }
        /// <summary>
        /// The finish page's preview button reuses the preview handler used by the other pages.
        /// </summary>
        private void btnFinishPreview_Click(object sender, System.EventArgs e)
        {
            this.btnPreviewFormulaResult_Click(sender, e);
        }
        /// <summary>
        /// Hands the formula to the free-form editor. The wizard hides first and reappears
        /// unchanged only if the user declines the confirmation. If the user accepts, the editor
        /// gets either the host element or its name, layer, type and data type, plus the formula
        /// from MakeFormula. On OK the editor's formula and units become the wizard's result and
        /// the wizard closes with OK; if the editor is cancelled, the wizard stays hidden and open.
        /// </summary>
        private void btnEditFormula_Click(object sender, EventArgs e)
        {
            Visible = false;
            FormulaEditor fe = new FormulaEditor(_FormsMgr);
            GUIHelper.SetArcMapForeground();
            if (RenmeLix.BasicUI.MessageBox.ShowRes(this, "msg_cantreturntowizard",
                "title_formulawizard", MessageBoxButtons.YesNo, MessageBoxIcon.Question) == DialogResult.Yes)
            {
                // Without a host element object, the editor is described by name instead: a null
                // layer marks an indicator, otherwise it is an attribute of that layer.
                if (_HostElement == null)
                {
                    fe.HostElementName = _sElement;
                    fe.HostLayerName = _sLayer;

                    if (_sLayer == null)
                        fe.HostElementType = ecv_ComponentType.Indicator;
                    else
                        fe.HostElementType = ecv_ComponentType.Attribute;

                    fe.HostDataType = _AttributeType;
                }
                else
                    fe.HostElement = _HostElement;

                fe.Formula = this.FinishPageDescriptionAndUnits_MakeFormula();
                if (fe.ShowDialog(_FormsMgr.AppWindow) == DialogResult.OK)
                {
                    this.DialogResult = DialogResult.OK;
                    this._FinalFormula = fe.Formula;
                    this._sOutputUnits = fe.Units;
                    this.Close();
                }
            }
            else
            {
                Visible = true;
            }
        }
        #endregion

        #region miscellaneous form data/GUI helpers
        /// <summary>
        /// Populates a combobox with Layer data from a CVAnalysis.
        /// </summary>
        /// <param name="cbo">The combobox you want populated.</param>
        /// <param name="ExcludedTypes">Layer types you do not want to include.</param>
        private void AddLayers(ComboBox cbo, params ecv_DatasetType[] ExcludedTypes)
        {
            // Collects the name of each layer whose source type is not among ExcludedTypes. Any
            // exception while reading the layers is swallowed, so the box is filled with whatever
            // names were gathered before it.
            ArrayList list = new ArrayList();
            ArrayList excluded = new ArrayList(ExcludedTypes);

            try
            {
                foreach (ICVLayer l in Analysis.Layers)
                {
                    if (!excluded.Contains(l.SourceType))
                        list.Add(l.Name);
                }
            }
            catch { }
            AddItems(cbo, list);
        }
        /// <summary>
        /// Populates a combobox with attribute data from a CVAnalysis.
        /// </summary>
        /// <param name="cbo">The combobox you want populated.</param>
        /// <param name="ExcludedTypes">The attribute types you want to exclude.</param>
        private void AddAttributes(ComboBox cbo, string sLayer, params ecv_FieldType[] ExcludedTypes)
        {
            // Works the same way as AddLayers, but for the attributes of the named layer, filtered
            // by field data type. An exception, for example from looking up the layer, ends in the
            // empty catch and leaves only the names gathered so far.
            ArrayList list = new ArrayList();
            ArrayList excluded = new ArrayList(ExcludedTypes);

            try
            {
                foreach (ICVAttribute f in Analysis.Layers[sLayer].Attributes)
                {
                    if (!excluded.Contains(f.FieldProps.DataType))
                        list.Add(f.Name);
                }
            }
            catch { }
            AddItems(cbo, list);
        }
        /// <summary>
        /// Populates a combobox with Assumption data from a CVAnalysis.
        /// </summary>
        /// <param name="cbo">The combobox you want populated.</param>
        private void AddAssumptions(ComboBox cbo)
        {
            // This overload passes String, which the filter in the other overload treats as
            // "include every assumption".
            AddAssumptions(cbo, ecv_DataType.String);
        }
        /// <summary>
        /// Populates a combobox with Assumption data from a CVAnalysis.
        /// </summary>
        /// <param name="cbo">The combobox you want populated.</param>
        /// <param name="type">The data type.</param>
        private void AddAssumptions(ComboBox cbo, ecv_DataType type)
        {
            ArrayList list = new ArrayList();
            try
            {
                foreach (ICVAssumption a in Analysis.Assumptions)
                {
                    // String lets every assumption through. Number admits only assumptions whose
                    // range type is ChoiceNumber, and Boolean admits only ChoiceBoolean; any other
                    // data type admits none.
                    if (type == ecv_DataType.String || (type == ecv_DataType.Number &&
                        a.Range.Type == ecv_RangeType.ChoiceNumber | a.Range.Type == ecv_RangeType.ChoiceNumber) ||
                        (type == ecv_DataType.Boolean & a.Range.Type == ecv_RangeType.ChoiceBoolean))
                        list.Add(a.Name);
                }
            }
            catch { }

            AddItems(cbo, list);
        }
        /// <summary>
        /// Populates a combobox with Indicator data from a CVAnalysis.
        /// </summary>
        /// <param name="cbo">The combobox you want populated.</param>
        private void AddIndicators(ComboBox cbo)
        {
            ArrayList list = new ArrayList();
            try
            {
                // Every indicator is listed, with no filtering.
                foreach (ICVIndicator i in Analysis.Indicators)
                {
                    list.Add(i.Name);
                }
            }
            catch { }
            AddItems(cbo, list);
        }
        private void AddConversions(ComboBox cbo)
        {
            this.AddConversions(cbo, "");
        }
        /// <summary>
        /// An empty sFrom lists every unit name. Otherwise only the units that sFrom can be
        /// converted to are listed, which is how cboConvertTo is refilled when the source unit
        /// changes.
        /// </summary>
        private void AddConversions(ComboBox cbo, string sFrom)
        {
            ArrayList list = null;

            list = new ArrayList();

            if (sFrom.Length == 0)
            {
                list.AddRange(Analysis.Units.GetUnitNames());
            }
            else
            {
                list.AddRange(Analysis.Units.GetValidConversions(sFrom));
            }

            AddItems(cbo, list);
        }
        /// <summary>
        /// Replaces the box's items with the sorted list and keeps the current text selected when
        /// it is still in the list; otherwise the first item is selected. For example, text "b"
        /// with items c, a, b sorts to a, b, c and selects index 1.
        /// </summary>
        private void AddItems(ComboBox cbo, ArrayList items)
        {
            int index = 0;
            string sname = null;

            // The current text is read before the items are cleared so it can still be matched
            // after reloading.
            sname = cbo.Text;
            cbo.Items.Clear();

            if (items != null)	// if items is null, load no items
            {
                items.Sort(new RenmeLix.Analysis.StringComparer());
            }

            // reload
            foreach (string s in items)
            {
                if (sname == s)
                    index = cbo.Items.Count;
                cbo.Items.Add(s);
            }
            // Setting SelectedIndex raises SelectedIndexChanged, so handlers such as
            // cboConvertFrom_SelectedIndexChanged also run from here.
            if (cbo.Items.Count > 0)
                cbo.SelectedIndex = index;
        }
        /// <summary>
        /// Populates a combobox with Attribute Values from a CVAnalysis.
        /// </summary>
        /// <param name="cbo">The combobox you want populated.</param>
        /// <param name="sLayer">The string representing the layer name.</param>
        /// <param name="sAttribute">The string representing the attribute name.</param>
        private void AddRecords(ComboBox cbo, string sLayer, string sAttribute)
        {
            // Lists the distinct values of one attribute, taken from the base scenario with a
            // limit of 1000 passed to GetUniqueValues. On any failure the box is emptied rather
            // than left holding old values.
            ArrayList list = new ArrayList();
            ICVScenario activeScenario = null;

            try
            {
                activeScenario = Analysis.Scenarios.BaseScenario; // active scenario now always live
                list = GUIHelper.GetUniqueValues(Analysis.Layers[sLayer].Attributes[sAttribute], activeScenario, 1000);
                this.AddItems(cbo, list);
            }
            catch (Exception)
            {
                cbo.Items.Clear();
            }
        }
        /// <summary>
        /// Builds a bracket lookup node "[ ]" whose single operand is a string constant holding the
        /// key. The Make*Lookup methods below differ only in the key they pass. For example,
        /// MakeAttributeLookup("Parcels", "Area") gives the key "Attribute:Parcels:Area", while an
        /// empty layer gives "Attribute:Area".
        /// </summary>
        private RenmeLix.Analysis.ICVFormula MakeLookupFormula(string sLookup)
        {
            RenmeLix.Analysis.ICVFormula var = Engine.CreateConstant(sLookup, sLookup, ecv_FormulaReturnType.String);
            RenmeLix.Analysis.ICVFormula lookup = Engine.CreateOperator("[");
            lookup.SetOperand(0, var);
            return lookup;
        }
        private RenmeLix.Analysis.ICVFormula MakeLayerLookup(string sLayer)
        {
            return MakeLookupFormula("Layer:" + sLayer);
        }
        private RenmeLix.Analysis.ICVFormula MakeAttributeLookup(string sLayer, string sAttr)
        {
            if (sLayer.Length > 0)
            {
                return MakeLookupFormula("Attribute:" + sLayer + ":" + sAttr);
            }
            else
            {
                return MakeLookupFormula("Attribute:" + sAttr);
            }
        }
        private RenmeLix.Analysis.ICVFormula MakeIndicatorLookup(string sInd)
        {
            return MakeLookupFormula("Indicator:" + sInd);
        }
        private RenmeLix.Analysis.ICVFormula MakeAssumptionLookup(string sAsmp)
        {
            return MakeLookupFormula("Assumption:" + sAsmp);
        }
        private RenmeLix.Analysis.ICVFormula MakeConversionLookup(string sFrom, string sTo)
        {
            // Builds the key for a unit conversion, e.g. "Conversion:feet to meters"; MakeFormula
            // passes the text of the two conversion combo boxes.
            return MakeLookupFormula("Conversion:" + sFrom + " to " + sTo);
        }

        #endregion

        #region Stack Mgmt
        /// <summary>
        /// Performs basic initializations, including populating member vars with data from the top
        /// stack frame.
        /// </summary>
        private void GetCurrentFrame()
        {
            // With an empty stack, editing starts from a fresh NoOp operator that is both the base
            // and the current function, with argument 0, no saved page data and no previous page.
            // Otherwise every field is copied from the top frame, and the frame is left on the
            // stack. _MyFormula is cleared in both cases.
            if (_Stack.Count == 0)
            {
                _BaseFormula = Engine.CreateOperator("NoOp");
                _Formula = _BaseFormula;
                _iArgNum = 0;
                _FrameData = null;
                _PrevPage = null;
            }
            else
            {
                CVFormulaStackFrame c = (CVFormulaStackFrame)_Stack.Peek();
                _BaseFormula = c.Formula;
                _Formula = c.CurrentFunction;
                _iArgNum = c.ArgumentNumber;
                _FrameData = c.FrameData;
                _PrevPage = c.PreviousPage;
            }

            // initialize member variables
            _MyFormula = null;
        }
        /// <summary>
        /// Copies the base formula to the top stack frame based on the current function being edited.
        /// </summary>
        private void CloneToStack(RenmeLix.Analysis.ICVFormula @base, RenmeLix.Analysis.ICVFormula current)
        {
            // This overload records argument number 0.
            this.CloneToStack(@base, current, 0);
        }
        /// <summary>
        /// Pushes a frame holding a deep copy of the base formula, so edits made under the new
        /// frame change the copy. FindFormula walks the original and the copy together to find the
        /// node in the copy that sits where current sits in the original; if no such node is found,
        /// the copy's root becomes the current function. The page shown now is stored as the
        /// frame's previous page.
        /// </summary>
        private void CloneToStack(RenmeLix.Analysis.ICVFormula @base, RenmeLix.Analysis.ICVFormula current, int iArgNum)
        {
            RenmeLix.Analysis.ICVFormula clone = null;

            clone = @base.DeepClone();

            if (current == null)
            {
                // A null current means the base formula itself is the function being edited.
                current = @base;
            }
            while (@base.OperatorName == "" & clone.OperatorName != "")
            {
                // descend to the nominal function
                @base = @base.GetOperand(0);
            }

            RenmeLix.Analysis.ICVFormula cur = FindFormula(@base, clone, current);
            if (cur == null)
            {
                _Stack.Push(new CVFormulaStackFrame(clone, clone, iArgNum, this.wzdFormulaWizard.SelectedPage));
            }
            else
            {
                _Stack.Push(new CVFormulaStackFrame(clone, cur, iArgNum, this.wzdFormulaWizard.SelectedPage));
            }
        }
        /// <summary>
        /// Searches the original tree depth-first, comparing by reference, for func, and returns
        /// the node at the same operand path in the clone. For example, if func is operand 1 of
        /// operand 0 of the original, the result is clone.GetOperand(0).GetOperand(1). Null
        /// operands are skipped, and null is returned when func is not in the tree.
        /// </summary>
        private RenmeLix.Analysis.ICVFormula FindFormula(RenmeLix.Analysis.ICVFormula original, RenmeLix.Analysis.ICVFormula clone, RenmeLix.Analysis.ICVFormula func)
        {
            int i = 0;
            RenmeLix.Analysis.ICVFormula next = null;
            if (ReferenceEquals(original, func))
            {
                return clone;
            }
            RenmeLix.Analysis.ICVFormula result = null;
            for (i = 0; i < original.Operands.Count; i++)
            {
                next = original.GetOperand(i);
                if (next != null)
                {
                    result = FindFormula(next, clone.GetOperand(i), func);
                    if (result != null)
                    {
                        return result;
                    }
                }
            }
            return null;
        }
        /// <summary>
        /// Convenience method for setting Frame Data in the stack class.  This method saves
        /// object oriented code.
        /// </summary>
        /// <param name="data">The data to save in the stack frame.</param>
        private void SetFrameData(object data)
        {
            // With an empty stack the data is dropped. Otherwise it replaces the top frame's data,
            // which GetCurrentFrame later copies into _FrameData.
            if (_Stack.Count > 0)
            {
                ((CVFormulaStackFrame)_Stack.Peek()).FrameData = data;
            }
        }
        #endregion

        #region Page Save and Load functions

        /// <summary>
        /// Saves the current state, or value, of the designated page.
        /// </summary>
        /// <param name="page">The page in which you want to save state.</param>
        private void SavePageState(System.Windows.Forms.Control page)
        {
            // Starts with no table, so the other overload creates one and stores it as the top
            // frame's data.
            SavePageState(page, null);
        }
        /// <summary>
        /// Saves the current state, or value, of the designated page.
        /// </summary>
        /// <param name="page">The page on which you want to save state data.</param>
        /// <param name="state">The holder of state data.</param>
        private void SavePageState(System.Windows.Forms.Control page, Hashtable state)
        {
            // Records each supported control's value in a hashtable keyed by the control object
            // itself, and recurses into group boxes and panels using the same table. Only the
            // outermost call, where state is null, stores the table in the frame; nested calls
            // only add entries to it. Controls of any other type are not saved.
            System.Windows.Forms.Control field = null;
            bool top = false;
            
            if (state == null)
            {
                state = new Hashtable();
                top = true;
            }
             

            foreach (System.Windows.Forms.Control ctrl in page.Controls)
            {
                field = ctrl;
                // In the Else If block below, the type forks, and how each group is handled differs.
                if (ctrl is System.Windows.Forms.ComboBox)
                {
                    // Combo boxes keep their text, not their index, so text the user typed is
                    // restored as well as text picked from the list.
                    state[ctrl] = ctrl.Text;
                }
                else if (ctrl is System.Windows.Forms.TextBox)
                {
                    state[ctrl] = ctrl.Text;
                }
                else if (ctrl is System.Windows.Forms.CheckBox)
                {
                    state[ctrl] = ((System.Windows.Forms.CheckBox)ctrl).Checked;
                }
                else if (ctrl is System.Windows.Forms.RadioButton)
                {
                    state[ctrl] = ((System.Windows.Forms.RadioButton)ctrl).Checked;
                }
                else if (ctrl is System.Windows.Forms.ListView)
                {
                    System.Windows.Forms.ListView lv = (System.Windows.Forms.ListView)field;
                    
                    // The item objects themselves are stored, not copies; LoadPageState puts them
                    // back into the same view after clearing it.
                    ArrayList list = new ArrayList();
                    
                    
                    foreach (ListViewItem item in lv.Items)
                    {
                        list.Add(item);
                    }
                    state[ctrl] = list;
                }
                else if (ctrl is global::RenmeLix.AnalysisUI.WhereConditionPanel)
                {
                    state[ctrl] = ((WhereConditionPanel)ctrl).WhereString;
                }
                else if (ctrl is global::RenmeLix.AnalysisUI.CalculationPanel)
                {
                    state[ctrl] = ((CalculationPanel)ctrl).Calculation;
                }
                else if (ctrl is System.Windows.Forms.GroupBox | ctrl is System.Windows.Forms.Panel)
                {
                    // recursive call to traverse the controls of the groupbox
                    this.SavePageState(ctrl, state);
                }
            }

            if (top)
            {
                this.SetFrameData(state);
            }
        }

        /// <summary>
        /// Loads the saved state, or value, of the controls on a page from the frame data.
        /// </summary>
        /// <param name="page">The page that you want to load state for.</param>
        private void LoadPageState(System.Windows.Forms.Control page)
        {
            // Restores each control recorded in _FrameData, which GetCurrentFrame read from the
            // top frame; when there is no saved data, nothing changes. If _bLoaded was on, it is
            // turned off during the restore and back on afterwards, so change handlers don't
            // rebuild the formula for every restored value. If it was already off, it stays off
            // for the caller to turn on.
            System.Windows.Forms.Control field = null;
            IDictionary ht = null;
            bool reset = false;

            ht = (IDictionary)_FrameData;

            if (_bLoaded)
            {
                reset = true;
                _bLoaded = false;
            }
            if (ht != null)
            {
                foreach (System.Windows.Forms.Control ctrl in ht.Keys)
                {
                    field = ctrl;
                    if (field is System.Windows.Forms.ComboBox)
                    {
                        field.Text = Convert.ToString(ht[field]);
                    }
                    else if (field is System.Windows.Forms.TextBox)
                    {
                        field.Text = Convert.ToString(ht[field]);
                    }
                    else if (field is System.Windows.Forms.CheckBox)
                    {
                        ((System.Windows.Forms.CheckBox)field).Checked = Convert.ToBoolean(ht[field]);
                    }
                    else if (field is System.Windows.Forms.RadioButton)
                    {
                        ((System.Windows.Forms.RadioButton)field).Checked = Convert.ToBoolean(ht[field]);
                    }
                    else if (field is global::RenmeLix.AnalysisUI.WhereConditionPanel)
                    {
                        ((WhereConditionPanel)field).WhereString = Convert.ToString(ht[field]);
                    }
                    else if (field is global::RenmeLix.AnalysisUI.CalculationPanel)
                    {
                        ((CalculationPanel)field).Calculation = Convert.ToString(ht[field]);
                    }
                    else if (field is System.Windows.Forms.ListView)
                    {
                        // The view is cleared before the saved items are added back, so restoring
                        // twice does not duplicate rows.
                        System.Windows.Forms.ListView f = (System.Windows.Forms.ListView)field;
                        f.Items.Clear();
                        foreach (ListViewItem item in (ICollection)ht[field])
                        {
                            f.Items.Add(item);
                        }
                    }
                }
            }

            if (reset)
            {
                _bLoaded = true;
            }
        }

        #endregion

        #region state checking shared methods
        /// <summary>
        /// Walks up the parent chain and returns true when it reaches an IfThenElse node first.
        /// Reaching an Else node first, or the root, gives false. For example, a node under Else,
        /// which is itself under IfThenElse, gives false because the Else is met first.
        /// </summary>
        private bool IsInIIf(ICVFormula formula)
        {
            if (formula.OperatorName == "Else")
            {
                return false;
            }
            else if (formula.OperatorName == "IfThenElse")
            {
                return true;
            }
            else if (formula.Parent != null)
            {
                return IsInIIf(formula.Parent);
            }
            return false;
        }
        /// <summary>
        /// Returns the nearest IfThenElse at or above the node, or null at the root. Unlike
        /// IsInIIf, it does not stop at an Else node.
        /// </summary>
        private RenmeLix.Analysis.ICVFormula GetIIf(RenmeLix.Analysis.ICVFormula formula)
        {
            if (formula.OperatorName == "IfThenElse")
            {
                return formula;
            }
            else if (formula.Parent != null)
            {
                return GetIIf(formula.Parent);
            }
            return null;
        }
        #endregion
        #endregion

        #region Validation
        #region Variable CreateNew Helpers
        private RenmeLix.Analysis.ICVFormula MakeVariable(object var)
        {
            if (var is string)
            {
                return Engine.CreateVariable("\"" + Convert.ToString(var) + "\"");
            }
            else if (var is Boolean)
            {
                return Engine.CreateConstant(var.ToString(), Convert.ToBoolean(var), ecv_FormulaReturnType.Boolean);
            }
            else
            {
                return Engine.CreateConstant(var.ToString(), Convert.ToDouble(var), ecv_FormulaReturnType.Number);
            }
        }
        #endregion
        #endregion

        #region text formatting/wordwrapping/hypenating
        /// <summary>
        /// Shows the formula in the preview text box, indented by FormatFormula.
        /// </summary>
        private void InProgress(RenmeLix.Analysis.ICVFormula formula)
        {
            string sOut = null;

            sOut = this.FormatFormula(formula.FormulaString);
            this.txtFormulaInProgress.Text = sOut;
        }
        private string FormatFormula(string sFormula)
        {
            return this.FormatFormula(sFormula, 0);
        }
        /// <summary>
        /// Indents each function formula, nesting the indent for nested functions.
        /// </summary>
        private string FormatFormula(string sFormula, int iTabs)
        {
            // Reads the string one character at a time, except that a known function opener such
            // as "Sum (" is taken whole. Each opener pushes the current parenthesis depth and
            // indents one tab deeper. A comma at that pushed depth makes the next non-space
            // character start a new line at the current indent, and a ")" at that depth removes
            // one tab. For example, "Sum (a, b)" becomes "Sum (a, " followed by a newline, a tab
            // and "b)". In "Sum ((a, b), c)" the inner comma sits at depth 1, so it does not break
            // the line.
            string sOut = "";
            string sTab = null;
            int iLen = 0;
            bool bMatch = true;
            bool bComma = false;
            int iParens = 0;
            bool bQuotes = false;

            Stack stFuncs = new Stack();

            ArrayList funcs = new ArrayList(new string[]{
                    "IfThenElse (", 
                    "Get (", 
                    "GetFromClosest (", 
                    "Intersects (",
                    "Contains (",
                    "IsContainedIn (",
                    "CenterContains (",
                    "IsCenterContainedIn (", 
                    "MinDistance (",
                    "OverlapArea (",
                    "Count (",
                    "Sum (",
                    "Mean (",
                    "Median (",
                    "Min (",
                    "Max (",
                    "Var (",
                    "StdDev ("
                    });

            // Every line break written to the output is a newline followed by iTabs tabs, and this
            // prefix is rebuilt whenever the indent changes.
            sTab = (Environment.NewLine + new string('\t', iTabs)).ToString();

            while (sFormula.Length > 0)
            {
                iLen = 1;

                // A quote character opens or closes a string literal. While inside one, no
                // openers, commas or parentheses are interpreted, so text such as "Sum (" inside
                // quotes is copied as it is.
                if (sFormula.StartsWith("\""))
                    bQuotes = !bQuotes;

                // Don't bother to break on spaces inside string literals
                if (!bQuotes)
                {
                    if (sFormula.StartsWith(" "))
                        bMatch = true;
                    else
                    {
                        bMatch = false;
                        if (bComma)
                        {
                            sOut += sTab;
                            bComma = false;
                        }
                    }

                    // Find a match among the function formulas.
                    if (!bMatch)
                    {
                        // Every entry is tested, and each includes its trailing " (", so a bare
                        // name such as Sum without the parenthesis is copied one character at a
                        // time like any other text.
                        foreach (string sSubStr in funcs)
                        {
                            if (sFormula.StartsWith(sSubStr))
                                iLen = sSubStr.Length;
                        }
                    }

                    // It's either an operator (like +) or a function formula (like IfThenElse (c1, r1, false))
                    if (iLen == 1)
                    {
                        // Format all function statements - now that we have outlining it doesn't make sense to only
                        // do IFF functions
                        if (stFuncs.Count > 0 && iParens == Convert.ToInt32(stFuncs.Peek()) && sFormula.StartsWith(","))
                            bComma = true;
                        else if (sFormula.StartsWith("("))
                            iParens++;
                        // Make sure the ) lands in the right indent
                        else if (sFormula.StartsWith(")"))
                        {
                            if (stFuncs.Count > 0 && iParens == Convert.ToInt32(stFuncs.Peek()))
                            {
                                iTabs--;
                                sTab = (Environment.NewLine + new string('\t', iTabs)).ToString();
                            }
                            iParens--;
                        }
                    }
                        // Function formula like iff(...). Open another nest and note where we are.
                    else
                    {
                        stFuncs.Push(iParens);
                        iTabs++;
                        sTab = (Environment.NewLine + new string('\t', iTabs)).ToString();
                    }
                }

                sOut += sFormula.Substring(0, iLen);
                sFormula = sFormula.Substring(iLen);
            }

            return sOut;
        }
        /// <summary>
        /// Walks the control tree and applies localized text. A wizard page gets its caption and
        /// description from keys built from its name. Any other named control at least 5 pixels
        /// tall, except the panel types listed, gets the text for "str_wzd_" plus its name, but
        /// only when the loader's result does not start with "ERROR", so controls without a
        /// resource keep their designer text. Child controls are visited in every case, including
        /// inside the skipped panels.
        /// </summary>
        private void LoadStrings(System.Windows.Forms.Control ctrl)
        {
            string sTemp = null;

            if (ctrl is ActiproSoftware.Wizard.WizardPage)
            {
                ActiproSoftware.Wizard.WizardPage page = (ActiproSoftware.Wizard.WizardPage)ctrl;
                sTemp = CVResourceLoader.LoadString("str_wzd_title_" + page.Name);
                page.PageCaption = sTemp;

                sTemp = CVResourceLoader.LoadString("str_wzd_desc_" + page.Name);
                page.PageDescription = sTemp;
            }
            else if (!(
                (ctrl is global::RenmeLix.AnalysisUI.WhereConditionPanel) |
                (ctrl is global::RenmeLix.AnalysisUI.CalculationPanel) |
                (ctrl is System.Windows.Forms.Panel)) &
                ctrl.Height >= 5 & ctrl.Name != "")
            {
                sTemp = CVResourceLoader.LoadString("str_wzd_" + ctrl.Name);
                if (!sTemp.StartsWith("ERROR"))
                    ctrl.Text = sTemp;
            }
            if (ctrl.Controls.Count > 0)
            {
                foreach (System.Windows.Forms.Control c in ctrl.Controls)
                {
                    LoadStrings(c);
                }
            }
        }


        #endregion
        #endregion
        #region WinForms Code to leave alone
        /// <summary>
        /// Closes the wizard with Cancel, so the caller does not take _FinalFormula.
        /// </summary>
        private void wzdFormulaWizard_CancelButtonClick(object sender, System.EventArgs e)
        {
            this.DialogResult = DialogResult.Cancel;
            this.Close();
        }

        #endregion
        #endregion

        /// <summary>
        /// Turns _bLoaded on so change handlers are active, then sets the title and picks the first
        /// page. An empty or null layer means an indicator formula. Otherwise the attribute's data
        /// type chooses the Boolean, numeric or string page, and any other data type leaves the
        /// selected page as it is.
        /// </summary>
        override protected void OnLoad(System.EventArgs e)
        {
            _bLoaded = true;
            if (_sLayer == "" | _sLayer == null)
            {
                this.Text = CVResourceLoader.CreateString("title_formulaforindicator", new string[] { _sElement });
                wzdFormulaWizard.SelectedPage = this.Indicator;
            }
            else
            {
                this.Text = CVResourceLoader.CreateString("title_formulaforattribute", new string[] { _sLayer, _sElement });
                switch (_AttributeType)
                {
                    case ecv_DataType.Boolean:
                        this.wzdFormulaWizard.SelectedPage = this.BooleanAttribute;
                        break;
                    case ecv_DataType.Number:
                        this.wzdFormulaWizard.SelectedPage = this.NumericAttribute;
                        break;
                    case ecv_DataType.String:
                        this.wzdFormulaWizard.SelectedPage = this.StringAttribute;
                        break;
                }
            }
        }

        private void lnkSelectData_LinkClicked(object sender, System.Windows.Forms.LinkLabelLinkClickedEventArgs e)
        {

        }

        /// <summary>
        /// Passes the topic number straight to CVHtmlHelper.DisplayTopic.
        /// </summary>
        private void OnHelp(int iTopic)
        {
            CVHtmlHelper.DisplayTopic(iTopic);
        }

        private void lnkConversionFactors_LinkClicked(object sender, System.Windows.Forms.LinkLabelLinkClickedEventArgs e)
        {
            this.OnHelp(560);
        }

        private void btnHelp_Click(object sender, System.EventArgs e)
        {
            // Indicators and attributes get different help topics; IsNullOrEmpty matches the
            // indicator test in OnLoad.
            if (string.IsNullOrEmpty(this._sLayer))
            {
                this.OnHelp(563);
            }
            else
            {
                this.OnHelp(562);
            }
        }

        /// <summary>
        /// The two conversion boxes can be used only while the checkbox is checked. The preview is
        /// rebuilt only once loading has finished, which FinishPageDescriptionAndUnits_Show
        /// controls through _bLoaded.
        /// </summary>
        private void chkConvertBothUnits_CheckedChanged(object sender, System.EventArgs e)
        {
            if (chkConvertBothUnits.Checked)
            {
                cboConvertFrom.Enabled = true;
                cboConvertTo.Enabled = true;
            }
            else
            {
                cboConvertFrom.Enabled = false;
                cboConvertTo.Enabled = false;
            }
            if (this._bLoaded)
            {
                this.FinishPageDescriptionAndUnits_MakeFormula();
            }
        }

        private void cboConvertFrom_SelectedIndexChanged(object sender, System.EventArgs e)
        {
            // Refills the target list with the conversions valid from the new source unit before
            // the preview is rebuilt; AddItems keeps the current target selected if it is still
            // valid. This refill runs even while _bLoaded is off.
            this.AddConversions(this.cboConvertTo, this.cboConvertFrom.Text);
            if (this._bLoaded)
            {
                this.FinishPageDescriptionAndUnits_MakeFormula();
            }
        }

        private void cboConvertTo_SelectedIndexChanged(object sender, System.EventArgs e)
        {
            if (this._bLoaded)
            {
                this.FinishPageDescriptionAndUnits_MakeFormula();
            }
        }
    }

    /*****************************************************************************************/

    public class CVFormulaStackFrame
    {
        #region Private Data Members
        /// <summary>
        /// One frame of the wizard's edit stack. It holds the whole formula tree being built, the
        /// node inside it that is currently being edited, which argument of that node is being
        /// filled, a page's saved control values, and the page to go back to.
        /// </summary>
        private RenmeLix.Analysis.ICVFormula _Formula;
        /// <summary>
        /// The two-argument constructor sets this to the root formula; CloneToStack sets it to the
        /// matching node found in the clone.
        /// </summary>
        private RenmeLix.Analysis.ICVFormula _CurrentFunction;
        /// <summary>
        /// Stays 0 unless the four-argument constructor sets it.
        /// </summary>
        private int _iArgNum;
        /// <summary>
        /// The frame does not look inside this value; SavePageState stores a Hashtable of control
        /// to value here, and LoadPageState reads it back as an IDictionary.
        /// </summary>
        private object _FrameData;
        /// <summary>
        /// The wizard page that was selected when the frame was pushed.
        /// </summary>
        private ActiproSoftware.Wizard.WizardPage _PrevPage;
        #endregion

        #region Constructor
        public CVFormulaStackFrame(RenmeLix.Analysis.ICVFormula formula, ActiproSoftware.Wizard.WizardPage prevPage)
        {
            _Formula = formula;
            _CurrentFunction = formula;
            _PrevPage = prevPage;
        }

        public CVFormulaStackFrame(RenmeLix.Analysis.ICVFormula formula, RenmeLix.Analysis.ICVFormula currentfunc, ActiproSoftware.Wizard.WizardPage prevpage)
        {
            _Formula = formula;
            _CurrentFunction = currentfunc;
            _PrevPage = prevpage;
        }

        public CVFormulaStackFrame(RenmeLix.Analysis.ICVFormula formula, RenmeLix.Analysis.ICVFormula currentfunc, int iArgNum, ActiproSoftware.Wizard.WizardPage prevpage)
        {
            _Formula = formula;
            _CurrentFunction = currentfunc;
            _iArgNum = iArgNum;
            _PrevPage = prevpage;
        }
        #endregion

        #region Properties
        public RenmeLix.Analysis.ICVFormula Formula
        {
            get { return _Formula; }
        }

        public RenmeLix.Analysis.ICVFormula CurrentFunction
        {
            get { return _CurrentFunction; }
        }

        public int ArgumentNumber
        {
            get { return _iArgNum; }
        }

        public object FrameData
        {
            get { return _FrameData; }
            set { _FrameData = value; }
        }

        public ActiproSoftware.Wizard.WizardPage PreviousPage
        {
            get { return _PrevPage; }
        }
        #endregion
    }

    /*****************************************************************************************/
    public class AlertsHelper
    {
        /// <summary>
        /// Alternates between the analysis's own name check and a check against the temporary
        /// alerts until a pass leaves the name unchanged, so the result is unused in both. For
        /// example, if the name is taken only among the temporary alerts, the first pass gives a
        /// numbered version and the loop repeats until both checks accept it.
        /// </summary>
        public static string GetValidAlertName(ICVAnalysis analysis, string sName, ArrayList tempAlerts)
        {
            bool done = false;
            ICVAlertCollection alerts = analysis.Alerts;

            while (!done)
            {
                string name1 = GetValidName(alerts.GetValidName(sName), tempAlerts);
                if (name1 == sName)
                    done = true;
                sName = name1;
            }
            return sName;
        }

        /// <summary>
        /// Appends a number through StringMod.AppendNumber while any temporary alert has the name.
        /// The whole list is scanned again after each change, because the new name may match an
        /// entry that was already passed.
        /// </summary>
        private static string GetValidName(string sName, ArrayList tempAlerts)
        {
            bool done = false;
            while (!done)
            {
                done = true;
                foreach (GUITempAlert gutemp in tempAlerts)
                {
                    if (gutemp.Name == sName)
                    {
                        sName = RenmeLix.Utility.StringMod.AppendNumber(sName);
                        done = false;
                    }
                }
            }
            return sName;
        }

        /// <summary>
        /// Removes from the analysis each name in deletedAlerts unless a temporary alert still uses
        /// that name, then empties deletedAlerts so the same names are not processed again.
        /// </summary>
        public static void DeleteAlerts(ICVAnalysis analysis, ArrayList tempAlerts, ArrayList deletedAlerts)
        {
            ICVAlertCollection alerts = analysis.Alerts;
            bool bCont = false;

            foreach (string s in deletedAlerts)
            {
                bCont = false;
                foreach (GUITempAlert gutemp in tempAlerts)
                {
                    if (gutemp.Name == s)
                        bCont = true;
                }
                if (!bCont)
                    alerts.Remove(s);
            }
            deletedAlerts.Clear();
        }

        public static void EditAlert(RenmeLix.Analysis.ICVFormsManager formsmgr, CVGridControl grid, string sElement, GUITempAlert alert, ecv_ComponentType defaultType, ArrayList tempAlerts, ecv_RangeType format, ArrayList valueList)
        {
            // This overload passes an empty layer name.
            EditAlert(formsmgr, grid, sElement, alert, defaultType, tempAlerts, format, valueList, "");
        }
        public static void EditAlert(RenmeLix.Analysis.ICVFormsManager formsmgr, CVGridControl grid, string sElement, GUITempAlert alert, ecv_ComponentType defaultType, ArrayList tempAlerts, ecv_RangeType format, ArrayList valueList, string sLayer)
        {
            // Does nothing when no grid row is selected. Otherwise it opens the alert editor on
            // the given temporary alert, attached to sElement, with element changes disabled; the
            // value list is passed only for choice range types. On OK, the grid row named by the
            // selected item's text is updated with the edited alert.
            if (grid.SelectedItemIndex == -1) { return; }
            EditAlert ea = new EditAlert(formsmgr);
            ea.ElementName = sElement;
            ea.LayerName = sLayer;
            ea.Alert = alert;
            ea.AllowElementChange = false;
            ea.Alert.AttachElement = sElement;

            ea.Alerts = tempAlerts;
            ea.ElementType = defaultType;
            ea.RangeType = format;
            if (format == ecv_RangeType.ChoiceNumber | format == ecv_RangeType.ChoiceString) { ea.Values = valueList; }
            if (ea.ShowDialog(formsmgr.AppWindow) == DialogResult.OK)
            {
                grid.UpdateDataItem(grid.SelectedItem.Text, ea.Alert);
            }
        }

        public static void DeleteAlert(CVGridControl grid, ArrayList tempAlerts, ArrayList deletedAlerts)
        {
            // The index and name are read before the dialog is shown so that they still refer to
            // the row the user confirmed. On Yes, the alert is removed from the temporary list by
            // row index, which relies on the list and the grid rows being in the same order; it is
            // removed from the grid by name, and its name is recorded so DeleteAlerts can remove
            // it from the analysis later.
            int origIndex = grid.SelectedItemIndex;
            string sAlertName = grid.SelectedItem.Text;

            DialogResult result = RenmeLix.BasicUI.MessageBox.Show(grid,
                CVResourceLoader.CreateString("msg_confirmalertdelete", new string[]{sAlertName}),
                CVResourceLoader.LoadString("title_confirmdelete"),
                MessageBoxButtons.YesNo, MessageBoxIcon.Question);

            if (result == DialogResult.Yes)
            {
                tempAlerts.RemoveAt(grid.SelectedItem.Index);

                grid.RemoveDataItem(sAlertName);
                deletedAlerts.Add(sAlertName);

                // reset selected index
                if (grid.ListView.Items.Count < origIndex && grid.ListView.Items.Count > 0)
                {
                    grid.SelectedItemIndex = grid.ListView.Items.Count - 1;
                }
                else
                    grid.SelectedItemIndex = -1;
            }
        }

        public static ArrayList CreateTempAlerts(ICVElement element, EditElementMode mode)
        {
            // Wraps each of the element's alerts in a GUITempAlert. For a new element, the copies
            // lose their original names and get names that are unused both in the analysis and
            // among the copies made so far. A null element gives an empty list.
            ArrayList tempAlerts = new ArrayList();

            if (element != null)
            {
                GUITempAlert temp = null;

                foreach (ICVAlert a in element.Analysis.Alerts.GetAlerts(element))
                {
                    temp = new GUITempAlert(a);
                    if (mode == EditElementMode.NewElement)
                    {
                        temp.OriginalName = "";
                        temp.Name = GetValidAlertName(element.Analysis, temp.Name, tempAlerts);
                    }
                    tempAlerts.Add(temp);
                }
            }
            return tempAlerts;
        }

        public static void NewAlert(RenmeLix.Analysis.ICVFormsManager formsmgr, CVGridControl grid,  string sElement, ArrayList tempAlerts, ecv_RangeType format, ecv_ComponentType defaultType, ArrayList valueList)
        {
            // This overload passes an empty layer name.
            NewAlert(formsmgr, grid, sElement, tempAlerts, format, defaultType, valueList, "");
        }
        public static void NewAlert(RenmeLix.Analysis.ICVFormsManager formsmgr, CVGridControl grid, string sElement, ArrayList tempAlerts, ecv_RangeType format, ecv_ComponentType defaultType, ArrayList valueList, string sLayer)
        {
            // Opens the editor for a new alert bound to sElement. On OK the alert is added to both
            // the grid and the temporary list; nothing is written to the analysis here.
            EditAlert ea = new EditAlert(formsmgr);
            ea.ElementType = defaultType;
            ea.ElementName = sElement;
            ea.LayerName = sLayer;
            ea.Alerts = tempAlerts;
            ea.RangeType = format;
            ea.AllowElementChange = false;
            if (format == ecv_RangeType.ChoiceNumber | format == ecv_RangeType.ChoiceString) { ea.Values = valueList; }
            if (ea.ShowDialog(formsmgr.AppWindow) == DialogResult.OK)
            {
                grid.AddDataItem(ea.Alert);
                tempAlerts.Add(ea.Alert);
            }
        }
    }
}
