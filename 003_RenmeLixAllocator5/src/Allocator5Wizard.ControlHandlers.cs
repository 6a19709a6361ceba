/*
 * Keeps the allocation wizard's radio buttons, check boxes, combo boxes and grids in step with one
 * another as the user edits them. Most handlers enable or disable dependent controls and enforce
 * exclusive choices in code. Choices are copied into the shared `_allocator5Settings` object and
 * into dictionaries such as `aggregateGrowthAmounts`, `growthAttributesByLandUse` and
 * `targetTypesByLandUse`. Grids and drop-downs are rebuilt through `PopulateAttributes` and
 * `PopulateLandUseDataGrid`. When `allocationExists` is set, several handlers compare the current
 * controls with the saved settings and enable `btnRunDelete` and `chkReallocate` only while they
 * match. The button handlers set flags such as `runDeleteOnly`, `setUpOnly` and
 * `validateWelcomePage` before moving to the finish page or calling the finish handler.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Windows.Forms;
using ActiproSoftware.Wizard;
using ESRI.ArcGIS.ADF.CATIDs;
using ESRI.ArcGIS.ArcMapUI;
using ESRI.ArcGIS.Carto;
using ESRI.ArcGIS.esriSystem;
using ESRI.ArcGIS.Geodatabase;
using ESRI.ArcGIS.Geometry;

// RenmeLix Namespaces
using RenmeLix.Analysis;
using RenmeLix.BasicUI;
using RenmeLix.AnalysisUI;
using RenmeLix.Utility;
using MessageBox = RenmeLix.BasicUI.MessageBox;
using MessageBoxButtons = System.Windows.Forms.MessageBoxButtons;
using MessageBoxIcon = System.Windows.Forms.MessageBoxIcon;

namespace RenmeLix.Allocator5
{
	public partial class Allocator5Wizard : Form
	{
		/// <summary>
		/// Switches between growth amounts typed per land use in the grid and growth targets chosen
		/// by type through the Residential and Commercial combos. A real click can also mark the
		/// existing allocation as modified and discard the cached growth data.
		/// </summary>
		private void rdDifferentAmounts_CheckedChanged(object sender, EventArgs e)
		{
			try
			{

                // Both columns are looked up by name; any exception from a missing column is
                // reported through the catch block at the end.
                DataGridViewColumn growthCol = dgGrowthLandUses.Columns["GrowthAmountColumn"];
                DataGridViewColumn targetTypeCol = dgGrowthLandUses.Columns["TargetTypeColumn"];

                // This if block should only get executed after the click event of the Allocator5Settings object, since we won't have set the UI 
				// until the Settings object is read and the wizard fields are initially populated... i.e., there's no event sender passed through from the SetUi() call.
				if (sender == null)
				{
                    // On the settings-load path only the column enablement changes, so the cached
                    // dictionaries and cell values loaded from settings survive.
                    EnableDGVComboBoxColumn(growthCol as DataGridViewComboBoxColumn, rdDifferentAmounts.Checked);
                    EnableDGVComboBoxColumn(targetTypeCol as DataGridViewComboBoxColumn, !rdDifferentAmounts.Checked);
				}
				else
				{
					if(rdDifferentAmounts.Checked)
					{						
						if(_allocator5Settings != null)
						{
							if(_allocator5Settings.AggregateLUs) // the radio buttons to aggregate land uses were toggled
							{
								// In this branch, any saved aggregated allocation counts as
								// modified. The other branch sets the flag only when the saved
								// `AggregateLUs` differs from `rdAggregateGrowth`.
								existingAllocationModified = true;
							}
						}
                        // Amounts now come per grid row, so the growth column becomes editable,
                        // the target type column is locked and the aggregate
                        // Residential/Commercial inputs are disabled.
                        growthCol.ReadOnly = false;
                        targetTypeCol.ReadOnly = true;
						lblResidential.Enabled = false;
						lblCommercial.Enabled = false;
						cmbResidential.Enabled = false;
						cmbCommercial.Enabled = false;
						// Old growth values are discarded only when an existing allocation is
						// being changed. Each collection is null-checked because it may not have
						// been created yet, and every row's target type cell returns to "Not
						// Selected".
						if(allocationExists && existingAllocationModified)
						{
							// Resets the aggregate combos to their placeholder prompt so that
							// stale totals are not shown.
							cmbResidential.SelectedItem = "Type a number, or...";
							cmbCommercial.SelectedItem = "Type a number, or...";
							if(aggregateGrowthAmounts != null)
							{
								aggregateGrowthAmounts.Clear();
							}
							if(growthAmountsByLandUse != null)
							{
								growthAmountsByLandUse.Clear();
							}
							if(growthCVComponentsByLandUse != null)
							{
								growthCVComponentsByLandUse.Clear();
							}
							if(growthCVComponentValues != null)
							{
								growthCVComponentValues.Clear();
							}
							foreach(DataGridViewRow dgvr in dgGrowthLandUses.Rows)
							{
                                ((DataGridViewComboBoxCell)dgvr.Cells["TargetTypeColumn"]).Value = "Not Selected";
							}
						}
					}
					else // rdAllocatorAssignsGrowthTargets is checked
					{
						if(_allocator5Settings != null)
						{
							// Unlike the other branch, the allocation counts as modified only when
							// the saved aggregation setting differs from the current
							// `rdAggregateGrowth` choice.
							if(_allocator5Settings.AggregateLUs != rdAggregateGrowth.Checked) // the radio buttons to aggregate land uses were toggled
							{
								existingAllocationModified = true;
							}
						}
                        // Targets are assigned by type here, so the target type column becomes
                        // editable and the per-row amount column is locked.
                        growthCol.ReadOnly = true;
                        targetTypeCol.ReadOnly = false;
						lblResidential.Enabled = true;
						lblCommercial.Enabled = true;
						cmbResidential.Enabled = true;
						cmbCommercial.Enabled = true;
						// When an existing allocation is changed, the same four collections are
						// cleared and every growth amount cell returns to the placeholder prompt.
						if(allocationExists && existingAllocationModified)
						{
							if(aggregateGrowthAmounts != null)
							{
								aggregateGrowthAmounts.Clear();
							}
							if(growthAmountsByLandUse != null)
							{
								growthAmountsByLandUse.Clear();
							}
							if(growthCVComponentsByLandUse != null)
							{
								growthCVComponentsByLandUse.Clear();
							}
							if(growthCVComponentValues != null)
							{
								growthCVComponentValues.Clear();
							}
							foreach(DataGridViewRow dgvr in dgGrowthLandUses.Rows)
							{
                                ((DataGridViewComboBoxCell)dgvr.Cells["GrowthAmountColumn"]).Value = "Type a number, or...";
							}
						}
					}
                    // Column enablement is applied after the ReadOnly flags on both click paths,
                    // so both combo columns end up matching `rdDifferentAmounts`.
                    EnableDGVComboBoxColumn(growthCol as DataGridViewComboBoxColumn, rdDifferentAmounts.Checked);
                    EnableDGVComboBoxColumn(targetTypeCol as DataGridViewComboBoxColumn, !rdDifferentAmounts.Checked);
				}
			}
			catch(Exception err)
			{
				// Exceptions are reported with their message and stack trace instead of escaping
				// the event handler.
				CVError.ShowError(this, "Error in rdDifferentAmounts checked changed event: " + err.Message, err.StackTrace);
			}
		}

		/// <summary>
		/// Leaving land-use-specific mode clears the allocator-assigned and virtual parcel options,
		/// because `chkVirtualParcels_CheckedChanged` forces land-use-specific mode. Setting these
		/// values can raise their own CheckedChanged handlers.
		/// </summary>
		private void rdNotLuSpecific_CheckedChanged(object sender, EventArgs e)
		{
			if(rdNotLuSpecific.Checked)
			{
				rdAllocatorAssignsLandUses.Checked = false;
				chkVirtualParcels.Checked = false;
			}
			if(allocationExists)
			{
				// Example: the saved `LandUseSpecific` is true and the user picks not specific.
				// `rdLuSpecific.Checked` is then false, which does not match, so both buttons are
				// disabled. Switching back re-enables run/delete, and reallocate only if
				// subregions were saved.
				if(rdLuSpecific.Checked == _allocator5Settings.LandUseSpecific) // and vice versa...
				{
					btnRunDelete.Enabled = true;
					if(_allocator5Settings.UseSubregions)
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
        /// Run/delete is available only while the tables choice matches the one saved with the
        /// existing allocation.
        /// </summary>
        private void rdUseTables_CheckedChanged(object sender, EventArgs e)
        {
            if (allocationExists)
            {
                if (rdUseTables.Checked == _allocator5Settings.UseTables)
                {
                    btnRunDelete.Enabled = true;
                }
                else
                {
                    btnRunDelete.Enabled = false;
                }
            }
        }

		/// <summary>
		/// Toggles the land use source between an attribute of the allocation layer and an
		/// attribute of a standalone table. It also records in the settings whether the allocator
		/// assigns land uses.
		/// </summary>
		private void rdLandUsesAssigned_CheckedChanged(object sender, EventArgs e)
		{
			if(rdLandUsesAssigned.Checked)
			{
				lblLandUseAttribute.Enabled = true;
				cmbLandUseAttribute.Enabled = true;
				lblContainingTable.Enabled = false;
				cmbContainingTable.Enabled = false;
				cmbContainingTable.SelectedItem = "Not Selected";
				lblAssignedLandUses.Enabled = false;
				cmbAssignedLandUsesAttribute.Enabled = false;
				cmbAssignedLandUsesAttribute.SelectedItem = "Not Selected";
				// The grid is cleared before refilling so that rows from the other source do not
				// remain.
				dgLandUses.Rows.Clear();
				// Empty text or the placeholder leaves the grid empty until an attribute is
				// chosen.
				if(cmbLandUseAttribute.Text.Length > 0 && cmbLandUseAttribute.Text != "Not Selected")
				{
					PopulateLandUseDataGrid(cmbLandUseAttribute.Text, "feature layer", true);
				}
				if(_allocator5Settings != null)
				{
					_allocator5Settings.AllocatorAssignsLUs = false;
				}
			}
			else
			{
				lblLandUseAttribute.Enabled = false;
				cmbLandUseAttribute.Enabled = false;
				cmbLandUseAttribute.SelectedItem = "Not Selected";
				lblContainingTable.Enabled = true;
				cmbContainingTable.Enabled = true;
				lblAssignedLandUses.Enabled = true;
				cmbAssignedLandUsesAttribute.Enabled = true;
				dgLandUses.Rows.Clear();

				// Builds the containing-table drop-down from the analysis layers. Only valid
				// table-class layers are listed, while `maxWidth` is measured over every layer
				// name.
				List<string> analysisTables = new List<string>();
				int maxWidth = 0;
				foreach(ICVLayer layer in _analysis.Layers)
				{
					if(layer.IsValid)
					{
						if(layer.SourceType == ecv_DatasetType.TableClass || layer.SourceType == ecv_DatasetType.TableClass)
							// We're interested in all standalone tables, not just the ones that contain
							// land use attributes, because those with post-SP1.2 land uses didn't store that information
							// in the ArcGIS metadata... ecvDatabaseTable is deprecated
						{
							analysisTables.Add(layer.Name);
						}
					}

					if(layer.Name.Length > maxWidth)
						maxWidth = layer.Name.Length;
				}
				// Sorting before inserting the placeholder keeps "Not Selected" at index 0, which
				// `SelectedIndex = 0` then selects.
				analysisTables.Sort();
                analysisTables.Insert(0, "Not Selected");
				cmbContainingTable.DataSource = analysisTables;
				cmbContainingTable.SelectedIndex = 0;
				// `maxWidth` is a character count plus 160, compared against the pixel width.
				// Example: a 40-character name gives 200; against a combo 180 wide, the drop-down
				// becomes 230, always the width plus a fixed 50.
				if(maxWidth+160 > cmbContainingTable.Width)
				{
					cmbContainingTable.DropDownWidth = cmbContainingTable.Width + 50;
				}

				if(_allocator5Settings != null)
				{
					_allocator5Settings.AllocatorAssignsLUs = true;
				}
			}
		}

        /// <summary>
        /// Choosing delete clears the run mode and scenario scope buttons, since deleting excludes
        /// running. Exclusivity between these groups is enforced here in code.
        /// </summary>
        private void rdRunDelete_CheckedChanged(object sender, EventArgs e)
        {
            if (rdDelete.Checked)
            {
                rdRunOverwrite.Checked = false;
                rdRunIncrement.Checked = false;
                rdAllScenarios.Checked = false;
                rdActiveScenario.Checked = false;
            }
        }

        /// <summary>
        /// Choosing overwrite or increment clears delete. If no scenario scope is chosen, the scope
        /// defaults to the saved `ActiveScenarioOnly` for an existing allocation, or to the active
        /// scenario for a new one.
        /// </summary>
        private void rdRunOverwrite_CheckedChanged(object sender, EventArgs e)
        {
            if (rdRunOverwrite.Checked)
            {
                rdDelete.Checked = false;
                if (!rdActiveScenario.Checked && !rdAllScenarios.Checked)
                {
                    if (allocationExists)
                    {
                        // All-scenarios is always set to the opposite of active-scenario, so
                        // exactly one scope ends up checked.
                        rdActiveScenario.Checked = _allocator5Settings.ActiveScenarioOnly;
                        rdAllScenarios.Checked = !rdActiveScenario.Checked;
                    }
                    else
                    {
                        rdActiveScenario.Checked = true;
                        rdAllScenarios.Checked = false;
                    }
                }
            }
            else if(rdRunIncrement.Checked)
            {
                rdDelete.Checked = false;
                if (!rdActiveScenario.Checked && !rdAllScenarios.Checked)
                {
                    if (allocationExists)
                    {
                        rdActiveScenario.Checked = _allocator5Settings.ActiveScenarioOnly;
                        rdAllScenarios.Checked = !rdActiveScenario.Checked;
                    }
                    else
                    {
                        rdActiveScenario.Checked = true;
                        rdAllScenarios.Checked = false;
                    }
                }
            }
        }

        /// <summary>
        /// Picking a scenario scope clears delete and, if no run mode is chosen, defaults to
        /// overwrite and greys out the increment description.
        /// </summary>
        private void rdActiveScenario_CheckedChanged(object sender, EventArgs e)
        {
            if (rdActiveScenario.Checked)
            {
                rdDelete.Checked = false;
                if (!rdRunOverwrite.Checked && !rdRunIncrement.Checked)
                {
                    rdRunOverwrite.Checked = true;
                    rdRunIncrement.Checked = false;
                    lblRunIncrementDesc.Enabled = false;
                }
            }
            else if(rdAllScenarios.Checked)
            {
                rdDelete.Checked = false;
                if (!rdRunOverwrite.Checked && !rdRunIncrement.Checked)
                {
                    rdRunOverwrite.Checked = true;
                    rdRunIncrement.Checked = false;
                    lblRunIncrementDesc.Enabled = false;
                }
            }
        }

        /// <summary>
        /// Same defaults as for the active-scenario choice: delete cleared, and overwrite selected
        /// when no run mode is chosen.
        /// </summary>
        private void rdAllScenarios_CheckedChanged(object sender, EventArgs e)
        {
            if (rdAllScenarios.Checked)
            {
                rdDelete.Checked = false;
                if (!rdRunOverwrite.Checked && !rdRunIncrement.Checked)
                {
                    rdRunOverwrite.Checked = true;
                    rdRunIncrement.Checked = false;
                    lblRunIncrementDesc.Enabled = false;
                }
            }
        }

        /// <summary>
        /// Mirrors the overwrite handler: increment clears delete and fills in a default scenario
        /// scope when none is checked.
        /// </summary>
        private void rdRunIncrement_CheckedChanged(object sender, EventArgs e)
        {
            if (rdRunIncrement.Checked)
            {
                rdDelete.Checked = false;
                if (!rdActiveScenario.Checked && !rdAllScenarios.Checked)
                {
                    if (allocationExists)
                    {
                        rdActiveScenario.Checked = _allocator5Settings.ActiveScenarioOnly;
                        rdAllScenarios.Checked = !rdActiveScenario.Checked;
                    }
                    else
                    {
                        rdActiveScenario.Checked = true;
                        rdAllScenarios.Checked = false;
                    }
                }
            }
            else if(rdRunOverwrite.Checked)
            {
                // When this fires for an overwrite selection, only delete is cleared.
                rdDelete.Checked = false;
                if (!rdRunOverwrite.Checked && !rdRunIncrement.Checked)
                {
                    rdRunOverwrite.Checked = true;
                }
            }
        }

        /// <summary>
        /// Without an allocation layer, the user is prompted and stays on the current page; the
        /// prompt's result is not used. Otherwise the delete group is enabled, the flags are set
        /// and the wizard jumps directly to the finish page.
        /// </summary>
        private void btnRunDelete_Click(object sender, EventArgs e)
        {
			if(cmbAllocationLayers.Text == "Not Selected")
			{
				string msgStr = "Please choose an Allocation Layer";
				MessageBox.Show(this, msgStr, "Allocation Layer", MessageBoxButtons.OKCancel, MessageBoxIcon.Asterisk);
			}
            else
            {
                grpDelete.Enabled = true;
				validateWelcomePage = false;
                runDeleteOnly = true;
                wzdAllocator5.SelectedPage = wzdFinishPage;
            }
        }

        /// <summary>
        /// The aggregation table combo is enabled exactly while `chkAggregateLUsTables` is checked.
        /// </summary>
        private void chkAggregateLUs_CheckedChanged(object sender, EventArgs e)
        {
            try
            {
                if (chkAggregateLUsTables.Checked)
                {
                    cmbAggregationTable.Enabled = true;
                }
                else
                {
                    cmbAggregationTable.Enabled = false;
                }
            }
            catch (Exception err)
            {
                CVError.ShowError(this, "Error in AggregateLus Selected Index Changed: " + err.Message, err.StackTrace);
            }
        }

        /// <summary>
        /// While aggregation is on, each grid row's growth type is recorded per land use. Rows
        /// whose type would add a third kind are reset and trigger one warning.
        /// </summary>
        private void chkAggregateLuSubs_CheckedChanged(object sender, EventArgs e)
        {
            try
            {
                if (chkAggregateLuSubs.Checked)
                {
                    bool aggWarning = false;
                    // With no target types recorded yet, `growthAttributesByLandUse` is emptied so
                    // it is rebuilt from the grid rows below.
                    if (targetTypesByLandUse.Count == 0)
                    {
                        growthAttributesByLandUse.Clear();
                    }
                    foreach (DataGridViewRow dgvr in dgGrowthLuSubregions.Rows)
                    {
                        string lu = dgvr.Cells["GrowthTableLandUsesColumn"].Value.ToString();
                        string growthType = dgvr.Cells["GrowthTableGrowthAmountColumn"].Value.ToString();
                        if (growthType != "Not Selected")
                        {
                            // The limit counts recorded land use entries, not distinct types.
                            // Example: A→"X" and B→"Y" are recorded; then C→"Z" is reset to "Not
                            // Selected", while D→"X" is accepted. If A and B both use "X", a later
                            // "Y" is also rejected.
                            if (targetTypesByLandUse.Count >= 2 && !targetTypesByLandUse.ContainsValue(growthType))
                            {
                                aggWarning = true;
                                dgvr.Cells["GrowthTableGrowthAmountColumn"].Value = "Not Selected";
                            }
                            else
                            {
                                // A land use that is already a key has its recorded type replaced.
                                targetTypesByLandUse[lu] = growthType;
                                // `growthAttributesByLandUse` keeps the first type recorded for a
                                // land use, whereas `targetTypesByLandUse` takes the latest.
                                if (!growthAttributesByLandUse.ContainsKey(lu))
                                {
                                    growthAttributesByLandUse.Add(lu, growthType);
                                }
                            }
                        }
                    }
                    // The warning is shown once, after every row has been checked, however many
                    // rows were reset.
                    if (aggWarning)
                    {
                        string aggMsg = "Because you are using aggregation, only one attribute can be used for the Commerical type and only one can be used for the Residential type.";
                        MessageBox.Show(this, aggMsg, "Growth Data", MessageBoxButtons.OKCancel, MessageBoxIcon.Asterisk);
                    }

                }
                else
                {
                    // Unchecking drops all recorded target types but leaves
                    // `growthAttributesByLandUse` as it is.
                    targetTypesByLandUse.Clear();
                }
            }
            catch (Exception err)
            {
                CVError.ShowError(this, "Error in AggregateLuSubs Selected Index Changed: " + err.Message, err.StackTrace);
            }
        }

		/// <summary>
		/// Mirrors the check box into `AllocatorAssignsLUs`; nothing is stored while no settings
		/// object exists.
		/// </summary>
		private void chkAllocatorAssignsLandUses_CheckedChanged(object sender, EventArgs e)
		{
			if(chkAllocatorAssignsLandUses.Checked)
			{
                if (_allocator5Settings != null)
				    _allocator5Settings.AllocatorAssignsLUs = true;
			}
			else
			{
                if (_allocator5Settings != null)
                {
                    _allocator5Settings.AllocatorAssignsLUs = false;
                }
            }
		}

		/// <summary>
		/// Virtual parcels require land-use-specific mode with allocator-assigned land uses. The
		/// related choices are forced and locked, summarizing is turned off and the classification
		/// combo returns to its first item, if it has one.
		/// </summary>
		private void chkVirtualParcels_CheckedChanged(object sender, EventArgs e)
		{
			if(chkVirtualParcels.Checked)
			{
				rdLuSpecific.Checked = true;
				rdAllocatorAssignsLandUses.Checked = true;
				chkAllocatorAssignsLandUses.Checked = true;
				rdNotLuSpecific.Enabled = false;
				lblLandUseAttribute.Enabled = false;
				rdLandUsesAssigned.Enabled = false;
				cmbLandUseAttribute.Enabled = false;
				chkSummarizeResults.Enabled = false;
				chkSummarizeResults.Checked = false;
                cmbClassificationAttribute.Enabled = false;
                if (cmbClassificationAttribute.Items.Count > 0)
                {
                    cmbClassificationAttribute.SelectedIndex = 0;
                }
			}
			else
			{
				// Unchecking restores the defaults: not land-use-specific, land uses assigned from
				// an attribute, and summarizing available again.
				rdNotLuSpecific.Enabled = true;
				rdNotLuSpecific.Checked = true;
				rdAllocatorAssignsLandUses.Checked = false;
				chkAllocatorAssignsLandUses.Checked = false;
				rdLandUsesAssigned.Enabled = true;
				rdLandUsesAssigned.Checked = true;
				chkSummarizeResults.Enabled = true;
				cmbClassificationAttribute.Enabled = true;
			}

			// Run/delete stays available only while the check box matches the saved
			// `AssignVirtualParcels`. On a mismatch the saved flag is also set to false, so
			// checking the box again will not match.
			if(allocationExists) // and vice versa...
			{
				if(chkVirtualParcels.Checked == _allocator5Settings.AssignVirtualParcels)
				{
					btnRunDelete.Enabled = true;
					// On a match, reallocate is enabled only when subregions were saved; otherwise
					// its current state is left unchanged.
					if(_allocator5Settings.UseSubregions)
					{
						chkReallocate.Enabled = true;
					}
				}
				else
				{
					btnRunDelete.Enabled = false;
					chkReallocate.Enabled = false;
					_allocator5Settings.AssignVirtualParcels = false;
				}
			}
		}

		/// <summary>
		/// `_ignoreCheck` skips the confirmation when the box is set without a user prompt being
		/// wanted. Titles listed in `SuppressMessageBoxTitles` also skip it.
		/// </summary>
		private void chkAutoUpdate_CheckedChanged(object sender, EventArgs e)
		{
			if(chkAutoUpdate.Checked && !_ignoreCheck)
			{
				string titleStr = "Update Allocation Automatically";
				if(!_settingsCollection.SuppressMessageBoxTitles.Contains(titleStr))
				{
					string autoUpdateCheckWarning = "Are you sure you want to enable automatic updates?  If any field included in the wizard inputs changes, the allocation will automatically re-execute.  Depending on the options that you have selected, this could take some time.";
					DialogResult res;
					bool suppressMsg;
					MessageBox.ShowWithSuppressOption(this, autoUpdateCheckWarning, titleStr, SuppressMsg, MessageBoxButtons.YesNo, MessageBoxIcon.Question, out res, out suppressMsg);
					if(res == DialogResult.No)
					{
						// Unchecking re-enters this handler, which then does nothing because the
						// box is no longer checked.
						chkAutoUpdate.Checked = false;
						return;
					}
					// A suppression request is stored only after the user answered Yes, because
					// the No path returns first.
					if(suppressMsg)
					{
						_settingsCollection.SuppressMessageBoxTitles.Add(titleStr);
					}
				}
			}
		}

        /// <summary>
        /// The finish logic runs immediately with the flags set, passing the button as sender and
        /// null event arguments.
        /// </summary>
        private void btnSetupOnly_Click(object sender, EventArgs e)
        {
            setUpOnly = true;
			validateWelcomePage = false;
            wzdAllocator5_FinishButtonClick(btnSetupOnly, null);
        }

        private void btnSave_Click(object sender, EventArgs e)
        {
            if (allocationExists)
            {
                // Changes on the current page are evaluated against the existing allocation before
                // the finish logic runs.
                EvaluateChanges(wzdAllocator5.SelectedPage);
            }
            wzdAllocator5_FinishButtonClick(sender, e);
        }

		/// <summary>
		/// The land use grid is rebuilt from the chosen layer attribute; the placeholder leaves it
		/// empty.
		/// </summary>
		private void cmbLandUseAttribute_SelectedIndexChanged(object sender, EventArgs e)
		{
			dgLandUses.Rows.Clear();
			if(cmbLandUseAttribute.Text != "Not Selected")
			{
				PopulateLandUseDataGrid(cmbLandUseAttribute.Text, "feature layer", true);
			}
		}

		/// <summary>
		/// The land use grid is rebuilt from the chosen attribute of the standalone table.
		/// </summary>
		private void cmbAssignedLandUsesAttribute_SelectedIndexChanged(object sender, EventArgs e)
		{
            try
            {
                dgLandUses.Rows.Clear();
                if (cmbAssignedLandUsesAttribute.Text != "Not Selected")
                {
                    PopulateLandUseDataGrid(cmbAssignedLandUsesAttribute.Text, "standalone table", true);
                }
            }
            catch (Exception err)
            {
                CVError.ShowError(this, "Error in AssignedLandUses Selected Index Changed: " + err.Message, err.StackTrace);
            }
		}

		private void cmbContainingTable_SelectedIndexChanged(object sender, EventArgs e)
		{
            try
            {
			    dgLandUses.Rows.Clear();
                growthAttributesByLandUse.Clear();
                // The bound data source is removed before `Items.Clear`, because Windows Forms
                // does not allow editing the items of a data-bound combo. The attributes are then
                // reloaded for the new table.
                cmbAssignedLandUsesAttribute.DataSource = null;
                cmbAssignedLandUsesAttribute.Items.Clear();
                PopulateAttributes("land use standalone tables");
            }
            catch (Exception err)
            {
                CVError.ShowError(this, "Error in Containing Table Selected Index Changed: " + err.Message, err.StackTrace);
            }
		}
		
		/// <summary>
		/// Uses a substring match, so any text containing "Assumption..." or "Indicator..." opens
		/// the picker. The Residential and Commercial handlers require the exact text instead.
		/// Assumption is tested first.
		/// </summary>
		private void cmbGrowthAmount_SelectedIndexChanged(object sender, EventArgs e)
		{
			try
			{
				string searchStr = "Assumption...";
				if(cmbGrowthAmount.Text.IndexOf(searchStr) > -1)
				{
					SelectAssumption(cmbGrowthAmount, "Not Land Use Specific");
				}
				else
				{
					searchStr = "Indicator...";
					if(cmbGrowthAmount.Text.IndexOf(searchStr) > -1)
					{
						SelectIndicator(cmbGrowthAmount, "Not Land Use Specific");
					}
				}
			}
			catch(Exception err)
			{
				CVError.ShowError(this, "Error selecting CV Component for growth amount: " + err.Message, err.StackTrace);
			}
		}

		/// <summary>
		/// After `ModifyAggGrowthAmounts` runs, the combo text is stored under "Residential". The
		/// placeholder text leaves any earlier entry in place.
		/// </summary>
		private void cmbResidential_Leave(object sender, EventArgs e)
		{
			try
			{
				ModifyAggGrowthAmounts(sender as ComboBox);
				if(cmbResidential.Text != "Type a number, or...")
				{
					if(!aggregateGrowthAmounts.ContainsKey("Residential"))
					{
						aggregateGrowthAmounts.Add("Residential", cmbResidential.Text);
					}
					else if(cmbResidential.Text != (string)aggregateGrowthAmounts["Residential"])
					{
						aggregateGrowthAmounts.Remove("Residential"); // We have to remove it in order to update the value...
						aggregateGrowthAmounts.Add("Residential", cmbResidential.Text);
					}
				}
			}
			catch(Exception err)
			{
				CVError.ShowError(this, "Error setting aggregate growth amount: " + err.Message, err.StackTrace);
			}
		}
		
		/// <summary>
		/// Opens the assumption or indicator picker for the Residential target only when the exact
		/// menu text is selected.
		/// </summary>
		private void cmbResidential_SelectedIndexChanged(object sender, EventArgs e)
		{
			try
			{
				string searchStr = "Assumption...";
				if(cmbResidential.Text == searchStr)
				{
					SelectAssumption(cmbResidential, "Residential");
				}
				else
				{
					searchStr = "Indicator...";
					if(cmbResidential.Text == searchStr)
					{
						SelectIndicator(cmbResidential, "Residential");
					}
				}
			}
			catch(Exception err)
			{
				CVError.ShowError(this, "Error selecting CV Component for growth amount: " + err.Message, err.StackTrace);
			}
		}

		/// <summary>
		/// Same storing rules as the Residential combo, under the "Commercial" key.
		/// </summary>
		private void cmbCommercial_Leave(object sender, EventArgs e)
		{
			try
			{
				ModifyAggGrowthAmounts(sender as ComboBox);
				if(cmbCommercial.Text != "Type a number, or...")
				{
					if(!aggregateGrowthAmounts.ContainsKey("Commercial"))
					{
						aggregateGrowthAmounts.Add("Commercial", cmbCommercial.Text);
					}
					else if(cmbCommercial.Text != (string)aggregateGrowthAmounts["Commercial"])
					{
						aggregateGrowthAmounts.Remove("Commercial"); // We have to remove it in order to update the value...
						aggregateGrowthAmounts.Add("Commercial", cmbCommercial.Text);
					}
				}
			}
			catch(Exception err)
			{
				CVError.ShowError(this, "Error setting aggregate growth amount: " + err.Message, err.StackTrace);
			}
		}

		/// <summary>
		/// Typed whole numbers are kept as drop-down items for reuse, without duplicates. Text such
		/// as "12.5", "abc" or "3000000000" fails `Int32` parsing and is not added.
		/// </summary>
		private void cmbGrowthAmount_Leave(object sender, EventArgs e)
		{
			try
			{
                int i = -1;
                if (Int32.TryParse(cmbGrowthAmount.Text, out i))
                {
                    if (!cmbGrowthAmount.Items.Contains(cmbGrowthAmount.Text))
                    {
                        cmbGrowthAmount.Items.Add(cmbGrowthAmount.Text);
                    }
                }
			}
			catch(Exception err)
			{
				CVError.ShowError(this, "Error adding growth amount to cmbGrowthAmount: " + err.Message, err.StackTrace);
			}
		}

		/// <summary>
		/// Opens the assumption or indicator picker for the Commercial target only when the exact
		/// menu text is selected.
		/// </summary>
		private void cmbCommercial_SelectedIndexChanged(object sender, EventArgs e)
		{
			try
			{
				string searchStr = "Assumption...";
				if(cmbCommercial.Text == searchStr)
				{
					SelectAssumption(cmbCommercial, "Commercial");
				}
				else
				{
					searchStr = "Indicator...";
					if(cmbCommercial.Text == searchStr)
					{
						SelectIndicator(cmbCommercial, "Commercial");
					}
				}
			}
			catch(Exception err)
			{
				CVError.ShowError(this, "Error selecting CV Component for growth amount: " + err.Message, err.StackTrace);
			}
		}

        /// <summary>
        /// Choosing the placeholder unbinds both dependent attribute combos instead of repopulating
        /// them.
        /// </summary>
        private void cmbSubregionGrowthTable_SelectedIndexChanged(object sender, System.EventArgs e)
        {
            if (cmbSubregionGrowthTable.Text != "Not Selected")
            {
                PopulateAttributes("growth");
            }
            else
            {
                try
                {
                    cmbGrowthTableSubregionAttribute.DataSource = null;
                    cmbGrowthTableGrowthAttribute.DataSource = null;
                }
                catch (Exception err)
                {
                    CVError.ShowError(this, "Error inc cmbSubregionGrowthTable_SelectedIndexChanged event handler: " + err.Message, err.StackTrace);
                }
            }
        }

        private void cmbGrowthTableLuSubregions_SelectedIndexChanged(object sender, System.EventArgs e)
        {
            if (cmbGrowthTableLuSubs.Text != "Not Selected")
            {
                // Both per-land-use dictionaries are emptied before repopulating, so mappings from
                // the previously chosen table do not linger.
                growthAttributesByLandUse.Clear();
                targetTypesByLandUse.Clear();
                PopulateAttributes("growth");
            }
            else
            {
                try
                {
                    cmbSubregionAttributeLuSubs.DataSource = null;
                }
                catch (Exception err)
                {
                    CVError.ShowError(this, "Error in cmbGrowthTableLuSubregions_SelectedIndexChanged event handler: " + err.Message, err.StackTrace);
                }
            }
        }

		/// <summary>
		/// Collects every column value of every row returned by `GetUniqueValues` into
		/// `uniqueSubregionValues`. The list is set to null when no attribute is chosen.
		/// </summary>
		private void cmbSubregionAttributes_SelectedIndexChanged(object sender, System.EventArgs e)
		{
			if(cmbSubregionAttribute.Text != "Not Selected")
			{
                uniqueSubregionValues = new List<string>();
                foreach (DataRow row in GetUniqueValues(cmbSubregionAttribute.Text, "feature layer", null, true).Rows)
                {
                    foreach (object val in row.ItemArray)
                    {
                        uniqueSubregionValues.Add(val.ToString());
                    }
                }
			}
			else
			{
				uniqueSubregionValues = null;
			}

			if(_allocator5Settings != null)
			{
				// Run/delete and reallocate are gated on the subregion attribute matching the one
				// saved for the allocation layer.
				if(cmbSubregionAttribute.Text != _allocator5Settings.AllocationLayerSubregionAttribute)
				{
					chkReallocate.Enabled = false;
					btnRunDelete.Enabled = false;
				}
				else
				{
					btnRunDelete.Enabled = true;
					if(_allocator5Settings.UseSubregions)
					{
						chkReallocate.Enabled = true;
					}
				}
			}
		}

		private void cmbAllocationLayers_SelectedIndexChanged(object sender, EventArgs e)
		{
            try
            {
                if (cmbAllocationLayers.Text != "Not Selected")
                {
                    // Both branches repopulate the subregion attributes, but only the subregions
                    // choice enables the subregion controls.
                    if (rdUseSubregions.Checked)
                    {
                        PopulateAttributes("subregions");
                        lblSubregionAttributes.Enabled = true;
                        cmbSubregionAttribute.Enabled = true;
                    }
                    else
                    {
                        PopulateAttributes("subregions");
                    }
                }
                else
                {
                    // The placeholder layer returns the land use, tables and subregions options to
                    // their "no" defaults.
                    rdNotLuSpecific.Checked = true;
                    rdNoTables.Checked = true;
                    rdNoSubregions.Checked = true;
                    lblSubregionAttributes.Enabled = false;
                    cmbSubregionAttribute.Enabled = false;
                }

                // Called before the checks below, which read `allocationExists` and
                // `_allocator5Settings`.
                PopulateExistingSettings();

                // If a new layer was chosen, we don't want to load any of the old settings.
                if (allocationExists && !existingAllocationModified)
                {
                    if (cmbAllocationLayers.Text != _allocator5Settings.AllocationLayerName)
                    {
                        // A layer other than the saved one clears `allocationExists`. Later
                        // handlers then stop gating on the saved settings, and the capacity and
                        // desirability attributes are reloaded.
                        allocationExists = false;
                        PopulateAttributes("capacity");
                        PopulateAttributes("desirability");
                        chkReallocate.Enabled = false;
                    }
                    else if(_allocator5Settings.AllocatorAssignsLUs)
                    {
                        PopulateAttributes("capacity");
                        PopulateAttributes("desirability");
                    }
                    else
                    {
						// Capacity and desirability are reloaded only when a saved entry exists
						// under the empty key, the combo has items, and the saved value differs
						// from the combo text.
						if(_allocator5Settings.CapacityAttributes.ContainsKey("") && cmbCapacityAttribute.Items.Count > 0 
							&& _allocator5Settings.CapacityAttributes[""] != cmbCapacityAttribute.Text)
                        {
                            PopulateAttributes("capacity");
                        }
						if(_allocator5Settings.DesirabilityAttributes.ContainsKey("") && cmbDesirabilityAttribute.Items.Count > 0 
							&& _allocator5Settings.DesirabilityAttributes[""] != cmbDesirabilityAttribute.Text)
                        {
                            PopulateAttributes("desirability");
                        }
						if(_allocator5Settings != null)
						{
							if(_allocator5Settings.UseSubregions)
							{
                                // The Allocation layer settings must return to their previously saved state before
                                // the user can modify it again via this checkbox.
								chkReallocate.Enabled = true;
							}
							else
							{
								chkReallocate.Enabled = false;
							}
						}
                    }
                }
                else // Reset all attribute fields
                {
                    // With no existing allocation, or after modification, the capacity and
                    // desirability attributes are reloaded and reallocation is disabled.
                    PopulateAttributes("capacity");
                    PopulateAttributes("desirability");
                    chkReallocate.Enabled = false;
                }
            }
            catch (Exception err)
            {
                CVError.ShowError(this, "Error in Allocation Layers selected index changed event: " + err.Message, err.StackTrace);
            }
		}

		/// <summary>
		/// Shows or hides the classification controls and adds or removes the classification
		/// indicators in the components text. Indicators are added only when a selection other than
		/// index 0 is made.
		/// </summary>
		private void chkSummarizeResults_CheckedChanged(object sender, EventArgs e)
		{
			if(chkSummarizeResults.Checked)
			{
                lblClassificationAttributes.Enabled = true;
				cmbClassificationAttribute.Enabled = true;
				if(cmbClassificationAttribute.SelectedIndex != 0) // Once we know the class. attribute, we'll inevitably get a valid selection here
				{
					UpdateClassificationIndicatorsInComponentsList(false);
				}
			}
			else
			{
                lblClassificationAttributes.Enabled = false;
				cmbClassificationAttribute.Enabled = false;
				UpdateClassificationIndicatorsInComponentsList(true);
			}
		}

		private void cmbClassificationAttribute_SelectedIndexChanged(object sender, EventArgs e)
		{
			if(chkSummarizeResults.Checked)
			{
				// Remove, store, then add: the old names string is taken out, the new
				// classification values are saved in settings, and the names string is inserted
				// again.
				UpdateClassificationIndicatorsInComponentsList(true);
				_allocator5Settings.ClassificationAttributes = GetClassificationValues();
				UpdateClassificationIndicatorsInComponentsList(false);
			}
		}

		/// <summary>
		/// Inserts or removes the classification indicator names string in
		/// `txtAllocator5Components`. Both operations are idempotent: adding is skipped if the
		/// string is present, and removal needs a match.
		/// </summary>
		private void UpdateClassificationIndicatorsInComponentsList(bool remove)
		{
			string clsStr = GetClassificationIndicatorNamesString();

			int retval = txtAllocator5Components.Text.IndexOf(clsStr);
			if(remove)
			{
				// Removal needs a match past the first character; a string found at index 0 stays
				// in place.
				if(retval > 0)
				{
					txtAllocator5Components.Text = txtAllocator5Components.Text.Remove(retval, clsStr.Length);
				}
			}
			else // add
			{
				if(retval < 0)
				{
					// Example: if the separator before "Assumptions" starts at index 120, the
					// names string is inserted at 120, just ahead of that section. Without such a
					// section it is appended at the end.
					retval = txtAllocator5Components.Text.IndexOf(_compListSeparator + "Assumptions"); 
					// Need to put it somewhere; assumptions are always written, so no other suitable point to insert...
					if(retval < 0)
					{
						txtAllocator5Components.AppendText(clsStr);
					}
					else
					{
						txtAllocator5Components.Text = txtAllocator5Components.Text.Insert(retval, clsStr);
					}
				}
			}
		}

        /// <summary>
        /// The grid reuses its editing combo across cells, so the handler is detached before it is
        /// attached. This leaves exactly one subscription, and detaching an absent handler does
        /// nothing.
        /// </summary>
        private void dgGrowthLuSubregions_EditingControlShowing(object sender, DataGridViewEditingControlShowingEventArgs e)
        {
            try
            {
                ComboBox cb = e.Control as ComboBox;
                if (cb != null)
                {
                    cb.SelectedIndexChanged -=
                        new EventHandler(dgGrowthLuSubregions_SelectedIndexChanged);
                    cb.SelectedIndexChanged +=
                        new EventHandler(dgGrowthLuSubregions_SelectedIndexChanged);
                }
            }
            catch (Exception err)
            {
                CVError.ShowError(this, "Error in changing drop down style for manual data entry: " + err.Message, err.StackTrace);
            }
        }

        private void dgGrowthLandUses_EditingControlShowing(object sender, DataGridViewEditingControlShowingEventArgs e)
        {
            try
            {
                ComboBox cb = e.Control as ComboBox;
                if (cb != null)
                {
                    // Only the growth amount column gets the editable DropDown style, so numbers
                    // can be typed. The current column index is compared with that column's
                    // `DisplayIndex`.
                    if (dgGrowthLandUses.CurrentCellAddress.X == dgGrowthLandUses.Columns["GrowthAmountColumn"].DisplayIndex)
                    {
                        cb.DropDownStyle = ComboBoxStyle.DropDown;
                    }
                    cb.SelectedIndexChanged -=
                        new EventHandler(dgGrowthLandUses_SelectedIndexChanged); // prevent double event from reoccuring
                    cb.SelectedIndexChanged +=
                        new EventHandler(dgGrowthLandUses_SelectedIndexChanged);
                }
            }
            catch (Exception err)
            {
                CVError.ShowError(this, "Error in changing drop down style for manual data entry: " + err.Message, err.StackTrace);
            }
        }
	}
}
