/*
 * Combo box that lets the user either type a number or pick an element of a chosen component type.
 * Each choice is held as a ComboItem whose Value is the user-entered tag string, a component type,
 * or the ICVElement itself. Picking a type entry opens a matching selection dialog from
 * OnSelectedIndexChanged, and a chosen element is added as a bracketed item by SelectElement.
 * Typed text becomes a number item through SelectValue, which runs on leave or during validation.
 * Programmatic selection changes are wrapped in the _ignore flag so the change handler skips them,
 * and _lastSelected keeps the last accepted item so a cancelled dialog or a failed numeric check
 * can restore it.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Windows.Forms;
using RenmeLix.Analysis;
using RenmeLix.BasicUI;
using RenmeLix.Utility;

namespace RenmeLix.AnalysisUI
{
	/// <summary>
	/// Summary description for ElementOrValueComboBox.
	/// </summary>
    public class ElementOrValueComboBox : System.Windows.Forms.ComboBox
    {
        #region constructors and initialization
        /// <summary>
        /// Passed into the selection dialogs and used for the assumption dialog's owner window; the
        /// parameterless constructor leaves it null, so it must be set through FormsManager before
        /// an Assumption entry is picked.
        /// </summary>
        private ICVFormsManager _FormsMgr;

        /// <summary>
        /// While true, OnSelectedIndexChanged skips its dialog and value handling but still
        /// refreshes the tooltip; each place that sets it resets it to false right after its own
        /// selection change.
        /// </summary>
        private bool _ignore; // used to temporarily ignore updates
        /// <summary>
        /// Last item accepted as the current choice; restored when a type dialog is cancelled or a
        /// ForceNumeric check fails on leave, and null until something is accepted.
        /// </summary>
        private ComboItem _lastSelected;
        /// <summary>
        /// When true, OnLeave rejects text that is neither an element nor a number.
        /// </summary>
        private bool _forceNumeric;
        private ToolTip _toolTip;

        /// <summary>
        /// Value stored in every item that represents typed text, including the prompt item;
        /// OnSelectedIndexChanged recognises these items by comparing Value.ToString() with this
        /// tag.
        /// </summary>
        private string _valueTag = "userentered";
        /// <summary>
        /// Text of the prompt item; it does not parse as a number, so selecting it changes nothing,
        /// and SelectValue removes it once a real number has been entered.
        /// </summary>
        private string _typeNumberStr = "Type a number, or ...";


        public ElementOrValueComboBox()
        {
            InitializeComponent();
            _toolTip = new ToolTip();

            Items.Add(new ComboItem(_valueTag, _typeNumberStr));
            this.DropDownStyle = ComboBoxStyle.DropDown;
            // The prompt item is selected with _ignore set so OnSelectedIndexChanged does not
            // treat it as a user pick.
            _ignore = true;
            this.SelectedIndex = 0;
            _ignore = false;

            // by default, add types for Assumptions and Indicators (back-compatibility)
            // but clear the list in the constructor that provides FormsManager.
            AddTypeOption(ecv_ComponentType.Assumption);
            AddTypeOption (ecv_ComponentType.Indicator);

            _forceNumeric = false;
          }

        /// <summary>
        /// Replaces the default Assumption and Indicator entries with the prompt item followed by
        /// one entry per given type, in list order.
        /// </summary>
        public ElementOrValueComboBox(RenmeLix.Analysis.ICVFormsManager formsManager, List<ecv_ComponentType> types)
            : this()
        {
            _FormsMgr = formsManager;

            _ignore = false;
            // Clearing also drops the prompt selection made by the parameterless constructor, so
            // the new list starts with nothing selected.
            this.Items.Clear();
            this.Items.Add(new ComboItem(_valueTag, _typeNumberStr));
            this.AddTypeOptions(types);
        }

        public int AddTypeOption(ecv_ComponentType type)
        {
            // Returns the new item's index; the item's Value is the enum itself, whose name
            // OnSelectedIndexChanged later matches with Enum.IsDefined.
            return Items.Add(new ComboItem(type, type.ToString()+"..."));
        }

        public void AddTypeOptions(List<ecv_ComponentType> types)
        {
            foreach(ecv_ComponentType t in types)
            {
                Items.Add(new ComboItem(t, t.ToString()+"..."));
            }
        }

        public RenmeLix.Analysis.ICVFormsManager FormsManager 
        {
            get
            {
                return _FormsMgr;
            }
            set
            {
                _FormsMgr = value;
            }
        }

        public bool ForceNumeric
        {
            set 
            {
                _forceNumeric = value;
            }
            get
            {
                return _forceNumeric;
            }
        }
        #endregion

        #region events (overriden and exposed)
        // events all inherited

        protected override void OnSelectedIndexChanged(EventArgs e)
        {
            // Reacts only to user selections: typed-value items are re-parsed, type entries open a
            // selection dialog, and any other item, such as an element, is recorded as the last
            // accepted choice.
            if (!_ignore)
            {
                ComboItem item = SelectedItem as ComboItem;
                ICVElement el = null;

                if (item != null)
                {
                    // determine type from tag and respond!
                    if (item.Value.ToString() == _valueTag)
                    {
                        // For the prompt item the text does not parse, so nothing is selected or
                        // changed.
                        SelectValue(item.Text);

                    }
                    else if (Enum.IsDefined(typeof(ecv_ComponentType), item.Value.ToString()))
                    {
                        // Only Assumption and Indicator have dialogs; any other type leaves el
                        // null and falls through to restoring the previous choice.
                        ecv_ComponentType type = (ecv_ComponentType)Enum.Parse(typeof(ecv_ComponentType), item.Value.ToString());
                        switch (type)
                        {
                            case ecv_ComponentType.Assumption:
                                SelectAssumption sa = new SelectAssumption(_FormsMgr);
                                
                                sa.MultiSelect = false;
                                // Limits the assumption dialog to numeric assumptions.
                                sa.OnlyNumeric = true;
                                if (sa.ShowDialog(_FormsMgr.AppWindow) == DialogResult.OK) el = sa.GetElement();
                                break;
                            case ecv_ComponentType.Indicator:
                                SelectIndicator si = new SelectIndicator(_FormsMgr);
                                si.MultiSelect = false;
                                if (si.ShowDialog(this.FindForm()) == DialogResult.OK) el = si.GetElement();
                                break;

                        }

                        // A picked element replaces the type entry as the selection; on cancel the
                        // previous choice comes back under _ignore, and if there was none the type
                        // entry stays selected.
                        if (el != null) SelectElement(el);
                        else if (_lastSelected != null)
                        {
                            _ignore = true;
                            this.SelectedItem = _lastSelected;
                            _ignore = false;
                        }
                    }
                    else
                    {
                        _lastSelected = item;
                    }
                }
            }

            // Runs even while _ignore is set, so the tooltip follows programmatic selections too.
            if (this.SelectedItem != null) 
            {
                // set tooltip to new value
                _toolTip.SetToolTip(this, SelectedItem.ToString());
            }
            else
            {
                // clear tooltip
                _toolTip.SetToolTip(this, "");
            }

            base.OnSelectedIndexChanged (e);
        }

        protected override void OnLeave(EventArgs e)
        {
            // Turns typed text into a number item; non-numeric text is left unselected so
            // ValidateEntry can reject it.
            if (!SelectedIsElement) this.SelectValue(this.Text);
            
            // Example: with ForceNumeric on, typing "abc" and leaving restores _lastSelected or,
            // if nothing was accepted yet, adds and selects a "0" item; this restore runs without
            // _ignore, so OnSelectedIndexChanged sees it.
            if (_forceNumeric && !ValidateEntry(true))
            {
                if (_lastSelected != null)
                {
                    SelectedItem = _lastSelected;
                }
                else
                {
                    this.SelectValue("0");
                }
            }

            base.OnLeave (e);
        }
        #endregion

        #region public properties
        /// <summary>
        /// True only when the selected item holds an ICVElement, not a number or a type entry.
        /// </summary>
        public bool SelectedIsElement { get { ComboItem item = SelectedItem as ComboItem;
                                                return (item != null && item.Value is ICVElement);  } }

        public ICVElement SelectedItemAsElement { get 
                                                   { ComboItem item = SelectedItem as ComboItem;
                                                   if (item != null && item.Value is ICVElement) return (ICVElement)item.Value; else return null;  }
                                                }

        // return the value of the text entered in the combo box as a number, or
        // NaN if the entered value is not a numeric value.
        public double SelectedItemAsNumber { get
                                              { if (SelectedIsElement) return double.NaN;
                                               // Reads the box's text rather than the item, so
                                               // typed text counts before it becomes an item;
                                               // example: "2.5" gives 2.5, while "abc" or an
                                               // element selection gives NaN.
                                               double val;
                                               return (double.TryParse(this.Text, out val)) ? val : double.NaN;} 
                                           }

        #endregion

        #region public methods

        /// <summary>
        /// Verifies that the selection made is either an element
        /// or a numeric value.
        /// </summary>
        /// <param name="requireEntry">Is an empty string allowed?</param>
        /// <returns></returns>
        public bool ValidateEntry(bool requireEntry)
        {
            // With no item selected, the text is first committed through SelectValue; if it does
            // not parse, nothing gets selected and the result depends only on requireEntry, so
            // non-numeric text passes as well as empty text when requireEntry is false.
            ComboItem item = SelectedItem as ComboItem;

            if (item == null)
            {
                this.SelectValue(this.Text);
                item = SelectedItem as ComboItem;
                if (item == null)
                {
                    return !requireEntry; // empty string
                }
            }

            if (item.Value is ICVElement && item.Value != null) return true;

            // Type entries and the prompt item have non-numeric text and fail the parse below.
            if (string.IsNullOrEmpty(item.Text)) return !requireEntry;

            double val;
            if (!double.TryParse(item.Text, out val)) return false;

            return true;
        }

        public void SelectElement(ICVElement elem)
        {
            if (elem == null) return;

            // Compares each item's Value with the element using ==, so repeated selection of the
            // same element reuses its item.
            int idx = IndexOfItem(elem);

            if (idx < 0) 
            {
                // New elements are shown as "[ FullName ]" and appended at the end.
                idx = Items.Add(new ComboItem(elem, "[ " + elem.FullName + " ]"));
            }

            _ignore = true;
            this.SelectedIndex = idx;
            _lastSelected = (ComboItem)Items[idx];
            _ignore = false;
        }

        /// <summary>
        /// Selects, or creates and selects, an item that represents a 
        /// valid number
        /// </summary>
        /// <param name="value"></param>
        /// <returns></returns>
        public int SelectValue(string value)
        {
            double val;
            int idx = -1;

            if (double.TryParse(value, out val))
            {
                // Looks for an item with exactly the same text, so "5" and "5.0" become separate
                // items.
                idx = IndexOfItem(value);

                if (idx < 0) 
                {
                    idx = Items.Add(new ComboItem(_valueTag, value));
                }

                _ignore = true;
                this.SelectedIndex = idx;
                _lastSelected = (ComboItem)Items[idx];
                // idx is reused here, so the method returns the prompt item's former index, or -1
                // when the prompt was already gone or the value did not parse, rather than the
                // selected item's index.
                idx = IndexOfItem(_typeNumberStr);
                // The prompt is removed while _ignore is still set, once a first real number
                // exists.
                if (idx >= 0) Items.RemoveAt(idx);
                _ignore = false;
            }

            return idx;
        }

        public void RemoveNumberItem()
        {
            // Removes the prompt item if present; _lastSelected and the selection are not touched.
            int idx = IndexOfItem(_typeNumberStr);
            if (idx >= 0) Items.RemoveAt(idx);
        }

        #endregion

        #region private methods

        private int IndexOfItem(ICVElement element)
        {
            int idx = -1;

            for (int i = 0; i < Items.Count; i++)
            {
                // Casts every item to ComboItem, so all items added to this box must be
                // ComboItems.
                if (((ComboItem)Items[i]).Value == element)
                {
                    idx = i;
                    break;
                }
            }

            return idx;
        }

        private int IndexOfItem(string value)
        {
            int idx = -1;

            for (int i = 0; i < Items.Count; i++)
            {
                if (((ComboItem)Items[i]).Text == value)
                {
                    idx = i;
                    break;
                }
            }

            return idx;
        }
        #endregion

        #region Component Designer generated code
        /// <summary> 
        /// Required designer variable.
        /// </summary>
        private System.ComponentModel.IContainer components;

        protected override void Dispose( bool disposing )
        {
            if( disposing )
            {
                if(components != null)
                    components.Dispose();
            }

            base.Dispose( disposing );
        }

        #endregion

        #region Windows Form Designer generated code
        private void InitializeComponent()
        {
            // this method defines behaviors of components on the canvas.
            // do not use it to set behavior of the UserControl itself.
            
            components = new System.ComponentModel.Container();
		}
        #endregion
    }

	
}
