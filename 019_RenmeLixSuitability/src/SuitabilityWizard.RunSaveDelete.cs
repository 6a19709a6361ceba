/*
 * Runs, saves and deletes suitability analyses from the wizard form. SaveSuitabilityFactor turns
 * the factor page controls into a FactorSummaryTag kept on a row of lstvwFactorSummary.
 * RunSuitabilityAnalysis later reads those rows to build, for each factor, a root attribute, an
 * optional yes/no assumption, and either a normalized attribute with an optional weight or a
 * requirement. It then combines them into raw and normalized suitability scores and records the
 * factors on _SuitabilityTool. DeleteSuitability removes the tool attribute, the checked elements
 * and any categories left empty. The reference and naming helpers reuse components by name or
 * create them, and loop until a name conflicts with nothing.
 */
using System;
using System.Data;
using System.Collections;
using System.Windows.Forms;
using System.ComponentModel;
using System.Collections.Generic;

using RenmeLix.Analysis;
using RenmeLix.BasicUI;
using RenmeLix.Utility;

using ESRI.ArcGIS.esriSystem;
using ESRI.ArcGIS.Framework;
using MessageBoxButtons = RenmeLix.BasicUI.MessageBoxButtons;
using MessageBoxIcon = RenmeLix.BasicUI.MessageBoxIcon;
using ProgressBar = RenmeLix.BasicUI.ProgressBar;
using MessageBox = RenmeLix.BasicUI.MessageBox;

namespace RenmeLix.Suitability
{
	/// <summary>
	/// Summary description for SuitabilityWizard.
	/// </summary>
	public partial class SuitabilityWizard : System.Windows.Forms.Form
	{
        /// <summary>
        /// Nothing is removed unless the user answers Yes. The selected attribute is detached from
        /// the tool first, then each checked row of lstvwDeleteElements is deleted according to its
        /// type column. Categories are gathered during the loop but only pruned after all
        /// deletions, so their counts already reflect the removed elements.
        /// </summary>
        private void DeleteSuitability()
        {
            try
            {
                ArrayList uniqueCategories = new ArrayList();
                object suitabilityField = null;
                string itemName = null;
                string itemCategory = null;

                DialogResult resultYesNo = MessageBox.Show(this, SResourceLoader.CreateString("msg_DeleteQuery", SuitabilityName), SResourceLoader.LoadString("msg_DeleteTitle"), MessageBoxButtons.YesNo, MessageBoxIcon.Warning);
                if (resultYesNo != DialogResult.Yes) return;
                
                // The ComboItem Value is passed on with an "as" cast, so a value that is not an
                // ICVAttribute reaches RemoveSuitabilityAttribute as null.
                suitabilityField = ((ComboItem)cboDelSuitabilityField.SelectedItem).Value;
                _SuitabilityTool.RemoveSuitabilityAttribute(suitabilityField as ICVAttribute);

                foreach (ListViewItem lvitemElement in lstvwDeleteElements.Items)
                {
                    if (lvitemElement.Checked == true)
                    {
                        // Column 0 holds the element name, column 1 its type and column 2 its
                        // category.
                        itemName = lvitemElement.SubItems[0].Text;
                        itemCategory = lvitemElement.SubItems[2].Text;

                        // Rows whose category reads "none" add nothing to the prune list. Each
                        // other category is recorded once, however many of its rows are checked.
                        if (itemCategory != "none")
                        {                                    
                            if (!uniqueCategories.Contains(itemCategory))
                            {
                                uniqueCategories.Add(itemCategory);                                                        
                            }
                        }

                        // Only the three exact type strings delete anything. A row with any other
                        // type text is still checked for its category, but the element itself is
                        // left in place.
                        switch (lvitemElement.SubItems[1].Text)
                        {
                            case ("Assumption"):
                                Analysis.Assumptions.Remove(itemName);
                                break;
                            case ("Attribute"):
                                // Attributes are deleted from the suitability layer only;
                                // assumptions and indicators are removed from the analysis-wide
                                // collections.
                                Analysis.Layers[SuitabilityLayer].Attributes.DeleteAttribute(itemName);
                                break;
                            case ("Indicator"):
                                Analysis.Indicators.Remove(itemName);
                                break;
                        }
                    }
                }

                // The chart name is derived from the suitability name and the chart subtitle, the
                // same way the run path derives it, so the chart that belongs to this suitability
                // goes with it.
                string chartName = _Analysis.Charts.GetName(this.SuitabilityName, this._chartSubTitle);
                if (Analysis.Charts.Contains(chartName))
                {
                    Analysis.Charts.Remove(chartName);
                }

                //remove empty categories
                foreach (object name in uniqueCategories)
                {
                    itemCategory = Convert.ToString(name);
                    // A category is removed only when its filtered attributes, assumptions and
                    // indicators together number zero. For example, with 0 attributes, 1
                    // assumption and 0 indicators the sum is 1, so the category stays.
                    if ((Analysis.Categories[itemCategory].Filter(Analysis.Attributes).Count + Analysis.Categories[itemCategory].GetAssumptions().Count + Analysis.Categories[itemCategory].GetIndicators().Count) == 0)
                    {
                        Analysis.Categories.Remove(itemCategory);
                    }
                }
                // The form closes before the success message is shown.
                Close();

                MessageBox.Show(this, SResourceLoader.CreateString("msg_DeleteSuccess", SuitabilityName), SResourceLoader.CreateString("msg_DeleteSuccessTitle"), MessageBoxButtons.OK, MessageBoxIcon.Information);                             
            }
            catch (Exception ex)
            {
                // Any exception shows an error and closes the form. Deletions made before the
                // failure are not rolled back.
                CVError.ShowError(this, SResourceLoader.CreateString("err_DeleteSuitability", SuitabilityName), ex);
                Close();
            }
        }
        /// <summary>
        /// The work is bracketed by DecisionToolStart and DecisionToolFinish, and
        /// DecisionToolFinish is reached only on the success path. For each factor row, the method
        /// builds elements and collects them into two lists. It then builds the combined scores,
        /// optionally runs the analysis on the elements that changed, and stores the result on
        /// _SuitabilityTool.
        /// </summary>
        private void RunSuitabilityAnalysis()
        {
            Analysis.DecisionToolStart(SuitabilityDecisionTool.ToolName);
            try
            {
                #region local variables
                RootRawElements element = null;
                // Holds FactorElement wrappers for each factor's root element and its yes/no and
                // weight assumptions. These are the elements used for indexing, for restoring
                // values and for deciding what to update when running now.
                ArrayList rootAndRawElements = new ArrayList();
                // Holds FactorElement wrappers for raw, normalized, intermediate and score
                // attributes. During a run-now, its edited entries are added to the update set.
                ArrayList rawAttributes = new ArrayList();

                ICVAttribute rawSuitabilityAttribute = null;
                ICVAttribute normalizedSuitabilityAttribute = null;
                ICVAttribute normalizedPhaseAttribute = null;
                ICVAttribute normalizedFactorAttribute = null;
                ICVAttribute sourceAttribute = null;

                // Keyed by factor name. Both tables are handed to the raw score builder, and
                // weightByName also drives the weights chart.
                Hashtable normalizedFactorByName = null;
                Hashtable weightByName = null;

                ICVAssumption weightAssumption = null;
                ICVAssumption rootOYesNoAssumption = null;

                int progressSteps = 0;
                int currentStep = 0;
                string FactorName = null;
                bool assumptionAlreadyExists;
                bool hasRequirements = false;

                normalizedFactorByName = new Hashtable();
                weightByName = new Hashtable();

                FactorElement rootOrPassthroughElement;
                List<FactorElement> necessaryFactorAttributes;

                List<FactorElement> requirementFattributes = new List<FactorElement>();
                #endregion
                // The step count is one per factor plus three fixed steps: old components, raw
                // score and normalized score. Each checked option adds one more. For example, 4
                // factors with the time scope and index options checked give 4 + 3 + 1 + 1 = 9.
                progressSteps = this.lstvwFactorSummary.Items.Count + 3;

                if (weightByName.Count > 0)
                {
                    progressSteps = progressSteps + 2;
                }
                if (chkbxTimeScopeAttribute.Checked)
                {
                    progressSteps = progressSteps + 1;
                }
                if (chkCreateAttributeIndex.Checked)
                {
                    progressSteps = progressSteps + 1;
                }

                // Any bar already showing is hidden first, so the new bar starts at 0 with
                // progressSteps as its maximum.
                ProgressBar.HideProgressBar();
                ProgressBar.ShowProgressBar("Suitability", "Processing '" + SuitabilityName + "' in layer '" + SuitabilityLayer + "'...", 0, progressSteps, true);
                WaitCursor.Show();

                //kill the old stuff
                ProgressBar.Instance.Increment("...removing old components");
                WaitCursor.Show();
                Analysis_LegacyDelete();

                var ignoreInputChanges = true;
                ignoreInputChanges = false;

                ecv_FormulaExecutionCondition updateCondition;
                // The chosen condition is applied to every formula created below. AlwaysExecute is
                // used when the run-after-input-change box is checked, and Forced otherwise.
                if (chkbxRunAfterInputChange.Checked)
                {
                    updateCondition = ecv_FormulaExecutionCondition.AlwaysExecute;
                }
                else
                {
                    updateCondition = ecv_FormulaExecutionCondition.Forced;
                }

                foreach (ListViewItem item in this.lstvwFactorSummary.Items)
                {
                    // The tag was filled in by SaveSuitabilityFactor. It is also written back
                    // here, so later steps and the tool see the names actually used.
                    var summaryTag = ((FactorSummaryTag)item.Tag);
                    FactorName = summaryTag.Name;

                    ProgressBar.Instance.Increment("...calculating factor '" + FactorName + "'");
                    WaitCursor.Show();

              
                    // The name is cleared first, so a factor whose yes/no option was turned off
                    // passes null to the normalize step instead of a stale assumption name.
                    summaryTag.YesNoAssumptionName = null;
                    if (summaryTag.HasYesNoAssumption)
                    {
                        //create factor yes No
                        Analysis_CreateYesNoAssumption(FactorName, out rootOYesNoAssumption, out assumptionAlreadyExists);

                        // The flag passed to FactorElement is true only when the assumption did
                        // not exist before this run.
                        rootAndRawElements.Add(new FactorElement(rootOYesNoAssumption, !(assumptionAlreadyExists)));

                        //create binding between factor yes no and factors own whereclause
                        summaryTag.YesNoAssumptionName = rootOYesNoAssumption.Name;
                    }

                    //create root attribute
                    element = Analysis_GetRootFactor(summaryTag, updateCondition);

                    ICVElement rootOrPassthroughRawElement = element.RootElement.Element;
                    // After the loop, sourceAttribute holds the raw attribute of the last factor
                    // in the list. That value is what the normalized suitability step receives.
                    sourceAttribute = element.RawAttribute.Element as ICVAttribute;

                    rootAndRawElements.Add(element.RootElement);

                    rawAttributes.Add(element.RawAttribute);

                    // Non-required factors are normalized and may be weighted. Required factors
                    // skip both and are passed to the raw score as requirements instead.
                    if ((summaryTag.IsRequired == false))
                    {
                        //create normalized attribute
                        Analysis_NormalizeAttribute(sourceAttribute, FactorName, updateCondition, null, summaryTag.IsRequired, summaryTag.YesNoAssumptionName, out rootOrPassthroughElement, out necessaryFactorAttributes);
                        normalizedFactorAttribute = (rootOrPassthroughElement.Element as RenmeLix.Analysis.ICVAttribute);

                        // Hashtable.Add throws on a duplicate key, so two rows with the same
                        // factor name stop the run in the catch block below.
                        normalizedFactorByName.Add(FactorName, normalizedFactorAttribute);

                        rawAttributes.Add(rootOrPassthroughElement);
                        // Intermediate attributes that the normalized factor depends on are kept,
                        // so that a run-now can update them too.
                        rawAttributes.AddRange(necessaryFactorAttributes);

                        //create weight assumption
                        if (summaryTag.IsWeighted == true)
                        {
                            Analysis_CreateWeightAssumption(FactorName, out weightAssumption, out assumptionAlreadyExists);

                            //add to hashTable
                            weightByName.Add(FactorName, weightAssumption);
                            // The weight assumption is stored twice: in weightByName for the score
                            // and chart, and in rootAndRawElements for indexing, restoring values
                            // and updating.
                            rootAndRawElements.Add(new FactorElement(weightAssumption, !(assumptionAlreadyExists)));
                        }
                    }
                    else
                    {
                        // The factor name is stamped on the raw element so the raw score builder
                        // can tell which requirement it came from.
                        element.RawAttribute.FactorName = FactorName;
                        requirementFattributes.Add(element.RawAttribute);
                        // This flag is passed to the normalize step of the overall score and is
                        // true when any factor is a requirement.
                        hasRequirements = true;
                    }

                    //set the summary's attribute so it has the actual attribute, not just a 'planned' name
                    summaryTag.Attribute = Analysis.Layers[SuitabilityLayer].Attributes[summaryTag.Name];

                    ProgressBar.ShowIfOpen();
                    currentStep = currentStep + 1;
                }

                //delete the old attribute weight index
                string attributesWeightName = null;
                attributesWeightName = SResourceLoader.CreateString("str_WeightTotal", SuitabilityName);
                // The weight total indicator for this suitability is removed if present, before
                // the raw score is rebuilt.
                if (this.Analysis.Indicators.Contains(attributesWeightName) == true)
                {
                    this.Analysis.Indicators.Remove(attributesWeightName);
                }

                ProgressBar.Instance.Increment("...calculate raw suitability score");
                WaitCursor.Show();
                //create raw suitability score
                Analysis_GetRawSuitability(weightByName, normalizedFactorByName, requirementFattributes, out rawSuitabilityAttribute, out assumptionAlreadyExists);
                ((ICVFormulaElement)rawSuitabilityAttribute).FormulaConditions = updateCondition;

                rawAttributes.Add(new FactorElement(rawSuitabilityAttribute, !(assumptionAlreadyExists)));

                ProgressBar.Instance.Increment("...calculate normalized suitability score");
                WaitCursor.Show();
                //create normalize suitability score

                Analysis_NormalizeAttribute(rawSuitabilityAttribute, SuitabilityName, updateCondition, sourceAttribute, hasRequirements, null, out rootOrPassthroughElement, out necessaryFactorAttributes);
                normalizedSuitabilityAttribute = (rootOrPassthroughElement.Element as RenmeLix.Analysis.ICVAttribute);

                rawAttributes.Add(rootOrPassthroughElement);
                rawAttributes.AddRange(necessaryFactorAttributes);

                // A phase attribute is built only when the time scope box is checked. Otherwise an
                // existing time scope attribute with the resource-derived name is deleted, so
                // turning the option off leaves no stale attribute behind.
                if (chkbxTimeScopeAttribute.Checked == true)
                {
                    ProgressBar.Instance.Increment("...calculating timescope suitability phase attribute");
                    WaitCursor.Show();
                    //create phase attribute (excludes requirements)
                    Analysis_CreatePhaseAttribute(normalizedSuitabilityAttribute, out normalizedPhaseAttribute, out assumptionAlreadyExists);
                    ((ICVFormulaElement)normalizedPhaseAttribute).FormulaConditions = updateCondition;

                    rawAttributes.Add(new FactorElement(normalizedPhaseAttribute, !(assumptionAlreadyExists)));
                }
                else if (Analysis.Layers[SuitabilityLayer].Attributes.Contains(SResourceLoader.CreateString("str_TimeScopeSuitability", SuitabilityName)))
                {
                    Analysis.Layers[SuitabilityLayer].Attributes.DeleteAttribute(SResourceLoader.CreateString("str_TimeScopeSuitability", SuitabilityName));
                }

                //maybe index the attributes
                if (chkCreateAttributeIndex.Checked == true)
                {

                    ProgressBar.Instance.Increment("...indexing lookup attributes");
                    WaitCursor.Show();

                    // Only elements that are ICVFormulaElement have attributes to index. Other
                    // elements give null from the "as" cast and are skipped.
                    foreach (object rootOrAssumption in rootAndRawElements)
                    {

                        var formula = ((FactorElement)rootOrAssumption).Element as ICVFormulaElement;
                        if (formula != null)
                        {
                            foreach (ICVAttribute attribute in formula.AttributesToIndex)
                            {
                                attribute.CreateIndex();
                            }
                        }
                    }
                }                

                // Saved values are restored only after every factor and score has been built, for
                // each assumption found among the root elements.
                foreach (object rootOrAssumption in rootAndRawElements)
                {
                    var asumnt = ((FactorElement)rootOrAssumption).Element as ICVAssumption;
                    if (asumnt != null)
                    {
                        //restore values
                        RestoreAssumptionValues(asumnt);
                    }
                }

                // A chart is built only when the option is checked and at least one factor is
                // weighted. In every other case an existing chart with this suitability's name is
                // removed, so it does not show outdated weights.
                if ((chkbxCreateWeightChart.Checked == true) & (weightByName.Count > 0))
                {
                    ProgressBar.Instance.Increment("...building weights chart");
                    WaitCursor.Show();
                    Analysis_CreateWeightsChart(weightByName);
                }
                else
                {
                    //just in case they created a chart the first time and changed it there
                    string chartName = _Analysis.Charts.GetName(this.SuitabilityName, this._chartSubTitle);
                    if (Analysis.Charts.Contains(chartName))
                    {
                        Analysis.Charts.Remove(chartName);
                    }
                }
                //update the run option
                ProgressBar.HideProgressBar();

                // Builds a duplicate-free list of elements to recalculate. Each edited root
                // element or assumption is added. The first time an unedited one is met, every
                // edited entry of rawAttributes is added, and skipRequirements makes sure that
                // list is scanned at most once. For example, with [A edited, B unedited, C
                // unedited], A is added, B brings in the edited raw attributes, and C adds
                // nothing.
                if (chkbxRunNow.Checked)
                {
                    bool skipRequirements = false;
                    ArrayList uniqueElements = new ArrayList();

                    foreach (object rootOrAssumption in rootAndRawElements)
                    {
                        // ignoreInputChanges is false at this point, so IsEdited alone decides
                        // this branch.
                        if ((((FactorElement)rootOrAssumption).IsEdited == true) | ignoreInputChanges)
                        {
                            if (uniqueElements.Contains(((FactorElement)rootOrAssumption).Element) == false)
                            {
                                uniqueElements.Add(((FactorElement)rootOrAssumption).Element);
                            }
                        }
                        else
                        {
                            if (skipRequirements == false)
                            {
                                foreach (FactorElement requirementFElement in rawAttributes)
                                {
                                    if ((requirementFElement.IsEdited == true))
                                    {
                                        if (uniqueElements.Contains(requirementFElement.Element) == false)
                                        {
                                            uniqueElements.Add(requirementFElement.Element);
                                        }
                                    }
                                }
                                skipRequirements = true;
                            }
                        }
                    }

                    if (uniqueElements.Count > 0)
                    {
                        // The update always executes, whatever updateCondition was chosen, and
                        // covers all of the analysis's scenarios.
                        this.Analysis.UpdateElements(uniqueElements, ecv_FormulaExecutionCondition.AlwaysExecute, this.Analysis.Scenarios, true);
                    }
                }

                ProgressBar.HideProgressBar();
                // A new 3-step bar covers the final settings, because the first bar was hidden
                // before the optional run.
                ProgressBar.ShowProgressBar("Suitability", "Processing results...", 0, 3, true);
                WaitCursor.Show();
                ProgressBar.Instance.Increment("...updating final settings");
                WaitCursor.Show();

                //update tool attribute indicator
                if (_WizardMode == "New")
                {
                    _SuitabilityTool.Attributes.Add(normalizedSuitabilityAttribute);
                    _SuitabilityTool.ClearAttributeFactors(normalizedSuitabilityAttribute);

                    foreach (ListViewItem item in this.lstvwFactorSummary.Items)
                    {
                        var summaryTag = ((FactorSummaryTag)item.Tag);
                        _SuitabilityTool.AddAttributeFactor(normalizedSuitabilityAttribute, summaryTag);
                    }
                    _SuitabilityTool.LastMeasure = this.Analysis.Layers[SuitabilityLayer].Attributes[SuitabilityName];
                }
                else if (_WizardMode == "Edit")
                {
                    _SuitabilityTool.ClearAttributeFactors(normalizedSuitabilityAttribute);

                    foreach (ListViewItem item in this.lstvwFactorSummary.Items)
                    {
                        var summaryTag = ((FactorSummaryTag)item.Tag);
                        _SuitabilityTool.AddAttributeFactor(normalizedSuitabilityAttribute, summaryTag);
                    }

                    _SuitabilityTool.LastMeasure = this.Analysis.Layers[SuitabilityLayer].Attributes[SuitabilityName];
                }
                else
                {
                    _SuitabilityTool.LastMeasure = null;
                }

                // The index choice is kept on the tool so it carries into later runs.
                _SuitabilityTool.AutomaticallyIndexAttributes = chkCreateAttributeIndex.Checked;
                ProgressBar.ShowIfOpen();

                //update the analysis component descriptions
                ProgressBar.Instance.Increment("...updating final settings");
                WaitCursor.Show();

                string categoryName = null;

                // The calculations category name comes from a resource string, while the
                // suitability category uses the suitability name itself. Both get descriptions
                // built from resource strings.
                categoryName = SResourceLoader.CreateString("str_SCalcualtionsCategory", SuitabilityName);
                this.Analysis.Categories[categoryName].Description = SResourceLoader.CreateString("str_DescriptionCalcCategory", SuitabilityName);

                this.Analysis.Categories[SuitabilityName].Description = SResourceLoader.CreateString("str_DescriptionSuitCategory", SuitabilityName);
                ProgressBar.ShowIfOpen();
                ProgressBar.HideProgressBar();

                // The form closes before the decision tool is marked finished.
                Close();
                this.Analysis.DecisionToolFinish(SuitabilityDecisionTool.ToolName, true);
            }
            catch (Exception error)
            {
                // The progress bar is hidden before the error is shown, so it does not stay over
                // the message. Elements created before the failure remain in the analysis.
                ProgressBar.HideProgressBar();
                CVError.ShowError(this, SResourceLoader.LoadString("err_RunSuitabilityAnalysis"), error);
                Close();
            }
        }
        /// <summary>
        /// Creates or updates the summary row for the factor being edited. The lookup name is the
        /// textbox text for a new factor, but the name stored before editing for an existing one.
        /// This lets a renamed factor still find and update its original row.
        /// </summary>
        private void SaveSuitabilityFactor()
        {
            try
            {
                bool itemExists = false;
                ListViewItem factorItem = null;
                FactorSummaryTag oldSummaryTag = null;

                object layerInputField = null;
                object layerInput = null;

                string theName = null;
                string theOption = null;
                string theMethod = null;
                string ruleList = null;
                string maxDist = null;
                string requiredInput = null;
                string proxType = null;

                if (this._bNewFactor == true)
                {
                    theName = txtbxFactorName.Text;
                }
                else
                {
                    theName = _sEditName;
                }

                //check if item already exists & edit, else create
                itemExists = false;

                // Rows are matched by exact text in column 0, and the first match wins.
                foreach (ListViewItem existItem in lstvwFactorSummary.Items)
                {
                    if (existItem.SubItems[0].Text == theName)
                    {
                        itemExists = true;
                        factorItem = existItem;
                        break;
                    }
                }
                if (itemExists == false)
                {
                    factorItem = new ListViewItem();
                    // Four extra subitems give the row five columns, indexed 0 to 4, which are
                    // filled in at the end.
                    for (int i = 1; i <= 4; i++)
                    {
                        factorItem.SubItems.Add("");
                    }
                    this.lstvwFactorSummary.Items.AddRange(new ListViewItem[] { factorItem });
                }

                // Any method string containing "Proximity" is a proximity variant. proxType keeps
                // the full string, and theMethod is reduced to "Proximity".
                theMethod = GetCurrentFactorMethod();

                if (this.rdoFactor_Requirement.Checked)
                {
                    theOption = this.cboFactor_RequiredOpt.Text;
                    requiredInput = this.cboFactor_RequiredInput.Text;
                }

                //Get and Set ListItem properties
                if (theMethod.IndexOf("Proximity") != -1)
                {
                    layerInput = this.cboFactor_ProxLayer.SelectedItem;
                    ruleList = cboFactor_ProximityRule.Text;

                    proxType = theMethod;

                    theMethod = "Proximity";

                    // For proximity factors, the requirement operator and input come from the
                    // proximity page's combos, overriding the general ones read above.
                    if (this.rdoFactor_Requirement.Checked)
                    {
                        theOption = this.cboFactor_ProxRequiredOpt.Text;
                        requiredInput = this.cboFactor_ProxRequiredInput.Text;
                    }

                    // The plain "Proximity" variant has no target attribute or maximum distance.
                    // Every other proximity variant reads both.
                    if(proxType == "Proximity")
                    {
                        layerInputField = null;    
                    }
                    else
                    {
                        layerInputField = this.cboFactor_ProxTargetAtt.SelectedItem;
                        maxDist = this.cboFactor_ProxMaxDist.Text;
                    }
                    
                }
                else if (theMethod == Convert.ToString(rdoFactor_Overlap.Tag))
                {
                    ruleList = this.cboFactor_OverlapRule.Text;
                    layerInput = this.cboFactor_OverlapLayer.SelectedItem;
                    layerInputField = null;
                }
                else if (theMethod == Convert.ToString(rdoFactor_GridValue.Tag))
                {
                    ruleList = cboFactor_GridValueRule.Text;
                    layerInput = this.cboFactor_GridValueLayer.SelectedItem;
                }
                else if (theMethod == Convert.ToString(rdoFactor_FromAttribute.Tag))
                {
                    ruleList = this.cboFactor_FromFieldRule.Text;
                    // From-attribute factors take their layer from the suitability layer itself,
                    // wrapped in a ComboItem so the later casts work the same way as for combo
                    // selections.
                    layerInput = new ComboItem(this.Analysis.Layers[SuitabilityLayer], SuitabilityLayer); ;
                    layerInputField = this.cboFactor_FromAttributeField.SelectedItem;
                }

                object realTargetField = null;
                if (layerInputField != null)
                {
                    // Combo selections are ComboItem wrappers, and the attribute itself is their
                    // Value.
                    realTargetField = ((ComboItem)layerInputField).Value;
                }

                // A new factor gets a fresh tag. Marking it as a requirement forces IsWeighted to
                // false, whatever the weighting radio shows.
                if (itemExists == false)
                {
                    oldSummaryTag = new FactorSummaryTag(txtbxFactorName.Text, txtbxFactor_WhereClause.Text, ruleList, 
                        (ICVLayer)((ComboItem)layerInput).Value, (ICVAttribute)realTargetField);

                    oldSummaryTag.FormulaType = theMethod;
                    oldSummaryTag.IsWeighted = rdoWeightVariable_Yes.Checked;
                    
                    oldSummaryTag.HasYesNoAssumption = rdoCreateAssum_Yes.Checked;

                    oldSummaryTag.MaxDistance = maxDist;
                    oldSummaryTag.ProximityType = proxType;

                    if (rdoFactor_Requirement.Checked)
                    {
                        oldSummaryTag.IsRequired = true;
                        oldSummaryTag.RequiredOperator = theOption;
                        oldSummaryTag.RequiredInput = requiredInput;
                        oldSummaryTag.IsWeighted = false;
                    }
                }
                else
                {
                    // For an existing row, a candidate tag is built from the controls and compared
                    // with the stored one using FactorSummaryTag.Equals.
                    FactorSummaryTag summaryTag = new FactorSummaryTag(txtbxFactorName.Text, txtbxFactor_WhereClause.Text, 
                        ruleList, (ICVLayer)((ComboItem)layerInput).Value, 
                        (ICVAttribute)realTargetField);

                    summaryTag.FormulaType = theMethod;
                    summaryTag.IsWeighted = rdoWeightVariable_Yes.Checked;
                    summaryTag.HasYesNoAssumption = rdoCreateAssum_Yes.Checked;
                    summaryTag.IsRequired = rdoFactor_Requirement.Checked;

                    summaryTag.MaxDistance = maxDist;
                    summaryTag.ProximityType = proxType;

                    if (summaryTag.IsRequired)
                    {
                        summaryTag.RequiredOperator = theOption;
                        summaryTag.RequiredInput = requiredInput;
                        summaryTag.IsWeighted = false;
                    }

                    //update item
                    oldSummaryTag = ((FactorSummaryTag)factorItem.Tag);
                    // Changes are copied into the existing tag object rather than replacing it, so
                    // values set on it during a run, such as Attribute, are kept. IsEdited is set
                    // only when something differs, and that flag is what lets a run-now include
                    // the factor.
                    if (oldSummaryTag.Equals(summaryTag) == false)
                    {
                        oldSummaryTag.IsEdited = true;
                        oldSummaryTag.Name = txtbxFactorName.Text;
                        oldSummaryTag.WhereClause = this.txtbxFactor_WhereClause.Text;
                        oldSummaryTag.Rule = ruleList;
                        oldSummaryTag.TargetLayer = (ICVLayer)((ComboItem)layerInput).Value;
                        oldSummaryTag.TargetField = ((ICVAttribute)realTargetField);
                        oldSummaryTag.IsWeighted = rdoWeightVariable_Yes.Checked;

                        oldSummaryTag.FormulaType = theMethod;
                        oldSummaryTag.HasYesNoAssumption = rdoCreateAssum_Yes.Checked;

                        oldSummaryTag.MaxDistance = maxDist;
                        oldSummaryTag.ProximityType = proxType;

                        oldSummaryTag.IsRequired = rdoFactor_Requirement.Checked;

                        if (oldSummaryTag.IsRequired == true)
                        {
                            oldSummaryTag.RequiredOperator = theOption;
                            oldSummaryTag.RequiredInput = requiredInput;
                            oldSummaryTag.IsWeighted = false;
                        }
                    }
                }

                // Column 0 gets the name, 1 the method, 2 the layer text, 3 the Tag of the checked
                // weighting radio, and 4 "Yes" or "No" for requirement.
                factorItem.Tag = oldSummaryTag;
                factorItem.SubItems[0].Text = oldSummaryTag.Name;
                factorItem.SubItems[1].Text = oldSummaryTag.FormulaType;
                factorItem.SubItems[3].Text = rdoWeightVariable_Yes.Checked ? rdoWeightVariable_Yes.Tag.ToString() : rdoWeightVariable_No.Tag.ToString();
                factorItem.SubItems[2].Text = ((ComboItem)layerInput).Text;
                factorItem.SubItems[4].Text = rdoFactor_Requirement.Checked == true ? "Yes" : "No";

                if (lstvwFactorSummary.Items.Count > 0)
                {
                    this.wzdSuitability.FinishButtonEnabled = true;
                }
            }
            catch (Exception ex)
            {
                CVError.ShowError(this, SResourceLoader.LoadString("err_SaveSuitabilityFactor"), ex);
            }
        }
        /// <summary>
        /// Finds the extension by its ProgID on the application that owns the analysis document,
        /// and sets its state to enabled. Any exception during the lookup, the casts or the state
        /// change is reported as false.
        /// </summary>
        private bool CheckSpatialAnalystLicense()
        {
            try
            {
                var saExtConfig = (IExtensionConfig)ArcHelper.FindMxExtension((IApplication)this.Analysis.Document.Document.Parent, "esriSpatialAnalystUI.SAExtension");
                saExtConfig.State = esriExtensionState.esriESEnabled;

                return true;
            }
            catch (Exception)
            {
                return false;
            }
        }

        /// <summary>
        /// When an assumption with this name exists, it is reused: its category, description and
        /// fixed flag are overwritten and alreadyExists is true, but its range type is left
        /// unchanged. Otherwise a new assumption is created untied and its saved alert is restored
        /// by name. If an exception occurs, the error is shown and the out values keep their
        /// current state, which can be null and false.
        /// </summary>
        private void GetAssumptionReference(string sElemName, ecv_RangeType ElemRangeType, bool bElemFixedAssumption, string sElemCategory, string sElemDescription, out ICVAssumption assumption, out bool assumptionAlreadyExists)
        {
            assumption = null;
            assumptionAlreadyExists = false;

            try
            {
                // if assumption name match, get reference
                if (Analysis.Assumptions.Contains(sElemName))
                {
                    assumption = Analysis.Assumptions[sElemName];

                    //replace category and description
                    assumption.Category = sElemCategory;
                    assumption.Description = sElemDescription;

                    assumption.IsFixed = bElemFixedAssumption;

                    assumptionAlreadyExists = true;
                }
                else
                {
                    //else create and restore alerts
                    assumption = this.Analysis.Assumptions.NewAssumption(sElemName, ElemRangeType, bElemFixedAssumption, sElemCategory, sElemDescription);
                    assumption.IsTied = false;

                    RestoreAlert(assumption.Name, ecv_ComponentType.Assumption, assumption);
                }
            
            }
            catch (Exception error)
            {
                CVError.ShowError(this, SResourceLoader.CreateString("err_GetAssumptionReference", sElemName), error);
            }

        }
        private void GetAttributeReference(string sElemName, ecv_FieldType ElemFieldType, out ICVAttribute attribute, out bool attributeAlreadyExists)
        {
            attribute = null;
            attributeAlreadyExists = false;

            try
            {
                string alertName = sElemName;
                // Alert names are cut to 50 characters. For example, a 60-character attribute name
                // restores the alert stored under its first 50 characters.
                if (alertName.Length > 50)
                {
                    alertName = alertName.Substring(0, 50);
                }

                //for each attribute in SuitabilityLayer, if attribute name match, get reference
                if (this.Analysis.Layers[SuitabilityLayer].Attributes.Contains(sElemName))
                {
                    attribute = this.Analysis.Layers[SuitabilityLayer].Attributes[sElemName];

                    //replace type
                    if (attribute.DataType == ElemFieldType)
                    {
                        attributeAlreadyExists = true;
                    }
                    else
                    {
                        attribute.DataType = ElemFieldType;
                        attributeAlreadyExists = false;
                    }

                }
                else
                {
                    attribute = this.Analysis.Layers[SuitabilityLayer].Attributes.NewAttribute(sElemName, ElemFieldType);
                    // Only newly created attributes get their alert restored, using the shortened
                    // name and the suitability layer.
                    RestoreAlert(alertName, ecv_ComponentType.Attribute, attribute, SuitabilityLayer);
                }
            }
            catch (Exception error)
            {
                CVError.ShowError(this, SResourceLoader.CreateString("err_GetAttributeReference", sElemName), error);
            }
        }
        /// <summary>
        /// Returns the tool's attributes that belong to the given layer, in the tool's order.
        /// Membership is tested with == on interface references, which compares object identity. If
        /// an exception occurs, the error is shown and null is returned.
        /// </summary>
        private System.Collections.ICollection GetCurrentEditFields(ICVLayer currentlayer)
        {
            try
            {
                bool attributeExists = false;
                ArrayList toolAttributes = new ArrayList();

                //add tool attributes that are in a layer
                //add those attributes to the fieldlist combobox
                foreach (ICVAttribute attribute in _SuitabilityTool.Attributes)
                {
                    attributeExists = false;
                    foreach (object attr in currentlayer.Attributes)
                    {
                        if ((ICVAttribute)attr == attribute)
                        {
                            attributeExists = true;
                            break;
                        }
                    }
                    if (attributeExists == true)
                    {
                        toolAttributes.Add(attribute);
                    }
                }
                return toolAttributes;
            }
            catch (Exception error)
            {
                CVError.ShowError(this, SResourceLoader.CreateString("err_GetCurrentEditFields", currentlayer.Name), error);
            }
            return null;
        }
        /// <summary>
        /// Lists each distinct layer that holds at least one of the tool's attributes, in order of
        /// first appearance. ArrayList.Contains uses Equals to detect repeats.
        /// </summary>
        private System.Collections.ICollection GetFieldLayers()
        {
            ArrayList fieldLayers = new ArrayList();
            foreach (ICVAttribute sourceAttribute in _SuitabilityTool.Attributes)
            {
                //add unique layer objects to an array list
                if (fieldLayers.Contains(sourceAttribute.Layer) != true)
                {
                    fieldLayers.Add(sourceAttribute.Layer);
                }
            }
            return fieldLayers;
        }

        /// <summary>
        /// Works like the assumption lookup: an existing indicator keeps its object but gets the
        /// new category and description. A new one gets its alert restored under a name cut to 50
        /// characters.
        /// </summary>
        private void GetIndicatorReference(string sElemName, string sElemCategory, string sElemDescription, out ICVIndicator indicator, out bool alreadyExists)
        {
            indicator = null;
            alreadyExists = false;
            try
            {
                string alertName = sElemName;
                if (alertName.Length > 50)
                {
                    alertName = alertName.Substring(0, 50);
                }

                //for each indicator, if indicator name match, get reference
                if (Analysis.Indicators.Contains(sElemName))
                {
                    indicator = Analysis.Indicators[sElemName];

                    //replace category and description
                    indicator.Category = sElemCategory;
                    indicator.Description = sElemDescription;

                    alreadyExists = true;
                }
                else
                {
                    indicator = this.Analysis.Indicators.NewIndicator(sElemName, sElemCategory, sElemDescription);
                    RestoreAlert(alertName, ecv_ComponentType.Indicator, indicator);
                }
            }
            catch (Exception error)
            {
                CVError.ShowError(this, SResourceLoader.CreateString("err_GetIndicatoreReference", sElemName), error);
            }
        }
        /// <summary>
        /// Keeps only attributes of the small integer, integer, single and double types, so all
        /// other types are left out. An entry that is not an ICVAttribute fails the foreach cast,
        /// and the method then shows the error and returns null.
        /// </summary>
        private ICollection GetNumericFields(ICollection fields)
        {
            try
            {
                ArrayList numFields = new ArrayList();
                foreach (ICVAttribute attribute in fields)
                {
                    if (attribute.DataType == ecv_FieldType.SmallInteger ||
                        attribute.DataType == ecv_FieldType.Integer ||
                        attribute.DataType == ecv_FieldType.Single ||
                        attribute.DataType == ecv_FieldType.Double)
                    {
                        numFields.Add(attribute);
                    }
                }
                return numFields;
            }
            catch (Exception error)
            {
                CVError.ShowError(this, SResourceLoader.LoadString("err_GetNumericFields"), error);
            }
            return null;
        }
        /// <summary>
        /// Alternates two checks until both pass. First the name is bumped with ReturnNextIndexName
        /// until it matches no summary row. Then GetValidName checks it against the layer. A
        /// changed name goes round again, because the new name might now match a row.
        /// </summary>
        private string GetValidFactorName(string sAttrName, string sLayerName)
        {
            /*
			 * given a starting string and a layer name
			 * returns a valid factor name
			 */

            try
            {
                bool attributeExists = false;
                bool listClear = false;
                bool arrayClear = false;
                string tempName = null;


                arrayClear = false;

                //Loop until either the name is not an existant factor name or an attribute name in the layer.
                //First check if the name is an existant factor name.
                //If it is not, then check to see if its an attribute of the suitability layer
                //If so, then re-run the loop

                while (arrayClear == false)
                {
                    attributeExists = false;

                    //get current items in summary list
                    //check if item already exists
                    listClear = false;

                    while (listClear == false)
                    {
                        foreach (ListViewItem currentitem in lstvwFactorSummary.Items)
                        {
                            if (currentitem.SubItems[0].Text == sAttrName)
                            {
                                attributeExists = true;
                                break;
                            }
                        }

                        //while we have a match, loop around until we dont
                        if (attributeExists == true)
                        {
                            sAttrName = ReturnNextIndexName(sAttrName);

                            //flip so the loop exits
                            attributeExists = false;
                        }
                        else
                        {
                            //i.e. we have a clean list
                            listClear = true;
                        }
                    }

                    // An unchanged result means the layer check found no conflict, so the name is
                    // final.
                    tempName = GetValidName(sAttrName, sLayerName);
                    if (tempName == sAttrName)
                    {
                        //not an attribute in layer - done
                        arrayClear = true;
                    }
                    else
                    {
                        //is a valid name of something else 
                        //which we dont check because its a valid name
                        sAttrName = tempName;
                    }
                }
                return sAttrName;
            }
            catch (Exception error)
            {
                CVError.ShowError(this, SResourceLoader.CreateString("err_GetValidFactorName", sAttrName), error);
            }
            return null;
        }
        /// <summary>
        /// In New mode every name is passed through the analysis-wide GetValidName. In other modes
        /// only names already on the given layer are changed, so an edit can keep names that exist
        /// elsewhere. Index 0 is always passed. If an exception occurs, the error is shown and null
        /// is returned.
        /// </summary>
        private string GetValidName(string sAttrName, string sLayerName)
        {
            /*
			 * given a name and layer to test in, return a non-conflicting name
			 * want to avoid the prompt for if we want to replace the existing
			 * we also dont want to assume we want to replace an existing 
			 * item without the users permission
			 * typically only used for creating objects not modifying them
			 */

            try
            {
                int idx = 0;

                if (_WizardMode == "New")
                {
                    //new name is a name that does not exist among all attributes
                    sAttrName = this.Analysis.Attributes.GetValidName(sAttrName, sLayerName, idx);
                }
                else
                {
                    //for each attribute in SuitabilityLayer, if attribute name match, rename
                    if (Analysis.Layers[sLayerName].Attributes.Contains(sAttrName))
                    {
                        //new name is a name that does not exist among all attributes, except the one its replacing
                        sAttrName = this.Analysis.Attributes.GetValidName(sAttrName, sLayerName, idx);
                    }
                }

                return sAttrName;
            }

            catch (Exception error)
            {
                CVError.ShowError(this, SResourceLoader.CreateString("err_GetValidName", sAttrName, sLayerName), error);
            }
            return null;
        }
        /// <summary>
        /// Threads the name through GetValidName for every layer holding tool attributes, in
        /// repeated passes. A pass is clean only when no layer changed the name it started with,
        /// and the loop stops after the first clean pass. With no tool attributes there are no
        /// layers, so the first pass is clean and the input comes back unchanged.
        /// </summary>
        private string GetValidSuitabilityName(string sAttrName)
        {
            try
            {
                bool nameIsClean = false; ;
                bool break_do = false;
                ICollection fieldLayers = null;

                int nameIndex = 0;

                string currentAttribute = sAttrName;
                string newName = null;

                //Get all the layer names from the suitability attributes
                fieldLayers = GetFieldLayers();

                newName = sAttrName;

                //see if the name is clean in all layers
                //compare given name with other attributes
                //get a new name for each attribute and the layer its in
                //Compare all new names with each other & see if they're all the same
                //if all new names are not the same, run loop again, else exit
                //each loop the new name contains an index for each layer see above
                while (break_do == false)
                {
                    nameIsClean = true;

                    foreach (ICVLayer layer in fieldLayers)
                    {
                        // Each layer's result feeds the next layer's call within the same pass, so
                        // a rename by one layer is tested against all the layers that follow it.
                        newName = this.Analysis.Attributes.GetValidName(newName, layer.Name, nameIndex);

                        if (newName != currentAttribute)
                        {
                            nameIsClean = false;
                        }
                    }

                    break_do = nameIsClean;
                    currentAttribute = newName;
                }

                //assign 'final' new name
                sAttrName = newName;

                return sAttrName;
            }

            catch (Exception error)
            {
                CVError.ShowError(this, SResourceLoader.CreateString("err_GetValidSuitabilityName", sAttrName), error);
            }
            return null;
        }
        /// <summary>
        /// Convert.ToInt32 returns 0 for a null string, so null counts as an integer. Text that is
        /// not a number, or is outside the Int32 range, throws and gives false.
        /// </summary>
        private bool IsAnInteger(string sTest)
        {
            /*
             *test to see if the string in is an integer number
			 */

            try
            {
                System.Convert.ToInt32(sTest);
                return true;
            }
            catch (Exception)
            {
                return false;
            }
        }

        private bool IsANumber(string sTest, bool mustBePositive)
        {
            //test to see if the string in is a number
            double test;
            // Despite its name, withError holds whether parsing succeeded. double.TryParse uses
            // the current culture, and null or empty input gives false.
            bool withError = double.TryParse(sTest, out test);
            if (withError && mustBePositive)
            {
                // Zero passes the positive check. For example, "0" gives true while "-2" gives
                // false.
                withError = test >= 0;
            }
            return withError;
        }

        /// <summary>
        /// Compares with == on object, which is reference identity. Two equal values boxed
        /// separately therefore do not match, and an empty collection always gives false.
        /// </summary>
        private bool IsInCollection(object aTest, ICollection aCollection)
        {
            /*
			 *test to see if the object is in the collection object
			 */
            bool isInCol = false;
            isInCol = false;

            if (aCollection.Count > 0)
            {
                foreach (object varObj in aCollection)
                {
                    if (varObj == aTest)
                    {
                        isInCol = true;
                        break;
                    }
                }
            }
            return isInCol;
        }

        /// <summary>
        /// Each component is wrapped in a ComboItem, with the component as Value and its name as
        /// text. Layers are listed only when IsValid is true, and other component types are always
        /// listed. Setting SelectedIndex to 0 raises the combo's selection-changed event for the
        /// first entry.
        /// </summary>
        private void ListComponents(ICollection items, ComboBox cbo)
        {
            cbo.Items.Clear();
            foreach (ICVAnalysisComponent item in items)
            {
                if (item.ComponentType == ecv_ComponentType.Layer)
                {
                    if (((ICVLayer)item).IsValid)
                    {
                        cbo.Items.Add(new ComboItem(item, item.Name));
                    }
                }
                else
                {
                    cbo.Items.Add(new ComboItem(item, item.Name));
                }
            }
            if (cbo.Items.Count > 0)
            {
                cbo.SelectedIndex = 0;
            }
        }
    }
}
