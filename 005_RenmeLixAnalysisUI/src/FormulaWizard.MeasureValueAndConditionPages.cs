/*
 * Handles the wizard pages that pick a value or a condition for one operand of a formula being
 * built. These cover grid statistics, table lookups, shape measures, proximity and overlap,
 * calculations, typed or looked-up values, and the If/Then steps of a conditional. The pages share
 * a cycle: a Show method sets up controls and restores saved state, and a MakeFormula method turns
 * the controls into an operator tree, writes it into slot _iArgNum of _Formula and hands the root
 * _BaseFormula to InProgress. Change handlers repeat that build while _bLoaded is set. Next saves
 * state, builds, pushes a copy with CloneToStack and picks the following page; Back pops _Stack
 * and returns to _PrevPage.
 */
using System;
using System.ComponentModel;
using System.Data.OleDb;
using System.Windows.Forms;
using ActiproSoftware.Wizard;
using RenmeLix.AnalysisUI;
using RenmeLix.Analysis;
using RenmeLix.ExcelUtil;
using RenmeLix.License;
using RenmeLix.TemplateUtil;
using RenmeLix.Utility;
using ESRI.ArcGIS.Geodatabase;
using Microsoft.VisualBasic;

namespace RenmeLix.AnalysisUI {
	public partial class FormulaWizard : Form {
		/// <summary>
		/// Setting Cancel stops the wizard control's default page change, so the page assigned to
		/// SelectedPage is the one shown. Every Back and Next handler here follows this pattern;
		/// Back handlers pop the top of _Stack before returning to _PrevPage.
		/// </summary>
		private void AttribGetFromGrid_BackButtonClick(object sender, WizardPageCancelEventArgs e)
		{
			e.Cancel = true;
			_Stack.Pop();
			wzdFormulaWizard.SelectedPage = _PrevPage;
		}

		/// <summary>
		/// The grid page has no IIf check: it always pushes its copy with a null second argument
		/// and goes to the finish page.
		/// </summary>
		private void AttribGetFromGrid_NextButtonClick(object sender, WizardPageCancelEventArgs e)
		{
			e.Cancel = true;
			SavePageState(AttribGetFromGrid);
			AttribGetFromGrid_MakeFormula();
			CloneToStack(_BaseFormula, null);
			wzdFormulaWizard.SelectedPage = FinishPageDescriptionAndUnits;
		}

		/// <summary>
		/// The checked radio picks the grid operator. Only GridOverlap takes operand 1, the value
		/// to compare, and only when the combo text is numeric: "12.5" becomes the double 12.5,
		/// while "abc" leaves operand 1 unset.
		/// </summary>
		private void AttribGetFromGrid_MakeFormula()
		{
			if (rdoGridMax.Checked) {
				_MyFormula = Engine.CreateOperator("GridMax");
			}
			else if (rdoGridMean.Checked) {
				_MyFormula = Engine.CreateOperator("GridMean");
			}
			else if (rdoGridMin.Checked) {
				_MyFormula = Engine.CreateOperator("GridMin");
			}
			else if (rdoGridMost.Checked) {
				_MyFormula = Engine.CreateOperator("GridMost");
			}
			else if (rdoGridOverlap.Checked) {
				_MyFormula = Engine.CreateOperator("GridOverlap");
				if (Microsoft.VisualBasic.Information.IsNumeric(cboGridValue.Text)) {
					_MyFormula.SetOperand(1, MakeVariable(Convert.ToDouble(cboGridValue.Text)));
				}
			}

			// The layer operand is set after the if chain so it applies to whichever operator was
			// chosen.
			_MyFormula.SetOperand(0, MakeLayerLookup(cboGridLayer.Text));
			// Writing into slot _iArgNum of _Formula is what places this page's result inside the
			// larger tree; InProgress then receives the whole root rather than this piece.
			_Formula.SetOperand(_iArgNum, _MyFormula);
			InProgress(_BaseFormula);
		}

		/// <summary>
		/// The value combo only matters for the overlap statistic, so it is enabled only then. The
		/// _bLoaded test keeps control changes made while the page is being set up from rebuilding
		/// the formula.
		/// </summary>
		private void rdoGrid_CheckedChanged(object sender, EventArgs e)
		{
			if (rdoGridOverlap.Checked) {
				cboGridValue.Enabled = true;
			}
			else {
				cboGridValue.Enabled = false;
			}

			if (_bLoaded) {
				AttribGetFromGrid_MakeFormula();
			}
		}

		private void AttributeLookupTable_BackButtonClick(object sender, WizardPageCancelEventArgs e)
		{
			e.Cancel = true;
			_Stack.Pop();
			wzdFormulaWizard.SelectedPage = _PrevPage;
		}

		/// <summary>
		/// After the lookup is built, an enclosing IIf decides the next page. Inside one, the copy
		/// is pushed with position f.Operands.Count, one past its last operand (an IIf holding 3
		/// operands gives 3), and the If/Then summary follows. Otherwise the finish page follows.
		/// </summary>
		private void AttributeLookupTable_NextButtonClick(object sender, WizardPageCancelEventArgs e)
		{
			e.Cancel = true;
			SavePageState(AttributeLookupTable);
			AttributeLookupTable_MakeFormula();
			if (IsInIIf(_Formula)) {
                ICVFormula f = GetIIf(_Formula);
                CloneToStack(_BaseFormula, f, f.Operands.Count);
                wzdFormulaWizard.SelectedPage = AttribCondIfThenSummary;
            }
			else {
				CloneToStack(_BaseFormula, null);
				wzdFormulaWizard.SelectedPage = FinishPageDescriptionAndUnits;
            }
		}

        /// <summary>
        /// Builds Get(table column lookup, Where(where text)). The where text is stored as a plain
        /// variable, unlike the If page, which runs its text through _Parser.
        /// </summary>
        private void AttributeLookupTable_MakeFormula()
        {
            _MyFormula = Engine.CreateOperator("Get");
            _MyFormula.SetOperand(0, MakeAttributeLookup(cboSelectLookupTable.Text, cboSelectColumn.Text));
            _MyFormula.SetOperand(1, Engine.CreateOperator("Where"));
            _MyFormula.GetOperand(1).SetOperand(0, Engine.CreateVariable(grdTableWhere.WhereString));
            _Formula.SetOperand(_iArgNum, _MyFormula);
            InProgress(_BaseFormula);
        }

		/// <summary>
		/// The group caption takes the chosen column name before the _bLoaded test, so it updates
		/// even during setup.
		/// </summary>
		private void cboSelectColumn_SelectedIndexChanged(object sender, EventArgs e)
		{
			grpSelectValuesToGet.Text = CVResourceLoader.CreateString("str_wzd_grpSelectValuesToGet",
				new string[]{cboSelectColumn.Text});
			if (_bLoaded) {
				AttributeLookupTable_MakeFormula();
			}
		}
		
		/// <summary>
		/// Any edit to the where grid rebuilds the lookup once the page is loaded.
		/// </summary>
		private void grdTableWhere_WhereStringChanged(object sender, EventArgs e)
		{
			if (_bLoaded) {
				AttributeLookupTable_MakeFormula();
			}
		}

		private void AttributeMeasureSize_BackButtonClick(object sender, WizardPageCancelEventArgs e)
		{
			e.Cancel = true;
			_Stack.Pop();
			wzdFormulaWizard.SelectedPage = _PrevPage;
		}

		private void AttributeMeasureSize_NextButtonClick(object sender, WizardPageCancelEventArgs e)
		{
			e.Cancel = true;
			SavePageState(AttributeMeasureSize);
			AttributeMeasureSize_MakeFormula();
			if (IsInIIf(_Formula)) {
                ICVFormula f = GetIIf(_Formula);
                CloneToStack(_BaseFormula, f, f.Operands.Count);
                wzdFormulaWizard.SelectedPage = AttribCondIfThenSummary;
			}
			else {
				CloneToStack(_BaseFormula, null);
				wzdFormulaWizard.SelectedPage = FinishPageDescriptionAndUnits;
            }
		}

        /// <summary>
        /// Enables only the measures that fit the layer's geometry. Polygons allow area and
        /// perimeter; polylines allow only length, which is also checked so a disabled choice is
        /// not left selected. Other geometry types leave the buttons as they were. Saved state
        /// loads after these rules, then the formula is built.
        /// </summary>
        private void AttributeMeasureSize_Show()
		{
			GetCurrentFrame();
			LoadStrings(AttributeMeasureSize);
			ICVLayer _Layer = this.Analysis.Layers[_sLayer];
			if (_Layer.SourceProps.GeometryType == ecv_GeometryType.Polygon) {
				rdoArea.Enabled = true;
				rdoPerimeter.Enabled = true;
				rdoLength.Enabled = false;
			}
			else if (_Layer.SourceProps.GeometryType == ecv_GeometryType.Polyline) {
				rdoArea.Enabled = false;
				rdoPerimeter.Enabled = false;
				rdoLength.Enabled = true;
				rdoLength.Checked = true;
			}
			LoadPageState(AttributeMeasureSize);
			AttributeMeasureSize_MakeFormula();
		}

		/// <summary>
		/// Each measure takes the layer's Shape attribute as operand 0. Perimeter and length both
		/// produce the Length operator; area produces Area.
		/// </summary>
		private void AttributeMeasureSize_MakeFormula()
		{
			if (rdoArea.Checked) {
				_MyFormula = Engine.CreateOperator("Area");
			}
			else if (rdoLength.Checked) {
				_MyFormula = Engine.CreateOperator("Length");
			}
			else if (rdoPerimeter.Checked) {
				_MyFormula = Engine.CreateOperator("Length");
			}

			_MyFormula.SetOperand(0, MakeLookupFormula("Attribute:Shape"));
			_Formula.SetOperand(_iArgNum, _MyFormula);
			InProgress(_BaseFormula);
		}

		private void rdoMeasureType_CheckedChanged(object sender, EventArgs e)
		{
			if (_bLoaded) {
				AttributeMeasureSize_MakeFormula();
			}
		}

		private void AttribMeasureProximityOverlap_BackButtonClick(object sender, WizardPageCancelEventArgs e)
		{
			e.Cancel = true;
			_Stack.Pop();
			wzdFormulaWizard.SelectedPage = _PrevPage;
		}

		private void AttribMeasureProximityOverlap_NextButtonClick(object sender, WizardPageCancelEventArgs e)
		{
			e.Cancel = true;
			SavePageState(AttribMeasureProximityOverlap);
			AttribMeasureProximityOverlap_MakeFormula();
			if (IsInIIf(_Formula)) {
                ICVFormula f = GetIIf(_Formula);
                CloneToStack(_BaseFormula, f, f.Operands.Count);
                wzdFormulaWizard.SelectedPage = AttribCondIfThenSummary;
			}
			else {
				CloneToStack(_BaseFormula, null);
				wzdFormulaWizard.SelectedPage = FinishPageDescriptionAndUnits;
            }
		}

		/// <summary>
		/// Builds MinDistance, OverlapArea or AngleTo against the chosen layer. The Where operand
		/// holding the grid's where text is added only when measuring selected features, so with
		/// all features the operator has just operand 0.
		/// </summary>
		private void AttribMeasureProximityOverlap_MakeFormula()
		{
			if (rdoStraightDistance.Checked) {
				_MyFormula = Engine.CreateOperator("MinDistance");
			}
			else if (rdoOverlap.Checked) {
				_MyFormula = Engine.CreateOperator("OverlapArea");
			}
			else if (rdoAngleTo.Checked) {
				_MyFormula = Engine.CreateOperator("AngleTo");
			}

			_MyFormula.SetOperand(0, MakeLayerLookup(cboLayerForMeasurement.Text));
			if (rdoMeasureSelectedFeatures.Checked) {
				_MyFormula.SetOperand(1, Engine.CreateOperator("Where"));
				_MyFormula.GetOperand(1).SetOperand(0, Engine.CreateVariable(grdMeasureProxWhere.WhereString));
			}
			_Formula.SetOperand(_iArgNum, _MyFormula);
			InProgress(_BaseFormula);
		}

		/// <summary>
		/// Serves the three measure radios and, as the sender test shows, the layer combo too.
		/// Labels are reloaded from resources for the checked measure with the layer name filled
		/// in. The where grid is pointed at a new layer only when the combo raised the event.
		/// </summary>
		private void rdoStraightDistance_CheckedChanged(object sender, EventArgs e)
		{
			if (rdoStraightDistance.Checked) {
				lblSelectLayerForMeasurement.Text = CVResourceLoader.LoadString("str_wzd_lblSelectLayerForMeasurement");
				rdoMeasureAllFeatures.Text = CVResourceLoader.CreateString("str_wzd_rdoMeasureAllFeatures", new string[]{cboLayerForMeasurement.Text});
				rdoMeasureSelectedFeatures.Text = CVResourceLoader.CreateString("str_wzd_rdoMeasureSelectedFeatures", new string[]{cboLayerForMeasurement.Text});
				grpMeasurementWhereClause.Text = CVResourceLoader.LoadString("str_wzd_grpMeasurementWhereClause");
			}
			else if (rdoOverlap.Checked) {
				lblSelectLayerForMeasurement.Text = CVResourceLoader.LoadString("str_wzd_lblSelectLayerForMeasurement2");
				rdoMeasureAllFeatures.Text = CVResourceLoader.CreateString("str_wzd_rdoMeasureAllFeatures2", new string[]{cboLayerForMeasurement.Text});
				rdoMeasureSelectedFeatures.Text = CVResourceLoader.CreateString("str_wzd_rdoMeasureSelectedFeatures2", new string[]{cboLayerForMeasurement.Text});
				grpMeasurementWhereClause.Text = CVResourceLoader.LoadString("str_wzd_grpMeasurementWhereClause2");
			}
			else if (rdoAngleTo.Checked) {
				lblSelectLayerForMeasurement.Text = CVResourceLoader.LoadString("str_wzd_lblSelectLayerForMeasurement3");
				rdoMeasureAllFeatures.Text = CVResourceLoader.CreateString("str_wzd_rdoMeasureAllFeatures3", new string[]{cboLayerForMeasurement.Text});
				rdoMeasureSelectedFeatures.Text = CVResourceLoader.CreateString("str_wzd_rdoMeasureSelectedFeatures3", new string[]{cboLayerForMeasurement.Text});
				grpMeasurementWhereClause.Text = CVResourceLoader.LoadString("str_wzd_grpMeasurementWhereClause3");
			}

			if (sender == cboLayerForMeasurement) {
				grdMeasureProxWhere.LayerName = cboLayerForMeasurement.Text;
			}

			if (_bLoaded) {
				AttribMeasureProximityOverlap_MakeFormula();
			}
		}

		/// <summary>
		/// The where clause group is active only when measuring selected features, matching the
		/// Where operand that MakeFormula adds only in that case.
		/// </summary>
		private void rdoMeasureAllFeatures_CheckedChanged(object sender, EventArgs e)
		{
			if (rdoMeasureAllFeatures.Checked) {
				grpMeasurementWhereClause.Enabled = false;
			}
			else {
				grpMeasurementWhereClause.Enabled = true;
			}

			if (_bLoaded) {
				AttribMeasureProximityOverlap_MakeFormula();
			}
		}

		private void grdMeasureProxWhere_WhereStringChanged(object sender, EventArgs e)
		{
			if (_bLoaded) {
				AttribMeasureProximityOverlap_MakeFormula();
			}
		}

		private void AttribCalculation_BackButtonClick(object sender, WizardPageCancelEventArgs e)
		{
			e.Cancel = true;
			_Stack.Pop();
			wzdFormulaWizard.SelectedPage = _PrevPage;
		}

		private void AttribCalculation_NextButtonClick(object sender, WizardPageCancelEventArgs e)
		{
			e.Cancel = true;
			SavePageState(AttribCalculation);
			AttribCalculation_MakeFormula();
			if (IsInIIf(_Formula)) {
                ICVFormula f = GetIIf(_Formula);
                CloneToStack(_BaseFormula, f, f.Operands.Count);
                wzdFormulaWizard.SelectedPage = AttribCondIfThenSummary;
			}
			else {
				CloneToStack(_BaseFormula, null);
				wzdFormulaWizard.SelectedPage = FinishPageDescriptionAndUnits;
            }
		}

		/// <summary>
		/// Clears _bLoaded while the grid is reset to two empty rows and saved state loads, so
		/// CalculationChanged events raised by that setup do not rebuild. The formula is built once
		/// at the end, after _bLoaded is set again.
		/// </summary>
		private void AttribCalculation_Show()
		{
			GetCurrentFrame();
			LoadStrings(AttribCalculation);
			_bLoaded = false;
			grdAttribCalculation.LayerName = _sLayer;
			grdAttribCalculation.ClearRows();
			grdAttribCalculation.NewRow();
			grdAttribCalculation.NewRow();
			LoadPageState(AttribCalculation);
			_bLoaded = true;
			AttribCalculation_MakeFormula();
		}

		/// <summary>
		/// The grid's calculation text becomes a single variable operand rather than a parsed tree.
		/// </summary>
		private void AttribCalculation_MakeFormula()
		{
			_MyFormula = Engine.CreateVariable(grdAttribCalculation.Calculation);
			_Formula.SetOperand(_iArgNum, _MyFormula);
			InProgress(_BaseFormula);
		}
		
		private void grdAttribCalculation_CalculationChanged(object sender, EventArgs e)
		{
			if (_bLoaded) {
				AttribCalculation_MakeFormula();
			}
		}

		private void SelectValue_BackButtonClick(object sender, WizardPageCancelEventArgs e)
		{
			e.Cancel = true;
			_Stack.Pop();
			wzdFormulaWizard.SelectedPage = _PrevPage;
		}

		/// <summary>
		/// Builds the value before saving state, the reverse of the other Next handlers. Without a
		/// layer (_sLayer null), the next page is the formula preview; otherwise the IIf check
		/// picks the summary or the finish page as elsewhere.
		/// </summary>
		private void SelectValue_NextButtonClick(object sender, WizardPageCancelEventArgs e)
		{
			e.Cancel = true;
			SelectValue_MakeFormula();
			SavePageState(SelectValue);
			if (_sLayer == null) {
				// if not within a layer context...
				// it really doesn't matter what we push on to the stack.  when you cancel back to the last page, 
				// it will return null anyway (since _Formula will be null.
				// in this case, we might as well push a null on the stack, so that if the user
				// decides not to cancel, they won't return to this page.
				CloneToStack(_BaseFormula, null);
				wzdFormulaWizard.SelectedPage = FormulaPreviewAndAddToFormula;
			}
			else if (IsInIIf(_Formula)) {
                ICVFormula f = GetIIf(_Formula);
                CloneToStack(_BaseFormula, f, f.Operands.Count);
                wzdFormulaWizard.SelectedPage = AttribCondIfThenSummary;
			}
			else {
				CloneToStack(_BaseFormula, null);
				wzdFormulaWizard.SelectedPage = FinishPageDescriptionAndUnits;
            }
		}

		/// <summary>
		/// Fills the three lists and sets a default entry text for the attribute type. It then
		/// walks a fallback chain so a disabled option is not left checked: no assumptions moves
		/// the choice to indicator, no indicators to conversion, and Boolean or String attributes
		/// to a typed value. For example, a Boolean attribute with empty assumption and indicator
		/// lists, starting on assumption, ends on the typed-value option.
		/// </summary>
		private void SelectValue_Show()
		{
			GetCurrentFrame();
			LoadStrings(SelectValue);
			_bLoaded = false;

			if (_sLayer == null) {
				// we're not within a layer, so we can't ask about attributes 
				AddAssumptions(cboSelectAssumption);
				SelectValue.PageDescription = CVResourceLoader.LoadString("str_wzd_desc_SelectValueI");
			}
			else {
				AddAssumptions(cboSelectAssumption, _AttributeType);
			}

			AddIndicators(cboSelectIndicator);
			AddConversions(cboSelectConversionFrom);

			// "0" and the localised yes are defaults that MakeFormula reads back as the number 0
			// and as true.
			if (_AttributeType == ecv_DataType.Number) {
				txtEnterValue.Text = "0";
			}
			else if (_AttributeType == ecv_DataType.Boolean) {
				txtEnterValue.Text = CVResourceLoader.LoadString("str_yes");
			}

			if (cboSelectAssumption.Items.Count == 0) {
				rdoCurrentAssumptionValue.Enabled = false;
				if (rdoCurrentAssumptionValue.Checked) {
					rdoCurrentIndicatorValue.Checked = true;
				}
			}
			else {
				rdoCurrentAssumptionValue.Enabled = true;
			}

			if (cboSelectIndicator.Items.Count == 0) {
				rdoCurrentIndicatorValue.Enabled = false;
				if (rdoCurrentIndicatorValue.Checked) {
					rdoConversionFactor.Checked = true;
				}
			}
			else {
				rdoCurrentIndicatorValue.Enabled = true;
			}

			// Boolean and String attributes cannot use a conversion factor on this page, so that
			// option is turned off for them.
			if (_AttributeType == ecv_DataType.Boolean | _AttributeType == ecv_DataType.String) {
				rdoConversionFactor.Enabled = false;
				if (rdoConversionFactor.Checked) {
					rdoEnterSpecificValue.Checked = true;
				}
			}

			LoadPageState(SelectValue);
			_bLoaded = true;
			SelectValue_MakeFormula();
		}

		/// <summary>
		/// Picks the value source from the checked radio. Typed text is read by context: with no
		/// layer, numeric text becomes a double ("12" gives 12.0) and other text stays a string;
		/// with a layer, the attribute type decides the conversion.
		/// </summary>
		private void SelectValue_MakeFormula()
		{
			if (rdoCurrentAssumptionValue.Checked) {
				_MyFormula = MakeAssumptionLookup(cboSelectAssumption.Text);
			}
			else if (rdoCurrentIndicatorValue.Checked) {
				_MyFormula = MakeIndicatorLookup(cboSelectIndicator.Text);
			}
			else if (rdoConversionFactor.Checked) {
				_MyFormula = MakeConversionLookup(cboSelectConversionFrom.Text, cboSelectConversionTo.Text);
			}
			else if (rdoEnterSpecificValue.Checked) {
				if (_sLayer == null) {
					if (Microsoft.VisualBasic.Information.IsNumeric(txtEnterValue.Text)) {
						_MyFormula = MakeVariable(Convert.ToDouble(txtEnterValue.Text));
					}
					else {
						_MyFormula = MakeVariable(txtEnterValue.Text);
					}
				}
				else if (_AttributeType == ecv_DataType.Boolean) {
					// Convert.ToBoolean accepts only "True" or "False", ignoring case, and throws
					// a FormatException for other text such as the localised yes the box opens
					// on. Such text is true when it is that yes, else false.
					try {
						_MyFormula = MakeVariable(Convert.ToBoolean(txtEnterValue.Text));
					}
					catch {
						_MyFormula = MakeVariable(string.Compare(txtEnterValue.Text, CVResourceLoader.LoadString("str_yes"), true) == 0);
					}
				}
				else if (_AttributeType == ecv_DataType.Number) {
					// Text that is no number, such as an emptied box, becomes 0.
					try {
						_MyFormula = MakeVariable(Convert.ToDouble(txtEnterValue.Text));
					}
					catch {
						_MyFormula = MakeVariable(0.0);
					}
				}
				else if (_AttributeType == ecv_DataType.String) {
					_MyFormula = MakeVariable(txtEnterValue.Text);
				}
			}
			_Formula.SetOperand(_iArgNum, _MyFormula);
			InProgress(_BaseFormula);
		}

		/// <summary>
		/// The target list is refilled from the chosen source unit before the _bLoaded test, so the
		/// To list follows From even during setup.
		/// </summary>
		private void cboSelectConversionFrom_SelectedIndexChanged(object sender, EventArgs e)
		{
			AddConversions(cboSelectConversionTo, cboSelectConversionFrom.Text);
			if (_bLoaded) {
				SelectValue_MakeFormula();
			}
		}

		private void cboSelectConversionTo_SelectedIndexChanged(object sender, EventArgs e)
		{
			if (_bLoaded) {
				SelectValue_MakeFormula();
			}
		}

		private void cboSelectAssumption_SelectedIndexChanged(object sender, EventArgs e)
		{
			if (_bLoaded) {
				SelectValue_MakeFormula();
			}
		}

		private void cboSelectIndicator_SelectedIndexChanged(object sender, EventArgs e)
		{
			if (_bLoaded) {
				SelectValue_MakeFormula();
			}
		}

		private void txtEnterValue_TextChanged(object sender, EventArgs e)
		{
			if (_bLoaded) {
				SelectValue_MakeFormula();
			}
		}

		/// <summary>
		/// Disables every input, then enables only the one belonging to the checked source, so at
		/// most one input is live at a time.
		/// </summary>
		private void rdoCurrentAssumptionValue_CheckedChanged(object sender, EventArgs e)
		{
			cboSelectAssumption.Enabled = false;
			cboSelectIndicator.Enabled = false;
			cboSelectConversionFrom.Enabled = false;
			cboSelectConversionTo.Enabled = false;
			txtEnterValue.Enabled = false;

			if (rdoCurrentAssumptionValue.Checked) {
				cboSelectAssumption.Enabled = true;
			}
			else if (rdoCurrentIndicatorValue.Checked) {
				cboSelectIndicator.Enabled = true;
			}
			else if (rdoConversionFactor.Checked) {
				cboSelectConversionFrom.Enabled = true;
				cboSelectConversionTo.Enabled = true;
			}
			else if (rdoEnterSpecificValue.Checked) {
				txtEnterValue.Enabled = true;
			}

			if (_bLoaded) {
				SelectValue_MakeFormula();
			}
		}

		private void btnNewAssumption_Click(object sender, EventArgs e)
		{
			AssumptionsGrid.NewAssumption(_FormsMgr);
		}

		/// <summary>
		/// A newly added assumption is appended, selected and made choosable. This lets an
		/// assumption created with the button be picked even when the list was empty when the page
		/// was shown.
		/// </summary>
		private void _Analysis_ComponentAdded(object sender, ComponentEventArgs e)
		{
			if (e.ComponentType == ecv_ComponentType.Assumption) {
				cboSelectAssumption.Items.Add(e.Component.Name);
				cboSelectAssumption.Text = e.Component.Name;
				rdoCurrentAssumptionValue.Enabled = true;
			}
		}

		private void AttribCondCreateIf_BackButtonClick(object sender, WizardPageCancelEventArgs e)
		{
			e.Cancel = true;
			_Stack.Pop();
			wzdFormulaWizard.SelectedPage = _PrevPage;
		}

		/// <summary>
		/// The Then page reads the If node from slot _iArgNum - 1. Pushing _iArgNum + 1 here
		/// therefore puts the Then node right after it: an If at slot 2 gets its Then at slot 3.
		/// </summary>
		private void AttribCondCreateIf_NextButtonClick(object sender, WizardPageCancelEventArgs e)
		{
			e.Cancel = true;
			SavePageState(AttribCondCreateIf);
			AttribCondCreateIf_MakeFormula();
			CloneToStack(_BaseFormula, _Formula, _iArgNum + 1);
			wzdFormulaWizard.SelectedPage = AttribCondCreateThen;
		}

		/// <summary>
		/// Points the condition grid at the current element and layer, and seeds one empty
		/// condition when the grid has none.
		/// </summary>
		private void AttribCondCreateIf_Show()
		{
			GetCurrentFrame();
			LoadStrings(AttribCondCreateIf);

			grdCreateIfWhere.HostAttributeName = _sElement;
			grdCreateIfWhere.LayerName = _sLayer;
			grdCreateIfWhere.HostLayerName = _sLayer;

			if (grdCreateIfWhere.Count == 0) {
				grdCreateIfWhere.NewCondition();
			}

			LoadPageState(AttribCondCreateIf);
			AttribCondCreateIf_MakeFormula();
		}

		/// <summary>
		/// The condition text is parsed by _Parser into a tree that becomes operand 0 of If, unlike
		/// the table lookup's where text, which stays a variable.
		/// </summary>
		private void AttribCondCreateIf_MakeFormula()
		{
			_MyFormula = Engine.CreateOperator("If");
			_MyFormula.SetOperand(0, _Parser.Parse(grdCreateIfWhere.WhereString));
			_Formula.SetOperand(_iArgNum, _MyFormula);
			InProgress(_BaseFormula);
		}

		private void grdCreateIfWhere_WhereStringChanged(object sender, EventArgs e)
		{
			if (_bLoaded) {
				AttribCondCreateIf_MakeFormula();
			}
		}

		private void AttribCondCreateThen_BackButtonClick(object sender, WizardPageCancelEventArgs e)
		{
			e.Cancel = true;
			_Stack.Pop();
			wzdFormulaWizard.SelectedPage = _PrevPage;
		}

		/// <summary>
		/// The placeholder value chosen for the preview is cleared from the Then node before it is
		/// pushed. The checked radio then picks the page that supplies the value; both prompt
		/// choices lead to the yes/no page for Boolean attributes.
		/// </summary>
		private void AttribCondCreateThen_NextButtonClick(object sender, WizardPageCancelEventArgs e)
		{
			e.Cancel = true;
			SavePageState(AttribCondCreateThen);
			AttribCondCreateThen_MakeFormula();
			_MyFormula.SetOperand(0, null);
			CloneToStack(_BaseFormula, _MyFormula);

			if (rdoMeasureSize.Checked) {
				wzdFormulaWizard.SelectedPage = AttributeMeasureSize;
			}
			else if (rdoMeasureProx.Checked) {
				wzdFormulaWizard.SelectedPage = AttribMeasureProximityOverlap;
			}
			else if (rdoCalculateValue.Checked) {
				wzdFormulaWizard.SelectedPage = AttribCalculation;
			}
            else if (rdoGetValue.Checked)
            {
                wzdFormulaWizard.SelectedPage = AttributeGetFeatureValue;
            }
			else if (rdoTableLookup.Checked) {
				wzdFormulaWizard.SelectedPage = AttributeLookupTable;
			}
			else if (rdoAssignSpecificValue.Checked) {
				wzdFormulaWizard.SelectedPage = SelectValue;
			}
			else if (rdoPromptWithList.Checked) {
				if (_AttributeType == ecv_DataType.Boolean) {
					wzdFormulaWizard.SelectedPage = AttribCreateYesNoPrompt;
                }
				else {
					wzdFormulaWizard.SelectedPage = AttribCreatePromptForList;
				}
			}
			else if (rdoPromptToEnterValue.Checked) {
				if (_AttributeType == ecv_DataType.Boolean) {
					wzdFormulaWizard.SelectedPage = AttribCreateYesNoPrompt;
				}
				else {
					wzdFormulaWizard.SelectedPage = AttribCreatePromptForTextEntry;
				}
			}
			else if (rdoGetNumericFromGrid.Checked) {
				wzdFormulaWizard.SelectedPage = AttribGetFromGrid;
			}
		}

		/// <summary>
		/// Enables every source, then narrows the set. No grid layers disables grid values. Point
		/// or null geometry disables size and moves the choice to proximity. String and Boolean
		/// attributes disable the numeric sources and select getting a value, and Boolean also
		/// loses typed prompts.
		/// </summary>
		private void AttribCondCreateThen_Show()
		{
			GetCurrentFrame();
			LoadStrings(AttribCondCreateThen);
			_bLoaded = false;
			rdoMeasureSize.Enabled = true;
			rdoMeasureProx.Enabled = true;
			rdoCalculateValue.Enabled = true;
			rdoGetNumericFromGrid.Enabled = true;
            rdoGetValue.Enabled = true;
			rdoTableLookup.Enabled = true;
			rdoAssignSpecificValue.Enabled = true;
			rdoPromptToEnterValue.Enabled = true;
			rdoPromptWithList.Enabled = true;

			if (!GUIHelper.GridLayersExist(this.Analysis)) {
				rdoGetNumericFromGrid.Enabled = false;
			}

            ICVLayer _Layer = this.Analysis.Layers[_sLayer];
            if (_Layer.SourceProps.GeometryType == ecv_GeometryType.Point
                | _Layer.SourceProps.GeometryType == ecv_GeometryType.Null) {
                rdoMeasureSize.Enabled = false;
                if (rdoMeasureSize.Checked) {
                    rdoMeasureProx.Checked = true;
                }
            }
            else {
                rdoMeasureSize.Enabled = true;
            }
            if (_AttributeType == ecv_DataType.String) {
                rdoMeasureSize.Enabled = false;
                rdoMeasureProx.Enabled = false;
                rdoCalculateValue.Enabled = false;
                rdoGetNumericFromGrid.Enabled = false;
                rdoGetValue.Checked = true;
            }
            else if (_AttributeType == ecv_DataType.Boolean) {
                rdoMeasureSize.Enabled = false;
                rdoMeasureProx.Enabled = false;
                rdoCalculateValue.Enabled = false;
                rdoPromptToEnterValue.Enabled = false;
                rdoGetNumericFromGrid.Enabled = false;
                rdoGetValue.Checked = true;
            }

			if (_bPrompt || this.Analysis.FormulaEngine.IsUserInput(_BaseFormula)) {
                // formula is already a prompt or the then statement is already a prompt (though we don't know if 
                // it's a prompt with a list or a prompt to enter a value.
				rdoMeasureSize.Enabled = false;
				rdoMeasureProx.Enabled = false;
				rdoCalculateValue.Enabled = false;
				rdoGetNumericFromGrid.Enabled = false;
				rdoGetValue.Enabled = false;
				rdoTableLookup.Enabled = false;
				rdoAssignSpecificValue.Enabled = false;
                if (_bPrompt) {
                    // current formula is a prompt (list or value)
                    if (_bPromptList) {
                        rdoPromptWithList.Checked = true;
                        rdoPromptToEnterValue.Enabled = false;
                    }
                    else {
                        rdoPromptToEnterValue.Checked = true;
                        rdoPromptWithList.Enabled = false;
                    }
                }
                else {
                    // current formula is a user input
                    rdoPromptWithList.Checked = true;
                }
			}

			LoadPageState(AttribCondCreateThen);
			_bLoaded = true;

			// Shows the condition being answered. In an IfThenElse the condition sits directly at
			// slot _iArgNum - 1; otherwise that slot holds the If node built by
			// AttribCondCreateIf_MakeFormula, whose operand 0 is the condition.
			if (_Formula.OperatorName == "IfThenElse") {
				txtIfSummary.Text = _Formula.GetOperand(_iArgNum - 1).EnglishString;
			}
			else {
				txtIfSummary.Text = _Formula.GetOperand(_iArgNum - 1).GetOperand(0).EnglishString;
			}
			AttribCondCreateThen_MakeFormula();
		}

		/// <summary>
		/// Wraps a placeholder in a Then node so the preview reflects the chosen source. Sources
		/// whose value is built on a later page get Empty. The others get their own operator:
		/// GetFromClosest, Get, UserInputB for Boolean prompts, and UserChoice for other prompts.
		/// </summary>
		private void AttribCondCreateThen_MakeFormula()
		{
			ICVFormula _ThenFormula = null;
			_MyFormula = Engine.CreateOperator("Then");

			if (rdoMeasureSize.Checked) {
				_ThenFormula = Engine.CreateOperator("Empty");
			}
			else if (rdoMeasureProx.Checked) {
				_ThenFormula = Engine.CreateOperator("Empty");
			}
			else if (rdoCalculateValue.Checked) {
				_ThenFormula = Engine.CreateOperator("Empty");
			}
			else if (rdoGetValue.Checked) {
				_ThenFormula = Engine.CreateOperator("GetFromClosest");
			}
			else if (rdoTableLookup.Checked) {
				_ThenFormula = Engine.CreateOperator("Get");
			}
			else if (rdoAssignSpecificValue.Checked) {
				_ThenFormula = Engine.CreateOperator("Empty");
			}
			else if (rdoPromptWithList.Checked) {
				if (_AttributeType == ecv_DataType.Boolean) {
					_ThenFormula = Engine.CreateOperator("UserInputB");
				}
				else {
					_ThenFormula = Engine.CreateOperator("UserChoice");
				}
			}
			else if (rdoPromptToEnterValue.Checked) {
				if (_AttributeType == ecv_DataType.Boolean) {
					_ThenFormula = Engine.CreateOperator("UserInputB");
				}
				else {
					_ThenFormula = Engine.CreateOperator("UserChoice");
				}
			}
			else if (rdoGetNumericFromGrid.Checked) {
				_ThenFormula = Engine.CreateOperator("Empty");
			}
			_MyFormula.SetOperand(0, _ThenFormula);
			_Formula.SetOperand(_iArgNum, _MyFormula);
			InProgress(_BaseFormula);
		}

		/// <summary>
		/// Rebuilds the Then placeholder when the chosen source changes after the page has loaded.
		/// </summary>
		private void rdoMeasureSize_CheckedChanged(object sender, EventArgs e)
		{
			if (_bLoaded) {
				AttribCondCreateThen_MakeFormula();
			}
		}

		private void AttribCondIfThenSummary_BackButtonClick(object sender, WizardPageCancelEventArgs e)
		{
			e.Cancel = true;
			_Stack.Pop();
			wzdFormulaWizard.SelectedPage = _PrevPage;
		}

		/// <summary>
		/// Clears slot _iArgNum before pushing a copy with that same position. Finishing then leads
		/// to the page for the case where no condition is met, while another If/Then returns to the
		/// condition page.
		/// </summary>
		private void AttribCondIfThenSummary_NextButtonClick(object sender, WizardPageCancelEventArgs e)
		{
			e.Cancel = true;
			SavePageState(AttribCondIfThenSummary);
			AttribCondIfThenSummary_MakeFormula();
			_Formula.SetOperand(_iArgNum, null);
			CloneToStack(_BaseFormula, _Formula, _iArgNum);

			if (rdoFinish.Checked) {
				wzdFormulaWizard.SelectedPage = AttribCondIfNoCondMet;
			}
			else if (rdoCreateAnotherIfThen.Checked) {
				wzdFormulaWizard.SelectedPage = AttribCondCreateIf;
			}
		}

		/// <summary>
		/// Finishing is the default choice, which saved state may then replace. The whole
		/// conditional built so far is shown in words from _Formula.
		/// </summary>
		private void AttribCondIfThenSummary_Show()
		{
			GetCurrentFrame();
			LoadStrings(AttribCondIfThenSummary);
			rdoFinish.Checked = true;
			LoadPageState(AttribCondIfThenSummary);
			txtIfThenSummary.Text = _Formula.EnglishString;
			AttribCondIfThenSummary_MakeFormula();
		}
	}
}
