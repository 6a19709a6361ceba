/*
 * Builds a formula tree for a host element through a multi-page wizard, and sets up the panels
 * that the later pages use. Initialize creates the parser and docks the code-built condition and
 * calculation panels into their placeholder panels. Once _bLoaded is set,
 * wzdFormulaWizard_AfterPageSelect hands each selected page to its _Show method. Each page's
 * MakeFormula method rebuilds _MyFormula from the page's controls, writes it into slot _iArgNum of
 * _Formula, and refreshes the preview of _BaseFormula. Next handlers cancel the built-in
 * navigation, save page state, record a snapshot through CloneToStack and choose the next page;
 * Back handlers pop _Stack and reselect _PrevPage.
 */
using System;
using System.Drawing;
using System.Windows.Forms;
using System.Data;

using ESRI.ArcGIS.Geodatabase;
using ESRI.ArcGIS.Geoprocessing;
using ESRI.ArcGIS.Display;
using ESRI.ArcGIS.Geometry;
using ActiproSoftware.Wizard;
using Microsoft.VisualBasic;
using RenmeLix.Analysis;
using RenmeLix.Utility;
using RenmeLix.BasicUI;

namespace RenmeLix.AnalysisUI
{
	public partial class FormulaWizard : System.Windows.Forms.Form
	{

		private void Initialize() 
		{
            // The parser comes from the analysis's formula engine, so _Analysis must already be
            // set when Initialize runs.
            _Parser = this.Analysis.FormulaEngine.CreateFormulaParser();
            //Sets the icon 
            Icon = CVResourceLoader.LoadIcon("CV.ico");

            //set up area details
            // INDICATOR ************
            grdIndicatorSelectLayerAndFeaturesWhere = new WhereConditionPanel(_FormsMgr);
            // Each condition panel reports its edits through its own WhereStringChanged handler,
            // so every page's where text can be tracked separately.
            grdIndicatorSelectLayerAndFeaturesWhere.WhereStringChanged += new WhereConditionPanel.WhereStringChangedEventHandler(grdIndicatorSelectLayerAndFeaturesWhere_WhereStringChanged);
            //set up table where
            grdTableWhere = new WhereConditionPanel(_FormsMgr);
            grdTableWhere.WhereStringChanged += new WhereConditionPanel.WhereStringChangedEventHandler(grdTableWhere_WhereStringChanged);
            //set up measure proximity overlap
            grdMeasureProxWhere = new WhereConditionPanel(_FormsMgr);
            grdMeasureProxWhere.WhereStringChanged += new WhereConditionPanel.WhereStringChangedEventHandler(grdMeasureProxWhere_WhereStringChanged);
            //set up test for proximity overlap
            grdTestProxWhere = new WhereConditionPanel(_FormsMgr);
            grdTestProxWhere.WhereStringChanged += new WhereConditionPanel.WhereStringChangedEventHandler(grdTestProxWhere_WhereStringChanged);
            //set up create if
            grdCreateIfWhere = new WhereConditionPanel(_FormsMgr);
            grdCreateIfWhere.WhereStringChanged += new WhereConditionPanel.WhereStringChangedEventHandler(grdCreateIfWhere_WhereStringChanged);
            // set up attrib calculation
            grdAttribCalculation = new CalculationPanel(this.Analysis);
            grdAttribCalculation.CalculationChanged += new CalculationPanel.CalculationChangedEventHandler(grdAttribCalculation_CalculationChanged);

            // Keeps the element-type picture above overlapping controls, so the icons later set by
            // HostElementName and HostElementLayer stay visible.
            pctElementType.BringToFront();

			//Dock panels
            grdIndicatorSelectLayerAndFeaturesWhere.Dock = DockStyle.Fill;
			// Each panel is built in code rather than the designer, so it has to be docked to fill
			// the placeholder panel that reserves its space.
			pnlIndicatorSelectLayerAndFeaturesWhere.Controls.Add(grdIndicatorSelectLayerAndFeaturesWhere);

            grdTableWhere.Dock = DockStyle.Fill;
            pnlTableWhere.Controls.Add(grdTableWhere);

            grdMeasureProxWhere.Dock = DockStyle.Fill;
            pnlMeasureProxWhere.Controls.Add(grdMeasureProxWhere);

            grdTestProxWhere.Dock = DockStyle.Fill;
            pnlTestProxWhere.Controls.Add(grdTestProxWhere);

            grdCreateIfWhere.Dock = DockStyle.Fill;
            // Of the condition panels, only the create-if panel has IncludeLayerInLookup turned
            // off.
            grdCreateIfWhere.IncludeLayerInLookup = false;
            pnlCreateIfWhere.Controls.Add(grdCreateIfWhere);

            grdAttribCalculation.Dock = DockStyle.Fill;
            pnlAttribCalculation.Controls.Add(grdAttribCalculation);
		}

        #region Results
        private ICVAnalysis Analysis
        {
            get { return _Analysis; }
        }
        /// <summary>
        /// Reads the engine from _Analysis on every access, so it always follows the current
        /// analysis.
        /// </summary>
        private ICVFormulaEngine Engine
        {
            get { return _Analysis.FormulaEngine; }
        }
        // results
        public string AppendDescription { get { return _sAppendDesc; } }
		public string OutputUnits 
		{
			get { return _sOutputUnits; }
			set { _sOutputUnits = value; }
		}
		public ICVFormula Formula { get { return _FinalFormula; }}

        /// <summary>
        /// Setting the host copies its name and units into the wizard. For attributes it also
        /// derives AttributeType and the layer name; for other component types, AttributeType and
        /// the layer stay as they were. A null value throws when .Name is read.
        /// </summary>
        public ICVElement HostElement 
		{
			get { return _HostElement;}
			set 
			{
				_HostElement = value; 
				// This runs before HostElementLayer is set, so the icon chosen here still depends
				// on the earlier _sLayer; the layer setter below then replaces it.
				HostElementName = _HostElement.Name;
				OutputUnits = _HostElement.Units;

				if (_HostElement.ComponentType == ecv_ComponentType.Attribute)
				{
					ICVAttribute Attrib = (ICVAttribute) HostElement;
					// Double and Single fields map to Number. Integer-family fields map to Boolean
					// when IsBoolean is set and to Number otherwise, so an Integer field flagged
					// boolean gives Boolean. Every other field type maps to String.
					if (Attrib.FieldProps.DataType == ecv_FieldType.Double || Attrib.FieldProps.DataType == ecv_FieldType.Single)
					{
						AttributeType = ecv_DataType.Number;
					}
					else if (Attrib.FieldProps.DataType == ecv_FieldType.SmallInteger || Attrib.FieldProps.DataType == ecv_FieldType.Integer 
						|| Attrib.FieldProps.DataType == ecv_FieldType.SmallInteger || Attrib.FieldProps.DataType == ecv_FieldType.SmallInteger)
					{
						if (Attrib.IsBoolean)
							AttributeType = ecv_DataType.Boolean;
						else
							AttributeType = ecv_DataType.Number;
					}
					else
					{
						AttributeType = ecv_DataType.String;
					}
					HostElementLayer = Attrib.Layer.Name; 
				}

			}
		}

		/// <summary>
		/// The icon depends on whether a layer is already known: with _sLayer null it shows the
		/// indicator image, otherwise the dynamic-attribute image.
		/// </summary>
		public string HostElementName
		{
			get { return _sElement;}
			set 
			{ 
				_sElement = value; 
				if (_sLayer == null)
				{
					pctElementType.Image = CVResourceLoader.LoadBitmap("Indicators-32.gif");
				}
				else
				{
					pctElementType.Image = CVResourceLoader.LoadBitmap("DynamicAttributes-32.gif");
				}
		}
		}

		/// <summary>
		/// Loads the dynamic-attribute image for any value assigned, null included, before storing
		/// the layer name.
		/// </summary>
		public string HostElementLayer
		{
			get { return _sLayer;}
			set 
			{ 
				pctElementType.Image = CVResourceLoader.LoadBitmap("DynamicAttributes-32.gif");
				_sLayer = value; 
			}
		}

		public ecv_DataType AttributeType 
		{
			get {return _AttributeType;}
			set { _AttributeType = value;}
		}

		#endregion

		/// <summary>
		/// Does nothing until _bLoaded is true, so page changes made while the form is still
		/// loading trigger no page setup. The selected page is compared by reference with each page
		/// object, and at most one matching _Show runs. Pages missing from this list get no setup
		/// call.
		/// </summary>
		private void wzdFormulaWizard_AfterPageSelect(object sender, System.EventArgs e)
		{
			if (!_bLoaded) return;
			Object o = wzdFormulaWizard.SelectedPage;

			if (o == Indicator) { Indicator_Show(); return;}
			if (o == IndicatorSelectLayerAndFeatures) { IndicatorSelectLayerAndFeatures_Show(); return;}
			if (o == FormulaPreviewAndAddToFormula) { FormulaPreviewAndAddToFormula_Show(); return;}
			if (o == FinishPageDescriptionAndUnits) { FinishPageDescriptionAndUnits_Show(); return;}

			if (o == NumericAttribute) { NumericAttribute_Show(); return;}
			if (o == BooleanAttribute) { BooleanAttribute_Show(); return;}
			if (o == AttribSelectPrompt) { AttribSelectPrompt_Show(); return;}
			if (o == AttribCreatePromptForTextEntry) { AttribCreatePromptForTextEntry_Show(); return;}
			if (o == AttribCreatePromptForList) { AttribCreatePromptForList_Show(); return;}
			if (o == AttribCreateYesNoPrompt) { AttribCreateYesNoPrompt_Show(); return;}
			if (o == AttributeGetFeatureValue) { AttributeGetFeatureValue_Show(); return;}
			if (o == AttributeLookupTable) { AttributeLookupTable_Show();return;}
			if (o == AttributeMeasureSize) { AttributeMeasureSize_Show(); return;}
			if (o == AttribMeasureProximityOverlap) { AttribMeasureProximityOverlap_Show(); return;}
			if (o == AttribTestForProximity) { AttribTestForProximity_Show(); return;}


			if (o == AttribCondCreateIf) { AttribCondCreateIf_Show(); return;}
			if (o == AttribCondCreateThen) { AttribCondCreateThen_Show(); return;}
			if (o == AttribCondIfThenSummary) { AttribCondIfThenSummary_Show(); return;}
			if (o == AttribCondIfNoCondMet) { AttribCondIfNoCondMet_Show(); return;}

			if (o == AttribCalculation) { AttribCalculation_Show(); return;}

			if (o == SelectValue) { SelectValue_Show(); return;}
			if (o == StringAttribute) { StringAttribute_Show(); return;}
			if (o == AttribGetFromGrid) { AttribGetFromGrid_Show(); return;}
		}

		/// <summary>
		/// e.Cancel stops the wizard control from moving on its own. The handler then drops the top
		/// snapshot from _Stack and returns to _PrevPage, and the other Back handlers here follow
		/// the same pattern.
		/// </summary>
		private void NumericAttribute_BackButtonClick(object sender, ActiproSoftware.Wizard.WizardPageCancelEventArgs e)
		{
			e.Cancel = true;
			_Stack.Pop();
			wzdFormulaWizard.SelectedPage = _PrevPage;
		}

		/// <summary>
		/// Saves the radio choice and rebuilds the operator before snapshotting, so the snapshot
		/// reflects what is on screen.
		/// </summary>
		private void NumericAttribute_NextButtonClick(object sender, ActiproSoftware.Wizard.WizardPageCancelEventArgs e)
		{
			e.Cancel = true;
			SavePageState(NumericAttribute);
			NumericAttribute_MakeFormula();

			// For non-conditional choices the slot is cleared before the clone, so the snapshot
			// holds an empty slot for the next page to fill. For the conditional choice, the new
			// IfThenElse operator itself is cloned.
			if (rdoGetNumericConditional.Checked == false)
			{
				_Formula.SetOperand(_iArgNum, null); //placeholder so no error
				CloneToStack(_BaseFormula, _Formula, _iArgNum);
			}
			else CloneToStack(_BaseFormula, _MyFormula);
				
			// The checked radio button picks the next page; only the first checked option in this
			// chain counts.
			if (rdoPrompt.Checked == true) wzdFormulaWizard.SelectedPage = AttribSelectPrompt;
			else if (rdoMeasure.Checked == true) wzdFormulaWizard.SelectedPage = AttributeMeasureSize;
			else if (rdoMeasureProximity.Checked == true) wzdFormulaWizard.SelectedPage = AttribMeasureProximityOverlap;
			else if (rdoCalculate.Checked == true) wzdFormulaWizard.SelectedPage = AttribCalculation;
			else if (rdoGetNumericAttribute.Checked == true) wzdFormulaWizard.SelectedPage = AttributeGetFeatureValue;
			else if (rdoLookupNumericTable.Checked == true) wzdFormulaWizard.SelectedPage = AttributeLookupTable;
			else if (rdoGetGridValue.Checked == true) wzdFormulaWizard.SelectedPage = AttribGetFromGrid;
			else if (rdoGetNumericConditional.Checked == true) wzdFormulaWizard.SelectedPage = AttribCondCreateIf;
		}

		/// <summary>
		/// Refreshes the page strings and the preview operator every time the page is shown. Unlike
		/// the string page, Back is always enabled here.
		/// </summary>
		private void NumericAttribute_Show()
		{
			GetCurrentFrame();
			LoadStrings(NumericAttribute);
			NumericAttribute_MakeFormula();
			NumericAttribute.BackButtonEnabled = WizardButtonEnabledDefault.True;
			// The grid-value option is disabled when the analysis has no grid layers; nothing here
			// enables it again.
			if (GUIHelper.GridLayersExist(this.Analysis) == false)
				this.rdoGetGridValue.Enabled = false;

			// Looks the layer up by _sLayer; when no layer is found, the measure option keeps its
			// current state.
			ICVLayer Lyr = Analysis.Layers[_sLayer];
			if (Lyr != null)
			{
				// Point, multipoint and polyline layers disable size measurement and return early,
				// so only polygon layers reach the branch that enables it again.
				if (Lyr.SourceProps.GeometryType == ecv_GeometryType.MultiPoint 
					|| Lyr.SourceProps.GeometryType == ecv_GeometryType.Point 
					|| Lyr.SourceProps.GeometryType == ecv_GeometryType.Polyline)
				{
					rdoMeasure.Enabled = false;
					return;
				}
				if (Lyr.SourceProps.GeometryType == ecv_GeometryType.Polyline 
					|| Lyr.SourceProps.GeometryType == ecv_GeometryType.Polygon 
					|| Lyr.SourceProps.GeometryType == ecv_GeometryType.Polygon)
				{
					rdoMeasure.Enabled = true;
				}
			}
		}

		/// <summary>
		/// Maps the checked option to an operator name. Measure, proximity, calculate and grid
		/// choices all get an "Empty" operator here. If no option is checked, _MyFormula keeps its
		/// previous value.
		/// </summary>
		private void NumericAttribute_MakeFormula()
		{
			if (rdoPrompt.Checked == true) _MyFormula = Engine.CreateOperator("UserInput");
			else if (rdoMeasure.Checked == true) _MyFormula = Engine.CreateOperator("Empty");
			else if (rdoMeasureProximity.Checked == true) _MyFormula = Engine.CreateOperator("Empty");
			else if (rdoCalculate.Checked == true) _MyFormula = Engine.CreateOperator("Empty");
			else if (rdoGetNumericAttribute.Checked == true) _MyFormula = Engine.CreateOperator("GetFromClosest");
			else if (rdoLookupNumericTable.Checked == true) _MyFormula = Engine.CreateOperator("Get");
			else if (rdoGetGridValue.Checked == true) _MyFormula = Engine.CreateOperator("Empty");
			else if (rdoGetNumericConditional.Checked == true) _MyFormula = Engine.CreateOperator("IfThenElse");
 
			// Places the operator at argument _iArgNum of the formula being edited, then shows the
			// whole base formula as work in progress.
			_Formula.SetOperand(_iArgNum, _MyFormula);
			InProgress(_BaseFormula);
		}

		/// <summary>
		/// Shared CheckedChanged handler for the numeric options; the _bLoaded guard stops rebuilds
		/// while controls are still being filled.
		/// </summary>
		private void rdoPrompt_CheckedChanged(object sender, System.EventArgs e)
		{
			if (_bLoaded) NumericAttribute_MakeFormula();
		}

		private void StringAttribute_BackButtonClick(object sender, ActiproSoftware.Wizard.WizardPageCancelEventArgs e)
		{
			e.Cancel = true;
			_Stack.Pop();
			wzdFormulaWizard.SelectedPage = _PrevPage;

		}

		/// <summary>
		/// Follows the same pattern as the numeric Next handler: for non-conditional choices the
		/// slot is cleared and the parent is cloned, and for the conditional choice the IfThenElse
		/// operator is cloned.
		/// </summary>
		private void StringAttribute_NextButtonClick(object sender, ActiproSoftware.Wizard.WizardPageCancelEventArgs e)
		{
			e.Cancel = true;
			SavePageState(StringAttribute);
			StringAttribute_MakeFormula();
			
			if (rdoGetStringConditional.Checked == false)
			{
				_Formula.SetOperand(_iArgNum, null); //placeholder so no error
				CloneToStack(_BaseFormula, _Formula, _iArgNum);
			}
			else CloneToStack(_BaseFormula, _MyFormula);

			if (rdoPromptUser.Checked == true) wzdFormulaWizard.SelectedPage = AttribSelectPrompt;
			else if (rdoGetAttribute.Checked == true) wzdFormulaWizard.SelectedPage = AttributeGetFeatureValue;
			else if (rdoLookupStringTable.Checked == true) wzdFormulaWizard.SelectedPage = AttributeLookupTable;
			else if (rdoGetStringConditional.Checked == true) wzdFormulaWizard.SelectedPage = AttribCondCreateIf;
		}

		/// <summary>
		/// Back is enabled only while _BaseFormula is empty, that is, when this page starts a new
		/// formula.
		/// </summary>
		private void StringAttribute_Show()
		{
			GetCurrentFrame();
			LoadStrings(StringAttribute);
			if (_BaseFormula.IsEmpty == true) 
				StringAttribute.BackButtonEnabled = WizardButtonEnabledDefault.True;
			else 
				StringAttribute.BackButtonEnabled = WizardButtonEnabledDefault.False ;

			// Page state is restored before the formula is rebuilt, so the restored radio
			// selection decides the operator.
			LoadPageState(StringAttribute);
			StringAttribute_MakeFormula();
		}

		private void StringAttribute_MakeFormula()
		{
			if (rdoPromptUser.Checked == true) _MyFormula = Engine.CreateOperator("UserInput");
			else if (rdoGetAttribute.Checked == true) _MyFormula = Engine.CreateOperator("GetFromClosest");
			else if (rdoLookupStringTable.Checked == true) _MyFormula = Engine.CreateOperator("Get");
			else if (rdoGetStringConditional.Checked == true) _MyFormula = Engine.CreateOperator("IfThenElse");

			_Formula.SetOperand(_iArgNum, _MyFormula);
			InProgress(_BaseFormula);
		}

		private void rdoPromptUser_CheckedChanged(object sender, System.EventArgs e)
		{
			if (_bLoaded) StringAttribute_MakeFormula();
		}


		private void AttribSelectPrompt_BackButtonClick(object sender, ActiproSoftware.Wizard.WizardPageCancelEventArgs e)
		{
			e.Cancel = true;
			_Stack.Pop();
			wzdFormulaWizard.SelectedPage = _PrevPage;
		}


		/// <summary>
		/// Always clears the slot and clones the parent. The two conditional options also set
		/// _bPrompt, and the list variant sets _bPromptList as well; the prompt pages read _bPrompt
		/// later to decide where Next goes after a conditional branch.
		/// </summary>
		private void AttribSelectPrompt_NextButtonClick(object sender, ActiproSoftware.Wizard.WizardPageCancelEventArgs e)
		{
			e.Cancel = true;
			SavePageState(AttribSelectPrompt);
			AttribSelectPrompt_MakeFormula();
			_Formula.SetOperand(_iArgNum, null);
			CloneToStack(_BaseFormula, _Formula, _iArgNum);

			if (rdoPromptToType.Checked == true)  wzdFormulaWizard.SelectedPage = AttribCreatePromptForTextEntry;
			else if (rdoPromptToSelect.Checked == true)  wzdFormulaWizard.SelectedPage = AttribCreatePromptForList;
			else if (rdoCondPromptToType.Checked == true) 
			{ _bPrompt = true; wzdFormulaWizard.SelectedPage = AttribCondCreateIf;}
			else if (rdoCondPromptToSelect.Checked == true) 
			{ _bPrompt = true; _bPromptList = true; wzdFormulaWizard.SelectedPage = AttribCondCreateIf; }
		}

		/// <summary>
		/// Both prompt flags are reset on every visit, so returning to this page clears any earlier
		/// conditional choice. String attributes get the "S" variants of the captions and examples.
		/// </summary>
		private void AttribSelectPrompt_Show()
		{
			GetCurrentFrame();
			LoadStrings(AttribSelectPrompt);
			_bPrompt = false;
			_bPromptList = false;
			if (_AttributeType == ecv_DataType.String)
			{
				rdoPromptToType.Text = CVResourceLoader.LoadString("str_wzd_rdoPromptToTypeS");
				lblExamplePromptToType.Text = CVResourceLoader.LoadString("str_wzd_lblExamplePromptToTypeS");
				lblExamplePromptToSelect.Text = CVResourceLoader.LoadString("str_wzd_lblExamplePromptToSelectS");
				lblExampleCondPromptToType.Text = CVResourceLoader.LoadString("str_wzd_lblExampleCondPromptToTypeS");
				lblExampleCondPromptToSelect.Text = CVResourceLoader.LoadString("str_wzd_lblExampleCondPromptToSelectS");
			}
			LoadPageState(AttribSelectPrompt);
			AttribSelectPrompt_MakeFormula();
		}

		/// <summary>
		/// The plain and conditional variants build the same operator; the only difference between
		/// them is carried by the _bPrompt flags.
		/// </summary>
		private void AttribSelectPrompt_MakeFormula()
		{
			if (rdoPromptToType.Checked == true) _MyFormula = Engine.CreateOperator("UserInput");
			else if (rdoPromptToSelect.Checked == true) _MyFormula = Engine.CreateOperator("UserChoice");
			else if (rdoCondPromptToType.Checked == true) _MyFormula = Engine.CreateOperator("UserInput");
			else if (rdoCondPromptToSelect.Checked == true) _MyFormula = Engine.CreateOperator("UserChoice");

			_Formula.SetOperand(_iArgNum, _MyFormula);
			InProgress(_BaseFormula);
		}

		private void rdoPromptToType_CheckedChanged(object sender, System.EventArgs e)
		{
			if (_bLoaded) AttribSelectPrompt_MakeFormula();
		}


		private void AttribCreatePromptForTextEntry_BackButtonClick(object sender, ActiproSoftware.Wizard.WizardPageCancelEventArgs e)
		{
			e.Cancel = true;
			_Stack.Pop();
			wzdFormulaWizard.SelectedPage = _PrevPage;

		}

		/// <summary>
		/// When the current formula sits inside an IIf, the IIf is cloned with its operand count as
		/// the argument position; for example, 3 operands give position 3, the next free slot.
		/// _bPrompt then sends a conditional prompt to the no-condition-met page and other branches
		/// to the if-then summary. Outside an IIf the finished formula goes to the finish page.
		/// </summary>
		private void AttribCreatePromptForTextEntry_NextButtonClick(object sender, ActiproSoftware.Wizard.WizardPageCancelEventArgs e)
		{
			e.Cancel = true;
			SavePageState(AttribCreatePromptForTextEntry);
			AttribCreatePromptForTextEntry_MakeFormula();

			if (IsInIIf(_Formula))
			{
				ICVFormula NewFormula = GetIIf(_Formula);
				CloneToStack(_BaseFormula, NewFormula, NewFormula.Operands.Count);
				if (_bPrompt)
					wzdFormulaWizard.SelectedPage = AttribCondIfNoCondMet;
				else
					wzdFormulaWizard.SelectedPage = AttribCondIfThenSummary;
			}
			else
			{
				CloneToStack(_BaseFormula, null);
				wzdFormulaWizard.SelectedPage = FinishPageDescriptionAndUnits;
			}

		}

		/// <summary>
		/// Clearing _bLoaded keeps the TextChanged and CheckedChanged handlers from rebuilding the
		/// formula while the defaults below are filled in.
		/// </summary>
		private void AttribCreatePromptForTextEntry_Show()
		{
			GetCurrentFrame();
			LoadStrings(AttribCreatePromptForTextEntry);

			_bLoaded = false;
			// Only Number and String get a default prompt phrase built from the element name; for
			// Boolean the text box keeps whatever it already held.
			switch (_AttributeType)
			{
				case ecv_DataType.Number:
					txtPromptPhraseForText.Text = CVResourceLoader.CreateString("str_wzd_txtPromptPhraseForText", _sElement);
					break;
				case ecv_DataType.String:	
					txtPromptPhraseForText.Text = CVResourceLoader.CreateString("str_wzd_txtPromptPhraseForTextS", _sElement);
					break;
			}
			lblPreviewTextUnits.Text = _sOutputUnits;

			// The default values set here are only starting values: LoadPageState runs next and
			// may overwrite them with saved entries.
			if (_AttributeType == ecv_DataType.Number) txtDefaultValue.Text = "0";
				else txtDefaultValue.Text = "";
			LoadPageState(AttribCreatePromptForTextEntry);
			_bLoaded = true;
			AttribCreatePromptForTextEntry_MakeFormula();
		}

		/// <summary>
		/// Number uses "UserInput" and String uses "UserInputS"; any other type leaves _MyFormula
		/// as it was before the call.
		/// </summary>
		private void AttribCreatePromptForTextEntry_MakeFormula()
		{
			switch (_AttributeType)
			{
				case ecv_DataType.Number:
					_MyFormula = Engine.CreateOperator("UserInput");
					break;
				case ecv_DataType.String:
					_MyFormula = Engine.CreateOperator("UserInputS");
					break;
			}
			// Operand 0 is the prompt phrase, wrapped in double quotes so the engine reads it as a
			// string literal.
			_MyFormula.SetOperand(0, Engine.CreateVariable("\"" + txtPromptPhraseForText.Text + "\""));

			if (chkDefaultValue.Checked)
			{
				switch (_AttributeType)
				{
					case ecv_DataType.Number:
						double dDefault;
						// A numeric default is added only when the text parses. "12.5" becomes
						// operand 1, while "abc" silently leaves the operator with no default
						// operand.
						if (double.TryParse(txtDefaultValue.Text, out dDefault))
							_MyFormula.SetOperand(1, Engine.CreateVariable(Convert.ToString(dDefault)));
						break;
					case ecv_DataType.String:
						// String defaults are quoted in the same way as the prompt phrase.
						_MyFormula.SetOperand(1, Engine.CreateVariable("\"" + txtDefaultValue.Text + "\""));
						break;
				}
			}

			// Mirrors the prompt and default into the preview controls, so the user sees what will
			// be asked.
			lblTextPromptText.Text = txtPromptPhraseForText.Text;
			if (chkDefaultValue.Checked) txtPreviewTextValue.Text = txtDefaultValue.Text;
				else txtPreviewTextValue.Text = "";

			_Formula.SetOperand(_iArgNum, _MyFormula);
			InProgress(_BaseFormula);
		}

		private void txtPromptText_TextChanged(object sender, System.EventArgs e)
		{
			if (_bLoaded) AttribCreatePromptForTextEntry_MakeFormula();
		}

		private void chkDefaultValue_CheckedChanged(object sender, System.EventArgs e)
		{
			if (_bLoaded) AttribCreatePromptForTextEntry_MakeFormula();
		}


		private void AttribCreatePromptForList_BackButtonClick(object sender, ActiproSoftware.Wizard.WizardPageCancelEventArgs e)
		{
			e.Cancel = true;
			_Stack.Pop();
			wzdFormulaWizard.SelectedPage = _PrevPage;
		}

		/// <summary>
		/// Uses the same routing as the text-entry page: an IIf branch goes to the no-condition-met
		/// page or the summary, depending on _bPrompt, and any other formula goes to the finish
		/// page.
		/// </summary>
		private void AttribCreatePromptForList_NextButtonClick(object sender, ActiproSoftware.Wizard.WizardPageCancelEventArgs e)
		{
			e.Cancel = true;
			SavePageState(AttribCreatePromptForList);
			AttribCreatePromptForList_MakeFormula();
			if (IsInIIf(_Formula))
			{
				ICVFormula NewFormula = GetIIf(_Formula);
				CloneToStack(_BaseFormula, NewFormula, NewFormula.Operands.Count);
				if (_bPrompt)
					wzdFormulaWizard.SelectedPage = AttribCondIfNoCondMet;
				else
					wzdFormulaWizard.SelectedPage = AttribCondIfThenSummary;
			}
			else
			{
				CloneToStack(_BaseFormula, null);
				wzdFormulaWizard.SelectedPage = FinishPageDescriptionAndUnits;
			}
		}

		private void AttribCreatePromptForList_Show()
		{
			GetCurrentFrame();
			LoadStrings(AttribCreatePromptForList);
			// Loading is suppressed while the layer combo and prompt text are filled, then
			// re-enabled before the single rebuild at the end.
			_bLoaded = false;
			// An empty dataset-type array is passed as the layer filter for the table combo.
			AddLayers(cboSelectTableLayer, new ecv_DatasetType[0]);

			txtPromptPhraseForList.Text = CVResourceLoader.CreateString("str_wzd_txtPromptPhraseForList", _sElement);
			LoadPageState(AttribCreatePromptForList);
			_bLoaded = true;
			AttribCreatePromptForList_MakeFormula();
		}

		/// <summary>
		/// A typed list becomes a "UserChoice" operator with the prompt at operand 0 and each list
		/// item at operands 1 to n. For example, items "5" and "10" on a Number attribute become
		/// operands 1 = 5.0 and 2 = 10.0.
		/// </summary>
		private void AttribCreatePromptForList_MakeFormula()
		{
			if (rdoCreateList.Checked == true) 
			{
				int iIndex = 0;
				_MyFormula = Engine.CreateOperator("UserChoice");
				_MyFormula.SetOperand(0, MakeVariable(txtPromptPhraseForList.Text));
				iIndex = 1;
				cboPreviewList.Items.Clear();
				foreach (ListViewItem item in lstItemsInList.Items)
				{
					if (_AttributeType == ecv_DataType.Number)
						_MyFormula.SetOperand(iIndex, MakeVariable(Convert.ToDouble(item.Text)));
					else
						_MyFormula.SetOperand(iIndex, MakeVariable(item.Text));
					cboPreviewList.Items.Add(item.Text);
					iIndex++;
				}
				// Selects the first preview entry only when the list has items and nothing is
				// selected yet, so an existing selection is kept.
				if (cboPreviewList.Items.Count > 0 && cboPreviewList.SelectedIndex == -1) cboPreviewList.SelectedIndex = 0;
			}
			else
			{
				// A list taken from data becomes "UserChoiceGet": the prompt goes in operand 0 and
				// a lookup of the chosen layer and attribute in operand 1, and the preview is
				// filled from that attribute's records.
				_MyFormula = Engine.CreateOperator("UserChoiceGet");
				
				_MyFormula.SetOperand(0, MakeVariable(txtPromptPhraseForList.Text));
				_MyFormula.SetOperand(1, MakeAttributeLookup(cboSelectTableLayer.Text, cboSelectListAttribute.Text));

				AddRecords(cboPreviewList, cboSelectTableLayer.Text, cboSelectListAttribute.Text);

			}
			lblTextPromptList.Text = txtPromptPhraseForList.Text; 
			
			_Formula.SetOperand(_iArgNum, _MyFormula);
			InProgress(_BaseFormula);
		}

		/// <summary>
		/// Switches between the typed-list panel and the data-list panel. When neither option is
		/// checked, as can happen briefly during a radio switch, it returns without rebuilding.
		/// </summary>
		private void rdoCreateList_CheckedChanged(object sender, System.EventArgs e)
		{
			if (rdoCreateList.Checked == true)
			{
				pnlChoiceList.Visible = true;
				pnlChoiceGet.Visible = false;
			}
			else if (rdoGetList.Checked == true)
			{
				pnlChoiceList.Visible = false;
				pnlChoiceGet.Visible = true;
			}
			else return;
			if (_bLoaded) AttribCreatePromptForList_MakeFormula();
		}

		private void btnAddToList_Click(object sender, System.EventArgs e)
		{
			// The entry text is split by SplitString, so one entry can add several list items at
			// once.
			foreach (string s in GUIHelper.SplitString(txtNewEditItem.Text))
			{
				lstItemsInList.Items.Add(s);
			}
			txtNewEditItem.Text = "";
			txtNewEditItem.Select();
			AttribCreatePromptForList_MakeFormula();
		}

		private void btnRemoveFromList_Click(object sender, System.EventArgs e)
		{
			if (lstItemsInList.SelectedItems.Count > 0)
			{
				// put it in the text box in case they made an error and want to fix it
				txtNewEditItem.Text = lstItemsInList.SelectedItems[0].Text;
				lstItemsInList.Items.Remove(lstItemsInList.SelectedItems[0]);
				txtNewEditItem.Select();
				txtNewEditItem.SelectAll();
			}
			AttribCreatePromptForList_MakeFormula();
		}

		/// <summary>
		/// Moves the selected item up by removing it and reinserting it one position higher. This
		/// relies on lstItemsInList_SelectedIndexChanged disabling Up for index 0, since Insert(-1)
		/// would throw.
		/// </summary>
		private void btnMoveUp_Click(object sender, System.EventArgs e)
		{
			if (lstItemsInList.SelectedItems.Count > 0)
			{
				ListViewItem item = null;
				int iIndex = 0;
				iIndex = lstItemsInList.SelectedIndices[0];
				item = lstItemsInList.Items[iIndex];
				lstItemsInList.Items.RemoveAt(iIndex);
				lstItemsInList.Items.Insert(iIndex-1, item);
				AttribCreatePromptForList_MakeFormula();
			}
		}

		/// <summary>
		/// Same as moving up, but reinserts one position lower; Down is disabled for the last item,
		/// which would otherwise give an out-of-range insert.
		/// </summary>
		private void btnMoveDown_Click(object sender, System.EventArgs e)
		{
			if (lstItemsInList.SelectedItems.Count > 0)
			{
				ListViewItem item = null;
				int iIndex = 0;
				iIndex = lstItemsInList.SelectedIndices[0];
				item = lstItemsInList.Items[iIndex];
				lstItemsInList.Items.RemoveAt(iIndex);
				lstItemsInList.Items.Insert(iIndex+1, item);
				AttribCreatePromptForList_MakeFormula();
			}
		}

		private void txtNewEditItem_TextChanged(object sender, System.EventArgs e)
		{
			if (txtNewEditItem.Text.Length == 0)
			{
				btnAddToList.Enabled = false;
			}
			else if(_AttributeType == ecv_DataType.Number && !Information.IsNumeric(txtNewEditItem.Text))
			{
				btnAddToList.Enabled = false;
			}
			else
			{
				btnAddToList.Enabled = true;
			}
		}

		/// <summary>
		/// Remove and the move buttons follow the first selected index: Up is off at the top of the
		/// list, Down is off at the bottom, and all three are off when nothing is selected.
		/// </summary>
		private void lstItemsInList_SelectedIndexChanged(object sender, System.EventArgs e)
		{
			if (lstItemsInList.SelectedIndices.Count == 0)
			{
				btnRemoveFromList.Enabled = false;
				btnMoveUp.Enabled = false;
				btnMoveDown.Enabled = false;
				return;
			}
			btnRemoveFromList.Enabled = true;
			if (lstItemsInList.SelectedIndices[0] == 0) btnMoveUp.Enabled = false;
			else btnMoveUp.Enabled = true;
			if (lstItemsInList.SelectedIndices[0] == lstItemsInList.Items.Count - 1)  btnMoveDown.Enabled = false;
			else btnMoveDown.Enabled = true;
		}

		private void cboSelectListAttribute_SelectedIndexChanged(object sender, System.EventArgs e)
		{
			if (_bLoaded) AttribCreatePromptForList_MakeFormula();
		}

		private void AttributeGetFeatureValue_BackButtonClick(object sender, ActiproSoftware.Wizard.WizardPageCancelEventArgs e)
		{
			e.Cancel = true;
			_Stack.Pop();
			wzdFormulaWizard.SelectedPage = _PrevPage;

		}

		/// <summary>
		/// Unlike the prompt pages, an IIf branch here always goes to the if-then summary, whatever
		/// _bPrompt holds.
		/// </summary>
		private void AttributeGetFeatureValue_NextButtonClick(object sender, ActiproSoftware.Wizard.WizardPageCancelEventArgs e)
		{
			e.Cancel = true;
			SavePageState(AttributeGetFeatureValue);
			AttributeGetFeatureValue_MakeFormula();
			
			if (IsInIIf(_Formula))
			{
				ICVFormula NewFormula = GetIIf(_Formula);
				CloneToStack(_BaseFormula, NewFormula, NewFormula.Operands.Count);
				wzdFormulaWizard.SelectedPage = AttribCondIfThenSummary;

			}
			else
			{
				CloneToStack(_BaseFormula, null);
				wzdFormulaWizard.SelectedPage = FinishPageDescriptionAndUnits;
			}
		}

		/// <summary>
		/// Builds "GetFromClosest" with operand 0 set to a lookup of the attribute named in
		/// cboFeature on the layer named in cboLayer.
		/// </summary>
		private void AttributeGetFeatureValue_MakeFormula()
		{
			_MyFormula = Engine.CreateOperator("GetFromClosest");
			_MyFormula.SetOperand(0, MakeAttributeLookup(cboLayer.Text, cboFeature.Text)); 
			_Formula.SetOperand(_iArgNum, _MyFormula);
			InProgress(_BaseFormula);
		}

		private void cboFeature_SelectedIndexChanged(object sender, System.EventArgs e)
		{
			if (_bLoaded) AttributeGetFeatureValue_MakeFormula();
		}
	}
}
