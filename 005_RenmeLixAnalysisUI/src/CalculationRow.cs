/*
 * Edits one operand of a calculation with three combos: an optional operator, a choice of value
 * kind, and a value that is either a list of analysis elements or free text for a constant.
 * GetCalculation and SetCalculation convert between these controls and the text form the panel
 * uses, such as "+ [ Assumption:Rate ]" or " 2.5". The _bAttributes, _bAssumptions and
 * _bIndicators flags, with the _iAttribute, _iAssumption and _iIndicator positions, decide which
 * kind the selected type index means. _bHoldEvent silences per-item change events while a list is
 * refilled. Picking the last assumption item runs a command whose result _TextTimer applies later.
 */
using System;
using System.Drawing;
using System.Windows.Forms;
using Microsoft.VisualBasic;

using RenmeLix.Utility;
using RenmeLix.Analysis;

namespace RenmeLix.AnalysisUI
{
	public partial class CalculationRow : System.Windows.Forms.UserControl
	{
		public delegate void CalculationChangedEventHandler(object sender,EventArgs e);
		public delegate void SelectedChangedEventHandler(object sender, EventArgs e);

		private string _sLayer;
		/// <summary>
		/// True while cboValueType_SelectedIndexChanged refills cboValue, so the value combo's
		/// change handlers stay quiet and one CalculationChanged is raised at the end.
		/// </summary>
		private bool _bHoldEvent;
		private bool _bSelected = false;
		private bool _bAssumptions;
		private bool _bAttributes;
		private bool _bIndicators;
		private int _iAttribute;
		private int _iAssumption;
		private int _iIndicator;
		/// <summary>
		/// Name of an assumption reported by the analysis after the create command; it is written
		/// into cboValue when _TextTimer fires.
		/// </summary>
		private string _sSetText;
		private RenmeLix.Analysis.ICVAnalysis _Analysis;
		private System.Windows.Forms.Timer _TextTimer;
		public event CalculationChangedEventHandler CalculationChanged;
		public event SelectedChangedEventHandler SelectedChanged;

		private ComboBox cboOperator;
		private ComboBox cboValueType;
		private ComboBox cboValue;

		protected override void Dispose(bool disposing) {
			base.Dispose (disposing);
		}

		/// <summary>
		/// Gets or sets the calculation string for this row.
		/// </summary>
		public string Calculation
		{
			get{return GetCalculation();}
			set{SetCalculation(value);}
		}//Calculation

		/// <summary>
		/// Gets or sets the calculation operator.
		/// </summary>
		public ecv_CalculationOperator Operator
		{
			get
			{
				// A hidden operator combo means the row has no operator, whatever index it holds.
				if (!cboOperator.Visible)
					return (ecv_CalculationOperator.None);
				else
				{
					switch (cboOperator.SelectedIndex)
					{
						case (0):
							return(ecv_CalculationOperator.Add);
						case (1):
							return(ecv_CalculationOperator.Subtract);
						case (2):
							return(ecv_CalculationOperator.Multiply);
						case (3):
							return(ecv_CalculationOperator.Divide);
						default:
							return(ecv_CalculationOperator.None);
					}//switch
				}//else
			}//get
			set
			{
				// The combo is shown first and hidden again only for None, so every other value
				// makes the operator visible.
				cboOperator.Visible = true;
				switch (value)
				{
					case (ecv_CalculationOperator.None):
						cboOperator.Visible = false;
						// Hiding the combo changes the row's text without any index change, so
						// CalculationChanged is raised directly here.
						if (CalculationChanged != null)
							CalculationChanged(this, EventArgs.Empty);
						break;
					case (ecv_CalculationOperator.Add):
						cboOperator.SelectedIndex = 0;
						break;
					case (ecv_CalculationOperator.Subtract):
						cboOperator.SelectedIndex = 1;
						break;
					case (ecv_CalculationOperator.Multiply):
						cboOperator.SelectedIndex = 2;
						break;
					case (ecv_CalculationOperator.Divide):
						cboOperator.SelectedIndex = 3;
						break;
				}//switch
			}//set
		}//Operator

		/// <summary>
		/// Gets the layer associated with RenmeLix analysis attributes.
		/// </summary>
		public string LayerName
		{
			get{return _sLayer;}
			set
			{
				_sLayer = value;
				// The attribute list depends on the layer, so it is refilled only while the
				// attribute type is showing.
				if (_bAttributes && _iAttribute == cboValueType.SelectedIndex)
					PopulateAttributes();
			}
		}//LayerName()

		/// <summary>
		/// Gets or selects a CalculationRow.
		/// </summary>
		public bool Selected
		{
			get{return(_bSelected);}
			set 
			{
				_bSelected = value;
				if (_bSelected)
					this.BackColor = Color.DarkBlue;
				else
					this.BackColor = Color.LightGray;

				// SelectedChanged is raised on every set, even when the value is unchanged; the
				// panel relies on it to deselect the other rows.
				if (SelectedChanged != null)
					SelectedChanged(this, EventArgs.Empty);
			}//set 
		}//Selected()

		/// <summary>
		/// Gets the RenmeLix Analysis instance associated with this calculation.
		/// </summary>
		private RenmeLix.Analysis.ICVAnalysis Analysis
		{
			get{return _Analysis;}
		}

		private string GetCalculation()
		{
			string sCalc = null;
			// With no operator the text starts with the value's leading space, e.g. " [
			// Indicator:Score ]".
			if (cboOperator.Visible)			
				sCalc = cboOperator.Text;
			else
				sCalc = "";

			if (_bAttributes && cboValueType.SelectedIndex == _iAttribute)
				sCalc = sCalc + " [ Attribute:" + cboValue.Text + " ]";
			else if (_bAssumptions && cboValueType.SelectedIndex == _iAssumption)
				sCalc = sCalc + " [ Assumption:" + cboValue.Text + " ]";
			else if (_bIndicators && cboValueType.SelectedIndex == _iIndicator)
				sCalc = sCalc + " [ Indicator:" + cboValue.Text + " ]";
			else
				sCalc = sCalc + " " + Conversion.Val(cboValue.Text).ToString(System.Globalization.CultureInfo.InvariantCulture);
			return(sCalc);
		}//GetCalculation()


		private void SetCalculation(string sCalc)
		{
			// sCalc must hold a non-space character, since its first character is read without a
			// length check.
			sCalc = sCalc.Trim();
			// A minus sign counts as Subtract only when it stands alone or is followed by a space;
			// "-5" keeps its sign as a negative constant and gets no operator.
			if (sCalc[0] == '+') Operator = ecv_CalculationOperator.Add;
			else if (sCalc[0] == '-' && (sCalc.Length == 1 || sCalc[1] == ' ')) Operator = ecv_CalculationOperator.Subtract;
			else if (sCalc[0] == '*') Operator = ecv_CalculationOperator.Multiply;
			else if (sCalc[0] == '/') Operator = ecv_CalculationOperator.Divide;
			else Operator = ecv_CalculationOperator.None;
			
			// Operator is read back through its getter, which after the set above reflects whether
			// the combo is visible.
			if (Operator != ecv_CalculationOperator.None)
				sCalc = sCalc.Substring(1).TrimStart();
			
			if (sCalc.StartsWith("[")) 
			{
				// The brackets are stripped by dropping the first and last characters, so the text
				// must end with "]": "[ Assumption:Rate ]" becomes "Assumption:Rate" and the value
				// text "Rate".
				sCalc = sCalc.Substring(1).TrimStart();
				sCalc = sCalc.Substring(0, sCalc.Length - 1).TrimEnd();
				// Prefixes are compared in lower case, so "ATTRIBUTE:" also matches; a bracket
				// with none of the three prefixes leaves the type and the value unchanged.
				if (sCalc.ToLower().StartsWith("attribute:")) 
				{
					// The type index is taken from the stored position of each kind in the type list.
					cboValueType.SelectedIndex = _iAttribute;
					cboValue.Text = sCalc.Substring("attribute:".Length).Trim();
				}//if
				else if (sCalc.ToLower().StartsWith("assumption:")) 
				{
					cboValueType.SelectedIndex = _iAssumption;
					cboValue.Text = sCalc.Substring("assumption:".Length).Trim();
				}//else if
				else if (sCalc.ToLower().StartsWith("indicator:")) 
				{
					cboValueType.SelectedIndex = _iIndicator;
					cboValue.Text = sCalc.Substring("indicator:".Length).Trim();
				}//else if
			}//if
			else 
			{
				// Text without brackets is a constant. It goes to a fixed type index that depends
				// on whether assumptions are offered, and the text is kept as given.
				if (_bAssumptions)
					cboValueType.SelectedIndex = 2;
				else
					cboValueType.SelectedIndex = 1;				
				cboValue.Text = sCalc;
			}//else
		}//SetCalculation()

		private void PopulateAttributes() 
		{
			// Without a layer there is nothing to list, and cboValue keeps its current items.
			if (_sLayer == null)
				return;
			
			cboValue.Items.Clear();
			
			cboValue.DropDownStyle = ComboBoxStyle.DropDownList;
			cboValue.Sorted = true;

			foreach(ICVAttribute attr in this.Analysis.Layers[_sLayer].Attributes)
			{
				// Only attributes whose field type is Double, Integer or SmallInteger are listed.
				if (attr.FieldProps.DataType == ecv_FieldType.Double || attr.FieldProps.DataType == ecv_FieldType.Integer
					|| attr.FieldProps.DataType == ecv_FieldType.Integer || attr.FieldProps.DataType == ecv_FieldType.SmallInteger) 
					cboValue.Items.Add(attr.Name);
			}					
			if (cboValue.Items.Count > 0)
				cboValue.SelectedIndex = 0;
		}//PopulateAttributes()

		private void PopulateElements(ecv_ComponentType type) 
		{
			cboValue.Items.Clear();

			cboValue.DropDownStyle = ComboBoxStyle.DropDownList;
			
			if (type == ecv_ComponentType.Assumption)
			{
				cboValue.Sorted = true;
				foreach (ICVAssumption assumption in this.Analysis.Assumptions)
				{
					// Only assumptions with Continuous or ChoiceNumber ranges are listed, sorted
					// as they are added.
					if (assumption.Range.Type == ecv_RangeType.Continuous 
						|| assumption.Range.Type == ecv_RangeType.ChoiceNumber) 
						cboValue.Items.Add(assumption.Name);
				}//foreach
				cboValue.Sorted = false; //keep "Create New Assumption" at bottom
				cboValue.Items.Add("Create New Assumption...");
			}//if
			else if (type == ecv_ComponentType.Attribute) 
			{
				// Attributes from every layer are shown as "layer : name".
				foreach (ICVAttribute attr in this.Analysis.Attributes)
					cboValue.Items.Add(attr.Layer.Name + " : " + attr.Name);						
			}//else if
			else if (type == ecv_ComponentType.Indicator) 
			{
				foreach (ICVIndicator indicator in this.Analysis.Indicators) 
					cboValue.Items.Add(indicator.Name);
			}//else if
			// The first item is selected; when no assumption qualifies, that item is the create
			// entry, and setting the index does not commit it.
			if (cboValue.Items.Count > 0)
				cboValue.SelectedIndex = 0;
		}//PopulateElements()

		private void cboOperator_SelectedIndexChanged(object sender, System.EventArgs e) 
		{
			if (!_bHoldEvent && this.CalculationChanged != null)
				CalculationChanged(this, EventArgs.Empty);
		}//cboOperator_SelectedIndexChanged

		private void cboValueType_SelectedIndexChanged(object sender, System.EventArgs e) 
		{
			_bHoldEvent = true;
			if (_bAttributes && cboValueType.SelectedIndex == _iAttribute)
				PopulateAttributes();
			else if (_bAssumptions && cboValueType.SelectedIndex == _iAssumption)
				PopulateElements(ecv_ComponentType.Assumption);
			else if (_bIndicators && cboValueType.SelectedIndex == _iIndicator)
				PopulateElements(ecv_ComponentType.Indicator);
			else
			{
				// Any other type is a typed constant, so the value combo becomes editable and
				// starts empty.
				cboValue.DropDownStyle = ComboBoxStyle.DropDown;
				cboValue.Items.Clear();
				cboValue.Text = "";
			}//else
			_bHoldEvent = false;
			// One notification covers both the type change and the refill.
			if (this.CalculationChanged != null)
				CalculationChanged(this, EventArgs.Empty);
		}//cboValueType_SelectedIndexChanged

		private void cboValue_SelectionChangeCommitted(object sender, System.EventArgs e) 
		{
			//Bring up new assumption wizard when "Create New Assumption..." menu item is selected.
			if (_bAssumptions && cboValueType.SelectedIndex == _iAssumption && cboValue.SelectedIndex == cboValue.Items.Count - 1)
			{	
				// The context item is set and the flags are cleared on the shared CVState before
				// the command is executed.
				CVState.Instance().ContextItem = ecv_NewComponentType.Assumption;
				CVState.Instance().ContextFlags = null;
				ArcHelper.ExecuteCommandItem(this.Analysis.Document.Document, "RenmeLix.MxExtension.NewComponentCmd");
				// The value is settled on a later timer tick rather than here, after ElementAdded
				// may have recorded the new name in _sSetText.
				_TextTimer.Start();
			}
		}//cboValue_SelectionChangeCommitted()

		private void cboValue_SelectedIndexChanged(object sender, System.EventArgs e) 
		{
			if (!_bHoldEvent && this.CalculationChanged != null)
				CalculationChanged(this, EventArgs.Empty);
		}//cboValue_SelectedIndexChanged()

		private void cboValue_TextChanged(object sender, System.EventArgs e) 
		{
			if (!_bHoldEvent && this.CalculationChanged != null)
				CalculationChanged(this, EventArgs.Empty);
		}//cboValue_TextChanged()

		protected override void OnSizeChanged(EventArgs e)
		{
			// The value combo takes the width to the right of the type combo less an 8-pixel
			// margin, at least 20: a 300-wide row with cboValueType.Right at 150 gives 142.
			int iWidth = this.Width - cboValueType.Right - 8;
			if (iWidth < 20) iWidth = 20;
			cboValue.Width = iWidth;
			base.OnSizeChanged (e);
		}//OnSizeChanged()

		protected override void OnMouseDown(MouseEventArgs e)
		{
			// Clicking the row background selects it, and the panel then deselects the others.
			this.Selected = true;
			base.OnMouseDown (e);
		}//OnMouseDown()

		private void _AnalysisEvents_ElementAdded(object sender, RenmeLix.Analysis.ComponentEventArgs e)
		{
			if (e.ComponentType == ecv_ComponentType.Attribute)
			{
				// A new attribute is added only while this row lists attributes of the same layer.
				if (_bAttributes && cboValueType.SelectedIndex == _iAttribute 
					&& e.Attribute.Layer.Name == this.LayerName)
				{
					cboValue.Items.Add(e.Component.Name);
				}//if
			}
			else if (e.ComponentType == ecv_ComponentType.Assumption)
			{
				if (_bAssumptions && cboValueType.SelectedIndex == _iAssumption)
				{
					// New assumptions are inserted before the last item so the create entry stays
					// at the bottom; the name is kept for _TextTimer_Tick.
					cboValue.Items.Insert(cboValue.Items.Count - 1, e.Component.Name);
					_sSetText = e.Component.Name;
				}//if
			}//else if
			else if (e.ComponentType == ecv_ComponentType.Indicator)
			{
				if (_bIndicators && cboValueType.SelectedIndex == _iIndicator)
					cboValue.Items.Add(e.Component.Name);
			}//else if
		}//_AnalysisEvents_ElementAdded()

		private void _TextTimer_Tick(object sender, EventArgs e)
		{
			// The timer is stopped first so the update runs once per create command.
			_TextTimer.Enabled = false;
			if (!string.IsNullOrEmpty(_sSetText))
				cboValue.Text = _sSetText;
			else
			{
				// When no new name was recorded and the create item is still selected, the choice
				// falls back to the first item.
				if (_bAssumptions && cboValueType.SelectedIndex == _iAssumption && cboValue.SelectedIndex == cboValue.Items.Count - 1)
					cboValue.SelectedIndex=0;
			}//else
		}//_TextTimer_Tick()
	}//CalculationRow
}//RenmeLix.AnalysisUI
