/*
 * Turns the choices made in a multi-page allocation wizard into a shared settings object, then
 * deletes, sets up or runs the allocation in the host analysis. The finish handler copies control
 * values into _allocator5Settings and picks one of four paths: a full run, delete only, a rerun
 * that keeps the stored settings, or setup only. A run then rebuilds attributes, a randomness
 * assumption and indicators between DecisionToolStart and DecisionToolFinish. Page-change handlers
 * validate a page before leaving it and reload it afterwards, and the other handlers switch
 * controls on and off. _allocator5Settings, _settingsCollection and
 * Allocator5DecisionTool.RollbackSettings are shared by all of these, and the settings are dropped
 * once the form is hidden.
 */
#region Using directives

using System;
using System.Data;
using System.Collections;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;
using System.Runtime.InteropServices;
using RenmeLix.Analysis;
using RenmeLix.BasicUI;
using ESRI.ArcGIS.Geodatabase;
using RenmeLix.ProgressMonitor;
using RenmeLix.AnalysisUI;
using ESRI.ArcGIS.ArcMapUI;
using ESRI.ArcGIS.Framework;
using ESRI.ArcGIS.Carto;
using ESRI.ArcGIS.Geometry;
using RenmeLix.Utility;
using System.Security.AccessControl;
using ProgressBar = RenmeLix.BasicUI.ProgressBar;

#endregion

namespace RenmeLix.Allocator5
{
    /// <summary>
    /// Class setting up tool functions. Inherits from Form.
    /// </summary>
    public partial class Allocator5Wizard : System.Windows.Forms.Form
    {
        #region Event handling

        /// <summary>
        /// Handles both the wizard's Finish and a plain Save button. The sender's type tells them
        /// apart: a Button only stores the settings, while Finish runs the allocation. Any
        /// exception is shown to the user, hides the form and ends the decision tool as failed. The
        /// finally block clears state whenever the form ended up hidden.
        /// </summary>
        private void wzdAllocator5_FinishButtonClick(object sender, EventArgs e)
        {
            // Declared outside the branches because the run path both updates it and restores its
            // formula condition after the update.
            ICVIndicator indicator = null;
            ecv_FormulaExecutionCondition existingCondition;
            // Collects the randomness assumption and the total amount indicator, which are the
            // only elements passed to UpdateElements.
            ArrayList modifiedElements = new ArrayList();
            // Set to true only by the full-run path when started from the wizard and by the rerun
            // path; when false the creation and run block below is skipped.
            bool saveData = false;
            
            try
            {
                // Full run: existing settings are not being reused and either overwrite or
                // increment is chosen. Rerun, delete and setup-only are handled by the later
                // else-if branches. When runDeleteOnly is set and Delete is checked, the delete
                // branch is taken.
                if (!runDeleteOnly && (rdRunOverwrite.Checked || rdRunIncrement.Checked))
                {
                    Dictionary<string, IStandaloneTable> tables = new Dictionary<string, IStandaloneTable>();

                    // Stays empty when none of the three update radios is checked; the selected
                    // radio's text key is stored in the settings.
                    string updateMethod = String.Empty;
                    if (rdNoUpdateDesirability.Checked)
                    {
                        updateMethod = "noUpdate";
                    }
                    else if (rdUpdateRandomizedScore.Checked)
                    {
                        updateMethod = "updateRandomizedScore";
                    }
                    else if (rdUpdateDesirability.Checked)
                    {
                        updateMethod = "updateDesirabilityScore";
                    }

                    // RECORD ELEMENTS FOR ROLLBACK
                    if (allocationExists && _allocator5Settings.AllocationRanInSession && randomnessValueModified)
                    {
                        Allocator5DecisionTool.RollbackSettings = _allocator5Settings.CopySettings();
                        _allocator5Settings.CopyMinimalSettings(_analysis, allocationLayerName);
                    }

                    // CONCERNING SCENARIOS
                    if (rdActiveScenario.Checked)
                    {
                        // An active-scenario run records the map name as the scenario. Later,
                        // UpdateElements is limited to that scenario through a CVScenarioList.
                        _allocator5Settings.ActiveScenarioOnly = true;
                        _allocator5Settings.ScenarioName = _analysis.ActiveMapName;
                    }
                    else
                    {
                        _allocator5Settings.ActiveScenarioOnly = false;
                        _allocator5Settings.ScenarioName = "";
                    }

                    // GENERAL SETTINGS
                    _allocator5Settings.AllocationLayerName = allocationLayerName;
                    _allocator5Settings.LandUseSpecific = rdLuSpecific.Checked;
                    _allocator5Settings.UseSubregions = rdUseSubregions.Checked;
                    _allocator5Settings.UseTables = rdUseTables.Checked;
                    _allocator5Settings.UpdateMethod = updateMethod;
                    // The combo box text is passed through GetFieldName before storage; the other
                    // combo texts in this block are stored as displayed.
                    _allocator5Settings.AllocationLayerSubregionAttribute = GetFieldName(cmbSubregionAttribute.Text);
                    _allocator5Settings.UniqueSubregions = uniqueSubregionValues;
                    _allocator5Settings.Cycles = GetCycles();
                    _allocator5Settings.IncrementGrowth = rdRunIncrement.Checked;
                    _allocator5Settings.AutomaticUpdate = chkAutoUpdate.Checked;
                    // Either of the two assign-land-uses controls turns the option on.
                    _allocator5Settings.AllocatorAssignsLUs = (rdAllocatorAssignsLandUses.Checked
                        || chkAllocatorAssignsLandUses.Checked);
                    _allocator5Settings.AssignLUsTable = cmbContainingTable.Text;
                    _allocator5Settings.AssignLUsAttribute = cmbAssignedLandUsesAttribute.Text;
                    _allocator5Settings.AssignVirtualParcels = chkVirtualParcels.Checked;
                    // Reset on every run so no classification value from an earlier run is carried
                    // over.
                    _allocator5Settings.CurrentClassificationValue = String.Empty;

                    // RECORD LAND USE FIELD FOR LU-SPECIFIC USED IN TABLES (IF NO TABLES, IT GETS SET AT 
                    // A LOWER LEVEL)
                    if (rdLuSpecific.Checked)
                    {
                        _allocator5Settings.LandUseFieldIndex = GetLUFieldIndex();
                    }

                    // RECORD SUBREGIONS IF REALLOCATION OF SUBREGIONS IS CHECKED
                    if (chkReallocate.Checked)
                    {
                        // Only the names highlighted in the list box are recorded. The list is
                        // filled with the sorted unique subregions when the reallocate box is
                        // checked.
                        foreach (string selected in lstSubregionNames.SelectedItems)
                        {
                            _allocator5Settings.ReallocationSubregions.Add(selected);
                        }
                    }

                    // CLASSIFICATION
                    if (!chkVirtualParcels.Checked)
                    {
                        _allocator5Settings.SummarizeByAttribute = chkSummarizeResults.Checked;
                        _allocator5Settings.ClassificationAttribute = cmbClassificationAttribute.Text;
                        _allocator5Settings.VirtualParcelsLandUsesCompete = false;
                    }
                    else
                    {
                        _allocator5Settings.SummarizeByAttribute = false;
                        _allocator5Settings.VirtualParcelsLandUsesCompete = chkLargeFeatsCompete.Checked;
                    }
                    // TABLE INPUTS
                    if (rdUseTables.Checked)
                    {
                        // LU-SPECIFIC TABLES (FOR SEVERAL CAN APPLY TO INPUT LAYERS WITH LANDUSES AND
                        // ASSIGN LAND USES)
                        if (rdLuSpecific.Checked)
                        {
                            // LAND USE ALLOCATION TABLE INPUT
                            if (cmbLandUseTable.Text != String.Empty)
                            {
                                tables.Add("LandUse", allocationTables[cmbLandUseTable.Text]);

                                // GET UNIQUE LAND USES TO ADD TO INCLUDED LU COLLECTION
                                DataTable luTable = GetUniqueValues("LandUse_Alctr", "land use table", cmbLandUseTable.Text, false);
                                foreach (DataRow row in luTable.Rows)
                                {
                                    foreach (Object lu in row.ItemArray)
                                    {
                                        if (!_allocator5Settings.IncludedLandUses.Contains(Convert.ToString(lu.ToString())))
                                        {
                                            _allocator5Settings.IncludedLandUses.Add(lu.ToString());
                                        }
                                    }
                                }
                            }
                        }

                        // CAPACITY TABLE INPUT
                        if (cmbCapacityTable.Text != String.Empty)
                        {
                            tables.Add("Capacity", allocationTables[cmbCapacityTable.Text]);
                        }

                        // DESIRABILITY TABLE INPUT
                        if (cmbDesirabilityTable.Text != String.Empty)
                        {
                            tables.Add("Desirability", allocationTables[cmbDesirabilityTable.Text]);
                        }

                        // GROWTH TABLE INPUT
                        if (cmbGrowthTable.Text != String.Empty)
                        {
                            tables.Add("Growth", allocationTables[cmbGrowthTable.Text]);
                        }
                        // AGGREGATION TABLE INPUT
                        if (chkAggregateLUsTables.Checked && cmbAggregationTable.Text != String.Empty)
                        {
                            tables.Add("Aggregation", allocationTables[cmbAggregationTable.Text]);
                        }

                        // The aggregation flag is stored even when no aggregation table was
                        // chosen; the table itself is added only when both are set.
                        _allocator5Settings.AggregateLUs = chkAggregateLUsTables.Checked;
                        _allocator5Settings.TableCollection = tables;
                        // In table mode the randomness comes from a combo box and not from a
                        // trackbar. Non-numeric text makes Convert.ToInt32 throw, which lands in
                        // the catch block.
                        _allocator5Settings.RandomnessFactor = Convert.ToInt32(cmbRandomnessFactor.Text);
                        _allocator5Settings.LandUseShortCodes = landUseShortCodes;
                        _allocator5Settings.TargetTypesByLandUse = targetTypesByLandUse;

                    } // END USE TABLE INPUTS

                    // USE ALLOCATION LAYER ATTRIBUTES FOR INPUTS
                    else
                    {
                        // NOT LAND USE SPECIFIC -- NOT SUBREGION SPECIFIC
                        if (rdNotLuSpecific.Checked && rdNoSubregions.Checked)
                        {
                            // CAPACITY
                            if (!_allocator5Settings.CapacityAttributes.ContainsKey(String.Empty))
                            {
                                _allocator5Settings.CapacityAttributes.Add(String.Empty, GetFieldName(cmbCapacityAttribute.Text));
                            }
                            else // SHOULD NOT EVER BE NULL ENTRY, BUT JUST IN CASE...
                            {
                                _allocator5Settings.CapacityAttributes.Remove(String.Empty);
                                _allocator5Settings.CapacityAttributes.Add(String.Empty, GetFieldName(cmbCapacityAttribute.Text));
                            }

                            // DESIRABILITY
                            if (!_allocator5Settings.DesirabilityAttributes.ContainsKey(String.Empty))
                            {
                                _allocator5Settings.DesirabilityAttributes.Add(String.Empty, GetFieldName(cmbDesirabilityAttribute.Text));
                            }
                            else // SHOULD NOT EVER BE NULL ENTRY, BUT JUST IN CASE...
                            {
                                _allocator5Settings.DesirabilityAttributes.Remove(String.Empty);
                                _allocator5Settings.DesirabilityAttributes.Add(String.Empty, GetFieldName(cmbDesirabilityAttribute.Text));
                            }
                            
                            // GROWTH AMOUNT
                            if ((cmbGrowthAmount.Text.IndexOf("Assumption") > -1) || (cmbGrowthAmount.Text.IndexOf("Indicator") > -1))
                            {
                                _allocator5Settings.GrowthAmount = growthCVComponentValues[cmbGrowthAmount.Text];
                            }
                            else
                            {
                                _allocator5Settings.GrowthAmount = cmbGrowthAmount.Text;
                            }
                            // Replaced only when the map has entries, so an empty map leaves the
                            // previous settings value in place.
                            if (growthCVComponentsByLandUse.Count > 0)
                            {
                                _allocator5Settings.GrowthComponentsByLandUse = growthCVComponentsByLandUse;
                            }
                            _allocator5Settings.GrowthComponentValues = MakeHashtable(growthCVComponentValues);
                            _allocator5Settings.GrowthAmountsByLandUse = growthAmountsByLandUse;

                            // RANDOMNESS FACTOR
                            _allocator5Settings.RandomnessFactor = trkRandomness.Value;
                        } // END NOT LAND USE SPECIFIC - NO SUBREGIONS INPUTS BLOCK

                        // LU-SPECIFIC -- NOT SUBREGION SPECIFIC
                        else if (rdLuSpecific.Checked && rdNoSubregions.Checked)
                        {
                            // RECORD CAPACITY AND DESIRABILITY ATTRIBUTES
                            if (rdAllocatorAssignsLandUses.Checked)
                            {
                                _allocator5Settings.CapacityAttributes = GetFieldNames(capacityAttributesByLandUse);
                                _allocator5Settings.DesirabilityAttributes = GetFieldNames(desirabilityAttributesByLandUse);
                            }
                            else
                            {
                                // CAPACITY
                                if (!_allocator5Settings.CapacityAttributes.ContainsKey(String.Empty))
                                {
                                    _allocator5Settings.CapacityAttributes.Add(String.Empty, GetFieldName(cmbCapacityAttribute.Text));
                                }
                                else // SHOULD NOT EVER BE NULL ENTRY, BUT JUST IN CASE...
                                {
                                    _allocator5Settings.CapacityAttributes.Remove(String.Empty);
                                    _allocator5Settings.CapacityAttributes.Add(String.Empty, GetFieldName(cmbCapacityAttribute.Text));
                                }

                                // DESIRABILITY
                                if (!_allocator5Settings.DesirabilityAttributes.ContainsKey(String.Empty))
                                {
                                    _allocator5Settings.DesirabilityAttributes.Add(String.Empty, GetFieldName(cmbDesirabilityAttribute.Text));
                                }
                                else // SHOULD NOT EVER BE NULL ENTRY, BUT JUST IN CASE...
                                {
                                    _allocator5Settings.DesirabilityAttributes.Remove(String.Empty);
                                    _allocator5Settings.DesirabilityAttributes.Add(String.Empty, GetFieldName(cmbDesirabilityAttribute.Text));
                                }
                            }
                            
                            // RECORD RANDOMNESS FACTOR
                            if (rdAllocatorAssignsLandUses.Checked)
                            {
                                _allocator5Settings.RandomnessFactor = trkRandomnessLuSubs.Value;
                            }
                            else
                            {
                                _allocator5Settings.RandomnessFactor = trkRandomness.Value;
                            }

                            // RECORD LAND USE ATTRIBUTE 
                            if (cmbLandUseAttribute.Text != "Not Selected")
                            {
                                _allocator5Settings.AllocationLayerLandUseAttribute = GetFieldName(cmbLandUseAttribute.Text);
                            }

                            _allocator5Settings.GrowthAmountsByLandUse = growthAmountsByLandUse;
                            _allocator5Settings.TargetTypesByLandUse = targetTypesByLandUse;
                            _allocator5Settings.LandUseShortCodes = landUseShortCodes;
                            if (growthCVComponentsByLandUse.Count > 0)
                            {
                                _allocator5Settings.GrowthComponentsByLandUse = growthCVComponentsByLandUse;
                            }

                            // RECORD INCLUDED LAND USES
                            if (includedLandUses != null)
                            {
                                for (int row = 0; row < includedLandUses.Rows.Count; row++)
                                {
                                    object lu = (rdAllocatorAssignsLandUses.Checked) ?
                                        includedLandUses.Rows[row][cmbAssignedLandUsesAttribute.Text] :
                                        includedLandUses.Rows[row][cmbLandUseAttribute.Text];

                                    if (!_allocator5Settings.IncludedLandUses.Contains(Convert.ToString(lu)))
                                    {
                                        _allocator5Settings.IncludedLandUses.Add(Convert.ToString(lu));
                                    }
                                }
                            }

                            if (rdAggregateGrowth.Checked)
                            {
                                _allocator5Settings.AggregateLUs = true;
                                if (aggregateGrowthAmounts.Count > 0)
                                {
                                    // The indexer overwrites an existing key instead of failing,
                                    // and both keys and amounts are stored as strings.
                                    foreach (DictionaryEntry entry in aggregateGrowthAmounts)
                                    {
                                        _allocator5Settings.AggregateGrowthAmounts[entry.Key.ToString()] = entry.Value.ToString();
                                    }
                                }
                            }
                            else
                            {
                                _allocator5Settings.AggregateLUs = false;
                            }

                        } // END LU-SPECIFIC -- NO SUBREGIONS INPUT BLOCK

                        // NOT LAND USE SPECIFIC -- SUBREGION SPECIFIC
                        else if (rdNotLuSpecific.Checked && rdUseSubregions.Checked)
                        {
                            // CAPACITY 
                            if (!_allocator5Settings.CapacityAttributes.ContainsKey(String.Empty))
                            {
                                _allocator5Settings.CapacityAttributes.Add(String.Empty, GetFieldName(cmbCapacityAttribute.Text));
                            }
                            else // SHOULD NOT EVER BE NULL ENTRY, BUT JUST IN CASE...
                            {
                                _allocator5Settings.CapacityAttributes.Remove(String.Empty);
                                _allocator5Settings.CapacityAttributes.Add(String.Empty, GetFieldName(cmbCapacityAttribute.Text));
                            }

                            // DESIRABILITY
                            if (!_allocator5Settings.DesirabilityAttributes.ContainsKey(String.Empty))
                            {
                                _allocator5Settings.DesirabilityAttributes.Add(String.Empty, GetFieldName(cmbDesirabilityAttribute.Text));
                            }
                            else // SHOULD NOT EVER BE NULL ENTRY, BUT JUST IN CASE...
                            {
                                _allocator5Settings.DesirabilityAttributes.Remove(String.Empty);
                                _allocator5Settings.DesirabilityAttributes.Add(String.Empty, GetFieldName(cmbDesirabilityAttribute.Text));
                            }

                            // RANDOMNESS FACTOR
                            _allocator5Settings.RandomnessFactor = trkRandomness.Value;

                            // SUBREGION GROWTH TABLE
                            _allocator5Settings.GrowthTableSubregionAttribute = GetFieldName(cmbGrowthTableSubregionAttribute.Text, cmbSubregionGrowthTable.Text);
                            _allocator5Settings.GrowthTableGrowthAttribute = GetFieldName(cmbGrowthTableGrowthAttribute.Text, cmbSubregionGrowthTable.Text);
                            _allocator5Settings.GrowthTable = cmbSubregionGrowthTable.Text;

                        } // END NOT LAND USE SPECIFIC -- SUBREGION SPECIFIC INPUT BLOCK

                        // LU-SPECIFIC AND SUBREGION SPECIFIC INPUTS
                        else if (rdLuSpecific.Checked && rdUseSubregions.Checked)
                        {
                            // SETUP LAND USES, ATTRIBUTES, AND AMOUNTS
                            if (includedLandUses != null)
                            {
                                for (int row = 0; row < includedLandUses.Rows.Count; row++)
                                {
                                    object lu = (rdAllocatorAssignsLandUses.Checked) ?
                                        includedLandUses.Rows[row][cmbAssignedLandUsesAttribute.Text] :
                                        includedLandUses.Rows[row][cmbLandUseAttribute.Text];

                                    if (!_allocator5Settings.IncludedLandUses.Contains(Convert.ToString(lu)))
                                    {
                                        _allocator5Settings.IncludedLandUses.Add(Convert.ToString(lu));
                                    }
                                }
                            }

                            // RANDOMNESS
                            _allocator5Settings.RandomnessFactor = trkRandomnessLuSubs.Value;

                            // CAPACITY AND DESIRABILITY ATTRIBUTES
                            _allocator5Settings.CapacityAttributes = GetFieldNames(capacityAttributesByLandUse);
                            _allocator5Settings.DesirabilityAttributes = GetFieldNames(desirabilityAttributesByLandUse);
                            _allocator5Settings.GrowthAttributesByLandUse = growthAttributesByLandUse;

                            // GROWTH TABLE SUBREGION ATTRIBUTE
                            _allocator5Settings.GrowthTableSubregionAttribute = cmbSubregionAttributeLuSubs.Text;
                            _allocator5Settings.UniqueSubregions = uniqueSubregionValues;

                            // GROWTH ATTRIBUTES BY LAND USE
                            _allocator5Settings.AllocationLayerLandUseAttribute = cmbLandUseAttribute.Text;
                            _allocator5Settings.LandUseShortCodes = landUseShortCodes;
                            _allocator5Settings.TargetTypesByLandUse = targetTypesByLandUse;

                            // GROWTH COMPONENTS BY LAND USE
                            _allocator5Settings.GrowthComponentsByLandUse = growthCVComponentsByLandUse;

                            // REAL ESTATE TABLE
                            _allocator5Settings.GrowthTable = cmbGrowthTableLuSubs.Text;

                            // AGGREGATED LAND USES
                            if (chkAggregateLuSubs.Checked)
                            {
                                _allocator5Settings.AggregateLUs = true;
                            }
                            else
                            {
                                _allocator5Settings.AggregateLUs = false;
                            }
                        } // END LU-SPECIFIC AND SUBREGION SPECIFIC INPUTS BLOCK
                    } // END ALLOCATION LAYER ATTRIBUTES INPUTS BLOCK; END INPUTS BLOCK
                    // Reset before the save-or-run decision; it becomes true only after the run
                    // path has created the total amount indicator.
                    _allocator5Settings.CreatedAllocationComponents = false;

                    // A Save button click stores the settings and hides the form without running
                    // anything. The Finish button arrives with a different sender type, clears the
                    // exception flag and lets the run block below proceed.
                    if (sender.GetType().FullName == "System.Windows.Forms.Button")
                    {
                        _allocator5Settings.CreatedAllocationComponents = false;
                        SaveData();
                        DialogResult = DialogResult.Cancel;
                        this.Hide();  // cannot close here, since it is where we are coming from
                        saveData = false;
                    }
                    else
                    {
                        _allocator5Settings.ExceptionThrown = false;
                        saveData = true;
                    }

                }
                // DELETE ONLY BLOCK
                else if (rdDelete.Checked)
                {
                    // Delete components
                    bool successfulDeletion = DeleteAllocator5Components(true);
                    if (successfulDeletion)
                    {
                        DialogResult = DialogResult.Cancel;
                        this.Hide();

                        // Stored settings and rollback data are discarded only when a non-empty
                        // layer id comes back. The last-allocation pointer is reset, so no
                        // rollback of the deleted allocation stays available.
                        System.Guid allocationId = GetAllocationLayerId();
                        if (!System.Guid.Equals(allocationId, System.Guid.Empty))
                        {
                            if (_settingsCollection.ContainsKey(allocationId))
                            {
                                _settingsCollection.Remove(allocationId);
                            }

                            _settingsCollection.LastAllocationId = System.Guid.Empty;
                            Allocator5DecisionTool.RollbackSettings = null;
                            DeleteRollbackTable(_analysis.Layers[allocationLayerName]);
                        }
                    }
                } // END DELETE ONLY BLOCK
                 //RUN DELETE ONLY BLOCK
                else if (runDeleteOnly && (rdRunOverwrite.Checked || rdRunIncrement.Checked))
                {
                    saveData = true;

                    // RECORD ELEMENTS FOR ROLLBACK

                    Allocator5DecisionTool.RollbackSettings = _allocator5Settings.CopySettings();
                    _allocator5Settings.CopyMinimalSettings(_analysis, allocationLayerName);

                    // RECORD USER'S CHOICES IN EXISTING DIALOG
                    _allocator5Settings.IncrementGrowth = rdRunIncrement.Checked;
                    _allocator5Settings.ActiveScenarioOnly = rdActiveScenario.Checked;
                    _allocator5Settings.ScenarioName = (_allocator5Settings.ActiveScenarioOnly) ? _analysis.ActiveMapName : "";
                    _allocator5Settings.ExceptionThrown = false;
                } // END RUN DELETE ONLY BLOCK
                // SETUP ONLY BLOCK
                else if (rdSetupOnly.Checked)
                {
                    // Delete components
                    if (DeleteAllocator5Components(false))
                    {
                        // create any non-existing components
                        CreateSetUpComponents();

                        // Save settings to Allocator settings file
                        SaveData();
                        DialogResult = DialogResult.Cancel;
                        this.Hide();
                    }
                } // END SETUP ONLY BLOCK

                // The rollback table is built under the same condition as the rollback settings
                // copy on the full-run path. On the rerun path only the settings copy is
                // unconditional.
                if (saveData)
                {
                    // initialize rollback table if necessary -- not if reallocating subregions
                    if (allocationExists && _allocator5Settings.AllocationRanInSession && randomnessValueModified)
                    {
                        // CREATE ROLLBACK TABLE WITH PREVIOUS VALUES
                        CreateRollbackTable(_analysis.Layers[allocationLayerName]);
                        _allocator5Settings.DisplayRollbackMessage = false;
                    }

                    // REALLOCATE SUBREGIONS BLOCK
                    if (chkReallocate.Checked)
                    {
                        this.Analysis.DecisionToolStart(Allocator5DecisionTool.ToolName);

                        // create desirability rasters for selected subregions
                        List<ICVAttribute> modifiedAttributes = CreateAllocatorAttributes();
                        // Each rebuilt attribute is announced to the analysis through a
                        // component-changed event before the list is emptied.
                        foreach (ICVAttribute attribute in modifiedAttributes)
                        {
                            _analysis.RaiseComponentChanged(new ComponentEventArgs(attribute));
                        }
                        modifiedAttributes.Clear();

                        // create randomness assumption for use in creating attributes
                        CreateRandomnessAssumption();

                        UpdateTotalAmountIndicator();

                        this.Hide();
                        this.Analysis.DecisionToolFinish(Allocator5DecisionTool.ToolName, true); 
                    } // END REALLOCATE SUBREGIONS BLOCK
                    else
                    {
                        // Passing false keeps settings and rollback data while removing the old
                        // components. The run stops silently if the deletion is not successful.
                        bool successfulDeletion = DeleteAllocator5Components(false);
                        if (successfulDeletion)
                        {
                            this.Analysis.DecisionToolStart(Allocator5DecisionTool.ToolName);

                            this.Hide();
                            WaitCursor.Show();
                            // The progress bar is shown only when more than three land uses are
                            // included. For example, four land uses show it and three do not.
                            if (_allocator5Settings.IncludedLandUses.Count > 3)
                            {
                                ProgressBar.ShowProgressBar("Allocator 5", "Creating allocation elements...", 0, 100, true, false, this.Handle.ToInt32());
                            }

                            // create attributes for desirability and growth
                            List<ICVAttribute> modifiedAttributes = CreateAllocatorAttributes();
                            foreach (ICVAttribute attribute in modifiedAttributes)
                            {
                                _analysis.RaiseComponentChanged(new ComponentEventArgs(attribute));
                            }
                            modifiedAttributes.Clear();

                            // setup formulas/indicators
                            ICVAssumption randomnessAssumption = CreateRandomnessAssumption();
                            modifiedElements.Add(randomnessAssumption);

                            indicator = CreateTotalAmountIndicator();
                            // A null indicator skips summaries, saving, the update and the report,
                            // but the decision tool is still finished as successful.
                            if (indicator != null)
                            {
                                modifiedElements.Add(indicator);
                                CreateSummaryIndicators();

                                if (chkSummarizeResults.Checked)
                                {
                                    CreateClassificationIndicators();
                                }

                                // record elements for rollback
                                _allocator5Settings.CreatedAllocationComponents = true;
                                // AllocationRanInSession is set only for a new allocation and not
                                // when an existing one was modified. This flag feeds the rollback
                                // condition on the next run.
                                if (!existingAllocationModified)
                                {
                                    _allocator5Settings.AllocationRanInSession = true;
                                }
                                _allocator5Settings.RandomFactorModified = randomnessValueModified;

                                // un-tick indicator and static formulas; save settings to xml
                                existingCondition = indicator.FormulaConditions;
                                indicator.FormulaConditions = ecv_FormulaExecutionCondition.FormulaChanged;
                                SaveData();

                                // run altered elements
                                if (ProgressBar.IsOpen) { ProgressBar.HideProgressBar(); }
                                WaitCursor.Clear();

                                if (_allocator5Settings.ActiveScenarioOnly)
                                {
                                    this.Analysis.UpdateElements(modifiedElements, ecv_FormulaExecutionCondition.AlwaysExecute, new CVScenarioList(_analysis.Scenarios[_allocator5Settings.ScenarioName]), false);
                                }
                                else
                                {
                                    this.Analysis.UpdateElements(modifiedElements, ecv_FormulaExecutionCondition.AlwaysExecute, false);
                                }
                                // put indicator tick back
                                indicator.FormulaConditions = existingCondition;

                                // ExceptionThrown was reset to false before the run, so the report
                                // appears only if nothing during the update set it.
                                if (!_allocator5Settings.ExceptionThrown)
                                {
                                    Allocator5Utility.CreateReport(this, _allocator5Settings, _settingsCollection.SuppressMessageBoxTitles, this.Analysis);
                                }
                            }
                            this.Analysis.DecisionToolFinish(Allocator5DecisionTool.ToolName, true);
                        } // END delete exclusion if block
                    }
                } // END if save data block

            }
            catch (Exception ex)
            {
                // Ends the decision tool as failed even when the error came while settings were
                // still being copied.
                CVError.ShowError(this, ex.Message, ex.StackTrace);
                this.Hide();
                this.Analysis.DecisionToolFinish(Allocator5DecisionTool.ToolName, false);
            }
            finally
            {
                if (ProgressBar.IsOpen) { ProgressBar.HideProgressBar(); }
                // Every path that finishes its work hides the form. A path that stays visible,
                // such as a failed deletion, keeps its settings and collections for another
                // attempt.
                if (!Visible)
                {
                    // clear settings
                    _allocator5Settings = null;
                    ClearCollections();
                }
                if (ProgressBar.IsOpen) { ProgressBar.HideProgressBar(); }
            }
      }

        /// <summary>
        /// Runs before the wizard leaves the current page. Validators cancel the move by setting
        /// e.Cancel. An exception is shown but does not cancel the move unless e.Cancel was set
        /// before it was thrown.
        /// </summary>
        private void wzdAllocator5_BeforePageSelect(object sender, ActiproSoftware.Wizard.WizardPageCancelEventArgs e)
        {
            try
            {
                // Moving back is never validated, so the user can always return to an earlier
                // page.
                if (wzdAllocator5.ActiveControl.Name != "backButton")
                {
                    if (wzdAllocator5.SelectedPage == wzdWelcomePage)
                    {
                        // The welcome page is checked only while validateWelcomePage is set.
                        if (validateWelcomePage)
                        {
                            ValidateWelcomePageInput(e);
                        }
                    }
                    else if (wzdAllocator5.SelectedPage == wzdTableSetupPage)
                    {
                        ValidateTables(e);
                    }
                    else if (wzdAllocator5.SelectedPage == wzdLandUsePage)
                    {
                        ValidateLandUsePage(e);

                        // if there is a landUseGrid, use this page's parameters for future use;
                        // otherwise, they will be ignored
                        if (!e.Cancel)
                        {
                            StorePageSettings(wzdLandUsePage);
                        }
                    }
                    else if (wzdAllocator5.SelectedPage == wzdCapacityPage || wzdAllocator5.SelectedPage == wzdCapacityLuSubregionsPage)
                    {
                        ValidateCapacityPage(e);
                    }
                    else if (wzdAllocator5.SelectedPage == wzdDesirabilityPage || wzdAllocator5.SelectedPage == wzdDesirabilityLuSubregionsPage)
                    {
                        ValidateDesirabilityPage(e);
                    }
                    else if ((wzdAllocator5.SelectedPage == wzdGrowthAmountPage) ||
                        (wzdAllocator5.SelectedPage == wzdGrowthSubregionsPage) ||
                        (wzdAllocator5.SelectedPage == wzdGrowthLandUsesPage) ||
                        (wzdAllocator5.SelectedPage == wzdGrowthLuSubregionsPage))
                    {
                        ValidateGrowthPage(e);

                        // grth tbl can be verified here bc subregs may be btm growth part;
                        // subregs ref'd in table must be same as those in subreg growth ga
                        if (!e.Cancel && ((wzdAllocator5.SelectedPage == wzdGrowthSubregionsPage)
                            || (wzdAllocator5.SelectedPage == wzdGrowthLuSubregionsPage)))
                        {
                            ValidateSubregionGrowthTable(e);
                        }
                    }
                    else if (wzdAllocator5.SelectedPage == wzdCyclesPage)
                    {
                        ValidateCyclesPage(e);
                    }
                }
            }
            catch (Exception ex)
            {
                CVError.ShowError(this, "Page validation error: " + ex.Message, ex.StackTrace);
            }
        }

        /// <summary>
        /// Runs after the new page is shown: LoadPage fills it, and the wait cursor is cleared
        /// afterwards.
        /// </summary>
        private void wzdAllocator5_AfterPageSelect(object sender, System.EventArgs e)
        {
            
            LoadPage();
            WaitCursor.Clear();
        }

        #endregion

        #region Logic/event handling


        /// <summary>
        /// The subregion attribute combo box is enabled only when a layer is chosen; "Not Selected"
        /// is the placeholder text. With an existing allocation, Run and Reallocate stay enabled
        /// only while this choice matches the stored UseSubregions. Reallocate also needs the
        /// stored allocation to use subregions.
        /// </summary>
        private void rdUseSubregions_CheckedChanged(object sender, EventArgs e)
        {
            if (rdUseSubregions.Checked)
            {
                if (cmbAllocationLayers.Text != "Not Selected")
                {
                    lblSubregionAttributes.Enabled = true;
                    cmbSubregionAttribute.Enabled = true;
                }
            }
            else
            {
                lblSubregionAttributes.Enabled = false;
                cmbSubregionAttribute.Enabled = false;
            }

            if (allocationExists)
            {
                if (rdUseSubregions.Checked == _allocator5Settings.UseSubregions)
                {
                    btnRunDelete.Enabled = true;
                    if (_allocator5Settings.UseSubregions)
                    {
                        chkReallocate.Enabled = true;
                    }
                    else
                    {
                        chkReallocate.Enabled = false;
                    }
                }
                else
                {
                    btnRunDelete.Enabled = false;
                    chkReallocate.Enabled = false;
                }
            }
        }

        /// <summary>
        /// Checking Reallocate fills the list with subregions and locks every control that would
        /// change the layer, the allocation mode or the setup. Unchecking restores the placeholder
        /// entry and enables those same controls again.
        /// </summary>
        private void chkReallocate_Click(object sender, System.EventArgs e)
        {
            if (chkReallocate.Checked)
            {
                // One item means the list still holds only the "Not Selected" placeholder from the
                // unchecked state, so the sorted subregions are loaded just once.
                if (lstSubregionNames.Items.Count == 1)
                {
                    // put unique subreg vals in LB
                    List<string> tmpList = new List<string>();
                    foreach (string sub in _allocator5Settings.UniqueSubregions) { tmpList.Add(sub); }
                    tmpList.Sort();
                    // The data source is removed before Items.Clear because Windows Forms does not
                    // allow changing Items while a list is bound to a data source.
                    lstSubregionNames.DataSource = null;
                    lstSubregionNames.Items.Clear();
                    lstSubregionNames.DataSource = tmpList;
                }

                // create subregion attributes list
                lstSubregionNames.Enabled = true;
                cmbAllocationLayers.Enabled = false;
                chkVirtualParcels.Enabled = false;

                rdNotLuSpecific.Enabled = false;
                rdLuSpecific.Enabled = false;
                rdNoSubregions.Enabled = false;
                rdUseSubregions.Enabled = false;
                cmbSubregionAttribute.Enabled = false;
                btnRunDelete.Enabled = false;
                btnSave.Enabled = false;
                rdSetupOnly.Enabled = false;
                lblOverwrite.Enabled = false;
                lblSetupOnly.Enabled = false;
                lblRunIncrementDesc.Enabled = false;
            }
            else
            {
                List<string> tmpList = new List<string>();
                tmpList.Add("Not Selected");
                lstSubregionNames.DataSource = null;
                lstSubregionNames.Items.Clear();
                lstSubregionNames.DataSource = tmpList;
                // Clears the selection so the placeholder is not highlighted.
                lstSubregionNames.SelectedIndex = -1;

                lstSubregionNames.Enabled = false;
                cmbAllocationLayers.Enabled = true;
                chkVirtualParcels.Enabled = true;

                rdNotLuSpecific.Enabled = true;
                rdLuSpecific.Enabled = true;
                rdNoSubregions.Enabled = true;
                rdUseSubregions.Enabled = true;
                cmbSubregionAttribute.Enabled = true;
                btnRunDelete.Enabled = true;
                btnSave.Enabled = true;
                rdSetupOnly.Enabled = true;
                lblOverwrite.Enabled = true;
                lblSetupOnly.Enabled = true;
                lblRunIncrementDesc.Enabled = true;
            }
        }

        /// <summary>
        /// The desirability update choices are disabled while a single cycle is selected and
        /// enabled for any other cycle choice.
        /// </summary>
        private void rdOneCycle_CheckedChanged(object sender, System.EventArgs e)
        {
            if (rdOneCycle.Checked)
            {
                lblUpdateDesScore.Enabled = false;
                rdNoUpdateDesirability.Enabled = false;
                rdUpdateRandomizedScore.Enabled = false;
                rdUpdateDesirability.Enabled = false;
            }
            else
            {
                lblUpdateDesScore.Enabled = true;
                rdNoUpdateDesirability.Enabled = true;
                rdUpdateRandomizedScore.Enabled = true;
                rdUpdateDesirability.Enabled = true;
            }
        }

        /// <summary>
        /// Makes a combo box column editable or read-only and restyles each cell to match. The cell
        /// in each row is found through the column's DisplayIndex.
        /// </summary>
        private void EnableDGVComboBoxColumn(System.Windows.Forms.DataGridViewComboBoxColumn dgvCol, bool enable)
        {
            System.Windows.Forms.DataGridView dgv = dgvCol.DataGridView;

            dgvCol.ReadOnly = !enable;

           foreach (System.Windows.Forms.DataGridViewRow row in dgv.Rows)
            {
                System.Windows.Forms.DataGridViewComboBoxCell cell = row.Cells[dgvCol.DisplayIndex] as System.Windows.Forms.DataGridViewComboBoxCell;
                if (enable)
                {
                    cell.DisplayStyle = System.Windows.Forms.DataGridViewComboBoxDisplayStyle.ComboBox;
                    cell.Style.BackColor = System.Drawing.Color.Empty;
                    cell.Style.ForeColor = Color.Black;
                    cell.Style.SelectionBackColor = Color.White;
                    cell.Style.SelectionForeColor = Color.White;
                }
                else
                {
                    // DisplayStyle Nothing hides the drop-down button, so a disabled cell shows as
                    // grey text with no arrow.
                    cell.DisplayStyle = System.Windows.Forms.DataGridViewComboBoxDisplayStyle.Nothing;
                    cell.Style.BackColor = Color.LightGray;
                    cell.Style.ForeColor = SystemColors.GrayText;
                    cell.Style.SelectionBackColor = Color.LightGray;
                    cell.Style.SelectionForeColor = SystemColors.GrayText;
                    // Clears any highlight so a disabled cell does not look selected.
                    cell.Selected = false;
                }
            }
        }


        #endregion



    }
}
