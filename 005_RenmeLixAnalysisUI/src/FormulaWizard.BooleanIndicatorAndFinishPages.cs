/*
 * Builds a formula tree step by step as the user moves through wizard pages for Boolean
 * attributes, the else branch of a conditional, yes/no prompts, proximity tests, indicators, the
 * preview page and the finish page. Most pages follow one pattern: a _Show method sets up the
 * controls and restores saved state, a _MakeFormula method turns the checked option into an
 * operator, and InProgress is then given the root _BaseFormula. In most cases the operator is
 * written into operand slot _iArgNum of _Formula. Change handlers rebuild only while _bLoaded is
 * true. Next handlers cancel the wizard's own move, save page state, rebuild, record a frame with
 * CloneToStack and pick the next page by hand; Back handlers pop _Stack and return to _PrevPage.
 */
using System;
using System.Diagnostics;
using System.Drawing;
using System.ComponentModel;
using System.Windows.Forms;
using RenmeLix.Analysis;
using RenmeLix.Utility;
using ActiproSoftware.Wizard;
using RenmeLix.ExcelUtil;
using RenmeLix.BasicUI;

namespace RenmeLix.AnalysisUI
{
	/// <summary>
	/// Summary description for FormulaWizard.
	/// </summary>
	public partial class FormulaWizard : System.Windows.Forms.Form 
	{
        #region event handlers
        /// <summary>
        /// Puts a new Else operator into slot _iArgNum when the user chooses to finish, or a new If
        /// when another if-then is wanted. If neither radio is checked, whatever _MyFormula already
        /// held is put back into the slot.
        /// </summary>
        private void AttribCondIfThenSummary_MakeFormula()
        {
            if (rdoFinish.Checked)
            {
                _MyFormula = Engine.CreateOperator("Else");
            }
            else if (rdoCreateAnotherIfThen.Checked)
            {
                _MyFormula = Engine.CreateOperator("If");
            }
            _Formula.SetOperand(_iArgNum, _MyFormula);
            InProgress(_BaseFormula);
        }
    #endregion
        #region event handlers
		/// <summary>
		/// The _bLoaded check lets the page's setup code change radios without each change
		/// rebuilding the formula; the same guard recurs in the change handlers below.
		/// </summary>
		private void rdoCreateAnotherIfThen_CheckedChanged(object sender, System.EventArgs e)
		{
			if ( _bLoaded )
			{
				AttribCondIfThenSummary_MakeFormula();
			}
		}
		#endregion
		
        #region event handlers

        /// <summary>
        /// Cancelling stops the wizard from changing page by itself, so the target is chosen here;
        /// the top entry of _Stack is dropped before going back to _PrevPage.
        /// </summary>
        private void AttribCondIfNoCondMet_BackButtonClick( object sender, ActiproSoftware.Wizard.WizardPageCancelEventArgs e )
        {
            e.Cancel = true;
            _Stack.Pop();
            wzdFormulaWizard.SelectedPage = _PrevPage;
        }

        private void AttribCondIfNoCondMet_NextButtonClick(object sender, ActiproSoftware.Wizard.WizardPageCancelEventArgs e)
        {
            // Cancelled so the wizard does not advance by itself; the selected page is set
            // explicitly further down.
            e.Cancel = true;
            SavePageState(AttribCondIfNoCondMet);
            AttribCondIfNoCondMet_MakeFormula();
            // MakeFormula put a placeholder into operand 0 of the Else. That operand is cleared
            // before CloneToStack records the Else, which leaves the slot empty for the page
            // chosen below.
            _MyFormula.SetOperand(0, null);
            CloneToStack(_BaseFormula, _MyFormula);
            // Each radio maps to one follow-on page. For a Boolean attribute, both prompt radios
            // lead to the yes/no prompt page instead of the text-entry or list prompt page.
            if (rdoThenCalculate.Checked)
            {
                wzdFormulaWizard.SelectedPage = AttribCalculation;
            }
            else if (rdoThenGet.Checked)
            {
                wzdFormulaWizard.SelectedPage = AttributeGetFeatureValue;
            }
            else if (rdoThenGetFromGrid.Checked)
            {
                wzdFormulaWizard.SelectedPage = AttribGetFromGrid;
            }
            else if (rdoThenLookup.Checked)
            {
                wzdFormulaWizard.SelectedPage = AttributeLookupTable;
            }
            else if (rdoThenMeasureSize.Checked)
            {
                wzdFormulaWizard.SelectedPage = AttributeMeasureSize;
            }
            else if (rdoThenPromptForValue.Checked)
            {
                if (_AttributeType == ecv_DataType.Boolean)
                {
                    wzdFormulaWizard.SelectedPage = AttribCreateYesNoPrompt;
                }
                else
                {
                    wzdFormulaWizard.SelectedPage = AttribCreatePromptForTextEntry;
                }
            }
            else if (rdoThenPromptList.Checked)
            {
                if (_AttributeType == ecv_DataType.Boolean)
                {
                    wzdFormulaWizard.SelectedPage = AttribCreateYesNoPrompt;
                }
                else
                {
                    wzdFormulaWizard.SelectedPage = AttribCreatePromptForList;
                }
            }
            else if (rdoThenProximityOverlap.Checked)
            {
                wzdFormulaWizard.SelectedPage = AttribMeasureProximityOverlap;
            }
            else if (rdoThenSelectValue.Checked)
            {
                wzdFormulaWizard.SelectedPage = SelectValue;
            }
        }

        /// <summary>
        /// Enables every else-branch option first and then switches options off by context: no grid
        /// layers, polygon or polyline geometry, String or Boolean attribute type, and a user-input
        /// base formula. Radios are moved onto an enabled choice where needed.
        /// </summary>
        private void AttribCondIfNoCondMet_Show()
        {
            this.GetCurrentFrame();
            LoadStrings(AttribCondIfNoCondMet);
            // Cleared so the Checked and Enabled changes below do not trigger a rebuild through
            // the guarded change handlers.
            _bLoaded = false;
            rdoThenCalculate.Enabled = true;
            rdoThenGet.Enabled = true;
            rdoThenGetFromGrid.Enabled = true;
            rdoThenLookup.Enabled = true;
            rdoThenMeasureSize.Enabled = true;
            rdoThenProximityOverlap.Enabled = true;
            rdoThenSelectValue.Enabled = true;
            rdoThenPromptForValue.Enabled = true;
            rdoThenPromptList.Enabled = true;
            if ( !GUIHelper.GridLayersExist(this.Analysis) )
            {
                rdoThenGetFromGrid.Enabled = false;
            }
            // The layer is looked up by the name held in _sLayer, so that name must exist in the
            // analysis.
            ICVLayer layer = this.Analysis.Layers[_sLayer];
            if ( layer.SourceProps.GeometryType == ecv_GeometryType.Polygon || layer.SourceProps.GeometryType == ecv_GeometryType.Polyline )
            {
                rdoThenMeasureSize.Enabled = false;
                // Measure size was just disabled, so its selection moves to proximity overlap
                // rather than leaving a disabled option checked.
                if ( rdoThenMeasureSize.Checked )
                {
                    rdoThenProximityOverlap.Checked = true;
                }
            }
            else
            {
                rdoThenMeasureSize.Enabled = true;
            }
            // Example: for String, measure size, proximity, calculate and grid are turned off and
            // Get is selected. Boolean also turns off prompt-for-value, which leaves Get, lookup,
            // select value and prompt list. Number has no case here, so its options stay as set
            // above.
            switch (_AttributeType)
            {
                case ecv_DataType.String:
                    {
                        rdoThenMeasureSize.Enabled = false;
                        rdoThenProximityOverlap.Enabled = false;
                        rdoThenCalculate.Enabled = false;
                        rdoThenGetFromGrid.Enabled = false;
                        rdoThenGet.Checked = true;
                        break;
                    }
                case ecv_DataType.Boolean:
                    {
                        rdoThenMeasureSize.Enabled = false;
                        rdoThenProximityOverlap.Enabled = false;
                        rdoThenCalculate.Enabled = false;
                        rdoThenGetFromGrid.Enabled = false;
                        rdoThenPromptForValue.Enabled = false;
                        rdoThenGet.Checked = true;
                        break;
                    }
            }
            // When the base formula is a user input, only the prompt radios can remain usable.
            // With _bPrompt set, _bPromptList decides which prompt radio is checked and disables
            // the other. Without _bPrompt, the list prompt is checked and both prompt radios keep
            // the state they had.
            if (this.Analysis.FormulaEngine.IsUserInput(_BaseFormula))
            {
                rdoThenCalculate.Enabled = false;
                rdoThenGet.Enabled = false;
                rdoThenGetFromGrid.Enabled = false;
                rdoThenLookup.Enabled = false;
                rdoThenMeasureSize.Enabled = false;
                rdoThenProximityOverlap.Enabled = false;
                rdoThenSelectValue.Enabled = false;
                if (_bPrompt)
                {
                    if (_bPromptList)
                    {
                        rdoThenPromptList.Checked = true;
                        rdoThenPromptForValue.Enabled = false;
                    }
                    else
                    {
                        rdoThenPromptForValue.Checked = true;
                        rdoThenPromptList.Enabled = false;
                    }
                }
                else
                {
                    rdoThenPromptList.Checked = true;
                }
            }          
            // Applied after the defaults above, so whatever it restores takes precedence over
            // them.
            LoadPageState(AttribCondIfNoCondMet);
            txtIfThenSummaryFinish.Text = _Formula.EnglishString;
            _bLoaded = true;
            // _bLoaded is set first, then one rebuild makes the formula and the preview match the
            // final selection on the page.
            AttribCondIfNoCondMet_MakeFormula();
        }


        /// <summary>
        /// Always builds a fresh Else. Options whose value is defined on a later page get an Empty
        /// placeholder at operand 0. Get, lookup and the prompts get their operator directly; a
        /// Boolean attribute uses UserInputB for both prompt kinds. With no radio checked, temp
        /// stays null and the Else gets a null operand.
        /// </summary>
        private void AttribCondIfNoCondMet_MakeFormula()
        {
            ICVFormula temp = null;
            _MyFormula = Engine.CreateOperator("Else");
            if (rdoThenCalculate.Checked)
            {
                temp = Engine.CreateOperator("Empty");
            }
            else if (rdoThenGet.Checked)
            {
                temp = Engine.CreateOperator("GetFromClosest");
            }
            else if (rdoThenGetFromGrid.Checked)
            {
                temp = Engine.CreateOperator("Empty");
            }
            else if (rdoThenLookup.Checked)
            {
                temp = Engine.CreateOperator("Get");
            }
            else if (rdoThenMeasureSize.Checked)
            {
                temp = Engine.CreateOperator("Empty");
            }
            else if (rdoThenPromptForValue.Checked)
            {
                if (_AttributeType == ecv_DataType.Boolean)
                {
                    temp = Engine.CreateOperator("UserInputB");
                }
                else
                {
                    temp = Engine.CreateOperator("UserInput");
                }
            }
            else if ( rdoThenPromptList.Checked )
            {
                if ( _AttributeType == ecv_DataType.Boolean )
                {
                    temp = Engine.CreateOperator( "UserInputB" );
                }
                else
                {
                    temp = Engine.CreateOperator( "UserChoice" );
                }
            }
            else if (rdoThenProximityOverlap.Checked)
            {
                temp = Engine.CreateOperator("Empty");
            }
            else if (rdoThenSelectValue.Checked)
            {
                temp = Engine.CreateOperator("Empty");
            }
            _MyFormula.SetOperand(0, temp);
            // Overwrites whatever was in slot _iArgNum, so repeated rebuilds replace the branch
            // instead of stacking up Else nodes.
            _Formula.SetOperand(_iArgNum, _MyFormula);
            InProgress(_BaseFormula);
        }


		private void rdoIfThenFinish_CheckedChanged(object sender, System.EventArgs e)
		{
			if ( _bLoaded )
			{
				AttribCondIfNoCondMet_MakeFormula();
			}
		}
		#endregion
		
        #region event handlers

        /// <summary>
        /// Drops the top entry of _Stack and returns to _PrevPage instead of letting the wizard
        /// step back by itself.
        /// </summary>
        private void BooleanAttribute_BackButtonClick( object sender, ActiproSoftware.Wizard.WizardPageCancelEventArgs e )
        {
            e.Cancel = true;
            _Stack.Pop();
            wzdFormulaWizard.SelectedPage = _PrevPage;
        }

        /// <summary>
        /// For the non-conditional options, the slot is emptied and the frame records _Formula at
        /// _iArgNum, so the next page fills that same slot. For the conditional option, the frame
        /// records the new IfThenElse node instead.
        /// </summary>
        private void BooleanAttribute_NextButtonClick(object sender, ActiproSoftware.Wizard.WizardPageCancelEventArgs e)
        {
            e.Cancel = true;
            SavePageState(BooleanAttribute);
            BooleanAttribute_MakeFormula();
            if ( !rdoGetBooleanConditional.Checked )
            {
                _Formula.SetOperand(_iArgNum, null);
                CloneToStack(_BaseFormula, _Formula, _iArgNum);
            }
            else
            {
                CloneToStack(_BaseFormula, _MyFormula);
            }
            if (rdoBooleanUserPrompt.Checked)
            {
                wzdFormulaWizard.SelectedPage = AttribCreateYesNoPrompt;
            }
            else if (rdoProximity.Checked)
            {
                wzdFormulaWizard.SelectedPage = AttribTestForProximity;
            }
            else if (rdoGetBooleanValue.Checked)
            {
                wzdFormulaWizard.SelectedPage = AttributeGetFeatureValue;
            }
            else if (rdoBooleanLookupTable.Checked)
            {
                wzdFormulaWizard.SelectedPage = AttributeLookupTable;
            }
            else if (rdoGetBooleanConditional.Checked)
            {
                wzdFormulaWizard.SelectedPage = AttribCondCreateIf;
            }
        }

        /// <summary>
        /// Back is enabled only while _BaseFormula is still empty. After that, returning from this
        /// page is not offered.
        /// </summary>
        private void BooleanAttribute_Show()
        {
            GetCurrentFrame();
            LoadStrings(BooleanAttribute);
            if (_BaseFormula.IsEmpty)
            {
                BooleanAttribute.BackButtonEnabled = WizardButtonEnabledDefault.True;
            }
            else
            {
                BooleanAttribute.BackButtonEnabled = WizardButtonEnabledDefault.False;
            }
            LoadPageState(BooleanAttribute);
            BooleanAttribute_MakeFormula();
        }


        /// <summary>
        /// Maps the checked radio to an operator and places it in slot _iArgNum.
        /// </summary>
        private void BooleanAttribute_MakeFormula()
        {
            if (rdoBooleanUserPrompt.Checked)
            {
                _MyFormula = Engine.CreateOperator("UserInputB");
            }
            else if (rdoProximity.Checked)
            {
                // No operator is chosen yet for proximity, because the test type is picked on the
                // proximity page; the slot is set to null until then.
                _MyFormula = null;
            }
            else if (rdoGetBooleanValue.Checked)
            {
                _MyFormula = Engine.CreateOperator("GetFromClosest");
            }
            else if (rdoBooleanLookupTable.Checked)
            {
                _MyFormula = Engine.CreateOperator("Get");
            }
            else if (rdoGetBooleanConditional.Checked)
            {
                _MyFormula = Engine.CreateOperator("IfThenElse");
            }
            _Formula.SetOperand(_iArgNum, _MyFormula);
            InProgress(_BaseFormula);
        }

		private void rdoBoolean_CheckedChanged(object sender, System.EventArgs e)
		{
			if ( _bLoaded )
			{
				BooleanAttribute_MakeFormula();
			}
		}
		#endregion
		
        #region event handlers

        private void AttribCreateYesNoPrompt_BackButtonClick( object sender, ActiproSoftware.Wizard.WizardPageCancelEventArgs e )
        {
            e.Cancel = true;
            _Stack.Pop();
            wzdFormulaWizard.SelectedPage = _PrevPage;
        }

        /// <summary>
        /// If the formula sits inside an IIf, the frame records that IIf at index
        /// iif.Operands.Count, just past its current operands (three operands give index 3), and
        /// the if-then summary page follows. Otherwise a null frame is recorded and the finish page
        /// follows.
        /// </summary>
        private void AttribCreateYesNoPrompt_NextButtonClick(object sender, ActiproSoftware.Wizard.WizardPageCancelEventArgs e)
        {
            e.Cancel = true;
            SavePageState(AttribCreateYesNoPrompt);
            AttribCreateYesNoPrompt_MakeFormula();
            if ( IsInIIf( _Formula ) )
            {
                ICVFormula iif = GetIIf( _Formula );
                CloneToStack( _BaseFormula, iif, iif.Operands.Count );
                wzdFormulaWizard.SelectedPage = AttribCondIfThenSummary;
            }
            else
            {
                CloneToStack(_BaseFormula, null);
                wzdFormulaWizard.SelectedPage = FinishPageDescriptionAndUnits;
            }
        }

        /// <summary>
        /// The question starts from a resource string built with the element name, and saved page
        /// state can then replace it. _bLoaded is set before the preview items are filled, because
        /// the final MakeFormula call selects among those items.
        /// </summary>
        private void AttribCreateYesNoPrompt_Show()
        {
            GetCurrentFrame();
            LoadStrings(AttribCreateYesNoPrompt);
            _bLoaded = false;
            txtBooleanQuestion.Text = CVResourceLoader.CreateString( "str_wzd_txtBooleanQuestion", _sElement );
            LoadPageState(AttribCreateYesNoPrompt);
            _bLoaded = true;
            // Order matters: MakeFormula selects index 0 for yes and index 1 for no, so yes must
            // be added first.
            cboPreviewYesNo.Items.Clear();
            cboPreviewYesNo.Items.Add(CVResourceLoader.LoadString("str_yes"));
            cboPreviewYesNo.Items.Add(CVResourceLoader.LoadString("str_no"));
            AttribCreateYesNoPrompt_MakeFormula();
        }

        /// <summary>
        /// Builds UserInputB with the question text as operand 0 and the default answer as a
        /// Boolean constant at operand 1. It also mirrors both into the preview label and combo.
        /// Example: with rdoDefaultYes checked, the preview shows index 0 and operand 1 is the
        /// constant "Yes" with value true.
        /// </summary>
        private void AttribCreateYesNoPrompt_MakeFormula()
        {
            _MyFormula = Engine.CreateOperator("UserInputB");
            _MyFormula.SetOperand(0, MakeVariable(txtBooleanQuestion.Text));
            _Formula.SetOperand(_iArgNum, _MyFormula);
            lblPreviewBooleanPrompt.Text = txtBooleanQuestion.Text;
            if (rdoDefaultYes.Checked)
            {
                cboPreviewYesNo.SelectedIndex = 0;
                _MyFormula.SetOperand(1, Engine.CreateConstant("Yes", true, ecv_FormulaReturnType.Boolean));
            }
            else
            {
                cboPreviewYesNo.SelectedIndex = 1;
                _MyFormula.SetOperand(1, Engine.CreateConstant("No", false, ecv_FormulaReturnType.Boolean));
            }
            InProgress(_BaseFormula);
        }

		private void txtBooleanQuestion_TextChanged(object sender, System.EventArgs e)
		{
			if ( _bLoaded )
			{
				AttribCreateYesNoPrompt_MakeFormula();
			}
		}

		private void rdoDefaultYes_CheckedChanged(object sender, System.EventArgs e)
		{
			if ( _bLoaded )
			{
				AttribCreateYesNoPrompt_MakeFormula();
			}
		}
		#endregion
		
        #region event handlers

        private void AttribTestForProximity_BackButtonClick(object sender, ActiproSoftware.Wizard.WizardPageCancelEventArgs e)
        {
            e.Cancel = true;
            _Stack.Pop();
            wzdFormulaWizard.SelectedPage = _PrevPage;
        }

        /// <summary>
        /// Same exit rule as the yes/no page: inside an IIf, go back to the if-then summary with a
        /// frame appended to the IIf; otherwise record a null frame and go to the finish page.
        /// </summary>
        private void AttribTestForProximity_NextButtonClick(object sender, ActiproSoftware.Wizard.WizardPageCancelEventArgs e)
        {
            e.Cancel = true;
            SavePageState(AttribTestForProximity);
            AttribTestForProximity_MakeFormula();
            if ( IsInIIf( _Formula ) )
            {
                ICVFormula iif = GetIIf( _Formula );
                CloneToStack(_BaseFormula, iif, iif.Operands.Count);
                wzdFormulaWizard.SelectedPage = AttribCondIfThenSummary;
            }
            else
            {
                CloneToStack(_BaseFormula, null);

                wzdFormulaWizard.SelectedPage = FinishPageDescriptionAndUnits;
            }
        }

		/// <summary>
		/// Combo indices 0 to 5 map to the six proximity operators, in the same order as the images
		/// chosen in cboProximityTests_SelectedIndexChanged. Operand 0 is a lookup of the layer
		/// named in cboProxLayer.
		/// </summary>
		private void AttribTestForProximity_MakeFormula()
		{
			switch ( cboProximityTests.SelectedIndex )
			{
				case 0:
				{
					_MyFormula = Engine.CreateOperator("MinDistance");
					break;
				}
				case 1:
				{
					_MyFormula = Engine.CreateOperator("Intersects");
					break;
				}
				case 2:
				{
					_MyFormula = Engine.CreateOperator("IsCenterContainedIn");
					break;
				}
				case 3:
				{
					_MyFormula = Engine.CreateOperator("CenterContains");
					break;
				}
				case 4:
				{
					_MyFormula = Engine.CreateOperator("IsContainedIn");
					break;
				}
				case 5:
				{
					_MyFormula = Engine.CreateOperator("Contains");
					break;
				}
			}
							
			_MyFormula.SetOperand( 0, MakeLayerLookup( cboProxLayer.Text ) );
			// Only for selected features does operand 1 become a Where holding the grid's where
			// string; with all features, the freshly created operator gets no operand 1.
			if ( rdoProxSelected.Checked )
			{
				_MyFormula.SetOperand( 1, Engine.CreateOperator( "Where" ) );
				_MyFormula.GetOperand( 1 ).SetOperand( 0, Engine.CreateVariable( grdTestProxWhere.WhereString ) );
			}
			// MinDistance alone yields a distance rather than a yes/no answer, so it is wrapped as
			// "MinDistance(...) <= distance" to give a Boolean test; the other five tests are
			// already Boolean. A distance that is no number, such as the empty box the page opens
			// with, is taken as 0.
			if ( _MyFormula.OperatorName == "MinDistance" )
			{
				ICVFormula temp = _MyFormula;
				_MyFormula = Engine.CreateOperator("<=");
				_MyFormula.SetOperand( 0, temp );
				try
				{
					_MyFormula.SetOperand( 1, MakeVariable( Convert.ToDouble( txtDistance.Text ) ) );
				}
				catch
				{
					_MyFormula.SetOperand( 1, MakeVariable( 0.0 ) );
				}
			}
			// The finished test, wrapped for MinDistance or not, replaces slot _iArgNum.
			_Formula.SetOperand(_iArgNum, _MyFormula);
			InProgress(_BaseFormula);
		}

		/// <summary>
		/// Radio captions and the where grid's layer are updated even before _bLoaded is set, so
		/// they match the layer on first display; the formula itself is rebuilt only once the page
		/// is loaded.
		/// </summary>
		private void cboProxLayer_SelectedIndexChanged(object sender, System.EventArgs e)
		{
			rdoProxAll.Text = CVResourceLoader.CreateString( "str_wzd_rdoProxAll", cboProxLayer.Text );
			rdoProxSelected.Text = CVResourceLoader.CreateString( "str_wzd_rdoProxSelected", cboProxLayer.Text );			
			grdTestProxWhere.LayerName = cboProxLayer.Text;
			if ( _bLoaded )
			{
				AttribTestForProximity_MakeFormula();
			}
		}

		private void cboProximityTests_SelectedIndexChanged(object sender, System.EventArgs e)
		{
			// The distance box is shown only for index 0, MinDistance, because that is the only
			// test that uses a distance threshold.
			if ( cboProximityTests.SelectedIndex == 0 )
			{
				txtDistance.Visible = true;
			}
			else
			{
				txtDistance.Visible = false;
			}
			switch ( cboProximityTests.SelectedIndex )
			{
				case 0:
				{
					pctProxTest.Image = CVResourceLoader.LoadBitmap( "MinDistance.gif" );
					break;
				}
				case 1:
				{
					pctProxTest.Image = CVResourceLoader.LoadBitmap( "Intersects.gif" );
					break;
				}
				case 2:
				{
					pctProxTest.Image = CVResourceLoader.LoadBitmap( "IsCenterContainedIn.gif" );
					break;
				}
				case 3:
				{
					pctProxTest.Image = CVResourceLoader.LoadBitmap( "CenterContains.gif" );
					break;
				}
				case 4:
				{
					pctProxTest.Image = CVResourceLoader.LoadBitmap( "IsContainedIn.gif" );
					break;
				}
				case 5:
				{
					pctProxTest.Image = CVResourceLoader.LoadBitmap( "Contains.gif" );
					break;
				}
			}	
			if ( _bLoaded )
			{
				AttribTestForProximity_MakeFormula();
			}
		}

		private void rdoProxAll_CheckedChanged(object sender, System.EventArgs e)
		{
			// The where-clause group is usable only while selected features is chosen.
			if ( rdoProxSelected.Checked )
			{
				grpTestProxWhere.Enabled = true;
			}
			else
			{
				grpTestProxWhere.Enabled = false;
			}
			if ( _bLoaded )
			{
				AttribTestForProximity_MakeFormula();
			}
		}

		private void grdTestProxWhere_WhereStringChanged(object sender, System.EventArgs e)
		{
			if ( _bLoaded )
			{
				AttribTestForProximity_MakeFormula();
			}
		}

		private void txtDistance_TextChanged(object sender, System.EventArgs e)
		{
			if ( _bLoaded )
			{
				AttribTestForProximity_MakeFormula();
			}
		}
		#endregion
		
        #region event handlers

        private void Indicator_BackButtonClick( object sender, ActiproSoftware.Wizard.WizardPageCancelEventArgs e )
        {
            e.Cancel = true;
            _Stack.Pop();
            wzdFormulaWizard.SelectedPage = _PrevPage;
        }

        /// <summary>
        /// When the built formula is empty, the frame records _Formula at slot _iArgNum. Otherwise
        /// it records the returned formula, either the root or a compound arithmetic node, together
        /// with _MyFormula. Every aggregate option then goes to the layer-and-features page, and a
        /// reference value goes to SelectValue.
        /// </summary>
        private void Indicator_NextButtonClick( object sender, ActiproSoftware.Wizard.WizardPageCancelEventArgs e )
        {
            e.Cancel = true;
            SavePageState(Indicator);
            ICVFormula buildIndicator = Indicator_MakeFormula();
            if (buildIndicator.IsEmpty)
            {
                CloneToStack(_BaseFormula, _Formula, _iArgNum);
            }
            else
            {
                CloneToStack(buildIndicator, _MyFormula);
            }
            if (rdoCountFeatures.Checked)
            {
                wzdFormulaWizard.SelectedPage = IndicatorSelectLayerAndFeatures;
            }
            else if (rdoSumValues.Checked)
            {
                wzdFormulaWizard.SelectedPage = IndicatorSelectLayerAndFeatures;
            }
            else if (rdoAverage.Checked)
            {
                wzdFormulaWizard.SelectedPage = IndicatorSelectLayerAndFeatures;
            }
            else if (rdoMax.Checked)
            {
                wzdFormulaWizard.SelectedPage = IndicatorSelectLayerAndFeatures;
            }
            else if (rdoMin.Checked)
            {
                wzdFormulaWizard.SelectedPage = IndicatorSelectLayerAndFeatures;
            }
            else if (rdoReferenceValue.Checked)
            {
                wzdFormulaWizard.SelectedPage = SelectValue;
            }
        }

        /// <summary>
        /// Creates the aggregate operator for the checked option. When the compound operator combo
        /// is shown, the aggregate is joined to the existing _BaseFormula by an arithmetic node
        /// instead of going into slot _iArgNum. Example: index 1 gives "-" with operand 0 as the
        /// current base and operand 1 as the new aggregate. That node is returned, and _BaseFormula
        /// itself is not reassigned here.
        /// </summary>
        private ICVFormula Indicator_MakeFormula()
		{
			ICVFormula temp = null;
			if ( rdoCountFeatures.Checked )
			{
				_MyFormula = Engine.CreateOperator("Count");
			}
			else if ( rdoSumValues.Checked )
			{
				_MyFormula = Engine.CreateOperator("Sum");
			}
			else if ( rdoAverage.Checked )
			{
				_MyFormula = Engine.CreateOperator("Mean");
			}
			else if ( rdoMax.Checked )
			{
				_MyFormula = Engine.CreateOperator("Max");
			}
			else if ( rdoMin.Checked )
			{
				_MyFormula = Engine.CreateOperator("Min");
			}
			else if ( rdoReferenceValue.Checked )
			{
				_MyFormula = Engine.CreateOperator("NoOp");
			}
			if ( cboCompoundIndicatorOperator.Visible )
			{
				switch ( cboCompoundIndicatorOperator.SelectedIndex )
				{
				case 0:
					{
						temp = Engine.CreateOperator("+");
						break;
					}
				case 1:
					{
						temp = Engine.CreateOperator("-");
						break;
					}
				case 2:
					{
						temp = Engine.CreateOperator("*");
						break;
					}
				case 3:
					{
						temp = Engine.CreateOperator("/");
						break;
					}
				}
				temp.SetOperand(0, _BaseFormula);
				temp.SetOperand(1, _MyFormula);
			}
			else
			{
				// Not compound: the aggregate goes into the slot and the root is what gets
				// returned and shown.
				temp = _BaseFormula;
				_Formula.SetOperand(_iArgNum, _MyFormula);
			}
			// InProgress is given the candidate, either the compound node or the root, so the
			// display shows what Next will record.
			InProgress(temp);
			return temp;
		}

		private void Indicator_rdoCheckedChanged(object sender, System.EventArgs e)
		{
			if ( _bLoaded )
			{
				Indicator_MakeFormula();
			}
		}

		private void cboCompoundIndicatorOperator_SelectedIndexChanged(object sender, System.EventArgs e)
		{
			if ( _bLoaded )
			{
				Indicator_MakeFormula();
			}
		}
		#endregion
		
        #region event handlers

        private void IndicatorSelectLayerAndFeatures_BackButtonClick( object sender, ActiproSoftware.Wizard.WizardPageCancelEventArgs e )
        {
            e.Cancel = true;
            _Stack.Pop();
            wzdFormulaWizard.SelectedPage = _PrevPage;
        }

        private void IndicatorSelectLayerAndFeatures_NextButtonClick(object sender, ActiproSoftware.Wizard.WizardPageCancelEventArgs e)
        {
            e.Cancel = true;
            SavePageState(IndicatorSelectLayerAndFeatures);
            IndicatorSelectLayerAndFeatures_MakeFormula();
            // The root is recorded as the frame, and the preview page follows.
            CloneToStack(_BaseFormula, _BaseFormula);
            wzdFormulaWizard.SelectedPage = FormulaPreviewAndAddToFormula;
        }

		/// <summary>
		/// Count takes a lookup of the whole layer; every other aggregate takes a lookup of the
		/// chosen attribute on that layer. The next slot, _iArgNum + 1, holds a Where constant for
		/// selected features, or null for all features. Example: with _iArgNum 0, operand 0 is the
		/// lookup and operand 1 the filter.
		/// </summary>
		private void IndicatorSelectLayerAndFeatures_MakeFormula()
		{
			if ( _Formula.OperatorName == "Count" )
			{
				_Formula.SetOperand( _iArgNum, MakeLayerLookup( cboSelectLayer.Text ) );
			}
			else
			{
				_Formula.SetOperand( _iArgNum, MakeAttributeLookup( cboSelectLayer.Text, cboSelectAttributeForFunction.Text ) );
			}			
			if ( rdoSelectedFeatures.Checked )
			{
				_Formula.SetOperand( _iArgNum + 1, Engine.CreateOperator( "Where" ) );
				_Formula.GetOperand( _iArgNum + 1 ).SetOperand( 0, Engine.CreateConstant( grdIndicatorSelectLayerAndFeaturesWhere.WhereString, grdIndicatorSelectLayerAndFeaturesWhere.WhereString, ecv_FormulaReturnType.String ) );
			}
			else
			{
				_Formula.SetOperand( _iArgNum + 1, null );
			}
			InProgress(_BaseFormula);
		}

		private void cboSelectLayer_SelectedIndexChanged(object sender, System.EventArgs e)
		{
			if ( _bLoaded )
			{
				// The attribute list is refilled with Double and Integer fields only, since the
				// aggregates work on numbers. Captions combine the capitalised _sFunc with the
				// layer name.
				AddAttributes(cboSelectAttributeForFunction, cboSelectLayer.Text, new ecv_FieldType[] { ecv_FieldType.Double, ecv_FieldType.Integer} );
				rdoAllFeatures.Text = CVResourceLoader.CreateString("str_wzd_rdoAllFeatures", Utility.StringMod.Capitalize(_sFunc), cboSelectLayer.Text);
				rdoSelectedFeatures.Text = CVResourceLoader.CreateString("str_wzd_rdoSelectedFeatures", Utility.StringMod.Capitalize(_sFunc), cboSelectLayer.Text);
				grdIndicatorSelectLayerAndFeaturesWhere.LayerName = cboSelectLayer.Text;
				IndicatorSelectLayerAndFeatures_MakeFormula();
			}
		}

		private void cboSelectAttributeForFunction_SelectedIndexChanged(object sender, System.EventArgs e)
		{
			if( _bLoaded )
			{
				IndicatorSelectLayerAndFeatures_MakeFormula();
			}
		}

		private void rdoSelectedFeatures_CheckedChanged(object sender, System.EventArgs e)
		{
			// The where-clause group is enabled only while selected features is checked.
			if ( rdoSelectedFeatures.Checked )
			{
				grpWhereClause.Enabled = true;
			}
			else
			{
				grpWhereClause.Enabled = false;
			}
			if ( _bLoaded )
			{
				IndicatorSelectLayerAndFeatures_MakeFormula();
			}
		}

		private void grdIndicatorSelectLayerAndFeaturesWhere_WhereStringChanged(object sender, System.EventArgs e)
		{
			IndicatorSelectLayerAndFeatures_MakeFormula();
		}

		#endregion
		
        #region event handlers

        private void FormulaPreviewAndAddToFormula_BackButtonClick( object sender, ActiproSoftware.Wizard.WizardPageCancelEventArgs e )
        {
            e.Cancel = true;
            _Stack.Pop();
            wzdFormulaWizard.SelectedPage = _PrevPage;
        }

        private void FormulaPreviewAndAddToFormula_NextButtonClick(object sender, ActiproSoftware.Wizard.WizardPageCancelEventArgs e)
        {
            e.Cancel = true;
            SavePageState(FormulaPreviewAndAddToFormula);
            // The current root is recorded before branching, so Back from the next page returns to
            // this state.
            CloneToStack(_BaseFormula, _BaseFormula);
            if (rdoIncludeMoreCalculations.Checked)
            {
                // A null _sLayer means an indicator is being built, so more calculations go back
                // to the Indicator page. For an attribute, the page is chosen by attribute type.
                if (_sLayer == null)
                {
                    wzdFormulaWizard.SelectedPage = Indicator;
                }
                else
                {
                    switch (_AttributeType)
                    {
                        case ecv_DataType.Boolean:
                            {
                                wzdFormulaWizard.SelectedPage = BooleanAttribute;
                                break;
                            }
                        case ecv_DataType.Number:
                            {
                                wzdFormulaWizard.SelectedPage = NumericAttribute;
                                break;
                            }
                        case ecv_DataType.String:
                            {
                                wzdFormulaWizard.SelectedPage = StringAttribute;
                                break;
                            }
                    }
                }
            }
            else
            {
                wzdFormulaWizard.SelectedPage = FinishPageDescriptionAndUnits;
            }
        }

        /// <summary>
        /// Restores page state and then forces finish to be selected. Include-more-calculations is
        /// offered only when no layer is set, that is, for indicators.
        /// </summary>
        private void FormulaPreviewAndAddToFormula_Show()
        {
            GetCurrentFrame();
            LoadStrings(FormulaPreviewAndAddToFormula);
            _bLoaded = false;            
            LoadPageState(FormulaPreviewAndAddToFormula);
            // Set after LoadPageState, so the page always opens with finish selected whatever was
            // saved.
            rdoIncludeMoreCalculations.Checked = false;
            rdoFinishFormula.Checked = true;
            if ( _sLayer != null )
            {
                rdoIncludeMoreCalculations.Enabled = false;
                rdoFinishFormula.Checked = true;
            }
            else
            {
                rdoIncludeMoreCalculations.Enabled = true;
            }
            _bLoaded = true;
            InProgress(_BaseFormula);
        }

        /// <summary>
        /// Sets up a preview dialog either on the host element or on the element name, with type
        /// Attribute when a layer is set and Indicator otherwise. The formula is passed through its
        /// string form and the parser. The finish-page button previews the finish-page formula; the
        /// other preview uses the current root.
        /// </summary>
        private void btnPreviewFormulaResult_Click(object sender, System.EventArgs e)
        {
            ICVFormula formulaToPreview = null;
            FormulaPreview f = new FormulaPreview(this.Analysis);
            if (_HostElement == null)
            {
                f.ElementName = _sElement;
                if (_sLayer == null)
                {
                    f.ElementType = ecv_ComponentType.Indicator;
                }
                else
                {
                    f.LayerName = _sLayer;
                    f.ElementType = ecv_ComponentType.Attribute;
                }
            }
            else
            {
                f.Element = _HostElement;
            }
            try
            {
                if (sender == btnFinishPreview)
                {
                    formulaToPreview = _Parser.Parse(FinishPageDescriptionAndUnits_MakeFormula().FormulaString);
                }
                else
                {
                    formulaToPreview = _Parser.Parse( _BaseFormula.FormulaString );
                }
            }
            catch (CVException exc)
            {
                CVError.ShowError( this, exc);
            }
            catch (Exception exc)
            {
                CVError.ShowError( this, exc.Message, exc.StackTrace );
            }
            f.Formula = formulaToPreview;
            f.ShowDialog( _FormsMgr.AppWindow );
        }
        #endregion
		
        #region event handlers

        private void FinishPageDescriptionAndUnits_BackButtonClick(object sender, ActiproSoftware.Wizard.WizardPageCancelEventArgs e)
        {
            e.Cancel = true;
            _Stack.Pop();
            wzdFormulaWizard.SelectedPage = _PrevPage;
        }

        /// <summary>
        /// The result is the parse of the finish-page formula's string form. The output units come
        /// from the combo text, and the description is stored with a "Formula Description: " prefix
        /// before the dialog closes with OK.
        /// </summary>
        private void FinishPageDescriptionAndUnits_FinishButtonClick(object sender, System.EventArgs e)
        {
            _FinalFormula = _Parser.Parse(FinishPageDescriptionAndUnits_MakeFormula().FormulaString);
            _sOutputUnits = cboFormulaUnits.Text;
            _sAppendDesc = "Formula Description: " + txtFormulaDescription.Text;
            this.DialogResult = DialogResult.OK;
            this.Close();
        }
		#endregion

	}
}
