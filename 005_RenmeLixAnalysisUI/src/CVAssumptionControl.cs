/*
 * Shows and edits one assumption's value for one scenario of an analysis inside a panel.
 * GetAssumptionMode rebuilds the child controls from the assumption's fixed flag and range type
 * and sets _Mode to a locked label, a slider, a drop-down list or Yes/No radio buttons. Every
 * later step (showing, reading, writing, laying out) switches on _Mode. Values reach the editor
 * once both Assumption and Scenario are set, in either order. User edits raise ValueChanged, and
 * UpdateAssumptionValue writes them back, copying them to the other scenarios when the assumption
 * is tied. Analysis events refresh the value, rebuild the controls, report removal and recolour
 * the slider for alerts.
 */
namespace RenmeLix.AnalysisUI
{
	using System;
	using System.Collections;
	using System.Drawing;
	using System.Windows.Forms;

	using RenmeLix.Analysis;
	using RenmeLix.BasicUI;
	using RenmeLix.Utility;
	using MessageBoxButtons = System.Windows.Forms.MessageBoxButtons;
	using MessageBoxIcon = System.Windows.Forms.MessageBoxIcon;

	public class CVAssumptionControl : System.Windows.Forms.Panel
	{
		/// <summary>
		/// The assumption and scenario being edited; the display methods read the stored value
		/// through this pair.
		/// </summary>
		private RenmeLix.Analysis.ICVAssumption _Assumption;
		private RenmeLix.Analysis.ICVScenario _Scenario;

		private RenmeLix.BasicUI.CVSlider _Slider = new RenmeLix.BasicUI.CVSlider();
		private System.Windows.Forms.ComboBox _Combo = new System.Windows.Forms.ComboBox();
		private System.Windows.Forms.RadioButton _Yes = new System.Windows.Forms.RadioButton();
		private System.Windows.Forms.RadioButton _No = new System.Windows.Forms.RadioButton();
		private System.Windows.Forms.CheckBox chkLink = new System.Windows.Forms.CheckBox();
		private System.Windows.Forms.Label lblLocked = new Label();
		private System.Windows.Forms.ToolTip ToolTips = new ToolTip();
		private System.Windows.Forms.Label lblFixed = new Label();
		private System.Windows.Forms.Label lblUnits = new Label();
		/// <summary>
		/// Chosen by GetAssumptionMode; every switch that shows, reads, writes or lays out the
		/// value dispatches on it.
		/// </summary>
		private AssumptionControlMode _Mode;
		/// <summary>
		/// True while the code itself changes child controls, so their change handlers skip raising
		/// ValueChanged. CheckPrevValue still runs.
		/// </summary>
		private bool _bIgnoreChange;
		/// <summary>
		/// The left margin leaves room for the link button and lock icon at x = 0. The right margin
		/// is the width of the units label at the right edge.
		/// </summary>
		private int _iLMargin = 20;
		private int _iRMargin = 80;
		
		private RenmeLix.Analysis.ICVAnalysis _Analysis;

		private double _SliderScale;

		/// <summary>
		/// Pixel width of the widest combo choice, measured in GetOptions; LayoutControls keeps the
		/// combo at least this plus 40 wide.
		/// </summary>
		private int _iMaxItemWidth;

		private bool _bAsmpChanged;

		public delegate void ValueChangedEventHandler(object sender);
		public event ValueChangedEventHandler ValueChanged;

		public delegate void ValueRestoredEventHandler(object sender, bool bAllScenarios);
		/// <summary>
		/// bAllScenarios is false when an edit returns the editor to the stored value, and true
		/// after linking wrote the value into every scenario.
		/// </summary>
		public event ValueRestoredEventHandler ValueRestored;

		public delegate void AssumptionLostEventHandler(object sender);
		public event AssumptionLostEventHandler AssumptionLost;

		public delegate void DelayedAssumptionUpdateEventHandler(object sender, ICVAssumption assumption, ICVScenario scenario);
		/// <summary>
		/// Raised once per other scenario changed by linking when the update is not done at once,
		/// so the listener can notify the analysis later.
		/// </summary>
		public event DelayedAssumptionUpdateEventHandler DelayedAssumptionUpdate;
		
		/// <summary>
		/// Only lblUnits is added here; GetAssumptionMode adds the other children. The analysis
		/// must be non-null because its events are subscribed below.
		/// </summary>
		public CVAssumptionControl(RenmeLix.Analysis.ICVAnalysis analysis, RenmeLix.Analysis.ICVAssumption assumption)
		{
			BorderStyle = BorderStyle.None;

			_Analysis = analysis;

			_Yes.Width = 60;
			_No.Width = 50;
			// The radio buttons sit side by side: _Yes spans 50..110 and _No starts at 115.
			_Yes.Left = _iLMargin + 30;
			_No.Left = _Yes.Right + 5;
			_Yes.Text = RenmeLix.Utility.CVResourceLoader.LoadString("str_yes");
			_No.Text = RenmeLix.Utility.CVResourceLoader.LoadString("str_no");
			_Yes.TextAlign = ContentAlignment.MiddleLeft;
			_Yes.CheckAlign = ContentAlignment.MiddleLeft;
			_No.TextAlign = _Yes.TextAlign;
			_No.CheckAlign = _Yes.CheckAlign;

			_Slider.Location = new System.Drawing.Point(_iLMargin, 0);

			_Combo.Location = new System.Drawing.Point(_iLMargin + 30, 0);

			// Display mode enlarges the fonts of the slider's inner labels, found by control name.
			if(GUIHelper.AssumptionWindowDisplayMode)
			{
				foreach(System.Windows.Forms.Control c in _Slider.Controls)
				{
					switch(c.Name)
					{
						case "lnkDefault":
							GUIHelper.SetDisplayModeFont(c);
							break;

						case "lblValue":
							GUIHelper.SetDisplayModeFont(c);
							break;

						case "lblMax":
							GUIHelper.SetDisplayModeFont(c);
							break;

						case "lblMin":
							GUIHelper.SetDisplayModeFont(c);
							break;
					}
				}
			}

			lblFixed.Location = new Point(_iLMargin, 0);
			// Width at construction is the panel's initial width; LayoutControls resizes the label
			// once the panel is sized.
			lblFixed.Size = new Size(Math.Max(50, Width - _iRMargin - _iLMargin), Height);
			lblFixed.TextAlign = ContentAlignment.MiddleRight;

			lblUnits.Size = new Size(_iRMargin, 50);
			Controls.Add(lblUnits);
			lblUnits.TextAlign = ContentAlignment.MiddleLeft;

			if(GUIHelper.AssumptionWindowDisplayMode)
			{
				GUIHelper.SetDisplayModeFont(lblUnits);
				GUIHelper.SetDisplayModeFont(lblFixed);
				GUIHelper.SetDisplayModeFont(_Combo);
				GUIHelper.SetDisplayModeFont(_Yes);
				GUIHelper.SetDisplayModeFont(_No);
			}
			
			chkLink.Location = new System.Drawing.Point(0, 15);
			chkLink.Size = new System.Drawing.Size(22, 22);
			chkLink.Appearance = System.Windows.Forms.Appearance.Button;
			chkLink.Image = Utility.CVResourceLoader.LoadBitmap("Coordinated-16.gif");
			ToolTips.SetToolTip(chkLink, RenmeLix.Utility.CVResourceLoader.LoadString("tip_linkassumptions"));

			lblLocked.Location = new Point(2, 2);
			lblLocked.Size = new System.Drawing.Size(16, 16);
			lblLocked.Image = RenmeLix.Utility.CVResourceLoader.LoadBitmap("Lock-1-16.gif");
			
			_Combo.DropDownStyle = ComboBoxStyle.DropDownList;
			
			chkLink.CheckedChanged += new EventHandler(this.chkLink_CheckedChanged);
			this.SizeChanged += new System.EventHandler(this.CVAssumptionControl_SizeChanged);
			_Slider.ValueChanged += new CVSlider.ValueChangedEventHandler(this._Slider_ValueChanged);
			_Combo.SelectedIndexChanged += new EventHandler(this._Combo_SelectedIndexChanged);
			_Yes.CheckedChanged += new EventHandler(this._Yes_CheckedChanged);
			_No.CheckedChanged += new EventHandler(this._No_CheckedChanged);
			// Each handler filters by the current assumption or scenario before acting.
			_Analysis.ComponentChanged += new ComponentChangedEventHandler(this._Analysis_ComponentChanged);
			_Analysis.ComponentRemoved += new ComponentRemovedEventHandler(this._Analysis_ComponentRemoved);
			_Analysis.ElementValueChanged += new ElementValueChangedEventHandler(this._AnalysisEvents_ElementValueChanged);
			_Analysis.AlertsActivated += new AlertsActivatedEventHandler(this._AnalysisEvents_AlertsActivated);
			_Analysis.AlertsCleared += new AlertsClearedEventHandler(this._Analysis_AlertsCleared);
		}

		public void Dispose()
		{
			// References are dropped before the base panel is disposed.
			_Assumption = null;
			_Scenario = null;
			_Analysis = null;

			base.Dispose ();
		}

		private RenmeLix.Analysis.ICVAnalysis Analysis
		{
			get { return _Analysis; }
		}

		/// <summary>
		/// Gets/Sets the scenario
		/// </summary>
		public RenmeLix.Analysis.ICVScenario Scenario
		{
			get	{ return _Scenario; }
			// Resetting the slider colour clears alert colouring left from the previous scenario.
			set 
			{
				_Scenario = value;

				_Slider.ValueColor = Color.Black;

				if(_Assumption != null)
				{
					ShowAssumptionValue();
				}
			}
		}


		/// <summary>
		/// Gets/Sets the assumption.
		/// </summary>
		public RenmeLix.Analysis.ICVAssumption Assumption
		{
			get	{ return _Assumption; }
			set 
			{
				// The controls are rebuilt before the value is shown so that _Mode matches the new
				// range type.
				_Assumption = value;
				GetAssumptionMode();

				if(_Scenario != null)
				{
					ShowAssumptionValue();
				}
			}
		}

		private void GetAssumptionMode()
		{
			if(_Assumption == null)
			{
				return;
			}

			// The child controls are cleared and re-added for the new mode. If the range type
			// matches no branch, only the link button is added and _Mode keeps its previous value.
			Controls.Clear();
			
			lblUnits.Text = _Assumption.Units;

			if(_Assumption.IsFixed)
			{
				// The fixed label's text is set only when a scenario is already known.
				if (_Scenario != null)
				  lblFixed.Text = _Assumption.DefaultLabel;

				Controls.Add(lblFixed);
				Controls.Add(lblUnits);
				Controls.Add(lblLocked);
				_Mode = AssumptionControlMode.Label;
			}
			else
			{
				Controls.Add(chkLink);

				// Guards the Checked change so chkLink_CheckedChanged does not rerun its tie logic
				// for a value read from the model.
				_bIgnoreChange = true;
				chkLink.Checked = _Assumption.IsTied;
				_bIgnoreChange = false;
				if(chkLink.Checked)
				{
					ToolTips.SetToolTip(chkLink, RenmeLix.Utility.CVResourceLoader.LoadString("tip_unlinkassumptions"));
				}
				else
				{
					ToolTips.SetToolTip(chkLink, RenmeLix.Utility.CVResourceLoader.LoadString("tip_linkassumptions"));
				}

				if(_Assumption.Range.Type == ecv_RangeType.Continuous)
				{
					GetSliderValues((RenmeLix.Analysis.ICVContinuousRange)_Assumption.Range);
					_Mode = AssumptionControlMode.Slider;

					_Slider.Decimals = _Assumption.Decimals;
					Controls.Add(_Slider);
					Controls.Add(lblUnits);
				}
				else if(_Assumption.Range.Type == ecv_RangeType.ChoiceNumber ||
					_Assumption.Range.Type == ecv_RangeType.ChoiceString)
				{
					_Mode = AssumptionControlMode.Combo;
					GetOptions((RenmeLix.Analysis.ICVDiscreteRange)_Assumption.Range);
					Controls.Add(_Combo);
				}
				else
				{
					if(_Assumption.Range.Type == ecv_RangeType.ChoiceBoolean)
					{
						_Mode = AssumptionControlMode.Radio;
						Controls.Add(_Yes);
						Controls.Add(_No);
					}
				}
			}
		}

		/// <summary>
		/// Fills the combo with the choice strings and measures each one in the combo's font. For
		/// example, widths 25, 48 and 30 px give _iMaxItemWidth 48 and a drop-down width of 88. The
		/// current value is selected if its formatted string is among the items; otherwise the
		/// range default is selected.
		/// </summary>
		private void GetOptions(RenmeLix.Analysis.ICVDiscreteRange range)
		{
			System.Drawing.SizeF sz = new System.Drawing.SizeF();
			int iItemWidth = 0;
			
			Graphics g = _Combo.CreateGraphics();

			_iMaxItemWidth = 0;
			
			_Combo.Items.Clear();

			string sValue;
			RenmeLix.Analysis.ICVValue val = _Assumption.GetValue(_Scenario);;
			foreach(object v in range.Choices)
			{
				_Combo.Items.Add(v.ToString());
				sz = g.MeasureString(v.ToString(), _Combo.Font);
				iItemWidth = System.Convert.ToInt32(sz.Width);
				if(iItemWidth > _iMaxItemWidth)
				{
					_iMaxItemWidth = iItemWidth;
				}
			}

			_Combo.DropDownWidth = _iMaxItemWidth + 40;

			if(val != null && _Combo.Items.Contains(val.AsFormattedString()))
			{
				sValue = val.AsFormattedString();
			}
			else
			{
				sValue = range.Default.AsFormattedString();
			}

			_Combo.Text = sValue;
		}
		
		/// <summary>
		/// Sets the numeric range, then the max, min and default texts. With AutoLabels, each label
		/// is formatted as a number and falls back to the raw label when formatting gives null or
		/// empty. Without AutoLabels, the raw label is used.
		/// </summary>
		private void GetSliderValues(RenmeLix.Analysis.ICVContinuousRange range)
		{
			_Slider.SetRange(range.Minimum, range.Maximum, range.Increment, range.Default);
		
			bool bUseScale = _Assumption.AutoLabels;
			string sValue;

			if(bUseScale)
			{
				sValue = Utility.StringMod.NumberAsFormattedString(_Assumption.MaxLabel);
				if(string.IsNullOrEmpty(sValue))
				{
					sValue = _Assumption.MaxLabel;
				}
			}
			else
			{
				sValue = _Assumption.MaxLabel;
			}

			_Slider.MaxText = sValue;
			if(bUseScale)
			{
				sValue = Utility.StringMod.NumberAsFormattedString(_Assumption.MinLabel);
				if(string.IsNullOrEmpty(sValue))
				{
					sValue = _Assumption.MinLabel;
				}
			}
			else
			{
				sValue = _Assumption.MinLabel;
			}

			_Slider.MinText = sValue;

			if(bUseScale)
			{
				sValue = Utility.StringMod.NumberAsFormattedString(_Assumption.DefaultLabel);
				if(string.IsNullOrEmpty(sValue))
				{
					sValue = _Assumption.DefaultLabel;
				}
			}
			else
			{
				sValue = _Assumption.DefaultLabel;
			}
	
			_Slider.DefaultText = sValue;
		}

		/// <summary>
		/// Label mode has no branch, so the fixed text is left as is. A slider value outside the
		/// slider's range is not applied; for example, 150 on a 0–100 slider leaves the slider
		/// where it was.
		/// </summary>
		private void ShowAssumptionValue()
		{
			double dVal = 0;

			if(Scenario == null)
			{
				return;
			}
			switch(_Mode)
			{
				case AssumptionControlMode.Combo:
					_Combo.Text = _Assumption.GetValue(Scenario).AsFormattedString();
					break;

				case AssumptionControlMode.Slider:
					dVal = _Assumption.GetValue(Scenario).AsNumber();
					if(dVal >= _Slider.MinValue && dVal <= _Slider.MaxValue)
					{
						_Slider.Value = dVal;
					}

					break;

				case AssumptionControlMode.Radio:
					if(_Assumption.GetValue(Scenario).AsBoolean())
					{
						_Yes.Checked = true;
					}
					else
					{
						_Yes.Checked = false;
					}

					// Both radio buttons are set explicitly so exactly one of them stays checked.
					_No.Checked = !_Yes.Checked;
					break;
			}
		}

		public void UpdateAssumptionValue()
		{
			UpdateAssumptionValue(false);
		}

		/// <summary>
		/// Builds a CVValue from the editor and stores it in the current scenario. With bUpdateNow
		/// the analysis is notified at once; otherwise notifying it is left to the caller. A tied
		/// assumption then passes the same flag on to the other scenarios.
		/// </summary>
		public void UpdateAssumptionValue(bool bUpdateNow)
		{
			RenmeLix.Analysis.ICVValue val = null;

			switch(_Mode)
			{
				case AssumptionControlMode.Combo:
					val = new RenmeLix.Analysis.CVValue(_Combo.Text);
					break;
				
				case AssumptionControlMode.Slider:
					val = new RenmeLix.Analysis.CVValue(_Slider.Value);
					break;

				case AssumptionControlMode.Radio:
					val = new RenmeLix.Analysis.CVValue(_Yes.Checked);
					break;
			}

			_Assumption.SetValue(Scenario, val);

			if(bUpdateNow)
			{
				Analysis.AssumptionChanged(_Assumption, Scenario);
			}
			if(_Assumption.IsTied)
			{
				LinkAssumptionValues(_Scenario, bUpdateNow);
			}
		}

		/// <summary>
		/// Lets listeners drop a pending-change state when the user moves the editor back to the
		/// stored value. Every editor change handler calls it.
		/// </summary>
		public void CheckPrevValue()
		{
			if(_Scenario == null)
			{
				return;
			}

			if(!HasValueChanged())
			{
				if(ValueRestored != null)
				{
					ValueRestored(this, false);
				}
			}
		}

		/// <summary>
		/// The combo text is compared with AsString, the slider with exact double equality and the
		/// radios with the stored boolean. No scenario gives false; Label mode falls through to
		/// true.
		/// </summary>
		private bool HasValueChanged()
		{
			if(_Scenario == null)
			{
				return false;
			}

			switch(_Mode)
			{
				case AssumptionControlMode.Combo:
					if(_Combo.Text == _Assumption.GetValue(_Scenario).AsString())
					{
						return false;
					}
					break;

				case AssumptionControlMode.Slider:
					if(_Slider.Value == _Assumption.GetValue(_Scenario).AsNumber())
					{
						return false;
					}
					break;

				case AssumptionControlMode.Radio:
					if(_Yes.Checked && _Assumption.GetValue(_Scenario).AsBoolean() ||
						_No.Checked && !_Assumption.GetValue(_Scenario).AsBoolean())
					{
						return false;
					}
					break;
			}

			return true;
		}

		/// <summary>
		/// The combo width is Width − 80 − 20 − 120, at least 1. For example, Width 400 gives 180;
		/// if the widest item is 150, then 180 &lt; 190, so the combo is 190 wide. With no measured
		/// items, _iMaxItemWidth becomes 180 and the combo is 220 wide.
		/// </summary>
		private void LayoutControls()
		{
			int iWidth = 0;
			
			SuspendLayout();

			iWidth = Math.Max(Width - _iRMargin - _iLMargin - 120, 1);

			switch(_Mode)
			{
				case AssumptionControlMode.Combo:
					if(_iMaxItemWidth == 0)
					{
						_iMaxItemWidth = iWidth;
					}

					if(iWidth < _iMaxItemWidth + 40)
					{
						iWidth = _iMaxItemWidth + 40;
					}

					_Combo.Size = new System.Drawing.Size(iWidth, _Combo.Height);
					_Combo.Top = System.Convert.ToInt32((this.Height / 2) - (_Combo.Height / 2));
					_Combo.DropDownWidth = iWidth;
					break;

				case AssumptionControlMode.Label:
					lblFixed.Size = new Size(iWidth, Height);
					break;

				case AssumptionControlMode.Radio:
					_Yes.Height = Height;
					_No.Height = Height;
					_Yes.Top = System.Convert.ToInt32((Height / 2) - (_Yes.Height / 2));
					_No.Top = _Yes.Top;
					break;
				
				case AssumptionControlMode.Slider:
					_Slider.Size = new System.Drawing.Size(Width - _iRMargin - _iLMargin, Height);
					break;
			}

			lblUnits.Left = Width-_iRMargin;
			lblUnits.Height = Height;

			// Integer division centres the link button and lock icon vertically.
			chkLink.Top = System.Convert.ToInt32(Height / 2 - chkLink.Height / 2);
			lblLocked.Top = System.Convert.ToInt32(Height / 2 - lblLocked.Height / 2);
			
			ResumeLayout();
		}

		/// <summary>
		/// Compares every scenario's value string with the first scenario's. Only when they differ
		/// does it ask a Yes/No question naming the assumption; anything but Yes returns false.
		/// With no scenarios it returns true.
		/// </summary>
		private bool CheckLinkedValues()
		{
			string sVal = null;
			ICVValue val;
			bool bDiff = false;

			foreach (ICVScenario s in Analysis.Scenarios)
			{
				if (sVal == null)
				{
					sVal = _Assumption.GetValue(s).AsString();
				}
				else
				{
					val = _Assumption.GetValue(s);
					if (val.AsString() != sVal)
					{
						bDiff = true;
					}
				}
			}
			if (bDiff && RenmeLix.BasicUI.MessageBox.Show(this, RenmeLix.Utility.CVResourceLoader.CreateString("msg_assumptionvaluesnotsame", new string[] { _Assumption.Name }), RenmeLix.Utility.CVResourceLoader.LoadString("title_linkassumption"), MessageBoxButtons.YesNo, MessageBoxIcon.Asterisk, MessageBoxDefaultButton.Button1, null, 400, true) != DialogResult.Yes)
			{
				return false;
			}
			return true;
		}
		
		private void LinkAssumptionValues(ICVScenario scenario)
		{
			LinkAssumptionValues(scenario, false);
		}

		/// <summary>
		/// Copies the given scenario's value into each other scenario whose string form differs,
		/// through SetValue on that scenario's value object. Each copy either notifies the analysis
		/// now or raises DelayedAssumptionUpdate. ValueChanged fires once, and only if something
		/// changed.
		/// </summary>
		private void LinkAssumptionValues(ICVScenario scenario, bool bUpdateNow)
		{
			ICVValue val = _Assumption.GetValue(scenario);
			bool bDiff = false;

			foreach(ICVScenario s in Analysis.Scenarios)
			{
				if(s != scenario)
				{
					if(_Assumption.GetValue(s).AsString() != val.AsString())
					{
						_Assumption.GetValue(s).SetValue(val);
						
						bDiff = true;
						if(bUpdateNow)
						{
							Analysis.AssumptionChanged(_Assumption, s);
						}
						else if(DelayedAssumptionUpdate != null)
						{
							DelayedAssumptionUpdate(this, _Assumption, s);
						}
					}
				}
			}

			if(bDiff && ValueChanged != null)
			{
				ValueChanged(this);
			}
		}

		/// <summary>
		/// Changes only the editor, not the stored assumption; UpdateAssumptionValue stores it. The
		/// change fires the child's handler, which can raise ValueChanged.
		/// </summary>
		public void SetValue(string sVal)
		{
			switch(_Mode)
			{
				case AssumptionControlMode.Combo:
					_Combo.Text = sVal;
					break;

				case AssumptionControlMode.Label:
					lblFixed.Text = sVal;
					break;

				case AssumptionControlMode.Radio:
					// Case-insensitive "true" or "yes" selects Yes; any other text selects No.
					if(sVal.ToLower() == "true" || sVal.ToLower() == "yes")
					{
						_Yes.Checked = true;
					}
					else
					{
						_Yes.Checked = false;
					}

					_No.Checked = !_Yes.Checked;
					break;

				case AssumptionControlMode.Slider:
					// Parsed with the current culture and clamped to the slider range; for
					// example, "12.5" on a 0–10 slider sets 10.
					double dVal = System.Convert.ToDouble(sVal);
					if(dVal < _Slider.MinValue)
					{
						_Slider.Value = _Slider.MinValue;
					}
					else if(dVal > _Slider.MaxValue)
					{
						_Slider.Value = _Slider.MaxValue;
					}
					else
					{
						_Slider.Value = dVal;
					}

					break;
			}
		}

		/// <summary>
		/// Returns the editor's text form. "Yes"/"No" from the radios round-trips through SetValue.
		/// Returns null when _Mode matches no branch.
		/// </summary>
		public string GetValue()
		{
			switch(_Mode)
			{
				case AssumptionControlMode.Combo:
					return _Combo.Text;
					
				case AssumptionControlMode.Label:
					return lblFixed.Text;

				case AssumptionControlMode.Radio:
					if(_Yes.Checked)
					{						
						return "Yes";
					}
					else
					{
						return "No";
					}

				case AssumptionControlMode.Slider:
					return _Slider.Value.ToString();
			}

			return null;
		}

		public void ShowAlerts(ArrayList alerts)
		{
			ShowAlerts(alerts, new ArrayList());
		}

		/// <summary>
		/// Reuses the analysis alert handler with the current scenario, so its scenario check
		/// always passes.
		/// </summary>
		public void ShowAlerts(ArrayList activeAlerts, ArrayList inactiveAlerts)
		{
			_AnalysisEvents_AlertsActivated(activeAlerts, inactiveAlerts, _Scenario);
		}
		
		/// <summary>
		/// Checking the box needs CheckLinkedValues' consent. If it is declined, unchecking
		/// re-enters this handler, which sets IsTied false. Once tied, an unsaved edit is stored at
		/// once and spread, followed by ValueRestored(true); otherwise the stored value is spread.
		/// The tooltip and focus update even while _bIgnoreChange is set.
		/// </summary>
		private void chkLink_CheckedChanged(object sender, System.EventArgs e)
		{
			if(!_bIgnoreChange)
			{
				if(chkLink.Checked)
				{
					if(CheckLinkedValues())
					{
						_Assumption.IsTied = chkLink.Checked;
					}
					else
					{
						chkLink.Checked = false;
					}
				}
				else
				{
					_Assumption.IsTied = chkLink.Checked;
				}

				if(_Assumption.IsTied)
				{
					if(HasValueChanged())
					{
						UpdateAssumptionValue(true);
						
						if(ValueRestored != null)
						{
							ValueRestored(this, true);
						}
					}
					else
					{
						LinkAssumptionValues(_Scenario, true);
					}
				}
			}

			if(chkLink.Checked)
			{
				ToolTips.SetToolTip(chkLink, RenmeLix.Utility.CVResourceLoader.LoadString("tip_unlinkassumptions"));
			}
			else
			{
				ToolTips.SetToolTip(chkLink, RenmeLix.Utility.CVResourceLoader.LoadString("tip_linkassumptions"));
			}

			switch(_Assumption.Range.Type)
			{
				case ecv_RangeType.Continuous:
					_Slider.Focus();
					break;

				case ecv_RangeType.ChoiceBoolean:
					_Yes.Focus();
					break;

				case ecv_RangeType.ChoiceNumber:
				case ecv_RangeType.ChoiceString:
					_Combo.Focus();
					break;
			}
		}

		private void CVAssumptionControl_SizeChanged(object sender, System.EventArgs e)
		{
			LayoutControls();
		}

		/// <summary>
		/// Each editor handler raises ValueChanged unless suppressed, then checks whether the edit
		/// restored the stored value.
		/// </summary>
		private void _Slider_ValueChanged(object sender)
		{
			if(!_bIgnoreChange && ValueChanged != null)
			{
				ValueChanged(this);
			}

			CheckPrevValue();
		}

		private void _Combo_SelectedIndexChanged(object sender, System.EventArgs e)
		{
			if(!_bIgnoreChange && ValueChanged != null)
			{
				ValueChanged(this);
			}

			CheckPrevValue();
		}

		private void _Yes_CheckedChanged(object sender, System.EventArgs e)
		{
			if(!_bIgnoreChange && ValueChanged != null)
			{
				ValueChanged(this);
			}

			CheckPrevValue();
		}

		private void _No_CheckedChanged(object sender, System.EventArgs e)
		{
			if(!_bIgnoreChange && ValueChanged != null)
			{
				ValueChanged(this);
			}
			
			CheckPrevValue();
		}

		private void _Analysis_ComponentChanged(object sender, RenmeLix.Analysis.ComponentEventArgs e)
		{
			// Rebuilds the controls so they match a changed range or fixed state of this
			// assumption.
			if(e.Component == _Assumption)
			{
				_bAsmpChanged = true;
				GetAssumptionMode();
				_bAsmpChanged = false;
			}
		}

		private void _Analysis_ComponentRemoved(object sender, RenmeLix.Analysis.ComponentEventArgs e)
		{
			if(e.Component == _Assumption)
			{
				if(AssumptionLost != null)
				{
					AssumptionLost(this);
				}
				return;
			}
			else
			{
				// A removed alert is passed on as inactive so the slider's alert colour is reset.
				if(e.ComponentType == ecv_ComponentType.Alert)
				{
					//Trap when a data alert is removed and remove the color markings
					ArrayList inactiveAlerts = new ArrayList();

					inactiveAlerts.Add(e.Alert);
					ShowAlerts(new ArrayList(), inactiveAlerts);
				}
			}
		}

		/// <summary>
		/// The refresh runs under _bIgnoreChange so it raises no ValueChanged. The value shown is
		/// the current scenario's, whichever scenario changed.
		/// </summary>
		private void _AnalysisEvents_ElementValueChanged(RenmeLix.Analysis.ICVElement element, RenmeLix.Analysis.ICVScenario Scenario)
		{
			_bIgnoreChange = true;
			if(element == _Assumption)
			{
				ShowAssumptionValue();
			}
			_bIgnoreChange = false;
	
		}

		private void _AnalysisEvents_AlertsActivated(ArrayList activeAlerts, ArrayList inactiveAlerts, RenmeLix.Analysis.ICVScenario scenario)
		{
			// Only the slider shows alert colours. Inactive alerts are applied first and active
			// ones after, so an active alert wins; among several active alerts, the last one's
			// colour stays.
			if(_Mode == AssumptionControlMode.Slider)
			{
				if(_Scenario == scenario)
				{
					foreach (ICVAlert a in inactiveAlerts)
					{
						if(a.LinkElement == _Assumption)
						{
							_Slider.ValueColor = System.Drawing.Color.Black;
						}
					}
					foreach(ICVAlert a in activeAlerts)
					{				
						if(a.LinkElement == _Assumption)
						{
							_Slider.ValueColor = a.Color;
						}
					}
				}
			}
		}

		private void _Analysis_AlertsCleared(RenmeLix.Analysis.ICVScenario Scenario)
		{
			// Resets the colour for the current scenario in any mode.
			if(_Scenario == Scenario)
			{
				_Slider.ValueColor = System.Drawing.Color.Black;
			}
		}
	}
}
