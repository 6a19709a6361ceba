/*
 * Decides the order of the ActiproSoftware wizard's pages and supplies the lookups those pages
 * rely on. GetNextPage and GetPreviousPage compare the selected page with the page fields and read
 * the welcome page's radio buttons, check boxes and combo boxes to pick the neighbour page. When
 * the choices allow no move, they return a fresh placeholder page instead.
 * PopulateAllocationLayers fills the layer combo and caches the map's feature layers in
 * allMapLayers; PopulateExistingSettings then loads saved settings for the chosen layer, which the
 * reserved-name checks read and SelectAssumption and SelectIndicator update. The other helpers
 * translate between attribute aliases and field names, and between layer names and IDs, and most
 * return an empty string or Guid.Empty when a lookup fails.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Linq;
using System.Windows.Forms;
using ESRI.ArcGIS;
using ESRI.ArcGIS.ADF.BaseClasses;
using ESRI.ArcGIS.ADF.CATIDs;
using ESRI.ArcGIS.ArcMapUI;
using ESRI.ArcGIS.Carto;
using ESRI.ArcGIS.Framework;
using ESRI.ArcGIS.Geodatabase;
using ESRI.ArcGIS.Geometry;
using ESRI.ArcGIS.SystemUI;


//RenmeLix specific additions
using RenmeLix.Analysis;
using RenmeLix.Utility;
using RenmeLix.ProgressMonitor;
using ActiproSoftware.Wizard;

namespace RenmeLix.Allocator5
{
	public partial class Allocator5Wizard : Form
	{
        #region Wizard Navigation
        /// <summary>
        /// Chooses the page that Next should show from the page now selected plus the welcome page
        /// choices, without changing those choices. Each branch compares SelectedPage by reference
        /// against the designer's page fields. The only side effect is the call to
        /// AddRequiredTableFields on the way to table setup. When no branch matches, the
        /// placeholder built below is returned.
        /// </summary>
        private WizardPage GetNextPage()
        {
            // The placeholder is a new page, so it equals none of the wizard's pages; it marks
            // that no real page follows from the current state.
            WizardPage dummyPage = new WizardPage();
            dummyPage.Name = "show message"; // for some odd reason, wzdAllocator5.Pages.Count always shows 2 extra pages, even if I delete pages using IDE

            // The welcome checks run in a fixed order: layer chosen, then reallocation, then
            // subregion validity, then routing by tables and land use. Because reallocation is
            // tested before the subregion checks, a reallocation with selected subregions reaches
            // the finish page even while the subregion attribute still reads 'Not Selected'.
            if (wzdAllocator5.SelectedPage == wzdWelcomePage)
            {
                //General logic:
                //  Always return dummy page, unless choice is made
                //  Before each wizard page is returned ask "Have they been to this page yet?" If the user has not been to the page, 
                //   instantiate approproiate controls (e.g., cmbAllocator5Layer.Items.Add("A Layer Name")), if they have, they will 
                //   show the previous selection

                if (cmbAllocationLayers.Text.Equals("Not Selected"))
                {
                    // 'Not Selected' is the entry PopulateAllocationLayers puts at index 0, so
                    // this holds until the user picks a real layer.
                    return dummyPage;
                }
                else if (chkReallocate.Checked && lstSubregionNames.SelectedItems.Count == 0) //user wants to reallocate, but forgot to select subregion(s)
                {
                    return dummyPage;
                }
                else if (chkReallocate.Checked && lstSubregionNames.SelectedItems.Count > 0)
                {
                    return wzdFinishPage; // erase only and has a previous allocation
                }
                else if (rdUseSubregions.Checked && cmbSubregionAttribute.Text.Equals("Not Selected")) //User wants to use susbregions, but forgot to select attribute in combo box
                {
                    return dummyPage;
                }
                else if (rdUseSubregions.Checked && GetUniqueValueCount() > subregionsUniqueValueLimit) // Subregions selected has too many unique values
                {
                    // Example: with subregionsUniqueValueLimit at 10 and an attribute holding 12
                    // distinct values, 12 > 10 gives the placeholder; exactly 10 values would pass
                    // this check.
                    return dummyPage;
                }
                else if (rdNotLuSpecific.Checked && rdNoTables.Checked)
                {
                    // Plain case: not land use specific, so the land use page is
                    // skipped.
                    return wzdCapacityPage;
                }
                else if (rdLuSpecific.Checked && rdNoTables.Checked)
                {
                    // Land use specific without tables needs the land use page before capacity.
                    // This branch comes after the subregion checks, so a land use specific,
                    // subregion run is held by a missing subregion attribute or by too
                    // many subregion values.
                    return wzdLandUsePage;
                }
                else if (rdUseTables.Checked)
                {
                    // The field lists are rebuilt from scratch on every pass, so changing the land
                    // use or subregion radios and pressing Next again replaces the old
                    // requirements instead of adding to them.
                    AddRequiredTableFields();
                    return wzdTableSetupPage;
                }
                else if (rdNoTables.Checked)
                {
                    // Subregions without land uses or tables: the plain capacity page, then the
                    // subregion growth page (as GetPreviousPage walks it back).
                    return wzdCapacityPage;
                }
            }

            else if (wzdAllocator5.SelectedPage == wzdTableSetupPage)
            {
                // The table route skips the capacity, desirability and growth pages entirely;
                // GetPreviousPage mirrors this by sending the cycles page back to table setup when
                // rdUseTables is checked.
                return wzdCyclesPage;
            }

            else if (wzdAllocator5.SelectedPage == wzdLandUsePage)
            {
                // Land use with subregions and the allocator-assigns-land-uses option both lead to
                // the combined capacity page; any other land use setup uses the plain capacity
                // page.
                if (rdLuSpecific.Checked && rdUseSubregions.Checked)
                {
                    return wzdCapacityLuSubregionsPage;
                }
                else if (rdAllocatorAssignsLandUses.Checked) // logic below determines which grid to use on wzdGrowthLandUsesPage
                {
                    return wzdCapacityLuSubregionsPage;
                }
                return wzdCapacityPage;
            }
            else if (wzdAllocator5.SelectedPage == wzdCapacityPage)
            {
                // The plain capacity page always goes on to the plain desirability page, and the
                // combined one to the combined desirability page, so the two tracks stay apart
                // until the growth pages.
                return wzdDesirabilityPage;
            }
            else if (wzdAllocator5.SelectedPage == wzdCapacityLuSubregionsPage) //LandUse Specific+ Subregion Specific
            {
                return wzdDesirabilityLuSubregionsPage;
            }
            else if (wzdAllocator5.SelectedPage == wzdDesirabilityPage || wzdAllocator5.SelectedPage == wzdDesirabilityLuSubregionsPage)
            {
                // A reallocation stops at the finish page here without asking for growth amounts.
                if (chkReallocate.Checked)
                {
                    return wzdFinishPage;
                }
                else if (rdNotLuSpecific.Checked && rdNoSubregions.Checked)
                {
                    // The four growth pages cover the land use and subregion pairs: neither gives
                    // the single amount page, subregions alone the subregion page, land use alone
                    // the land use page, and both the combined page. If none of the four pairs is
                    // checked, control falls through to the placeholder.
                    return wzdGrowthAmountPage;
                }
                else if (rdNotLuSpecific.Checked && rdUseSubregions.Checked)
                {
                    return wzdGrowthSubregionsPage;
                }

                else if (rdLuSpecific.Checked && rdNoSubregions.Checked)
                {
                    return wzdGrowthLandUsesPage;
                }

                else if (rdLuSpecific.Checked && rdUseSubregions.Checked)
                {
                    return wzdGrowthLuSubregionsPage;
                }
            }

            else if (wzdAllocator5.SelectedPage == wzdGrowthAmountPage
                || wzdAllocator5.SelectedPage == wzdGrowthSubregionsPage
                || wzdAllocator5.SelectedPage == wzdGrowthLandUsesPage
                || wzdAllocator5.SelectedPage == wzdGrowthLuSubregionsPage)
            {
                // Every growth page, whatever its kind, leads to the cycles page, then results,
                // then finish.
                return wzdCyclesPage;
                
            }

            else if (wzdAllocator5.SelectedPage == wzdCyclesPage)
            {
              
                return wzdResultsPage;
            } 
            
            else if (wzdAllocator5.SelectedPage == wzdResultsPage)
            {
                return wzdFinishPage;
            }

            // Reached for pages with no forward route here, such as the finish pages, and for
            // welcome or desirability states that no branch above matched.
            return dummyPage;
        }

        /// <summary>
        /// Chooses the page that Back should show by walking the routes of GetNextPage in reverse,
        /// so a change to the order in one method needs the matching change in the other. It reads
        /// the same radio buttons and check boxes and has no side effects.
        /// </summary>
        private WizardPage GetPreviousPage()
        {
            WizardPage dummyPage = new WizardPage();
            dummyPage.Name = "show message"; // for some odd reason, wzdAllocator5.Pages.Count always shows 2 extra pages, even if I delete pages using IDE

            if (wzdAllocator5.SelectedPage == wzdLandUsePage || wzdAllocator5.SelectedPage == wzdTableSetupPage)
            {
                return wzdWelcomePage;
            }


            else if (wzdAllocator5.SelectedPage == wzdCapacityPage)
            {
                // Example: a land use specific run went welcome, land use, capacity, so Back
                // returns to the land use page; any other run reached capacity straight from the
                // welcome page.
                return (rdLuSpecific.Checked ? wzdLandUsePage : wzdWelcomePage); // include wzdLandUsePage in the back chain
            }
            else if (wzdAllocator5.SelectedPage == wzdCapacityLuSubregionsPage)
            {
                return wzdLandUsePage;
            }
            else if (wzdAllocator5.SelectedPage == wzdDesirabilityPage)
            {
                // With reallocation checked, Back from desirability goes straight to the welcome
                // page.
                if (chkReallocate.Checked)
                {
                    return wzdWelcomePage;
                }
                else if (rdLuSpecific.Checked && rdUseSubregions.Checked)
                {
                    return wzdCapacityLuSubregionsPage;
                }
                return wzdCapacityPage;
            }
            else if (wzdAllocator5.SelectedPage == wzdDesirabilityLuSubregionsPage)
            {
                return wzdCapacityLuSubregionsPage;
            }

            else if (wzdAllocator5.SelectedPage == wzdGrowthAmountPage
                || wzdAllocator5.SelectedPage == wzdGrowthSubregionsPage
                || wzdAllocator5.SelectedPage == wzdGrowthLandUsesPage
                || wzdAllocator5.SelectedPage == wzdGrowthLuSubregionsPage)

            {
                // Land use with subregions and allocator-assigned land uses both went forward
                // through the combined capacity and desirability pages, so Back returns to the
                // combined desirability page; every other setup came from the plain one.
                if (rdLuSpecific.Checked && rdUseSubregions.Checked)
                {
                    return wzdDesirabilityLuSubregionsPage;
                }
                else if (rdAllocatorAssignsLandUses.Checked)
                {
                    return wzdDesirabilityLuSubregionsPage;
                }
                return wzdDesirabilityPage;
            }

            else if (wzdAllocator5.SelectedPage == wzdCyclesPage)
            {
                // Tables are tested first because that route reached cycles directly from table
                // setup. The growth page is then picked by the same land use and subregion pairs
                // used going forward, and the land use page is the fallback when no pair matches.
                if (rdUseTables.Checked)
                {
                    return wzdTableSetupPage;
                }
                else if (rdNoTables.Checked && rdNotLuSpecific.Checked && rdNoSubregions.Checked)
                {
                    return wzdGrowthAmountPage;
                }
                else if (rdNoTables.Checked && rdNotLuSpecific.Checked && rdUseSubregions.Checked)
                {
                    return wzdGrowthSubregionsPage;
                }
                else if (rdLuSpecific.Checked && rdNoSubregions.Checked)
                {
                    return wzdGrowthLandUsesPage;
                }
                else if (rdLuSpecific.Checked && rdUseSubregions.Checked)
                {
                    return wzdGrowthLuSubregionsPage;
                }

                else { return wzdLandUsePage; }
            }

            else if (wzdAllocator5.SelectedPage == wzdResultsPage)
            {
                return wzdCyclesPage;
             
            }

            else if (wzdAllocator5.SelectedPage == wzdFinishPage )
            {
                // A delete-only run and a reallocation both reach finish from the welcome page, so
                // Back goes there; a normal run goes back to results.
                if (runDeleteOnly)
                {
                    return wzdWelcomePage;
                }

                if (chkReallocate.Checked)
                {
                    return wzdWelcomePage;
                }

                return wzdResultsPage;
            }

            else if (wzdAllocator5.SelectedPage == wzdSetUpOnlyFinish)
            {
                // The setup-only finish page leads back only to the welcome page.
                return wzdWelcomePage;
            }
             

            // Pages not listed above, the welcome page among them, have no page behind them and
            // get the placeholder.
            return dummyPage;
        }
        #endregion

        #region Other methods

        /// <summary>
        /// Launch the SelectAssumption form
        /// </summary>
        /// <param name="combo">The combobox control that will contain the items and the selected item</param>

        private void SelectAssumption(ComboBox combo, string landUse)
        {
            // Shows the assumption picker with single selection and, on OK, writes the choice into
            // the combo and into both growth component maps. The combo item wraps the name, so an
            // assumption named Pop becomes '[ Assumption:Pop ]', the same form that
            // ModifyAggGrowthAmounts parses back.
            RenmeLix.AnalysisUI.SelectAssumption selectAssumption = new RenmeLix.AnalysisUI.SelectAssumption(_FormsMgr);
            selectAssumption.MultiSelect = false;

            if (selectAssumption.ShowDialog(this) == DialogResult.OK)
            {
                string assumptionName = "[ Assumption:" + selectAssumption.AssumptionName + " ]";

                // The item is added only once, so picking the same assumption again reselects the
                // existing entry instead of duplicating it.
                if (!combo.Items.Contains(assumptionName))
                {
                    combo.Items.Add(assumptionName);
                }
                
                combo.SelectedItem = assumptionName;

                // A non-null result from SetComponentGrowthValue is taken as success; only then is
                // the choice stored, keyed by land use, in growthCVComponentsByLandUse and in
                // _allocator5Settings.GrowthComponentsByLandUse.
                if (SetComponentGrowthValue(assumptionName, selectAssumption.AssumptionName) != null)
                {
                    if (landUse == "Not Land Use Specific")
                    {
                        // Remove followed by Add acts as an overwrite, so each land use key holds
                        // only the latest component; the settings indexer below overwrites in the
                        // same way.
                        if (!growthCVComponentsByLandUse.ContainsKey("Not Land Use Specific"))
                        {
                            growthCVComponentsByLandUse.Add("Not Land Use Specific", assumptionName);
                        }
                        else
                        {
                            growthCVComponentsByLandUse.Remove("Not Land Use Specific");
                            growthCVComponentsByLandUse.Add("Not Land Use Specific", assumptionName);
                        }

                        _allocator5Settings.GrowthComponentsByLandUse["Not Land Use Specific"] = assumptionName;
                    }
                    else
                    {
                        if (!growthCVComponentsByLandUse.ContainsKey(landUse))
                        {
                            growthCVComponentsByLandUse.Add(landUse, assumptionName);
                        }
                        else
                        {
                            growthCVComponentsByLandUse.Remove(landUse);
                            growthCVComponentsByLandUse.Add(landUse, assumptionName);
                        }
                    
                        _allocator5Settings.GrowthComponentsByLandUse[landUse] = assumptionName;
                    }
                }
                else
                {
                    // On failure the item just added is removed again and the combo falls back to
                    // the 'Type a number, or...' entry, leaving both maps untouched.
                    combo.Items.Remove(assumptionName);
                    combo.SelectedItem = "Type a number, or...";
                }
            }
            else
            {
                // Cancelling resets the combo to its first item.
                combo.SelectedIndex = 0;
            }
        }

        /// <summary>
        /// Launch the SelectIndicator form
        /// </summary>
        /// <param name="combo">The combobox control that will contain the items and the selected item</param>
        private void SelectIndicator(ComboBox combo, string landUse)
        {
            // Follows the same flow as SelectAssumption, but for indicators, and first runs one
            // extra check: an indicator tied to an allocation on the selected layer is refused
            // before anything is added or stored.
            RenmeLix.AnalysisUI.SelectIndicator selectIndicator = new RenmeLix.AnalysisUI.SelectIndicator(_FormsMgr);
            selectIndicator.MultiSelect = false;

            if (selectIndicator.ShowDialog() == DialogResult.OK)
            {
                // A refusal shows the message, resets the combo to its first item and returns
                // without touching the combo items or the growth maps.
                if (IsReservedIndicator(selectIndicator.IndicatorName))
                { 
                    string reallyNice = "Since you have run a previous allocation on this layer, you cannot use this indicator as input.";

                    RenmeLix.BasicUI.MessageBox.Show(
                                                            this,
                                                            reallyNice,
                                                            "Invalid Indicator",
                                                            MessageBoxButtons.OK,
                                                            MessageBoxIcon.Information);

                    combo.SelectedIndex = 0;

                    return;
                }

                // Example: an indicator named Jobs becomes '[ Indicator:Jobs ]'.
                string indicatorName = "[ Indicator:" + selectIndicator.IndicatorName + " ]";

                if (!combo.Items.Contains(indicatorName))
                {
                    combo.Items.Add(indicatorName);
                }

                combo.SelectedItem = indicatorName;

                // Storage mirrors SelectAssumption: success writes the wrapped name under the land
                // use in both maps, replacing any earlier choice, and failure removes the item and
                // reselects 'Type a number, or...'.
                if (SetComponentGrowthValue(indicatorName, selectIndicator.IndicatorName) != null)
                {

                    if (landUse == "Not Land Use Specific")
                    {
                        if (!growthCVComponentsByLandUse.ContainsKey("Not Land Use Specific"))
                        {
                            growthCVComponentsByLandUse.Add("Not Land Use Specific", indicatorName);
                        }
                        else
                        {
                            growthCVComponentsByLandUse.Remove("Not Land Use Specific");
                            growthCVComponentsByLandUse.Add("Not Land Use Specific", indicatorName);
                        }

                        _allocator5Settings.GrowthComponentsByLandUse["Not Land Use Specific"] = indicatorName;
                    }
                    else
                    {
                        if (!growthCVComponentsByLandUse.ContainsKey(landUse))
                        {
                            growthCVComponentsByLandUse.Add(landUse, indicatorName);
                        }
                        else
                        {
                            growthCVComponentsByLandUse.Remove(landUse);
                            growthCVComponentsByLandUse.Add(landUse, indicatorName);
                        }

                        _allocator5Settings.GrowthComponentsByLandUse[landUse] = indicatorName;
                    }
                }
                else
                {
                    combo.Items.Remove(indicatorName);
                    combo.SelectedItem = "Type a number, or...";
                }
            }
            else
            {
               
                combo.SelectedIndex = 0;
            }
        }

        /// <summary>
        /// Adds required fields based on the datagrid's uniqe land uses to the corresponding instances of List<string>.  
        /// </summary>
		private void AddRequiredTableFields()
		{
            //Init list containers
            landUseFields = new List<string>();
            // Each entry is a field name, a colon, then the comma-separated esriFieldType names
            // accepted for it; for example 'Include_Alctr' may be a double or a boolean field. The
            // lists are replaced with new instances rather than cleared.
            capacityFields = new List<string>();
            desirabilityFields = new List<string>();
            growthFields = new List<string>();
            candidateFields = new List<string>();
			// The land use table requires the same four fields in every setup.
			landUseFields.Add("LandUse_Alctr:esriFieldTypeString");
			landUseFields.Add("Include_Alctr:esriFieldTypeDouble,esriFieldTypeBoolean");
            landUseFields.Add("ShortCode_Alctr:esriFieldTypeInteger,esriFieldTypeString");
			landUseFields.Add("LUAttr_Alctr:esriFieldTypeInteger,esriFieldTypeString");

            // Land use specific tables also need a LandUse_Alctr column in the capacity,
            // desirability and candidate tables; otherwise candidateFields stays empty. The
            // capacity and desirability attribute columns are required either way.
            if (rdLuSpecific.Checked)
            {
                capacityFields.Add("LandUse_Alctr:esriFieldTypeString");
                desirabilityFields.Add("LandUse_Alctr:esriFieldTypeString");
                candidateFields.Add("LandUse_Alctr:esriFieldTypeString");
            }
			capacityFields.Add("CapAttribute_Alctr:esriFieldTypeString");
            desirabilityFields.Add("DesAttribute_Alctr:esriFieldTypeString");

            // The growth table columns follow the land use and subregion pair: GrowthAmount alone,
            // Subregion plus GrowthAmount, LandUse plus GrowthAmount, or Subregion_Alctr alone
            // when both are used. If no pair matches, growthFields stays empty.
            if (rdNotLuSpecific.Checked && rdNoSubregions.Checked)
            {
                growthFields.Add("GrowthAmount_Alctr:esriFieldTypeDouble");
            }
            else if (rdNotLuSpecific.Checked && rdUseSubregions.Checked)
            {
                growthFields.Add("Subregion_Alctr:esriFieldTypeString");
                growthFields.Add("GrowthAmount_Alctr:esriFieldTypeDouble");
            }
            else if (rdLuSpecific.Checked && rdNoSubregions.Checked)
            {
                growthFields.Add("LandUse_Alctr:esriFieldTypeString");
                growthFields.Add("GrowthAmount_Alctr:esriFieldTypeDouble");
            }
            else if (rdLuSpecific.Checked && rdUseSubregions.Checked)
            {
                growthFields.Add("Subregion_Alctr:esriFieldTypeString");
            }
		}

        /// <summary>
        /// Based on the user's selection in the cmbCommercial or cmbResidential combobox, modify ALL of the growth amounts
        /// by the user's selection.  If the user element selected is an assumption or an indicator, this method calls GetValue()
        /// on the element to get the growth amount.  Otherwise, if the user typed in a number, that number is grabbed and applied
        /// to all of the applicable land uses:  residential or commercial for cmbResidential and cmbCommercial, respectively.
        /// </summary>
        /// <param name="cntrl"></param>
        private void ModifyAggGrowthAmounts(ComboBox cntrl)
        {
            // n only receives the TryParse result; the text itself is what gets stored.
            int n = -1;
            string elementName = string.Empty;

            // Example: '[ Indicator:Jobs ]' gives 'Jobs ]' after the colon, and dropping the last
            // two characters (the space and the bracket) leaves 'Jobs'. Text without a colon
            // leaves elementName empty, which is the typed-number case.
            if (cntrl.Text.IndexOf(":") > -1)
            {
                elementName = cntrl.Text.Substring(cntrl.Text.IndexOf(':') + 1);
                elementName = elementName.Substring(0, elementName.Length - 2);
            }

            ICVValue cvElementVal;

            // Each row of the growth grid is handled on its own: the land use cell gives the
            // dictionary key, and the target type cell decides whether this combo applies to the
            // row.
            foreach (DataGridViewRow r in dgGrowthLandUses.Rows)
            {
                DataGridViewTextBoxCell landUseCell = r.Cells["LandUsesColumn"] as DataGridViewTextBoxCell;
                DataGridViewComboBoxCell targetTypeCell = r.Cells["TargetTypeColumn"] as DataGridViewComboBoxCell;

                string landUse = Convert.ToString(landUseCell.Value);
                string targetType = Convert.ToString(targetTypeCell.Value);

                // The element's value is computed for the active map's scenario, and that same
                // value goes to every row whose target type appears in the combo's name.
                if (cntrl.Text.IndexOf("Assumption") > -1)
                {
                    if (_analysis.Assumptions.Contains(_analysis.Assumptions[elementName]))
                    {
                        cvElementVal = _analysis.Assumptions[elementName].GetValue(_analysis.Scenarios[_analysis.ActiveMapName]);

                        // Example: the combo named cmbResidential contains 'Residential', so rows
                        // whose target type is Residential get the value and Commercial rows are
                        // skipped.
                        if (cntrl.Name.IndexOf(targetType) > -1)
                        {
                            if (!growthAmountsByLandUse.ContainsKey(landUse))
                            {
                                growthAmountsByLandUse.Add(landUse, cvElementVal.AsString());
                            }
                            else
                            {
                                growthAmountsByLandUse.Remove(landUse);
                                growthAmountsByLandUse.Add(landUse, cvElementVal.AsString());
                            }
                        }
                    }
                }
                else if (cntrl.Text.IndexOf("Indicator") > -1)
                {
                    if (_analysis.Indicators.Contains(_analysis.Indicators[elementName]))
                    {
                        cvElementVal = _analysis.Indicators[elementName].GetValue(_analysis.Scenarios[_analysis.ActiveMapName]);

                        if (cntrl.Name.IndexOf(targetType) > -1)
                        {
                            if (!growthAmountsByLandUse.ContainsKey(landUse))
                            {
                                growthAmountsByLandUse.Add(landUse, cvElementVal.AsString());
                            }
                            else
                            {
                                growthAmountsByLandUse.Remove(landUse);
                                growthAmountsByLandUse.Add(landUse, cvElementVal.AsString());
                            }
                        }
                    }
                }
                else if (int.TryParse(cntrl.Text, out n))
                {
                    // The numeric branch matches the exact names cmbResidential and cmbCommercial,
                    // whereas the element branches match any combo whose name contains the target
                    // type.
                    if (cntrl.Name == "cmbResidential" && targetType == "Residential")
                    {
                        growthAmountsByLandUse[landUse] = cntrl.Text;
                    }

                    if (cntrl.Name == "cmbCommercial" && targetType == "Commercial")
                    {
                        growthAmountsByLandUse[landUse] = cntrl.Text;
                    }
                }
            }
        }


        /// <summary>
        /// Given the CV name of a field in a table, returns the alias name of that field
        /// </summary>
        /// <param name="layerName"></param>
        /// <param name="fieldName"></param>
        /// <returns></returns>
        private string GetAliasName(string fieldName)
        {
            // Resolves the layer named in cmbAllocationLayers, then the attribute by its field
            // name, and returns the attribute's display Name; a missing layer or attribute yields
            // an empty string.
            string aliasName = string.Empty;
            ICVLayer theLayer = _analysis.Layers[cmbAllocationLayers.Text];

            if (theLayer != null)
            {
                ICVAttribute attribute = theLayer.Attributes.GetByFieldName(fieldName);

                if (attribute != null)
                {
                    aliasName = attribute.Name;
                }
            }

            return aliasName;
        }

        /// <summary>
        /// Given the CV name of a field in a table, returns the alias name of that field
        /// </summary>
        /// <param name="layerName"></param>
        /// <param name="fieldName"></param>
        /// <returns></returns>
        private string GetAliasName(string fieldName, string layerName)
        {
            // Does the same lookup as the overload above, but for a layer the caller names instead
            // of the combo selection.
            string aliasName = string.Empty;
            ICVLayer theLayer = _analysis.Layers[layerName];

            if (theLayer != null)
            {
                ICVAttribute attribute = theLayer.Attributes.GetByFieldName(fieldName);

                if (attribute != null)
                {
                    aliasName = attribute.Name;
                }
            }

            return aliasName;
        }

        /// <summary>
        /// Given the alias name of a field in a table, returns the field name of that field
        /// </summary>
        /// <param name="layerName"></param>
        /// <param name="fieldName"></param>
        /// <returns></returns>
        private string GetFieldName(string aliasName, string layerName)
        {
            // Does the reverse of GetAliasName: the attributes indexer takes the alias, and the
            // attribute's FieldName is returned, or an empty string when the layer or alias is not
            // found.
            string fieldName = string.Empty;
            ICVLayer theLayer = _analysis.Layers[layerName];

            if (theLayer != null)
            {
                ICVAttribute attribute = theLayer.Attributes[aliasName];

                if (attribute != null)
                {
                    fieldName = attribute.FieldName;
                }
            }

            return fieldName;
        }


        /// <summary>
        /// Given the alias name of a field in a table, returns the field name of that field
        /// </summary>
        /// <param name="layerName"></param>
        /// <param name="fieldName"></param>
        /// <returns></returns>
        private string GetFieldName(string aliasName)
        {
            // Does the same as the two-argument GetFieldName, with the layer taken from
            // cmbAllocationLayers.
            string fieldName = string.Empty;
            ICVLayer theLayer = _analysis.Layers[cmbAllocationLayers.Text];

            if (theLayer != null)
            {
                ICVAttribute attribute = theLayer.Attributes[aliasName];

                if (attribute != null)
                {
                    fieldName = attribute.FieldName;
                }
            }

            return fieldName;
        }

        /// <summary>
        /// Iterates through the inDict and gets the field name of the attribute for all dictionary values
        /// (alias names).  Returns a dictionary of <string, string> where key:= attributeType and
        /// value:=attributeFieldName
        /// </summary>
        /// <param name="inDict"></param>
        /// <returns></returns>
        private Dictionary<string, string> GetFieldNames(Dictionary<string, string> inDict)
        {
            // Keys are copied unchanged and each alias value is replaced by its field name on the
            // selected layer; since inDict has unique keys, Add never meets a duplicate. Example:
            // {'Capacity': 'Max Units'} becomes {'Capacity': 'MAX_UNITS'} when that alias belongs
            // to the field MAX_UNITS.
            Dictionary<string, string> outDict = new Dictionary<string, string>();
            ICVLayer theLayer = _analysis.Layers[cmbAllocationLayers.Text];
            ICVAttribute attribute;
            foreach(KeyValuePair<string, string> kvp in inDict)
            {
                string attributeAlias = kvp.Value;
                attribute = theLayer.Attributes[attributeAlias];
                outDict.Add(kvp.Key, attribute.FieldName);
            }

            return outDict;
        }

        /// <summary>
        /// Get the layer guid of the layer currently selected in the cmbAllocationLayers combobox
        /// </summary>
        /// <returns></returns>
        private Guid GetAllocationLayerId()
        {
            // Returns Guid.Empty when the combo text names no analysis layer.
            ICVLayer theLayer = _analysis.Layers[cmbAllocationLayers.Text];

            if(theLayer != null)
            {
                return theLayer.ID;
            }

            return Guid.Empty;
        }

        /// <summary>
        /// Get the layer guid of the layer with the name layerName 
        /// </summary>
        /// <param name="layerName"></param>
        /// <returns></returns>
        private string GetAllocationLayerId(string layerName)
        {
            // Walks the layers in order and returns the first exact, case-sensitive name match as
            // a GUID string; no match gives an empty string.
            foreach (ICVLayer theLayer in this.Analysis.Layers)
            {
                if (layerName == theLayer.Name)
                {
                    return Convert.ToString(theLayer.ID);
                }
            }

            return string.Empty;
        }

        /// <summary>
        /// Get the layer name based on the layer id.  Due to "Name Bleeding", selectedItem (the combobox item selected) must
        /// come from the leftmost part of the ComboBox item string
        /// </summary>
        /// <param name="requestedID"></param>
        /// <returns></returns>
        private string GetAllocationLayerName(string selectedItem)
        {
            // Goes from name to ID and back: the first layer with this name gives the ID, and the
            // first layer with that ID gives the returned name. An unknown name yields an empty
            // ID, which no GUID string equals, so the result is empty.
            string layerId = GetAllocationLayerId(selectedItem);

            foreach (ICVLayer darLayer in this.Analysis.Layers)
            {
                if (layerId == Convert.ToString(darLayer.ID))
                {
                    return darLayer.Name;
                }
            }

            return string.Empty;
        }

        private ArrayList GetAllocationLayerAttributes()
        {
            // Stays null when no feature layer matches.
            ArrayList attributeInfos = null;
                
            ArrayList featureLayersArrayList = new ArrayList();
            // Without the cache that PopulateAllocationLayers builds, the feature layers are
            // fetched afresh and matched against the combo text; if several layers share the name,
            // the last one wins.
            if (allMapLayers == null)
            {

                featureLayersArrayList = GetFeatureLayers();

                if (featureLayersArrayList != null)
                {
                    foreach (object obj in featureLayersArrayList)
                    {
                        IFeatureLayer featLyr = obj as IFeatureLayer;

                        if (featLyr.Name == cmbAllocationLayers.Text)
                        {
                            attributeInfos = new ArrayList(this.Analysis.Layers[featLyr.Name].Attributes);
                        }
                    }

                }
            }

            else
            {
                // With the cache, the layer comes from allocationLayerName rather than the combo;
                // that name must be a key in allMapLayers, since the Dictionary indexer throws on
                // a missing key.
                IFeatureLayer featLyr = allMapLayers[allocationLayerName];
                attributeInfos = new ArrayList(this.Analysis.Layers[featLyr.Name].Attributes);
            }

            return attributeInfos;
        }
      
        /// <summary>
        /// Retrieves the list of reserved names for the base IComponent type.
        /// </summary>
        /// <returns></returns>
        private List<string> GetReservedAttributeNames()
        {
            // Base reserved attribute names always apply. When a previous allocation exists, the
            // attribute names it created come first and each base name not already listed is
            // appended. Example: allocator names [A, B] and base names [B, C] give [A, B, C].
            List<string> reservedNames = new List<string>();
            List<string> drNames = Allocator5Elements.GetReservedNames(ecv_ComponentType.Attribute);

            if (allocationExists)
            {
                reservedNames = Allocator5Elements.GetAllocatorAttributeNames(_allocator5Settings);
                foreach (string nm in drNames)
                {
                    if (!reservedNames.Contains(nm))
                    {
                        reservedNames.Add(nm);
                    }
                }
            }
            else
            {
                reservedNames = drNames;
            }

            return reservedNames;
        }

        /// <summary>
        /// Determines if the given component name is reserved, based on the provided list.
        /// </summary>
        /// <param name="reservedNames"></param>
        /// <param name="componentName"></param>
        /// <returns></returns>
        private bool IsReservedName(List<string> reservedNames, string componentName)
        {
            // Uses an exact, case-sensitive List.Contains match.
            return reservedNames.Contains(componentName);
        }

        private bool IsReservedIndicator(string indicatorName)
        {
            // indicatorName must name an existing indicator, because its properties are read
            // straight away.
            ICVIndicator indicator = Analysis.Indicators[indicatorName];

            bool indicatorUsedInAllocation = false;

            // First test: an Allocate5 formula whose allocation layer matches the selected layer,
            // ignoring case. The substring test comes before the cast, and the as-cast gives null
            // for any other formula type, which leaves the flag false.
            if (indicator.FormulaString.Contains("Allocate5"))  
            { 
                CVOpAllocate5Base allocate5Formula = indicator.Formula as CVOpAllocate5Base;

                if (allocate5Formula != null)
                {
                    indicatorUsedInAllocation = String.Compare(allocate5Formula.GetAllocationLayerName(), cmbAllocationLayers.Text, true) == 0;
                }
            }

            if (!indicatorUsedInAllocation)
            {
                // Fallback: the category built from 'Allocator 5_' plus the layer name, compared
                // exactly; for example, layer Parcels gives 'Allocator 5_Parcels'.
                indicatorUsedInAllocation = indicator.Category == "Allocator 5_" + cmbAllocationLayers.Text;
            }

            return indicatorUsedInAllocation;
        }

        private bool CheckCategory(string componentName, string componenetType)
        {
            // componenetType is matched exactly against the lowercase strings 'attribute' and
            // 'indicator'; anything else, or an attribute not found on the selected layer, returns
            // false. Either kind passes only with the 'Allocator 5_' plus layer name category.
            if (componenetType == "attribute")
            {
                ICVAttribute theAttribute = _analysis.Layers[cmbAllocationLayers.Text].Attributes[componentName];
                if (theAttribute != null)
                {
                    if (theAttribute.Category == "Allocator 5_" + cmbAllocationLayers.Text)
                    {
                        return true;
                    }
                    else { return false; }
                }
            }
            else if (componenetType == "indicator")
            { 
                ICVIndicator theIndicator = Analysis.Indicators[componentName];
                if (theIndicator.Category == "Allocator 5_" + cmbAllocationLayers.Text  )
                {
                    return true;
                }
                else { return false; }
            }
            return false;
        }



        /// <summary>
        /// Loads the saved settings for the selected layer, or new empty settings when none exist.
        /// It also fills _existingCompNames with the component names an earlier run created, so
        /// they can be recognised later. With "Not Selected", _allocator5Settings stays null and
        /// allocationExists is false.
        /// </summary>
        private void PopulateExistingSettings()
        {
            string curSelectedLayerName = cmbAllocationLayers.Text;

            // Both are reset first so nothing from the previously selected layer survives a change
            // of selection.
            _allocator5Settings = null;
            allocationExists = false;
            if (curSelectedLayerName != "Not Selected")
            {
                Guid requestedId = _analysis.Layers[cmbAllocationLayers.Text].ID;

                // Saved settings are keyed by the layer's GUID; SetRollbackAttributes runs only
                // for a layer that has them.
                if (_settingsCollection.ContainsKey(requestedId))
                {
                    _allocator5Settings = _settingsCollection[requestedId];
                    SetRollbackAttributes();
                    allocationExists = true;
                }
                else
                {
                    allocationExists = false;
                    _allocator5Settings = new Allocator5Settings();
                }
            }

            // _existingCompNames is cleared on every call, so a layer without an allocation ends
            // up with no entries at all.
            _existingCompNames.Clear();
            if (allocationExists)
            {
                // When the earlier run created analysis components, the settings are refreshed
                // from their formulas through the ref parameter, which can replace the
                // _allocator5Settings reference before the names below are read from it.
                if (_allocator5Settings.CreatedAllocationComponents)
                {
                    Allocator5Settings.UpdateSettingsFromFormula(curSelectedLayerName, _analysis, ref _allocator5Settings);
                }

                // Names are grouped by component type: attributes from the allocator's attribute
                // list, indicators from the keys of the summary indicator settings, and the
                // assumption named after the allocation layer.
                _existingCompNames[ecv_ComponentType.Attribute] = new List<string>();
                _existingCompNames[ecv_ComponentType.Attribute].AddRange(Allocator5Elements.GetAllocatorAttributeNames(_allocator5Settings));

                _existingCompNames[ecv_ComponentType.Indicator] = new List<string>();

                Dictionary<string, string> inputSummaryIndicatorNames = GetSummaryIndicatorSettings(_allocator5Settings.LandUseSpecific);
                _existingCompNames[ecv_ComponentType.Indicator].AddRange(inputSummaryIndicatorNames.Keys.AsEnumerable<string>());
                foreach (string str in inputSummaryIndicatorNames.Keys)
                {
                    _existingCompNames[ecv_ComponentType.Indicator].Add(str);
                }

                _existingCompNames[ecv_ComponentType.Assumption] = new List<string>();

                if (_allocator5Settings.AllocationLayerName != null)
                {
                    _existingCompNames[ecv_ComponentType.Assumption].Add(Allocator5Elements.GetAssumptionName(_allocator5Settings.AllocationLayerName));
                }


                // The assumption name is derived from the allocation layer name, and the
                // randomness comparison runs only if that assumption exists in the analysis.
                string assum_name = Allocator5Elements.GetAssumptionName(_allocator5Settings.AllocationLayerName);
                RenmeLix.Analysis.ICVValue assumtionValue = null;

                if (Analysis.Assumptions.Contains(assum_name))
                {
                    assumtionValue = Analysis.Assumptions[assum_name].GetValue(Analysis.Scenarios[Analysis.ActiveMapName]);
                    // Example: a saved RandomnessFactor of 5 against an assumption value of 7.0
                    // gives Convert.ToInt32 of 7, which differs, so randomnessValueModified is
                    // set; Convert.ToInt32 rounds halves to even, so 4.5 compares as 4.
                    if (_allocator5Settings.RandomnessFactor != Convert.ToInt32(assumtionValue.AsNumber()))
                    {
                        randomnessValueModified = true;
                    }
                }
                // The rollback notice is shown unless its title was suppressed earlier; pressing
                // OK with the suppress option ticked stores the title in the settings collection,
                // which silences the notice on later calls.
                if (_allocator5Settings.DisplayRollbackMessage)
                {
                    DialogResult dr = DialogResult.OK;
                    string msg = "The last allocation was created from a rollback.  You can view the current data used by the Allocator 5 Wizard here:" + Environment.NewLine + _allocator5Settings.RollabackReportPath;
                    string title = "Allocator 5 Rollback";

                    if (!_settingsCollection.SuppressMessageBoxTitles.Contains(title))
                    {
                        bool suppressMsg;
                        RenmeLix.BasicUI.MessageBox.ShowWithSuppressOption(this, msg, title, SuppressMsg, MessageBoxButtons.OK, MessageBoxIcon.Information, out dr, out suppressMsg);
                        if (dr == DialogResult.OK & suppressMsg)
                        {
                            _settingsCollection.SuppressMessageBoxTitles.Add(title);
                        }
                    }
                }
                // If allocation uses subregions, show reallocate option
                
                if (_allocator5Settings.UseSubregions)
                {
                    // Enabling the box lets GetNextPage send a reallocation with selected
                    // subregions straight to the finish page.
                    chkReallocate.Enabled = true;
                }
            }
        }

        /// <summary>
        /// Populates the cmbAllocationLayers combobox with layers from the RenmeLix analysis
        /// </summary>
		private void PopulateAllocationLayers()
		{
			ArrayList felrArrayList = new ArrayList();
            List<string> lyrNames = new List<string>();
            // allMapLayers is replaced on each call, and once it is set
            // GetAllocationLayerAttributes takes its cached path.
            allMapLayers = new Dictionary<string, IFeatureLayer>();
            int maxWidth = 0;

            felrArrayList = GetFeatureLayers();

            try
            {
                if (felrArrayList != null)
                {
                    foreach (object obj in felrArrayList)
                    {
                        IFeatureLayer featLyr = obj as IFeatureLayer;
                        RenmeLix.Analysis.ICVLayer cvLayer = this.Analysis.Layers[featLyr.Name];

                        // Every feature layer is cached, not just the offered ones. A later layer
                        // with the same name replaces the earlier one in the cache.
                        allMapLayers[featLyr.Name] = featLyr;

                        // Offered layers must be dynamic in the analysis and have a polygon, line,
                        // polyline or point shape; any other layer, or one unknown to the
                        // analysis, is cached but not listed.
                        if (cvLayer != null && cvLayer.IsDynamic)
                        {
                            if (featLyr.FeatureClass.ShapeType == esriGeometryType.esriGeometryPolygon || featLyr.FeatureClass.ShapeType == esriGeometryType.esriGeometryLine ||
                                featLyr.FeatureClass.ShapeType == esriGeometryType.esriGeometryPolyline || featLyr.FeatureClass.ShapeType == esriGeometryType.esriGeometryPoint)
                            {
                                lyrNames.Add(featLyr.Name);

                                // maxWidth tracks the longest offered name, counted in characters.
                                if (featLyr.Name.Length > maxWidth)
                                {
                                    maxWidth = featLyr.Name.Length;
                                }
                            }
                        }
                    }

                    // Sorting before the insert keeps 'Not Selected' at index 0, the default
                    // selection and the value that GetNextPage and PopulateExistingSettings treat
                    // as no layer.
                    lyrNames.Sort();
                    lyrNames.Insert(0, "Not Selected");
                    cmbAllocationLayers.DataSource = lyrNames;


                    // Compares a character count plus 160 with the pixel width; for example, a
                    // 40-character name gives 200, which exceeds a 180-pixel combo, so the
                    // drop-down widens to 230 pixels.
                    if (maxWidth + 160 > cmbAllocationLayers.Width)
                    {
                        cmbAllocationLayers.DropDownWidth = cmbAllocationLayers.Width + 50;
                    }
                    int indexNumberToSelect = 0;

                    // The layer of the last allocation is preselected if it is still known and
                    // offered; otherwise index 0, 'Not Selected', is selected.
                    if (_settingsCollection.Count > 0 && _settingsCollection.LastAllocationId != Guid.Empty)
                    {
                        
                        ICVLayer tlayer = _analysis.Layers[_settingsCollection.LastAllocationId];
                        if (tlayer != null && cmbAllocationLayers.Items.Contains(tlayer.Name))
                        {
                            indexNumberToSelect = cmbAllocationLayers.Items.IndexOf(tlayer.Name);
                        }                        
                    }
                    cmbAllocationLayers.SelectedIndex = indexNumberToSelect;

                }
            }
            catch (Exception exc)
            {
                // Any failure while listing layers is shown to the user instead of propagating,
                // and the combo keeps whatever was set before the failure.
                RenmeLix.BasicUI.CVError.ShowError(this, "Error populating allocation layers: " + exc.Message, exc.StackTrace);
            }
		}

        private bool IsNumericAttribute(ICVAttribute cvAttribute)
        {
            // Only double, single, integer and small integer count as numeric; every other field
            // type, strings included, returns false.
            return cvAttribute.DataType == ecv_FieldType.Double ||
                    cvAttribute.DataType == ecv_FieldType.Single ||
                    cvAttribute.DataType == ecv_FieldType.Integer ||
                    cvAttribute.DataType == ecv_FieldType.SmallInteger;
        }

        #endregion
    }
}
