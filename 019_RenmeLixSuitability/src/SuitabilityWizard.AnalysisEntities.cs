/*
 * Builds and maintains the analysis components behind a suitability model: per-factor raw and root
 * attributes, optional Yes/No toggle assumptions, the combined raw suitability attribute and a bar
 * chart of factor weights. Analysis_GetRootFactor picks a builder from the factor's formula type.
 * Each builder writes a formula string, checks it with VerifyFormula, stores it on an attribute
 * obtained from GetAttributeReference and raises RaiseComponentChanged. Builders return
 * RootRawElements, whose FactorElement flags mark elements that are new or whose formula changed.
 * A required factor's root attribute yields -1 when its criterion is met, and
 * Analysis_GetRawSuitability tests for that -1 to force the whole score to -1. The two
 * Analysis_GetDeleteElements overloads walk formulas to collect referenced elements for removal.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.ComponentModel;
using System.Data;
using System.Drawing;
using System.Linq;
using System.Windows.Forms;
using System.Globalization;

using RenmeLix.Analysis;
using RenmeLix.AnalysisUI;
using RenmeLix.BasicUI;

using ESRI.ArcGIS.Framework;
using ESRI.ArcGIS.Geodatabase;
using ESRI.ArcGIS.ADF.CATIDs;

using ESRI.ArcGIS.Carto;
using ProgressBar = RenmeLix.BasicUI.ProgressBar;


namespace RenmeLix.Suitability
{
	// *************************************************
	// SuitabilityWizard
	// *************************************************
	public partial class SuitabilityWizard : Form
    {
        #region 1. analysis entity utility functions
        /// <summary>
        /// Creates a Yes/No assumption with the specified name within the database TOC
        /// </summary>
        /// <param name="sFactorName">The name of the factor to create a Yes/No assumption for</param>
        private void Analysis_CreateYesNoAssumption(string sFactorName, out ICVAssumption assumptionYesNo, out bool alreadyExists)
        {
            // Both outputs are cleared first, so if an exception is caught below, callers get a
            // null assumption and alreadyExists false.
            assumptionYesNo = null;
            alreadyExists = false;
            try
            {
                ecv_RangeType RangeType = ecv_RangeType.ChoiceNumber;
                string sCategory = null;
                string sDescription = null;
                string sNameAssumBase = null;

                // <Factor>  toggle, e.g. "View Toggle" Discrete range with default true
                sNameAssumBase = this.SuitabilityName;
                sDescription = SResourceLoader.CreateString("str_FactorToggle", sFactorName);
                // In "New" mode the toggle text is made unique through the analysis assumption
                // collection. In any other mode the plain text is kept, so a toggle created by an
                // earlier run can be found again.
                if (_WizardMode == "New")
                    sDescription = this.Analysis.Assumptions.GetValidName(sDescription);
                sCategory = SResourceLoader.CreateString("str_YesNoAssumptionDesc", sFactorName);
                RangeType = ecv_RangeType.ChoiceBoolean;
                // GetAssumptionReference fills assumptionYesNo and reports whether it already
                // existed. The ChoiceNumber value set at the top is replaced by ChoiceBoolean just
                // before this call.
                GetAssumptionReference(sDescription, RangeType, false, sNameAssumBase, sCategory, out assumptionYesNo, out alreadyExists);

                // An assumption that already existed is left untouched, so its choices, default
                // and current value from an earlier run are kept.
                if (!alreadyExists)
                {
                    // The range is cast to a discrete range; if the range is of another kind the
                    // cast throws, and the catch below reports it.
                    ICVDiscreteRange discreteRange = (ICVDiscreteRange)assumptionYesNo.Range;
                    // Choices are added in the order True then False, and the default is True.
                    discreteRange.Choices.Add(bool.Parse("True"));
                    discreteRange.Choices.Add(bool.Parse("False"));

                    //set default value
                    discreteRange.Default = new CVValue(bool.Parse("True"));
                    // Decimals is set before the change notification, so listeners see the
                    // finished range, default and decimals together.
                    assumptionYesNo.Decimals = 1;
                    this.Analysis.RaiseComponentChanged(new ComponentEventArgs(assumptionYesNo));


                    // Applies the True default as the assumption's current value.
                    assumptionYesNo.SetValuesToDefault();
                }

            }
            
            catch (Exception error)
            {
                // Errors are shown to the user and not rethrown, so the caller continues with
                // whatever the out parameters hold at that point.
                CVError.ShowError(this, SResourceLoader.LoadString("err_CreateWeightAssumption"), error);
            }
        }
	
        /// <summary>
        /// Creates or updates the chart of the suitability factor weights.
        /// </summary>
        private void Analysis_CreateWeightsChart(Hashtable htWeights)
        {
            try
            {
                ICVChart chart = null;
                bool bExists = false;
                Color color = new Color();

                // add chart
                string sChartName = _Analysis.Charts.GetName(this.SuitabilityName,_chartSubTitle);
                // The chart name is derived from the suitability name and _chartSubTitle, so each
                // suitability has one weights chart that later runs find and update instead of
                // creating a second one.
                if (this.Analysis.Charts.Contains(sChartName))
                {
                        // bExists marks a reused chart. Its legend, value and 3D settings are not
                        // reset; only the axis values below are rewritten.
                        chart = this.Analysis.Charts[sChartName];
                        bExists = true;
                }
                else
                {
                    // A new chart is a bar chart with legend, value labels and 3D display switched
                    // on.
                    chart = Analysis.Charts.NewChart(
                        this.SuitabilityName, _chartSubTitle,ecv_ChartType.Bar);

                    chart.ShowLegend = true;
                    chart.ShowValues = true;
                    chart.Chart3D = true;
                }
                // The Y axis always starts at 0 and its label is cleared, whether the chart is new
                // or reused.
                chart.YMin = 0;
                chart.YLabel = "";

                // Each value is cast to both ICVElement and ICVAssumption, so every entry of
                // htWeights must be an assumption. A Hashtable has no defined order, so the order
                // of items and colours can differ between runs.
                foreach (object val in htWeights.Values)
                {
                    // The colour index equals the current item count: on a new chart the first
                    // weight gets scheme colour 0, the next 1, and so on. On a reused chart the
                    // index continues after the items already present.
                    color = GUIHelper.GetColorScheme(chart).GetColor(chart.Items.Count);
                    // On a new chart every weight is added. On a reused chart only weights without
                    // an item yet are added, so repeated runs do not duplicate entries.
                    if (!bExists || chart.GetItem((ICVElement)val) == null)
                        chart.NewItem((ICVElement)val, color, ((ICVAssumption)val).Name);
                    // YMax, YStep and Decimals are reassigned on every pass, so the last weight
                    // enumerated decides them. For example, a YMax of 10 gives YStep (10 - 0) / 10
                    // = 1, which makes ten axis steps.
                    chart.YMax = GUIHelper.GetElementMax((ICVElement)val);
                    chart.YStep = (chart.YMax - chart.YMin) / 10;
                    chart.Decimals = ((ICVAssumption)val).Decimals;
                }
                // A single change notification is raised for the chart, after all items are in
                // place.
                this.Analysis.RaiseComponentChanged(new ComponentEventArgs(chart));
                ProgressBar.ShowIfOpen();
            }
            
            catch (Exception error)
            {
                CVError.ShowError(this, SResourceLoader.LoadString("err_CreateWeightsChart"), error);
                WaitCursor.Show();
            }
        }

        /// <summary>
        /// Adds referenced lookup elements to the list of elements to delete
        /// </summary>
        /// <param name="fmla">The elements parent formula</param>
        /// <param name="alDelete">The list of items to delete</param>
        private void Analysis_GetDeleteElements(ICVFormula fmla, ArrayList alDelete)
        {
            // Only the direct operands are walked. A lookup operand ends its branch, and any other
            // operand is searched recursively with this same overload for nested lookups.
            foreach (ICVFormula operand in fmla.Operands)
            {
                // The lookup is reached through the operand object itself, not by parsing its text
                // as the three-argument overload does.
                CVOpLookup referencedLookup = operand as CVOpLookup;
                if (referencedLookup != null)
                {
                    // Only attribute lookups are collected here, and none the tool preserves (user
                    // fields); other operand kinds are searched recursively for nested lookups.
                    ICVElement MeElem = referencedLookup.GetLookup().GetElement();
                    // Checking alDelete first keeps the list free of duplicates when several
                    // operands reference the same attribute. Indicators and assumptions reached
                    // through lookups are never added by this overload.
                    if (MeElem.ComponentType == ecv_ComponentType.Attribute && !alDelete.Contains(MeElem) && !_SuitabilityTool.PreserveAttributes.Contains(MeElem))
                        alDelete.Add(MeElem);
                }
                else // operand is probably a complex function, not a lookup
                    Analysis_GetDeleteElements(operand, alDelete);
            }
        }
        /// <summary>
        /// Populates the array of new elements to be deleted during the cleanup process. This method
        /// recursively queries the formulas of all previously existing formula based elements.
        /// </summary>
        /// <param name="f">The formula we will inspect</param>
        /// <param name="alDelete">The list of items to delete</param>
        private void Analysis_GetDeleteElements(ICVFormula f, ArrayList alDelete, bool bTraceAttribute)
        {
            // Dispatches on the operator type, and each branch recurses into the operands listed.
            // Operator types not matched here are not descended into.
            try
            {
                if (f is CVOpIf)
                {
                    // The If operator's condition, Then and Else parts sit at operands 0, 1 and 2,
                    // and all three are searched with the caller's tracing flag.
                    Analysis_GetDeleteElements(f.GetOperand(0), alDelete, bTraceAttribute);
                    Analysis_GetDeleteElements(f.GetOperand(1), alDelete, bTraceAttribute);
                    Analysis_GetDeleteElements(f.GetOperand(2), alDelete, bTraceAttribute);
                }
                else if (f is CVOpIfError)
                {
                    Analysis_GetDeleteElements(f.GetOperand(0), alDelete, bTraceAttribute);
                }
                else if (f is CVOpNorm)
                {
                    Analysis_GetDeleteElements(f.GetOperand(0), alDelete, bTraceAttribute);
                }
                else if (f is CVOpElse || f is CVOpThen)
                {
                    Analysis_GetDeleteElements(f.GetOperand(0), alDelete, bTraceAttribute);
                }
                else if (f is CVOpEqual)
                {
                    Analysis_GetDeleteElements(f.GetOperand(0), alDelete, bTraceAttribute);
                    Analysis_GetDeleteElements(f.GetOperand(1), alDelete, bTraceAttribute);
                }
                else if (f is CVOpSubtract)
                {
                    Analysis_GetDeleteElements(f.GetOperand(0), alDelete, bTraceAttribute);
                    Analysis_GetDeleteElements(f.GetOperand(1), alDelete, bTraceAttribute);
                }
                else if (f is CVOpMultiply)
                {
                    Analysis_GetDeleteElements(f.GetOperand(0), alDelete, bTraceAttribute);
                    Analysis_GetDeleteElements(f.GetOperand(1), alDelete, bTraceAttribute);
                }
                else if (f is CVOpDivide)
                {
                    Analysis_GetDeleteElements(f.GetOperand(0), alDelete, bTraceAttribute);
                }

                else if (f is CVOpParen)
                {
                    // A parenthesised group turns attribute tracing on for everything inside it,
                    // whatever bTraceAttribute was. Attributes looked up inside parentheses
                    // therefore also have their own formulas searched.
                    Analysis_GetDeleteElements(f.GetOperand(0), alDelete, true);
                }

                else if (f is CVOpLookup)
                {
                    // The lookup operand's text is parsed in the context of the suitability layer
                    // to resolve the element and the lookup type.
                    ICVLookup lookup = CVFormulaHelper.ParseLookup(
                        this.Analysis, f.GetOperand(0).FormulaString, this.SuitabilityLayer);
                    ICVElement element = lookup.GetElement();
                    switch (lookup.Type)
                    {
                        case ecv_LookupType.Attribute:
                            // Attributes listed in PreserveAttributes are never added, and their
                            // formulas are not searched either.
                            if (!alDelete.Contains(element) && !_SuitabilityTool.PreserveAttributes.Contains(element))
                            {
                                alDelete.Add(element);
                                // The nested call passes false. Example: for the formula (
                                // [Attribute:A] ), where A = [Attribute:B] * 2 and B =
                                // [Attribute:C], A and B are added but C is not.
                                if (bTraceAttribute)
                                {
                                    // if this is an attribute, delete any sub elements (up to one level deep)
                                    Analysis_GetDeleteElements(((ICVAttribute)element).Formula, alDelete, false);
                                }
                            }
                            break;
                        // Indicators and assumptions are checked only for duplicates, not against
                        // PreserveAttributes.
                        case ecv_LookupType.Indicator:
                            if (!alDelete.Contains(element))
                            {
                                alDelete.Add(element);
                            }
                            break;
                        case ecv_LookupType.Assumption:
                            if (!alDelete.Contains(element))
                                alDelete.Add(element);
                            break;
                    }
                }
            }
            
            catch (Exception error)
            {
                // A failure is reported with the formula text and not rethrown, so alDelete keeps
                // whatever was added before the error.
                CVError.ShowError(this,
                    SResourceLoader.CreateString("err_GetDeleteElements", f.FormulaString), error);
            }
        }
        #endregion 1. analysis entity utility functions

        #region 2. creation of suitability entities in analysis
        /// <summary>
        /// Creates a raw suitability score based on the supplied formula and name in the passed
        /// in analysis. Returns a reference to the suitability attribute.
        /// </summary>
        private void Analysis_GetRawSuitability(Hashtable htWeights, Hashtable htNormFactors,
            List<FactorElement> requiredFactors, out ICVAttribute rawSuitability, out bool alreadyExists)
        {
            // Outputs are cleared first, so after a caught exception callers get null and false.
            rawSuitability = null;
            alreadyExists = false;
            try
            {
                ecv_FieldType FieldType = default(ecv_FieldType);
                int i = 0;
                string sCategory = null;
                string sSumFmla = null;
                string sDescription = null;
                string sRequiredFmla = "";
                string sFmla = "";
                string sFormulaComment = null;

                sFormulaComment = SResourceLoader.CreateString("str_FormulaComment", this.SuitabilityName);
                // The formula comment is placed after two line breaks at the end of the formula
                // text. Every builder appends it the same way.
                sFormulaComment = Environment.NewLine + Environment.NewLine + sFormulaComment;

                sCategory = SResourceLoader.CreateString
                    ("str_SCalcualtionsCategory", this.SuitabilityName);

                sSumFmla = SResourceLoader.CreateString("str_RawSuitability", this.SuitabilityName);
                // Only in "New" mode is the name made unique within the suitability layer.
                // Otherwise the generated name is reused, so the existing attribute is picked up
                // again.
                if (_WizardMode == "New")
                    sSumFmla = GetValidName(sSumFmla, this.SuitabilityLayer);
                sDescription = SResourceLoader.CreateString("str_MeasureDescription",this.SuitabilityName);
                FieldType = ecv_FieldType.Double;
                // GetAttributeReference supplies the Double attribute and reports whether it
                // existed. The description is set on it right away, before the formula is known.
                GetAttributeReference(sSumFmla, FieldType, out rawSuitability, out alreadyExists);
                rawSuitability.Description = sDescription;

                // Builds an Or chain with one -1 test per required factor. For factors R1 and R2
                // it yields "( [Attribute:R1] = -1) Or ( [Attribute:R2] = -1)". The -1 matches the
                // Then (-1) result of the builders' required root formulas.
                foreach (FactorElement fe in requiredFactors)
                {
                    if (sRequiredFmla != "")
                    {
                        sRequiredFmla += " Or ";
                    }
                    sRequiredFmla = sRequiredFmla + "( [Attribute:" + fe.Element.Name + "] = -1)";
                }

                i = 1;
                // Each normalized factor becomes one summed term. The term is named by the
                // attribute stored in htNormFactors, not by the key; the key only links the factor
                // to its weight.
                foreach (object key in htNormFactors.Keys)
                {
                    sFmla = sFmla + "( [Attribute:" + ((ICVAttribute)htNormFactors[key]).Name + "]";
                    // A factor with an entry in htWeights is multiplied by that weight assumption.
                    if (IsInCollection(key, htWeights.Keys))
                    {
                        sFmla = sFmla + " * [Assumption:" + ((ICVElement)htWeights[key]).Name + "] )";
                    }
                    else if (htWeights.Count > 0)
                    {
                        // A factor without a weight gets a fixed multiplier of 5 when other
                        // factors have weights. When htWeights is empty, every term stays
                        // unweighted.
                        sFmla += " * 5 )";
                    }
                    else
                    {
                        sFmla += " )";
                    }
                    // i counts terms from 1, so " + " goes between terms but not after the last.
                    // For example, A weighted by WA and B unweighted give "( [Attribute:A] *
                    // [Assumption:WA] ) + ( [Attribute:B] * 5 )".
                    if (i < htNormFactors.Count)
                    {
                        sFmla += " + ";
                    }
                    i++;
                }

                // avoid wierdness when nothing is checked
                if (sFmla == "")
                {
                    // With no normalized factors the score is the constant 100, so the formula is
                    // never empty.
                    sFmla = "100";
                }

                if (sRequiredFmla != "")
                {
                    // Wraps the sum so that any required factor at -1 makes the whole score -1.
                    // With one required factor R the result is "If ( ( ( [Attribute:R] = -1) ),
                    // Then (-1), Else ( <sum> ) )".
                    sFmla = "If ( ( " + sRequiredFmla + " ), " +
                        "Then (-1), " + "Else ( " + sFmla + " ) )";
                }
                sFmla = sFmla + sFormulaComment;
                // The finished text is checked against the suitability layer before anything is
                // written to the attribute.
                VerifyFormula(sFmla, sSumFmla, ecv_ComponentType.Attribute,
                    this.Analysis.Layers[this.SuitabilityLayer]);

                // alreadyExists stays true only if the attribute existed and its current formula
                // matches the new text by FormulasMatch. Otherwise callers treat the attribute as
                // new or changed.
                if (!alreadyExists ||
                    !FormulasMatch(rawSuitability.Formula, sFmla))
                    alreadyExists = false;

                // The formula is always rewritten and relinked, even when it matched, and the
                // category is reset to the calculations category.
                rawSuitability.SetFormulaString(sFmla);
                rawSuitability.LinkFormula();
                rawSuitability.Category = sCategory;
                this.Analysis.RaiseComponentChanged(new ComponentEventArgs(rawSuitability));
                ProgressBar.ShowIfOpen();
            }
            
            catch (Exception error)
            {
                // Errors are shown and not rethrown, so rawSuitability may be null or only partly
                // set up.
                CVError.ShowError(this, SResourceLoader.LoadString("err_GetRawSuitability"), error);
                WaitCursor.Show();
            }            
        }

        /// <summary>
        /// Creates two model-based attributes based on the entries in the passed
        /// in suitability factor tag. These new attributes are the raw factor value field which
        /// returns the value of the relevant measure and the factor root element
        /// which returns 0 if the input passes all "required" factor criteria.
        /// </summary>
        private RootRawElements Analysis_GetRootFactor(FactorSummaryTag oFactorSummaryTag,
            ecv_FormulaExecutionCondition fmlaCondition)
        {
            try
            {
                ICVUnit LayerUnits = null;

                string sCalcCategory = null;
                string sElemDescription = null;
                string sFormulaComment = null;
                RootRawElements _elements = null;

                // The category, description and formula comment are built once here and passed to
                // whichever builder is chosen.
                sCalcCategory = SResourceLoader.CreateString
                    ("str_SCalcualtionsCategory", this.SuitabilityName);

                string sSuitabilityLayer = this.SuitabilityName;

                string sFactorName = oFactorSummaryTag.Name;

                // attribute: <FactorName>
                sElemDescription = SResourceLoader.CreateString("str_ElemDescription",
                    sFactorName, this.SuitabilityName);

                sFormulaComment = SResourceLoader.CreateString("str_FormulaComment",
                    this.SuitabilityName);
                sFormulaComment = Environment.NewLine + Environment.NewLine + sFormulaComment;

                // The units of the suitability layer are resolved once for all builders. The
                // proximity builders copy their plural name onto the raw attribute.
                LayerUnits = CVUnits.Instance[CVFormulaHelper.GetUnits(this.Analysis.Layers[this.SuitabilityLayer])];

                // Any formula type containing "Proximity" goes to a proximity builder. The other
                // types are matched exactly against the Tag values of the overlap, grid value and
                // from-attribute radio buttons.
                if (oFactorSummaryTag.FormulaType.IndexOf("Proximity") != -1)
                {
                    // A null ProximityType is treated like "Proximity" and handled by the
                    // minimum-distance builder. Every other value goes to
                    // BuildProximityOtherFactor.
                    if (oFactorSummaryTag.ProximityType == "Proximity" || oFactorSummaryTag.ProximityType == null)
                    {
                        _elements = BuildProximityFactor(oFactorSummaryTag, sCalcCategory,
                            sElemDescription, sFormulaComment, LayerUnits, fmlaCondition);
                    }
                    else
                    {
                        _elements = BuildProximityOtherFactor(oFactorSummaryTag, sCalcCategory,
                            sElemDescription, sFormulaComment, LayerUnits, fmlaCondition);
                    }
                }
                else if (oFactorSummaryTag.FormulaType == Convert.ToString(this.rdoFactor_Overlap.Tag))
                {
                    _elements = BuildOverlapFactor(oFactorSummaryTag, sCalcCategory,
                        sElemDescription, sFormulaComment, LayerUnits, fmlaCondition);
                }
                else if (oFactorSummaryTag.FormulaType == Convert.ToString(this.rdoFactor_GridValue.Tag))
                {
                    _elements = BuildGridValueFactor(oFactorSummaryTag, sCalcCategory, 
                        sElemDescription, sFormulaComment, LayerUnits, fmlaCondition);
                }
                else if (oFactorSummaryTag.FormulaType == Convert.ToString(this.rdoFactor_FromAttribute.Tag))
                {
                    _elements = BuildLinkedAttributeFactor(oFactorSummaryTag, sCalcCategory,
                        sElemDescription, sFormulaComment, LayerUnits, fmlaCondition);
                }

                // For a required factor, the raw attribute's category is replaced by the
                // suitability name, which overrides the calculations category the builder set.
                if (oFactorSummaryTag.IsRequired)
                    _elements.RawAttribute.Element.Category = sSuitabilityLayer;

                ProgressBar.ShowIfOpen();
                return _elements;
            }
            
            catch (Exception error)
            {
                CVError.ShowError(this, SResourceLoader.LoadString("err_GetRootFactor"), error);
                WaitCursor.Show();
            }

            // Reached only after an exception, so callers must handle a null result.
            return null;
        }

        private bool FormulasMatch(ICVFormula formula1, string formulaStr2)
        {
            string form1 = formula1.FormulaString;
            // The new text is parsed with a parser from the analysis formula engine, and the
            // FormulaString of both formulas is compared ignoring case with invariant culture. Two
            // texts therefore match when the parser renders them the same way.
            ICVFormulaParser fp = _Analysis.FormulaEngine.CreateFormulaParser();
            ICVFormula f = fp.Parse(formulaStr2);
            string form2 = f.FormulaString;

            return (String.Compare(form1, form2,true,CultureInfo.InvariantCulture) == 0);
        }

        private RootRawElements BuildOverlapFactor(
            FactorSummaryTag oFactorSummaryTag,
            string sCalcCategory, string sElemDescription, string sFormulaComment,
            ICVUnit LayerUnits, ecv_FormulaExecutionCondition fmlaCondition)
        {
            ecv_FieldType FieldType = default(ecv_FieldType);
            ICVAttribute rootFactorElement = null;
            ICVAttribute rawFactorElement = null;
            string sFormula = null;
            string sFactorRaw = null;
            string sFactorName = oFactorSummaryTag.Name;

            bool alreadyExists = false;
            bool factorAlreadyExists = false;

            //create base attribute (raw)
            sFactorRaw = SResourceLoader.CreateString("str_FactorRawValue", sFactorName);
            // When the tag carries no attribute yet, the name is made unique in the suitability
            // layer. When it has one, the generated name is kept so the earlier element is found
            // again.
            if (oFactorSummaryTag.Attribute == null)
                sFactorRaw = GetValidName(sFactorRaw, SuitabilityLayer);
            FieldType = ecv_FieldType.Double;
            GetAttributeReference(sFactorRaw, FieldType, out rawFactorElement, out factorAlreadyExists);
            rawFactorElement.Description = sElemDescription;
            rawFactorElement.Category = sCalcCategory;
            

            // A polygon suitability layer gets a containment test with a 0 or 100 result. Every
            // other geometry type gets the overlapping share of its own area, scaled by 100.
            if (this.Analysis.Layers[this.SuitabilityLayer].GeometryType == ecv_GeometryType.Polygon)
            {
                sFormula = "IsContainedIn( [Layer:" + oFactorSummaryTag.TargetLayer.Name + "]";

                // The where clause is inserted unchanged inside Where( ). A clause made only of
                // spaces counts as empty.
                if (oFactorSummaryTag.WhereClause.Trim(' ') != "")
                    sFormula = sFormula + ", Where( " + oFactorSummaryTag.WhereClause + " ) )";
                else
                    sFormula = sFormula + " )";

                //if Restraint
                if (oFactorSummaryTag.Rule == Convert.ToString(this.cboFactor_OverlapRule.Items[1]) && !oFactorSummaryTag.IsRequired)
                {
                    // The second entry of the overlap rule combo inverts the score, but only for
                    // factors that are not required, because a required factor is judged by its
                    // own root test. Example: "If ( IsContainedIn( [Layer:Wetlands] ), Then ( 0 ),
                    // Else ( 100 ) )".
                    sFormula = "If ( " + sFormula + ", Then ( 0 ), Else ( 100 ) )";
                }

                else
                {
                    sFormula = "If ( " + sFormula + ", Then ( 100 ), Else ( 0 ) )";
                }
            }

            else
            {
                // The denominator is the area of the suitability feature's own Shape.
                string sTargetLayerPolyArea = "Area( [ Attribute:Shape ] )";

                // Example: an overlap area of 30 on a feature of area 120 gives 30 / 120 = 0.25,
                // scored 25 after the * 100. As a restraint it scores (1 - 0.25) * 100 = 75.
                sFormula = "OverlapArea( [Layer:" + oFactorSummaryTag.TargetLayer.Name + "]";

                if (oFactorSummaryTag.WhereClause.Trim(' ') != "")
                    sFormula = sFormula + ", Where( " + oFactorSummaryTag.WhereClause + " ) )";
                else
                    sFormula = sFormula + " )";

                //if Restraint
                if (oFactorSummaryTag.Rule == Convert.ToString(this.cboFactor_OverlapRule.Items[1]) && !oFactorSummaryTag.IsRequired)
                    sFormula = "(1 - ( " + sFormula + " / " + sTargetLayerPolyArea + " ))";
                else
                    sFormula = "( " + sFormula + " / " + sTargetLayerPolyArea + " )";

                //Normalize
                sFormula = sFormula + " * 100";
            }

            // The comment is appended only after the formula is complete, so it never ends up
            // inside a wrapping If.
            sFormula = sFormula + sFormulaComment;

            VerifyFormula(sFormula, sFactorRaw,
                ecv_ComponentType.Attribute, this.Analysis.Layers[SuitabilityLayer]);

            // factorAlreadyExists stays true only when the raw attribute existed and its formula
            // is unchanged.
            if (!factorAlreadyExists ||
                !FormulasMatch(rawFactorElement.Formula, sFormula))
                factorAlreadyExists = false;

            // The raw formula is applied and linked, and the caller's execution condition is set
            // on it.
            rawFactorElement.SetFormulaString(sFormula);
            rawFactorElement.LinkFormula();
            rawFactorElement.FormulaConditions = fmlaCondition;
            this.Analysis.RaiseComponentChanged(new ComponentEventArgs(rawFactorElement));

            //base new root factor
            rootFactorElement = rawFactorElement;
            // Until a required root is built below, root and raw are the same attribute and share
            // one new-or-changed flag.
            alreadyExists = factorAlreadyExists;

            //if required add a new root factor element
            if (oFactorSummaryTag.IsRequired)
            {
                // create root factor
                sFactorRaw = sFactorName;
                // The root attribute is named after the factor itself, unlike the raw attribute,
                // which uses the str_FactorRawValue text.
                if (oFactorSummaryTag.Attribute == null)
                    sFactorRaw = GetValidName(sFactorRaw, SuitabilityLayer);
                FieldType = ecv_FieldType.Double;
                GetAttributeReference(sFactorRaw, FieldType, out rootFactorElement, out alreadyExists);
                sElemDescription = SResourceLoader.CreateString("str_MeasureDescription", sFactorRaw);
                rootFactorElement.Description = sElemDescription;
              
                
                // The root formula references the raw attribute qualified by the suitability layer
                // and applies the tag's operator and input. For example, ">" with input 50 gives
                // "If ( ( [ Attribute:Layer1:RawA ] > 50 ), Then (-1),Else (0) )".
                sFormula = "If ( ( [ Attribute:" + SuitabilityLayer + ":" + rawFactorElement.Name +
                    " ] " + oFactorSummaryTag.RequiredOperator + " " + oFactorSummaryTag.RequiredInput +
                    " ), Then (-1),Else (0) )";
                
                //Add Factor Weight
                if (oFactorSummaryTag.HasYesNoAssumption && oFactorSummaryTag.YesNoAssumptionName != null)
                {
                    // With a Yes/No toggle, the whole -1/0 test is multiplied by that assumption.
                    // Both a toggle flag and a name are needed.
                    sFormula = "[ Assumption:" + oFactorSummaryTag.YesNoAssumptionName + " ] * ( " + sFormula + " )";
                }
                
                sFormula = sFormula + sFormulaComment;

                VerifyFormula(sFormula, sFactorRaw,
                    ecv_ComponentType.Attribute, this.Analysis.Layers[SuitabilityLayer]);
                rootFactorElement.Category = sCalcCategory;

                if (!alreadyExists ||
                    !FormulasMatch(rootFactorElement.Formula, sFormula))
                    alreadyExists = false;

                // The root formula is written even when it matched, with the same execution
                // condition as the raw attribute.
                rootFactorElement.SetFormulaString(sFormula);
                rootFactorElement.LinkFormula();
                rootFactorElement.FormulaConditions = fmlaCondition;
                this.Analysis.RaiseComponentChanged(new ComponentEventArgs(rootFactorElement));
            }
            // The second argument of each FactorElement is true when that element is new or its
            // formula changed.
            return new RootRawElements(
                new FactorElement(rawFactorElement, !factorAlreadyExists),
                new FactorElement(rootFactorElement, !alreadyExists));
        }
        
        /// <summary>
        /// Based on the flag in the passed in suitability factor, which indicates that this element
        /// is the root of a proximity type factor (under the suitability root factor), creates two 
        /// new attribute elements. The new attributes are either the raw value of the proximity factor,
        /// such as the closes distance the parcel is to a single layer of trails, or for special processing
        /// this and the root of this factor.
        /// </summary>
        private RootRawElements BuildProximityFactor(
            FactorSummaryTag oFactorSummaryTag,
            string sCalcCategory, string sElemDescription, string sFormulaComment,
            ICVUnit LayerUnits, ecv_FormulaExecutionCondition fmlaCondition)
        {
            ecv_FieldType FieldType = default(ecv_FieldType);
            ICVAttribute rootFactorElement = null;
            ICVAttribute rawFactorElement = null;
            string sFormula = null;
            string sFactorRaw = null;

            bool factorAlreadyExists = false;
            bool alreadyExists = false;

            string sFactorName = oFactorSummaryTag.Name;
           
            //create raw element <FactorName>
            sFactorRaw = SResourceLoader.CreateString("str_FactorRawValue", sFactorName);
            if (oFactorSummaryTag.Attribute == null)
                sFactorRaw = GetValidName(sFactorRaw, SuitabilityLayer);
            FieldType = ecv_FieldType.Double;
            GetAttributeReference(sFactorRaw, FieldType, out rawFactorElement, out factorAlreadyExists);
            rawFactorElement.Description = sElemDescription;
            rawFactorElement.Category = sCalcCategory;
            // The raw distance is labelled with the suitability layer's plural unit name.
            rawFactorElement.Units = LayerUnits.PluralName;


            //build and create raw element for factor <FactorName>
            sFormula = "MinDistance( [Layer:" + oFactorSummaryTag.TargetLayer.Name + "]";

            // reverse the calculation is this is an infrastructure
            if (!oFactorSummaryTag.IsRequired && oFactorSummaryTag.Rule == Convert.ToString(this.cboFactor_ProximityRule.Items[0]))
            {
                // For a factor that is not required and whose rule is the first proximity-rule
                // entry, the distance is negated, so a nearer feature gives a higher value.
                // Example: "-MinDistance( [Layer:Roads] )".
                sFormula = "-" + sFormula;
            }

            // The where clause goes inside the MinDistance call, after the minus sign has already
            // been placed in front.
            if (oFactorSummaryTag.WhereClause.Trim(' ') != "")
                sFormula = sFormula + ", Where( " + oFactorSummaryTag.WhereClause + " ) )";
            else
                sFormula = sFormula + " )";

           
            sFormula = sFormula + sFormulaComment;

            VerifyFormula(sFormula, sFactorRaw,
                ecv_ComponentType.Attribute, this.Analysis.Layers[SuitabilityLayer]);

            // As in the other builders, the flag stays true only for an existing attribute whose
            // formula is unchanged.
            if (!factorAlreadyExists ||
                !FormulasMatch(rawFactorElement.Formula, sFormula))
                factorAlreadyExists = false;

            rawFactorElement.SetFormulaString(sFormula);
            rawFactorElement.LinkFormula();
            rawFactorElement.FormulaConditions = fmlaCondition;
            this.Analysis.RaiseComponentChanged(new ComponentEventArgs(rawFactorElement));

           

            //if required validate and add calc factor element
            if (oFactorSummaryTag.IsRequired)
            {
                //create regular root element
                sFactorRaw = sFactorName;
                // A required proximity factor gets a separate root attribute named after the
                // factor, which applies the -1/0 pass test to the raw distance.
                if (oFactorSummaryTag.Attribute == null)
                    sFactorRaw = GetValidName(sFactorRaw, SuitabilityLayer);
                FieldType = ecv_FieldType.Double;
                GetAttributeReference(sFactorRaw, FieldType, out rootFactorElement, out alreadyExists);
                sElemDescription = SResourceLoader.CreateString("str_MeasureDescription", sFactorRaw);
                rootFactorElement.Description = sElemDescription;
                // Example: operator "<=" with input 1000 yields -1 for features whose minimum
                // distance is at most 1000 layer units.
                sFormula = "If ( ( [ Attribute:" + SuitabilityLayer + ":" + rawFactorElement.Name +
                    " ] " + oFactorSummaryTag.RequiredOperator + " " + oFactorSummaryTag.RequiredInput +
                    " ), Then (-1),Else (0) )";
                
                //Add Factor Weight
                if (oFactorSummaryTag.HasYesNoAssumption && oFactorSummaryTag.YesNoAssumptionName != null)
                {
                    sFormula = "[ Assumption:" + oFactorSummaryTag.YesNoAssumptionName + " ] * ( " + sFormula + " )";
                }
                
                sFormula = sFormula + sFormulaComment;

                VerifyFormula(sFormula, sFactorRaw,
                    ecv_ComponentType.Attribute, this.Analysis.Layers[SuitabilityLayer]);

                rootFactorElement.Category = sCalcCategory;

                if (!alreadyExists ||
                    !FormulasMatch(rootFactorElement.Formula, sFormula))
                    alreadyExists = false;

                rootFactorElement.SetFormulaString(sFormula);
                rootFactorElement.LinkFormula();
                rootFactorElement.FormulaConditions = fmlaCondition;
                this.Analysis.RaiseComponentChanged(new ComponentEventArgs(rootFactorElement));
            }

            //ele not required root and raw are the same element
            else 
            {
                // A factor that is not required has no separate root, so root and raw are the same
                // attribute and share one flag.
                rootFactorElement = rawFactorElement;
                alreadyExists = factorAlreadyExists;
            }

            return new RootRawElements(
                new FactorElement(rawFactorElement, !factorAlreadyExists),
                new FactorElement(rootFactorElement, !alreadyExists));
        }

        private RootRawElements BuildProximityOtherFactor(FactorSummaryTag oFactorSummaryTag,
            string sCalcCategory, string sElemDescription, string sFormulaComment,
            ICVUnit LayerUnits, ecv_FormulaExecutionCondition fmlaCondition)
        {
            ecv_FieldType FieldType = default(ecv_FieldType);
            ICVAttribute rootFactorElement = null;
            ICVAttribute rawFactorElement = null;
            string sFormula = null;
            string sProx = null;
            string sFactorRaw = null;
            string sFactorName = oFactorSummaryTag.Name;
            bool alreadyExists = false;
            bool factorAlreadyExists = false;
            bool useLayerCount = false;
            // Maps the ProximityType display text to a formula function name. Only "Proximity
            // Count" switches to a layer argument instead of a target field.
            switch (oFactorSummaryTag.ProximityType)
            {
                case "Proximity Sum":
                    sProx = "ProximitySum";
                    break;
                case "Weighted Proximity Sum":
                    sProx = "ProximityWeightedSum";
                    break;
                case "Proximity Average":
                    sProx = "ProximityAvg";
                    break;
                case "Weighted Proximity Average":
                    sProx = "ProximityWeightedAvg";
                    break;
                case "Proximity Count":
                    sProx = "ProximityCount";
                    useLayerCount = true;
                    break;
            }
            //create base attribute (raw means raw value, regular attribute)
            sFactorRaw = SResourceLoader.CreateString("str_FactorRawValue", sFactorName);
            // The same naming rule as the other builders: the name is made unique only when the
            // tag has no attribute yet.
            if (oFactorSummaryTag.Attribute == null)
                sFactorRaw = GetValidName(sFactorRaw, SuitabilityLayer);

            ICVAttribute targetAttribute = oFactorSummaryTag.TargetField;
            FieldType = ecv_FieldType.Double;
            GetAttributeReference(sFactorRaw, FieldType, out rawFactorElement, out factorAlreadyExists);
            rawFactorElement.Description = sElemDescription;
            rawFactorElement.Category = sCalcCategory;
            rawFactorElement.Units = LayerUnits.PluralName;

            if (useLayerCount)
            {
                // A count refers to the target layer itself, so the target field is not used.
                sFormula = sProx + "( [Layer:" + oFactorSummaryTag.TargetLayer.Name + "], ";
            }
            else
            {
                // Other types reference the target field qualified by the target layer. With
                // MaxDistance 500 this gives, for example, "ProximitySum( [Attribute:Wells:Yield],
                // 500 )".
                sFormula = sProx + "( [Attribute:" + oFactorSummaryTag.TargetLayer.Name +
                    ":" + targetAttribute.Name + "], ";
            }
            // MaxDistance is appended as text, unchanged.
            sFormula = sFormula + oFactorSummaryTag.MaxDistance;

            if (oFactorSummaryTag.WhereClause.Trim(' ') != "")
                sFormula = sFormula + ", Where( " + oFactorSummaryTag.WhereClause + " ) )";
            else
                sFormula = sFormula + " )";

            // reverse the calculation if this is an infrastructure
            if (!oFactorSummaryTag.IsRequired && oFactorSummaryTag.Rule == Convert.ToString(this.cboFactor_ProximityRule.Items[1]))
            {
                // Here the second proximity-rule entry triggers negation, and the minus goes in
                // front of the whole call, Where clause included.
                sFormula = "-" + sFormula;
            }

            // The comment follows any negation, so it stays the last part of the text.
            sFormula = sFormula + sFormulaComment;

            VerifyFormula(sFormula, sFactorRaw,
                ecv_ComponentType.Attribute, this.Analysis.Layers[SuitabilityLayer]);

            // As in the other builders, the flag stays true only for an existing attribute whose
            // formula is unchanged.
            if (!factorAlreadyExists ||
                !FormulasMatch(rawFactorElement.Formula, sFormula))
                factorAlreadyExists = false;

            rawFactorElement.SetFormulaString(sFormula);
            rawFactorElement.LinkFormula();
            rawFactorElement.FormulaConditions = fmlaCondition;
            this.Analysis.RaiseComponentChanged(new ComponentEventArgs(rawFactorElement));

            //if required validate and add
            if (oFactorSummaryTag.IsRequired)
            {
               //create regular root element
                sFactorRaw = sFactorName;
                // A required factor gets a root attribute named after the factor, which tests the
                // raw proximity value with the tag's operator and input.
                if (oFactorSummaryTag.Attribute == null)
                    sFactorRaw = GetValidName(sFactorRaw, SuitabilityLayer);
                FieldType = ecv_FieldType.Double;
                GetAttributeReference(sFactorRaw, FieldType, out rootFactorElement, out alreadyExists);
                sElemDescription = SResourceLoader.CreateString("str_MeasureDescription", sFactorRaw);
                rootFactorElement.Description = sElemDescription;
                // The root test reads the raw value through its layer-qualified name and yields -1
                // when the criterion holds, else 0.
                sFormula = "If ( ( [ Attribute:" + SuitabilityLayer + ":" + rawFactorElement.Name +
                    " ] " + oFactorSummaryTag.RequiredOperator + " " + oFactorSummaryTag.RequiredInput +
                    " ), Then (-1),Else (0) )";
                
                //Add Factor Weight
                if (oFactorSummaryTag.HasYesNoAssumption && oFactorSummaryTag.YesNoAssumptionName != null)
                {
                    sFormula = "[ Assumption:" + oFactorSummaryTag.YesNoAssumptionName + " ] * ( " + sFormula + " )";
                }
                
                sFormula = sFormula + sFormulaComment;

                VerifyFormula(sFormula, sFactorRaw,
                    ecv_ComponentType.Attribute, this.Analysis.Layers[SuitabilityLayer]);

                rootFactorElement.Category = sCalcCategory;

                if (!alreadyExists ||
                    !FormulasMatch(rootFactorElement.Formula, sFormula))
                    alreadyExists = false;

                rootFactorElement.SetFormulaString(sFormula);
                rootFactorElement.LinkFormula();
                rootFactorElement.FormulaConditions = fmlaCondition;
                this.Analysis.RaiseComponentChanged(new ComponentEventArgs(rootFactorElement));
            }
            else
            {
                //ele not required root and raw are the same element
                rootFactorElement = rawFactorElement;
                // The shared flag means callers see one new-or-changed state for the single
                // attribute.
                alreadyExists = factorAlreadyExists;
            }

            // The raw and root FactorElements are returned together, each flagged new or changed
            // independently.
            return new RootRawElements(
                new FactorElement(rawFactorElement, !factorAlreadyExists),
                new FactorElement(rootFactorElement, !alreadyExists));
        }
        #endregion 2. creation of suitability entities in analysis

    }
}
