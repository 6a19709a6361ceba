/*
 * Builds the formula-driven attributes and indicators behind each suitability factor, and gathers
 * the elements to remove when factors change. For each factor the two builders create a raw-value
 * attribute and a score attribute, and return them as a RootRawElements pair. Each FactorElement
 * in that pair gets true when its element did not exist before or its stored formula differs from
 * the new one. Analysis_GetTotalWeights sums the weight assumptions into an indicator, and
 * Analysis_NormalizeAttribute rescales an attribute to 0–100. Analysis_LegacyDelete removes
 * elements left behind by edited or deleted factors. AssembleDeleteElements traces dependencies
 * and fills the delete-elements list through CreateDeleteElement.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.ComponentModel;
using System.Windows.Forms;
using System.Data;

using RenmeLix.BasicUI;
using RenmeLix.Analysis;
using RenmeLix.Suitability;
using ProgressBar = RenmeLix.BasicUI.ProgressBar;


namespace RenmeLix.Suitability
{
	public partial class SuitabilityWizard : Form
	{
        #region Generate element methods
        #region Build Grid-Based Value Factor
        /// <summary>
        /// Builds the elements for a factor that is measured from another layer's grid. It always
        /// creates a raw attribute holding the grid mean. A score attribute is added only for a
        /// required factor; otherwise the raw attribute also serves as the score. LayerUnits is not
        /// read here.
        /// </summary>
        private RootRawElements BuildGridValueFactor(FactorSummaryTag oFactorSummaryTag, string sCalcCategory, 
            string sElemDescription, string sFormulaComment, ICVUnit LayerUnits, ecv_FormulaExecutionCondition fmlaCondition)
        {
            ecv_FieldType eFieldType = 0;
            ICVAttribute theCVRootRawAttribute = null;
            ICVAttribute theCVScoreAttribute = null;
            string sAttrName = null;
            string sCVFormula = null;
            string sFactorName = oFactorSummaryTag.Name;
            bool attributeAlreadyExists = false;
            bool scoreAlreadyExists = false;


            // The raw attribute's name comes from the resource template "str_FactorRawValue"
            // filled with the factor name. The required branch and Analysis_LegacyDelete use the
            // same template to recognise this attribute.
            sAttrName = SResourceLoader.CreateString("str_FactorRawValue", sFactorName);

            // Only a factor with no attribute yet gets a name made unique in the suitability
            // layer. When the tag already holds an attribute, the generated name is used
            // unchanged.
            if (oFactorSummaryTag.Attribute == null)
            {
                sAttrName = GetValidName(sAttrName, SuitabilityLayer);
            }

            eFieldType = ecv_FieldType.Single;
            GetAttributeReference(sAttrName, eFieldType, out theCVRootRawAttribute, out attributeAlreadyExists);

            theCVRootRawAttribute.Description = sElemDescription;

            // For a target layer named Roads this gives "GridMean( [Layer:Roads] )".
            sCVFormula = "GridMean( [Layer:" + oFactorSummaryTag.TargetLayer.Name + "] )";

            // If the factor is to be subtracted, negate factor
            if (oFactorSummaryTag.IsRequired == false && oFactorSummaryTag.Rule == Convert.ToString(cboFactor_ProximityRule.Items[1]))
            {
                // Negation only applies to a non-required factor whose rule equals the second
                // entry of the proximity-rule combo, so "GridMean( [Layer:Roads] )" becomes
                // "-GridMean( [Layer:Roads] )".
                sCVFormula = "-" + sCVFormula;
            }

        	// The comment is appended after any negation, so the minus sign stays at the start of
        	// the expression rather than in front of the comment.
        	sCVFormula += sFormulaComment;

            // The formula is checked against the suitability layer before it is stored on the
            // attribute.
            VerifyFormula(sCVFormula, sAttrName, ecv_ComponentType.Attribute, Analysis.Layers[SuitabilityLayer]);

            theCVRootRawAttribute.Category = sCalcCategory;

            // if the attribute already exists, compare formula
            if (attributeAlreadyExists)
            {
                // An attribute that already exists but holds a different formula is treated as
                // new, so the returned FactorElement flags it as changed.
                if (FormulasMatch(theCVRootRawAttribute.Formula, sCVFormula) == false)
                    attributeAlreadyExists = false;
            }

            // The formula text is set first and then linked. The comparison above must run before
            // this point, because afterwards the stored formula always equals the new one.
            theCVRootRawAttribute.SetFormulaString(sCVFormula);
            theCVRootRawAttribute.LinkFormula();
            theCVRootRawAttribute.FormulaConditions = fmlaCondition;

            // Listeners are notified after the formula, link and execution condition are all in
            // place.
            Analysis.RaiseComponentChanged(new ComponentEventArgs(theCVRootRawAttribute));

            // A required factor gets a separate score attribute named after the factor itself. The
            // score tests the raw attribute built above.
            if (oFactorSummaryTag.IsRequired)
            {
                sAttrName = sFactorName;

                if (oFactorSummaryTag.Attribute == null)
                {
                    sAttrName = GetValidName(sAttrName, SuitabilityLayer);
                }

                eFieldType = ecv_FieldType.Single;
                GetAttributeReference(sAttrName, eFieldType, out theCVScoreAttribute, out scoreAlreadyExists);

                sElemDescription = SResourceLoader.CreateString("str_MeasureDescription", sAttrName);
                theCVScoreAttribute.Description = sElemDescription;

                // The score is -1 where the raw value meets the requirement and 0 elsewhere. For
                // example, operator ">" with input 500 gives "If ( ( [ Attribute:Layer:RawName ] >
                // 500), Then (-1),Else (0) )". Analysis_NormalizeAttribute excludes exactly these
                // -1 cells when hasRequiredFactor is set.
                sCVFormula = "If ( ( "
                    + "[ Attribute:" + SuitabilityLayer + ":" + theCVRootRawAttribute.Name + " ] " + oFactorSummaryTag.RequiredOperator + " " + oFactorSummaryTag.RequiredInput
                    + "), Then (-1)," + "Else (0) )";

                // The assumption multiplies the score only when the tag has a yes/no assumption
                // and also carries its name. Otherwise the unscaled If expression is kept.
                if (oFactorSummaryTag.HasYesNoAssumption && oFactorSummaryTag.YesNoAssumptionName != null)
                {
                    sCVFormula = "[ Assumption:" + oFactorSummaryTag.YesNoAssumptionName + " ] * ( " + sCVFormula + " )";
                }

                sCVFormula += sFormulaComment;

                VerifyFormula(sCVFormula, sAttrName, ecv_ComponentType.Attribute, Analysis.Layers[SuitabilityLayer]);

                theCVScoreAttribute.Category = sCalcCategory;

                // if the attribute already exists, compare formula
                if (scoreAlreadyExists)
                {
                    if (FormulasMatch(theCVScoreAttribute.Formula, sCVFormula) == false)
                        scoreAlreadyExists = false;
                }

                theCVScoreAttribute.SetFormulaString(sCVFormula);
                theCVScoreAttribute.LinkFormula();
                theCVScoreAttribute.FormulaConditions = fmlaCondition;

                Analysis.RaiseComponentChanged(new ComponentEventArgs(theCVScoreAttribute));
            }
            else // the score is the raw factor
            {
                // With no required test, both halves of the returned pair hold the same attribute
                // with the same new-or-changed flag.
                theCVScoreAttribute = theCVRootRawAttribute;
                scoreAlreadyExists = attributeAlreadyExists;
            }

            // Both flags are negated: true means the element was created, or its formula was
            // replaced.
            return new RootRawElements(new FactorElement(theCVRootRawAttribute, !attributeAlreadyExists),
                new FactorElement(theCVScoreAttribute, !scoreAlreadyExists));
        }
        #endregion

        #region Build Linked-Attribute Factor
        /// <summary>
        /// Builds the elements for a factor taken from an existing field in the suitability layer.
        /// In this case the field itself holds the user data, so no grid calculation is needed. The
        /// field is added to the tool's preserve list in both branches. The two branches differ in
        /// whether a score or a raw attribute wraps the field. LayerUnits is not read here.
        /// </summary>
        private RootRawElements BuildLinkedAttributeFactor(FactorSummaryTag oFactorSummaryTag, string sCalcCategory,
            string sElemDescription, string sFormulaComment, ICVUnit LayerUnits, ecv_FormulaExecutionCondition fmlaCondition)
        {
            ecv_FieldType eFieldType = 0;
            // This variable is typed as a formula element, but both branches assign it an
            // attribute.
            ICVFormulaElement theCVRootRawAttribute = null;
            ICVAttribute theCVScoreAttribute = null;
            // linkedToScore holds the existed-and-unchanged flag for the root raw element. It is
            // set from the score in the required branch and from the raw attribute in the other.
            bool linkedToScore = false;
            string sAttrName = null;
            string sCVFormula = null;
            string sFactorName = oFactorSummaryTag.Name;
            bool attributeAlreadyExists = false;
            bool scoreAlreadyExists = false;

            eFieldType = ecv_FieldType.Single;

            ICVAttribute rootrawfactor = null;
            if (oFactorSummaryTag.IsRequired == true)
            {
                // score attribute
                sAttrName = sFactorName;

                // The target field holds user data, as in the branch below: preserved, so an
                // edit's rebuild does not remove it as a dependant of this factor.
                if (_SuitabilityTool.PreserveAttributes.Contains(oFactorSummaryTag.TargetField) == false)
                {
                    _SuitabilityTool.PreserveAttributes.Add(oFactorSummaryTag.TargetField);
                }

                if (oFactorSummaryTag.Attribute == null)
                {
                    sAttrName = GetValidName(sAttrName, SuitabilityLayer);
                }

                eFieldType = ecv_FieldType.Single;
                // The score attribute is named after the factor, and made unique only when the tag
                // has no attribute yet.
                GetAttributeReference(sAttrName, eFieldType, out theCVScoreAttribute, out scoreAlreadyExists);

                sElemDescription = SResourceLoader.CreateString("str_MeasureDescription", sAttrName);
                theCVScoreAttribute.Description = sElemDescription;

                // The required test is applied to the target field directly, so no separate raw
                // attribute is created. For field Slope with ">" and 15, a cell scores -1 where
                // Slope > 15 and 0 otherwise.
                sCVFormula = "If ( ( " +
                    "[ Attribute:" + SuitabilityLayer + ":" + oFactorSummaryTag.TargetField.Name + " ] " + oFactorSummaryTag.RequiredOperator + " " + oFactorSummaryTag.RequiredInput +
                    "), Then (-1)," + "Else ( 0 ) )";

                if (oFactorSummaryTag.HasYesNoAssumption && oFactorSummaryTag.YesNoAssumptionName != null)
                {
                    sCVFormula = "[ Assumption:" + oFactorSummaryTag.YesNoAssumptionName + " ] * ( " + sCVFormula + " )";
                }

                sCVFormula += sFormulaComment;

                VerifyFormula(sCVFormula, sAttrName, ecv_ComponentType.Attribute, Analysis.Layers[SuitabilityLayer]);

                theCVScoreAttribute.Category = sCalcCategory;

                // if the attribute already exists, compare formula
                if (scoreAlreadyExists)
                {
                    if (FormulasMatch(theCVScoreAttribute.Formula, sCVFormula) == false)
                        scoreAlreadyExists = false;
                }

                theCVScoreAttribute.SetFormulaString(sCVFormula);
                theCVScoreAttribute.LinkFormula();
                theCVScoreAttribute.FormulaConditions = fmlaCondition;

                // The score also serves as the root raw element and shares its existence flag. As
                // a result, both FactorElements in the returned pair carry the same element and
                // the same flag.
                theCVRootRawAttribute = theCVScoreAttribute;
                linkedToScore = scoreAlreadyExists;

                Analysis.RaiseComponentChanged(new ComponentEventArgs(theCVScoreAttribute));
            }
            else // if the attribute is not required, the root raw attribute is the actual data, which is preserved
            {
                // For a non-required factor, a raw attribute copies the target field, optionally
                // filtered, and serves as both root and score.
                rootrawfactor = oFactorSummaryTag.TargetField;
                if (_SuitabilityTool.PreserveAttributes.Contains(rootrawfactor) == false)
                {
                    _SuitabilityTool.PreserveAttributes.Add(rootrawfactor);
                }

                sAttrName = SResourceLoader.CreateString("str_FactorRawValue", sFactorName);

                if (oFactorSummaryTag.Attribute == null)
                {
                    sAttrName = GetValidName(sAttrName, SuitabilityLayer);
                }

                ICVAttribute rawFactorAttribute;
                // linkedToScore receives whether the raw attribute already existed. The formula
                // comparison below may then clear it.
                GetAttributeReference(sAttrName, eFieldType, out rawFactorAttribute, out linkedToScore);

                rawFactorAttribute.Description = sElemDescription;

                if (_SuitabilityTool.PreserveAttributes.Contains(oFactorSummaryTag.TargetField) == false)
                {
                    _SuitabilityTool.PreserveAttributes.Add(oFactorSummaryTag.TargetField);
                }

                // For field Slope with no where clause this yields "( [Attribute:Slope] )". With a
                // clause it yields "( [Attribute:Slope], Where( clause ) )".
                sCVFormula = "( [Attribute:" + oFactorSummaryTag.TargetField.Name + "]";

                // Only spaces are trimmed, so a clause made only of spaces counts as empty.
                if (oFactorSummaryTag.WhereClause.Trim(' ') != "")
                {
                    sCVFormula = sCVFormula + ", Where( " +
                    oFactorSummaryTag.WhereClause + " ) )";
                }
                else
                {
                    sCVFormula += " )";
                }

                // If the factor is to be subtracted, negate factor
                if (oFactorSummaryTag.Rule == Convert.ToString(cboFactor_FromFieldRule.Items[1]))
                {
                    // The rule is compared with the second entry of the from-field rule combo, not
                    // the proximity combo used by the grid builder.
                    sCVFormula = "-" + sCVFormula;
                }

                sCVFormula += sFormulaComment;

                VerifyFormula(sCVFormula, sAttrName, ecv_ComponentType.Attribute, Analysis.Layers[SuitabilityLayer]);

                // if the attribute already exists, compare formula
                if (linkedToScore)
                {
                    if (FormulasMatch(rawFactorAttribute.Formula, sCVFormula) == false)
                        linkedToScore = false;
                }

                rawFactorAttribute.SetFormulaString(sCVFormula);
                rawFactorAttribute.LinkFormula();

                rawFactorAttribute.Category = sCalcCategory;

                // The raw attribute takes its units from the source field, so the copied values
                // keep their meaning.
                rawFactorAttribute.Units = oFactorSummaryTag.TargetField.Units;
                rawFactorAttribute.FormulaConditions = fmlaCondition;

                Analysis.RaiseComponentChanged(new ComponentEventArgs(rawFactorAttribute));
                theCVRootRawAttribute = rawFactorAttribute;
                theCVScoreAttribute = rawFactorAttribute;

                // The score half of the pair gets the raw attribute's flag, since both halves hold
                // the same attribute.
                scoreAlreadyExists = linkedToScore;
            }

            return new RootRawElements(new FactorElement(theCVRootRawAttribute, !linkedToScore),
                new FactorElement(theCVScoreAttribute, !scoreAlreadyExists));
        }
        #endregion
        #endregion

        #region Analysis_GetTotalWeights()
        /// <summary>
        /// Creates and stores a hidden indicator that provides the sum of the factor weights
        /// </summary>
        /// <param name="htWeights">The hash table of the indicator collection, to be assembled in the proper order</param>
        /// <param name="weightsIndicator">The indicator for the total factor weights</param>
        /// <param name="alreadyExists">True, if the totals indicator already exists, false otherwise</param>
        private void Analysis_GetTotalWeights(Hashtable htWeights, out ICVIndicator weightsIndicator, out bool alreadyExists)
        {
            // initialize variables
            weightsIndicator = null;
            // Both out values are set before the try block. If an exception occurs, the caller
            // receives a null indicator unless the reference was already obtained.
            alreadyExists = false;
            try
            {
                int iCntr = 0;
                string sCatName = null;
                string sWeightTotal = null;
                string sWeightTotalName = null;
                string sDescription = null;
                string sMCVFormula = null;
                sCatName = SResourceLoader.CreateString("str_SCalcualtionsCategory", SuitabilityName);

                // Calculate total field
                sWeightTotal = SResourceLoader.CreateString("str_WeightTotal", SuitabilityName);
                // Only in New mode is the name made unique among indicators. Other modes reuse the
                // template name, so an existing totals indicator can be picked up.
                if (_WizardMode == "New")
                {
                    sWeightTotal = Analysis.Indicators.GetValidName(sWeightTotal);
                }

                sWeightTotalName = sWeightTotal;

                sDescription = SResourceLoader.CreateString("str_MeasureDescription", SuitabilityName);
                // GetIndicatorReference supplies the indicator and reports whether it already
                // existed. It is given the calculations category built above.
                GetIndicatorReference(sWeightTotalName, sCatName, sDescription, out weightsIndicator, out alreadyExists);

                sMCVFormula = "";
                // The counter starts at 1 so that " + " is placed only between terms. Three
                // weights A, B and C give "Abs( [Assumption:A] ) + Abs( [Assumption:B] ) + Abs(
                // [Assumption:C] )". An empty table leaves the formula empty.
                iCntr = 1;
                foreach (ICVAssumption anAssumption in htWeights.Values)
                {
                    // Abs is applied to each weight, so a negative weight still adds its size to
                    // the total.
                    sMCVFormula = sMCVFormula + "Abs( [Assumption:" + anAssumption.Name + "] )";
                    if (iCntr < htWeights.Count)
                    {
                        sMCVFormula = sMCVFormula + " + ";
                    }
                    iCntr++;
                }

                VerifyFormula(sMCVFormula, sWeightTotalName, ecv_ComponentType.Indicator);
                // An existing indicator whose formula text differs is reported as not existing, as
                // the factor builders also do.
                if (alreadyExists)
                {
                    if (FormulasMatch(weightsIndicator.Formula, sMCVFormula) == false)
                        alreadyExists = false;
                }
                weightsIndicator.SetFormulaString(sMCVFormula, false);
                weightsIndicator.LinkFormula();

                // When the run-after-input checkbox is cleared, the indicator gets no execution
                // condition. When it is checked, the indicator always executes.
                if (chkbxRunAfterInputChange.Checked == false)
                {
                    weightsIndicator.FormulaConditions = ecv_FormulaExecutionCondition.None;
                } 
                else
                {
                    weightsIndicator.FormulaConditions = ecv_FormulaExecutionCondition.AlwaysExecute;
                }

                Analysis.RaiseComponentChanged(new ComponentEventArgs(weightsIndicator));

                ProgressBar.ShowIfOpen();
            }
            catch (Exception e)
            {
                // Errors are shown to the user instead of being rethrown. The wait cursor is shown
                // again because the dialog may have replaced it.
                CVError.ShowError(this, SResourceLoader.LoadString("err_GetTotalWeights"), e);
                WaitCursor.Show();
            }
        }
        #endregion

        #region Analysis_LegacyDelete()
        /// <summary>
        /// Deletes old deletable elements
        /// </summary>
        private void Analysis_LegacyDelete()
        {
            // Saved assumption values are cleared before this pass, so StoreAssumptionValues below
            // fills the collection only with assumptions removed in this run.
            _assumptionValues.Clear();
            try
            {
                #region declarations
                ICVElement theCVElement = null;
                int iCntr = 0;
                string sAssumptionName = null;
                ArrayList alLigitDependants = new ArrayList();
                ArrayList alCheckDependants = new ArrayList();
                bool needToUpdateFactors = false;
                #endregion

                FactorSummaryTag theDataTag;
                string sFactorName;
                string sElemDescription;
                // When there is no root suitability attribute, needToUpdateFactors stays false. In
                // that case only edited factors, factors on the delete list and _alDeleteList
                // entries are handled.
                ICVAttribute parent = this.GetRootSuitability();
                if (parent != null)
                {
                    needToUpdateFactors = _SuitabilityTool.NeedToUpdateFactors(parent.ID);
                }
                foreach (ListViewItem anItem in this.lstvwFactorSummary.Items)
                {
                    // original values
                    theDataTag = anItem.Tag as FactorSummaryTag;
                    // Only factors that already have an attribute are examined here. Attributes
                    // already on _alDeleteList are skipped because the loop further down handles
                    // them.
                    if (theDataTag.Attribute != null)
                    {
                        if (_alDeleteList.Contains(theDataTag.Attribute) == false)
                        {
                            sFactorName = theDataTag.Name;

                            // When the tool reports that factors need updating, everything derived
                            // from the factor's formula may go. This includes its weight and
                            // proportional-weight elements.
                            if (needToUpdateFactors)
                            {
                                // delete original elements and their dependants
                                // if they may no longer be needed

                                // delete original attribute dependants
                                alCheckDependants.Clear();
                                Analysis_GetDeleteElements(theDataTag.Attribute.Formula, alCheckDependants, true);

                                // find dependant attributes or indicators in alDependants; this would be stats that would exist because of this element
                                Analysis_GetDeleteElements(theDataTag.Attribute.Formula, alCheckDependants);

                                // Dependants are used only when more than one element was
                                // collected. Attributes named like this factor or like its
                                // raw-value attribute are kept, and all non-attribute elements are
                                // queued.
                                if (alCheckDependants.Count > 1)
                                {
                                    sElemDescription = SResourceLoader.CreateString("str_FactorRawValue", sFactorName);
                                    for (iCntr = 0; iCntr < alCheckDependants.Count; iCntr++)
                                    {
                                        if (alCheckDependants[iCntr] is ICVAttribute)
                                        {
                                            ICVAttribute attributeToCheck = alCheckDependants[iCntr] as ICVAttribute;
                                            if (attributeToCheck.Name != theDataTag.Name && attributeToCheck.Name != sElemDescription)
                                            {
                                                // add to the dependants list if the attribute is not for another factor
                                                alLigitDependants.Add(attributeToCheck);
                                            }
                                        }
                                        else
                                        {
                                            alLigitDependants.Add(alCheckDependants[iCntr]);
                                        }
                                    }
                                }

                                // delete old factor weight
                                sAssumptionName = SResourceLoader.CreateString("str_FactorWeight", sFactorName);
                                if (Analysis.Assumptions.Contains(sAssumptionName))
                                {
                                    alLigitDependants.Add(Analysis.Assumptions[sAssumptionName]);
                                }

                                // delete proportional weights
                                sAssumptionName = SResourceLoader.CreateString("str_ProportionalWeight", sAssumptionName);

                                if (Analysis.Indicators.Contains(sAssumptionName))
                                {
                                    // save this indicator to the dependants list
                                    alLigitDependants.Add(Analysis.Indicators[sAssumptionName]);
                                }
                            }
                            else if (theDataTag.IsEdited)
                            {

                                // For an edited factor, only non-attribute dependants are queued.
                                // Score and raw attributes survive so that the rebuild can reuse
                                // them.
                                alCheckDependants.Clear();
                                Analysis_GetDeleteElements(theDataTag.Attribute.Formula, alCheckDependants);

                                for (iCntr = 0; iCntr < alCheckDependants.Count; iCntr++)
                                {
                                    if (alCheckDependants[iCntr] is ICVAttribute == false)  // we don't want to delete score or raw data attributes, most of the time
                                    {
                                        alLigitDependants.Add(alCheckDependants[iCntr]);
                                    }
                                }

                                // The weight assumption is queued only when the factor is no
                                // longer weighted. The Contains check keeps it from being queued
                                // twice.
                                if (theDataTag.IsWeighted == false)
                                {
                                    sAssumptionName = SResourceLoader.CreateString("str_FactorWeight", sFactorName);
                                    if (Analysis.Assumptions.Contains(sAssumptionName) && alLigitDependants.Contains(Analysis.Assumptions[sAssumptionName]) == false)
                                    {
                                        alLigitDependants.Add(Analysis.Assumptions[sAssumptionName]);
                                    }
                                }

                                // Likewise, the toggle assumption goes only when the factor no
                                // longer has a yes/no assumption.
                                if (theDataTag.HasYesNoAssumption == false)
                                {
                                    sAssumptionName = SResourceLoader.CreateString("str_FactorToggle", sFactorName);
                                    if (Analysis.Assumptions.Contains(sAssumptionName) && alLigitDependants.Contains(Analysis.Assumptions[sAssumptionName]) == false)
                                    {
                                        alLigitDependants.Add(Analysis.Assumptions[sAssumptionName]);
                                    }
                                }

                                // delete proportional weights
                                sAssumptionName = SResourceLoader.CreateString("str_ProportionalWeight", SResourceLoader.CreateString("str_FactorWeight", sFactorName));
                                if (Analysis.Indicators.Contains(sAssumptionName))
                                {
                                    // save this indicator to the dependants list
                                    alLigitDependants.Add(Analysis.Indicators[sAssumptionName]);
                                }
                            }
                        }
                    }
                }

                // The min and max indicators of the root suitability attribute are queued whenever
                // that attribute exists.
                if (parent != null)
                {
                    // delete min/max indicators
                    sAssumptionName = SResourceLoader.CreateString("str_AttrMax", parent.Name);
                    // save this indicator as well
                    if (Analysis.Indicators.Contains(sAssumptionName))
                    {
                        alLigitDependants.Add(Analysis.Indicators[sAssumptionName]);
                    }

                    sAssumptionName = SResourceLoader.CreateString("str_AttrMin", parent.Name);
                    // save this indicator as well
                    if (Analysis.Indicators.Contains(sAssumptionName))
                    {
                        alLigitDependants.Add(Analysis.Indicators[sAssumptionName]);
                    }
                }
                // Each attribute on the delete list is queued first, followed by everything
                // collected from its formula. It also brings its weight, toggle and
                // proportional-weight elements.
                foreach (ICVAttribute anAttribute in _alDeleteList)
                {
                    alLigitDependants.Add(anAttribute);
                    Analysis_GetDeleteElements(anAttribute.Formula, alLigitDependants);

                    // delete old factor weight
                    sAssumptionName = SResourceLoader.CreateString("str_FactorWeight", anAttribute.Name);
                    // save this assumption to the dependants list
                    if (Analysis.Assumptions.Contains(sAssumptionName))
                    {
                        alLigitDependants.Add(Analysis.Assumptions[sAssumptionName]);
                    }


                    // delete old factor toggle
                    sAssumptionName = SResourceLoader.CreateString("str_FactorToggle", anAttribute.Name);
                    // save this assumption to the dependants list
                    if (Analysis.Assumptions.Contains(sAssumptionName) && alLigitDependants.Contains(Analysis.Assumptions[sAssumptionName]) == false)
                    {
                        alLigitDependants.Add(Analysis.Assumptions[sAssumptionName]);
                    }

                    // delete old proportional weights
                    sAssumptionName = SResourceLoader.CreateString("str_ProportionalWeight", SResourceLoader.CreateString("str_FactorWeight", anAttribute.Name));
                    if (Analysis.Indicators.Contains(sAssumptionName))
                    {
                        // save this indicator to the dependants list
                        alLigitDependants.Add(Analysis.Indicators[sAssumptionName]);
                    }
                }

                // Removal runs from the last queued element to the first. For a deleted attribute,
                // the elements taken from its formula, which were queued after it, are therefore
                // removed before the attribute itself.
                for (iCntr = alLigitDependants.Count - 1; iCntr >= 0; iCntr--)
                {
                    theCVElement = (ICVElement)alLigitDependants[iCntr];
                    switch (theCVElement.ComponentType)
                    {
                        case ecv_ComponentType.Assumption:
                            // An alert is stored and the assumption's values are saved before it
                            // is removed, while its name and values can still be read.
                            StoreAlert(((ICVAssumption)theCVElement).Name, ecv_ComponentType.Assumption);
                            // Save Min and Max 
                            StoreAssumptionValues((ICVAssumption)theCVElement);

                            Analysis.Assumptions.Remove(((ICVAssumption)theCVElement).Name);
                            break;

                        case ecv_ComponentType.Attribute:
                            StoreAlert(((ICVAttribute)theCVElement).Name, ecv_ComponentType.Attribute, SuitabilityLayer);
                            // Attributes are always deleted from the suitability layer.
                            Analysis.Layers[SuitabilityLayer].Attributes.DeleteAttribute(((ICVAttribute)theCVElement).Name);

                            break;

                        case ecv_ComponentType.Indicator:
                            StoreAlert(((ICVIndicator)theCVElement).Name, ecv_ComponentType.Indicator);
                            Analysis.Indicators.Remove(((ICVIndicator)theCVElement).Name);
                            break;

                        // Component types other than assumption, attribute and indicator are left
                        // in the analysis.
                        default:
                            // do nothing
                            break;
                    }
                }

                ProgressBar.ShowIfOpen();
            }
            catch (Exception e)
            {
                CVError.ShowError(this, SResourceLoader.LoadString("err_Analysis_LegacyDelete"), e);
                WaitCursor.Show();
            }
        }
        #endregion

        #region Analysis_NormalizeAttribute()
        /// <summary>
        /// Writes a 0–100 normalised copy of anAttribute into an attribute named sAttrName. The
        /// copy is optionally scaled by a weight assumption. attribute_RawFactor is not read here,
        /// and indicatorElements is returned empty.
        /// </summary>
        private void Analysis_NormalizeAttribute(ICVAttribute anAttribute, string sAttrName,
            ecv_FormulaExecutionCondition fmlaCondition, 
            ICVAttribute attribute_RawFactor, bool hasRequiredFactor,
            string sFactorAssumption, out FactorElement normalFactor, out List<FactorElement> indicatorElements)
        {
            // The outputs are set before the try block. On failure the caller therefore gets a
            // FactorElement with no element and an empty list, rather than unassigned values.
            normalFactor = new FactorElement((ICVElement)null);
            indicatorElements = new List<FactorElement>();

            ICVAttribute theRangeAttribute = null;
            bool alreadyExists = false;
            try
            {
                ecv_FieldType eFieldType = 0;
                string sMCVFormula = null;
                string sPriorFormula = null;
                string sElemDescription;
                string sDescription = null;
                string sFormulaComment;
                string sCategory = null;

                sDescription = SResourceLoader.CreateString("str_SCalcualtionsCategory", SuitabilityName);
                // The normalised attribute's category is the suitability name itself.
                // CreateDeleteElement later pre-checks elements in that category.
                sCategory = SuitabilityName;

                sElemDescription = SResourceLoader.CreateString("str_ElemDescription", sAttrName, SuitabilityName);
                sDescription = SResourceLoader.CreateString("str_MeasureDescription", sAttrName);

                sFormulaComment = SResourceLoader.CreateString("str_FormulaComment", SuitabilityName);
                // Two line breaks separate the formula comment from the expression.
                sFormulaComment = Environment.NewLine + Environment.NewLine + sFormulaComment;
                string sAttrFullName = "Attribute:" + SuitabilityLayer + ":" + anAttribute.Name;

                // Normalized attributes are always of type ecv_FieldFloat as defined above.
                eFieldType = ecv_FieldType.Single;
                GetAttributeReference(sAttrName, eFieldType, out theRangeAttribute, out alreadyExists);
                theRangeAttribute.Description = sDescription;

                // normalize the range attribute
                sMCVFormula = "IfError( Norm ( [ " + sAttrFullName + " ], 0, 100 ";

                // if there is a required factor, then confine the normalization computation to the grids that are suitable,
                // in concept, any unsuitable grids need to be treated exactly like undefined grids in the calculation
                if (hasRequiredFactor)
                {
                    // The -1 here matches the Then (-1) value written by the required-factor score
                    // formulas. Those cells are left out of the range used for normalising.
                    sMCVFormula = sMCVFormula + ", Where( [" + sAttrFullName + "] <> " + Convert.ToString(-1) + " ) ";
                }

                sMCVFormula += "), 100)";

                // weigh attribute, if required
                if (sFactorAssumption != null)
                {
                    // With a weight assumption W the result becomes "[ Assumption:W ] * (
                    // IfError(...) )". A null assumption name leaves the result unweighted.
                    sMCVFormula = "[ Assumption:" + sFactorAssumption + " ] * ( " + sMCVFormula + " )";
                }

                sMCVFormula += sFormulaComment;

                VerifyFormula(sMCVFormula, sPriorFormula, ecv_ComponentType.Attribute, Analysis.Layers[SuitabilityLayer]);
                // As in the builders, an existing attribute whose formula text differs is flagged
                // as new in the returned FactorElement.
                if (alreadyExists)
                {
                    if (FormulasMatch(theRangeAttribute.Formula, sMCVFormula) == false)
                        alreadyExists = false;
                }
                theRangeAttribute.SetFormulaString(sMCVFormula);
                theRangeAttribute.LinkFormula();
                theRangeAttribute.Category = sCategory;

                theRangeAttribute.FormulaConditions = fmlaCondition;

                Analysis.RaiseComponentChanged(new ComponentEventArgs(theRangeAttribute));

                normalFactor = new FactorElement(theRangeAttribute, alreadyExists == false);

                ProgressBar.ShowIfOpen();
            }
            catch (Exception e)
            {
                CVError.ShowError(this, SResourceLoader.LoadString("err_NormalizeAttribute"), e);
                WaitCursor.Show();
            }
        }
        #endregion

        #region Lists methods
        #region AssembleDeleteElements()
        /// <summary>
        /// Fills the delete-elements list view with every element tied to the current factors.
        /// These are their attributes, weights and broken factors, plus what the dependency trace
        /// adds.
        /// </summary>
        private void AssembleDeleteElements()
        {
            try
            {
                ICollection icStandard;
                ArrayList alDeleteElements = new ArrayList();
                ICVElement theCVElem = null;
                ICVAttribute theCVAttr = null;
                string sCategory = null;
                string sMassCategory = null;
                string sName = null;
                string sType = null;
                string sDescrip = null;

                foreach (ListViewItem anItem in lstvwFactorSummary.Items)
                {
                    // The first column of the factor summary holds the factor's name, which is
                    // also its attribute name.
                    sName = anItem.SubItems[0].Text;

                    if (Analysis.Layers[SuitabilityLayer].Attributes.Contains(sName))
                    {
                        theCVAttr = Analysis.Layers[SuitabilityLayer].Attributes[sName];
                        alDeleteElements.Add(theCVAttr);

                        // For a proximity factor whose rule is the first proximity rule, the
                        // minimum-distance attribute stands in for the factor's own attribute when
                        // that attribute exists. The non-short-circuit & evaluates both tests.
                        if (anItem.SubItems[1].Text == Convert.ToString(rdoFactor_Proximity.Tag) &
                            ((FactorSummaryTag)anItem.Tag).Rule == Convert.ToString(cboFactor_ProximityRule.Items[0]))
                        {
                            // need to get the layer grid distance attribute instead of this attribute
                            sMassCategory = SResourceLoader.CreateString("str_FactorMinDist", sName);

                            if (Analysis.Layers[SuitabilityLayer].Attributes.Contains(sMassCategory))
                            {
                                // remove it from the list
                                alDeleteElements.Remove(theCVAttr);

                                // switch items
                                theCVAttr = Analysis.Layers[SuitabilityLayer].Attributes[sMassCategory];
                                alDeleteElements.Add(theCVAttr);
                            }
                        }
                    }

                    // save the weight
                    sMassCategory = SResourceLoader.CreateString("str_FactorWeight", sName);
                    if (Analysis.Assumptions.Contains(sMassCategory))
                    {
                        alDeleteElements.Add(Analysis.Assumptions[sMassCategory]);
                    }
                }

                // Factors recorded as broken are queued as well, so they can be offered for
                // removal.
                foreach (ICVElement brokenFactor in _alBrokenFactors)
                {
                    theCVElem = brokenFactor;
                    alDeleteElements.Add(brokenFactor);
                }

                // now filter all objects with dependant objects
                icStandard = ((CVDependencyList)Analysis.Scheduler.ScheduleElements(alDeleteElements, Analysis.Scenarios)).GetComponentList();
                icStandard = ((CVDependencyList)Analysis.Scheduler.TraceElements(icStandard, Analysis.Scenarios)).GetComponentList();

                bool isValidType;

                foreach (object vElem in icStandard)
                {
                    // Entries that are not analysis elements, and component types other than
                    // assumption, attribute and indicator, are skipped.
                    if (vElem is ICVElement)
                    {
                        theCVElem = (ICVElement)vElem;
                    }
                    else
                    {
                        theCVElem = null;
                    }

                    if (theCVElem != null)
                    {
                        isValidType = false;

                        switch (theCVElem.ComponentType)
                        {
                            case ecv_ComponentType.Assumption:
                                sName = ((ICVAssumption)theCVElem).Name;
                                sCategory = ((ICVAssumption)theCVElem).Category;
                                sType = "Assumption";
                                sDescrip = ((ICVAssumption)theCVElem).Description;
                                isValidType = true;
                                break;

                            case ecv_ComponentType.Attribute:
                                sName = ((ICVAttribute)theCVElem).Name;
                                sCategory = ((ICVAttribute)theCVElem).Category;
                                sType = "Attribute";
                                sDescrip = ((ICVAttribute)theCVElem).Description;
                                isValidType = true;
                                break;

                            case ecv_ComponentType.Indicator:
                                sName = ((ICVIndicator)theCVElem).Name;
                                sCategory = ((ICVIndicator)theCVElem).Category;
                                sType = "Indicator";
                                sDescrip = ((ICVIndicator)theCVElem).Description;
                                isValidType = true;
                                break;
                        }

                        if (isValidType)
                        {
                            // remove the shape attribute because this is a system critical attribute
                            if (!((sType == "Attribute") && (sName.ToUpper() == "SHAPE")))
                            {
                                CreateDeleteElement(SuitabilityName, sName, sCategory, sType, sDescrip);
                            }
                        }
                    }
                }
            }
            catch (Exception e)
            {
                CVError.ShowError(this, SResourceLoader.CreateString("err_AssembleDeleteElements", this.SuitabilityName), e);
            }
        }
        #endregion

        #region CreateDeleteElement()
        /// <summary>
        /// Adds one row to the delete-elements list. Column 0 holds the name, column 1 the type and
        /// column 2 the category, and the description goes in the Tag. Rows in the suitability's
        /// own categories start checked.
        /// </summary>
        private void CreateDeleteElement(string sMeasureCategory, string sName, string sCategory, string sType, string sDescrip)
        {
            // adds a deletable element to the delete elements ListView selection list
            try
            {
                ListViewItem olvwItem = new ListViewItem();
                string sMassCategory = null;
                sMassCategory = SResourceLoader.CreateString("str_SCalcualtionsCategory", sMeasureCategory);

                // Three empty subitems are added next to the item's own text, giving the four
                // subitems that the assignments below index into.
                for (int r = 1; r <= 3; r++)
                {
                    olvwItem.SubItems.Add("");
                }
                lstvwDeleteElements.Items.AddRange(new ListViewItem[] { olvwItem });

                olvwItem.SubItems[0].Text = sName;
                olvwItem.SubItems[2].Text = sCategory;
                olvwItem.SubItems[1].Text = sType;
                olvwItem.Tag = sDescrip;

                // A row is pre-checked when its name equals the time-scope suitability name, or
                // when its category matches the measure category or its calculations category. For
                // example, when called with the suitability name, as AssembleDeleteElements does,
                // the normalised attributes (category = suitability name) and the weight-total
                // indicator (calculations category) start checked.
                if (olvwItem.SubItems[0].Text == SResourceLoader.CreateString("str_TimeScopeSuitability", SuitabilityName) |
                    sCategory == sMeasureCategory | sCategory == sMassCategory)
                {
                    olvwItem.Checked = true;
                }
                else
                {
                    olvwItem.Checked = false;
                }
            }
            catch (Exception ex)
            {
                // Errors are reported and swallowed, so a failed row leaves the rest of the
                // list-building loop running.
                CVError.ShowError(this, SResourceLoader.LoadString("err_CreateDeleteElement"), ex);
            }
        }
        #endregion
        #endregion
    }
}
