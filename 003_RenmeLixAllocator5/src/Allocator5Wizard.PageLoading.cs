/*
 * Responds to page changes in the allocation wizard. LoadPage fills and restores the controls of
 * whichever page is now selected. EvaluateChanges compares the choices made on a given page with
 * the saved settings of an existing allocation. Most lists are populated lazily, only while they
 * are still empty, and most saved choices are put back only while an allocation exists and
 * existingAllocationModified is false. EvaluateChanges sets that flag and clears the dependent
 * saved collections when a choice differs, so once it is set, later page loads stop restoring
 * saved values. Both methods catch every exception and report it through CVError.ShowError instead
 * of letting it propagate.
 */
using System;
using System.Collections.Generic;
using System.Windows.Forms;
using System.Linq;
using ActiproSoftware.Wizard;
using RenmeLix.BasicUI;
using RenmeLix.Analysis;
using RenmeLix.AnalysisUI;
using ESRI.ArcGIS.ArcMapUI;
using ESRI.ArcGIS.Carto;
using ESRI.ArcGIS.Geodatabase;
using ESRI.ArcGIS.Geometry;
using ESRI.ArcGIS.Framework;
using ESRI.ArcGIS.SystemUI;
using RenmeLix.Utility;

namespace RenmeLix.Allocator5
{
	public partial class Allocator5Wizard : System.Windows.Forms.Form
	{
		// Loads the newly selected wizard page
		private void LoadPage()
		{
			// Does nothing until _isLoaded is true, so page selections made before that leave
			// every control untouched.
			if (!_isLoaded)
			{
				return;
			}
			try
			{
				// On page load, instantiate variables that may be enabled/disabled/picked by user (maintain this structure for 
				// the code readability's sake)
				if (wzdAllocator5.SelectedPage == wzdWelcomePage) // Welcome page
				{
					// Each page swaps the breadcrumb image; several pages share one image, for
					// example all growth pages use the same bitmap.
					pctBreadcrumbs.Image = CVResourceLoader.LoadBitmap("allocator5_welcome.png");

					// An empty list means the layers were never loaded. Filling it only once keeps
					// the user's selection when they return to this page.
					if (cmbAllocationLayers.Items.Count == 0)
					{
						PopulateAllocationLayers();
					}
					// Overwrite is selected again on every visit to the welcome page. The finish
					// page may switch it back to increment when the saved allocation used
					// incremental growth.
					rdRunOverwrite.Checked = true;

                    // Checking before adding keeps repeated visits from stacking duplicate
                    // placeholder entries in the subregion list.
                    if (!lstSubregionNames.Items.Contains("Not Selected"))
                    {
                        lstSubregionNames.Items.Add("Not Selected");
                    }

					// Saved choices are restored only for an untouched existing allocation. Once
					// EvaluateChanges has flagged a modification, the user's current radio choices
					// are kept.
					if (allocationExists && !existingAllocationModified) // No point if forcing a new allocation
					{
						rdLuSpecific.Checked = _allocator5Settings.LandUseSpecific;
						rdUseSubregions.Checked = _allocator5Settings.UseSubregions;
						if (rdUseSubregions.Checked)
						{
							// The saved subregion attribute matters only when subregions are used,
							// so it is selected only in that case.
							cmbSubregionAttribute.SelectedItem = _allocator5Settings.AllocationLayerSubregionAttribute;
						}
						rdUseTables.Checked = _allocator5Settings.UseTables;
						chkVirtualParcels.Checked = _allocator5Settings.AssignVirtualParcels;

						btnRunDelete.Enabled = true;
						// An incremental run limited to the active scenario is allowed only when
						// the saved ScenarioName matches the active scenario's name
						// (case-insensitive compare) and CreatedAllocationComponents is true.
						// Otherwise increment is disabled, overwrite is forced, and
						// activeScenarioChanged is set so the finish page will not restore the
						// saved run mode.
						if (allocationExists && _allocator5Settings.ActiveScenarioOnly)
						{
							// For the increment growth option to be done on the active scenario, the allocation must have been run in the scenario originally
							if (!(String.Compare(_allocator5Settings.ScenarioName, this.Analysis.Scenarios[this.Analysis.ActiveMapName].Name, true) == 0 && _allocator5Settings.CreatedAllocationComponents))
							{
								rdRunIncrement.Enabled = false;
								lblRunIncrementDesc.Enabled = false;
								rdRunIncrement.Checked = false;
								rdRunOverwrite.Checked = true;
								activeScenarioChanged = true;
							}
							else
							{
								rdRunIncrement.Enabled = true;
								lblRunIncrementDesc.Enabled = true;
							}
						}
						else
						{
							if (allocationExists)
							{
								rdRunIncrement.Enabled = true;
								lblRunIncrementDesc.Enabled = true;
							}
						}
						// Setup-only and Save are always the inverse of the increment option. For
						// example, when increment was just disabled above, both become enabled.
						rdSetupOnly.Enabled = !rdRunIncrement.Enabled;
						btnSave.Enabled = !rdRunIncrement.Enabled;
					}
				}
				else if (wzdAllocator5.SelectedPage == wzdCapacityPage) // Capacity Page
				{
					pctBreadcrumbs.Image = CVResourceLoader.LoadBitmap("allocator5_capacity.png");

					// Attribute lists are filled once. The string argument selects which kind of
					// attribute list PopulateAttributes builds.
					if (cmbCapacityAttribute.Items.Count == 0)
					{
						PopulateAttributes("capacity");
					}

					// Ensure buttons are disabled
					btnRunDelete.Enabled = false;
					btnSetupOnly.Enabled = false;
				}
				else if (wzdAllocator5.SelectedPage == wzdCapacityLuSubregionsPage) // Capacity Page by LU/Subregion
				{
					pctBreadcrumbs.Image = CVResourceLoader.LoadBitmap("allocator5_capacity.png");

					// A grid with no rows has never been built, so it is populated only on the
					// first visit.
					if (dgCapacityAttributes.RowCount == 0)
					{
						PopulateCapacityDataGrid();
					}

					// The large-features-compete option applies only to virtual parcels, so the
					// checkbox and its link are hidden otherwise. The saved value is restored only
					// for an unmodified allocation.
					if (chkVirtualParcels.Checked)
					{
						chkLargeFeatsCompete.Visible = true;
						lnkLargeFeatsCompete.Visible = true;
						if (allocationExists && !existingAllocationModified)
						{
							chkLargeFeatsCompete.Checked = _allocator5Settings.VirtualParcelsLandUsesCompete;
						}
					}
					else
					{
						chkLargeFeatsCompete.Visible = false;
						lnkLargeFeatsCompete.Visible = false;
					}
				}
				else if (wzdAllocator5.SelectedPage == wzdDesirabilityPage) // Desirability Page
				{
					pctBreadcrumbs.Image = CVResourceLoader.LoadBitmap("allocator5_desire.png");

					if (cmbDesirabilityAttribute.Items.Count == 0)
					{
						PopulateAttributes("desirability");
					}
					// The randomness slider starts from the assumption tied to the allocation
					// layer, evaluated for the active scenario. Once randomnessValueModified is
					// set by EvaluateChanges, the user's slider value is kept. Convert.ToInt32
					// rounds to the nearest integer, with halves going to even (2.5 becomes 2). A
					// value outside the trackbar's range throws, and the catch below reports it.
					string assumptionName = Allocator5Elements.GetAssumptionName(cmbAllocationLayers.Text);
					ICVValue intrinsicDesirabilityValue = null;
					if (this.Analysis.Assumptions.Contains(assumptionName))
					{
						intrinsicDesirabilityValue = ((ICVElement) this.Analysis.Assumptions[assumptionName]).GetValue(this.Analysis.Scenarios[this.Analysis.ActiveMapName]);
						if (!randomnessValueModified)
						{
							trkRandomness.Value = Convert.ToInt32(intrinsicDesirabilityValue.AsNumber());
						}
					}
				}
				else if (wzdAllocator5.SelectedPage == wzdDesirabilityLuSubregionsPage) // Desirability Page by LU/Subregion
				{
					pctBreadcrumbs.Image = CVResourceLoader.LoadBitmap("allocator5_desire.png");

					if (dgDesirabilityAttributes.RowCount == 0)
					{
						PopulateDesirabilityDataGrid();
					}

					// Same assumption lookup as the desirability page, but it drives the slider on
					// the land-use/subregion page.
					string assumptionName = Allocator5Elements.GetAssumptionName(cmbAllocationLayers.Text);
					ICVValue intrinsicDesirability = null;
					if (this.Analysis.Assumptions.Contains(assumptionName))
					{
						intrinsicDesirability = ((ICVElement) this.Analysis.Assumptions[assumptionName]).GetValue(this.Analysis.Scenarios[this.Analysis.ActiveMapName]);
						if (!randomnessValueModified)
						{
							trkRandomnessLuSubs.Value = Convert.ToInt32(intrinsicDesirability.AsNumber());
						}
					}
				}
				else if (wzdAllocator5.SelectedPage == wzdTableSetupPage) // Table Setup Page
				{
					pctBreadcrumbs.Image = CVResourceLoader.LoadBitmap("allocator5_landuses.png");
					if (cmbCapacityTable.Items.Count == 0)
					{
						PopulateAllocationTables();
					}
					// Land-use table controls are enabled only for land-use-specific allocations.
					// If neither radio is checked, their state is left as it was.
					if (rdLuSpecific.Checked)
					{
						cmbLandUseTable.Enabled = true;
						chkAggregateLUsTables.Enabled = true;
						chkAllocatorAssignsLandUses.Enabled = true;
					}
					else if (rdNotLuSpecific.Checked)
					{
						cmbLandUseTable.Enabled = false;
						chkAggregateLUsTables.Enabled = false;
						chkAllocatorAssignsLandUses.Enabled = false;
					}
					btnRunDelete.Enabled = false;
					btnSetupOnly.Enabled = false;

					// Unlike most pages, this restore is gated only on allocationExists, so saved
					// tables are reselected on every visit. Each table is looked up by its key and
					// restored only when that key is present in TableCollection.
					if (allocationExists)
					{
						if (_allocator5Settings.TableCollection.ContainsKey("LandUse"))
						{
							cmbLandUseTable.SelectedItem = _allocator5Settings.TableCollection["LandUse"].Name;
						}
						if (_allocator5Settings.TableCollection.ContainsKey("Capacity"))
						{
							cmbCapacityTable.SelectedItem = _allocator5Settings.TableCollection["Capacity"].Name;
						}
						if (_allocator5Settings.TableCollection.ContainsKey("Desirability"))
						{
							cmbDesirabilityTable.SelectedItem = _allocator5Settings.TableCollection["Desirability"].Name;
						}
						if (_allocator5Settings.TableCollection.ContainsKey("Growth"))
						{
							cmbGrowthTable.SelectedItem = _allocator5Settings.TableCollection["Growth"].Name;
						}
						cmbRandomnessFactor.SelectedItem = _allocator5Settings.RandomnessFactor;
						// The aggregation table is restored only when aggregation was on and an
						// Aggregation entry was saved.
						if (_allocator5Settings.AggregateLUs)
						{
							chkAggregateLUsTables.Checked = true;
							if (_allocator5Settings.TableCollection.ContainsKey("Aggregation"))
							{
								cmbAggregationTable.SelectedItem = _allocator5Settings.TableCollection["Aggregation"].Name;
							}
						}
						if (_allocator5Settings.AllocatorAssignsLUs)
						{
							chkAllocatorAssignsLandUses.Checked = true;
						}
					}
				}
				else if (wzdAllocator5.SelectedPage == wzdGrowthAmountPage) // Growth Amount Page
				{
					pctBreadcrumbs.Image = CVResourceLoader.LoadBitmap("allocator5_growth.png");
					if (allocationExists && !existingAllocationModified) // If existing allocation, ready for modification, else must choose growth amounts
					{
						// A "Not Land Use Specific" key means the saved growth came from an
						// aggregation-based allocation. Its entry is inserted at the top and
						// selected if missing. If it is already listed, it is selected only while
						// the combo still shows the prompt text, so a user's choice is not
						// overwritten.
						if (_allocator5Settings.GrowthComponentsByLandUse.ContainsKey("Not Land Use Specific")) // If coming from an aggregation based allocation
						{
							if (!cmbGrowthAmount.Items.Contains(_allocator5Settings.GrowthComponentsByLandUse["Not Land Use Specific"]))
							{
								cmbGrowthAmount.Items.Insert(0, _allocator5Settings.GrowthComponentsByLandUse["Not Land Use Specific"]);
								cmbGrowthAmount.SelectedItem = cmbGrowthAmount.Items[0];
							}
							else
							{
								if (cmbGrowthAmount.Text == "Type a number, or...")
								{
									cmbGrowthAmount.SelectedItem = _allocator5Settings.GrowthComponentsByLandUse["Not Land Use Specific"];
								}
							}

							// The value is taken after the first colon, with its last two
							// characters dropped. For example, "A:1500xy" gives "1500xy" and then
							// "1500". With no colon, IndexOf returns -1 and the whole string is
							// used. A remainder shorter than two characters makes Substring throw,
							// and the catch reports it.
							string growthValueString = Convert.ToString(_allocator5Settings.GrowthComponentsByLandUse["Not Land Use Specific"]);
							string value = growthValueString.Substring(growthValueString.IndexOf(":") + 1);
							value = value.Substring(0, value.Length - 2);
							SetComponentGrowthValue(growthValueString, value);
						}
						else if (!growthAmountModified) // If coming from another type of allocation
						{
							// Applies to non-aggregation allocations and only until
							// growthAmountModified is set, so a user-entered amount survives
							// revisits.
							string growthValueString = _allocator5Settings.GrowthAmount;
							if (!cmbGrowthAmount.Items.Contains(growthValueString))
							{
								// An empty saved amount (cleared by EvaluateChanges) is not
								// inserted, so the combo keeps its own items.
								if (growthValueString != String.Empty)
								{
									cmbGrowthAmount.Items.Insert(0, growthValueString);
									cmbGrowthAmount.SelectedItem = cmbGrowthAmount.Items[0];
								}
							}
							else
							{
								cmbGrowthAmount.SelectedItem = growthValueString;
							}
						}
					}
				}
				else if (wzdAllocator5.SelectedPage == wzdGrowthSubregionsPage) // Growth Table Page
				{
					pctBreadcrumbs.Image = CVResourceLoader.LoadBitmap("allocator5_growth.png");
					if (cmbGrowthTable.Items.Count == 0)
					{
						// PopulateAllocationTables is also called from the table setup page. The
						// empty-list check on cmbGrowthTable keeps it from running again here.
						PopulateAllocationTables();
					}
				}
				else if (wzdAllocator5.SelectedPage == wzdGrowthLandUsesPage) // Growth Land Uses Page
				{
					pctBreadcrumbs.Image = CVResourceLoader.LoadBitmap("allocator5_growth.png");
					if (dgGrowthLandUses.RowCount == 0)
					{
						PopulateGrowthLandUsesDataGrid();
					}
					if (allocationExists && !existingAllocationModified)
					{
						// For aggregated allocations, the saved residential and commercial amounts
						// are each added to their combo and then selected. Each amount is handled
						// only if its key exists.
						if (_allocator5Settings.AggregateLUs)
						{
							rdAggregateGrowth.Checked = true;
							if (_allocator5Settings.AggregateGrowthAmounts.ContainsKey("Residential"))
							{
								cmbResidential.Items.Add(_allocator5Settings.AggregateGrowthAmounts["Residential"]);
								cmbResidential.SelectedItem = _allocator5Settings.AggregateGrowthAmounts["Residential"];
							}
							if (_allocator5Settings.AggregateGrowthAmounts.ContainsKey("Commercial"))
							{
								cmbCommercial.Items.Add(_allocator5Settings.AggregateGrowthAmounts["Commercial"]);
								cmbCommercial.SelectedItem = _allocator5Settings.AggregateGrowthAmounts["Commercial"];
							}
						}
					}
				}
				else if (wzdAllocator5.SelectedPage == wzdGrowthLuSubregionsPage) // Growth Table Page by LU/Subregion
				{
					pctBreadcrumbs.Image = CVResourceLoader.LoadBitmap("allocator5_growth.png");
					if (cmbGrowthTableLuSubs.Items.Count == 0)
					{
						PopulateAllocationTables();
					}
					// The saved growth table and aggregation flag are restored only when a growth
					// table name was actually saved.
					if (_allocator5Settings.GrowthTable != null && allocationExists && !existingAllocationModified)
					{
						cmbGrowthTableLuSubs.SelectedItem = _allocator5Settings.GrowthTable;
						chkAggregateLuSubs.Checked = _allocator5Settings.AggregateLUs;
					}
				}
				else if (wzdAllocator5.SelectedPage == wzdCyclesPage) // Cycles Page
				{
					pctBreadcrumbs.Image = CVResourceLoader.LoadBitmap("allocator5_cycles.png");
					// The cycle limit note is shown only when virtual parcels are assigned, and is
					// cleared otherwise.
					if (chkVirtualParcels.Checked)
					{
						lblCyclesXLus.Text = "NOTE: For performance, the number of land uses times the number of cycles must be less than 30.";
					}
					else
					{
						lblCyclesXLus.Text = String.Empty;
					}
					if (allocationExists && !existingAllocationModified)
					{
						int originalCycles = _allocator5Settings.Cycles;
						string updateMethod = _allocator5Settings.UpdateMethod;
						// Only cycle counts 2 to 5 have a radio button. Any other saved count
						// leaves the current selection unchanged.
						switch (originalCycles)
						{
							case 2:
								rdTwoCycles.Checked = true;
								break;
							case 3:
								rdThreeCycles.Checked = true;
								break;
							case 4:
								rdFourCycles.Checked = true;
								break;
							case 5:
								rdFiveCycles.Checked = true;
								break;
						}
						// The saved update method is matched by exact string. An unrecognized
						// value leaves both radios as they were.
						switch (updateMethod)
						{
							case "updateRandomizedScore":
								rdUpdateRandomizedScore.Checked = true;
								break;
							case "updateDesirabilityScore":
								rdUpdateDesirability.Checked = true;
								break;
						}
					}
				}
				else if (wzdAllocator5.SelectedPage == wzdLandUsePage) // Land Use Page
				{
					pctBreadcrumbs.Image = CVResourceLoader.LoadBitmap("allocator5_landuses.png");

					if (cmbLandUseAttribute.Items.Count == 0)
					{
						PopulateAttributes("land use");
					}

					// Land-use values come either from an attribute of the standalone table or
					// from an attribute of the allocation layer. In both cases the grid is filled
					// only when a real attribute is chosen (not the placeholder) and the grid is
					// still empty.
					if (rdAllocatorAssignsLandUses.Checked) // Standalone table method
					{
						// Need to get attributes from the standalone table
						if (cmbAssignedLandUsesAttribute.Text != "Not Selected" && dgLandUses.Rows.Count == 0)
						{
							PopulateLandUseDataGrid(cmbAssignedLandUsesAttribute.Text, "standalone table", true);
						}
					}
					else // Feature attribute method
					{
						// Need to get attributes from allocation layer
						if (cmbLandUseAttribute.Text != "Not Selected" && dgLandUses.Rows.Count == 0)
						{
							PopulateLandUseDataGrid(cmbLandUseAttribute.Text, "feature layer", true);
						}
					}
					btnRunDelete.Enabled = false;
					btnSetupOnly.Enabled = false;
				}
				else if (wzdAllocator5.SelectedPage == wzdResultsPage) // Results Page
				{
					pctBreadcrumbs.Image = CVResourceLoader.LoadBitmap("allocator5_results.png");

					// Unlike the other lists, the component list is rebuilt on every visit to the
					// results page.
					PopulateAllocator5ComponentsList();

					if (cmbClassificationAttribute.Items.Count == 0)
					{
						PopulateAttributes("results");
					}

					if (allocationExists && !existingAllocationModified) // If existing allocation, ready for modification
					{
						// _ignoreCheck is true only for the span of these programmatic changes to
						// chkAutoUpdate.
						_ignoreCheck = true;
						chkAutoUpdate.Checked = _allocator5Settings.AutomaticUpdate;
						// Auto-update is also forced on when a "Total Amount Allocated_" indicator
						// for this layer exists with an Automatic formula condition, even if the
						// saved setting is off.
						if (this.Analysis.Indicators.Contains("Total Amount Allocated_" + cmbAllocationLayers.Text) && ((ICVFormulaElement) this.Analysis.Indicators["Total Amount Allocated_" + cmbAllocationLayers.Text]).FormulaConditions == ecv_FormulaExecutionCondition.Automatic)
						{
							chkAutoUpdate.Checked = true;
						}
						_ignoreCheck = false;

						chkSummarizeResults.Checked = _allocator5Settings.SummarizeByAttribute;
						// The classification attribute is restored only when summarizing was saved
						// as on.
						if (chkSummarizeResults.Checked)
						{
							cmbClassificationAttribute.SelectedItem = _allocator5Settings.ClassificationAttribute;
						}
					}
				}
				else if (wzdAllocator5.SelectedPage == wzdSetUpOnlyFinish) // Setup Only Final Page
				{
					pctBreadcrumbs.Image = CVResourceLoader.LoadBitmap("allocator5_finish.png");
					// Choosing the setup-only finish selects the setup radio and clears overwrite,
					// so this finish never runs the allocation. Both action buttons are disabled
					// here.
					rdRunSetup.Checked = true;
					rdRunOverwrite.Checked = false;
					btnRunDelete.Enabled = false;
					btnSetupOnly.Enabled = false;
				}
				else if (wzdAllocator5.SelectedPage == wzdFinishPage) // Final Page
				{
					pctBreadcrumbs.Image = CVResourceLoader.LoadBitmap("allocator5_finish.png");

					// Run mode and scenario scope are restored only if nothing was modified and
					// the welcome page did not force overwrite because of a scenario mismatch.
					if (allocationExists && !existingAllocationModified && !activeScenarioChanged) // If existing allocation, ready for modification
					{
						if (_allocator5Settings.IncrementGrowth)
						{
							rdRunIncrement.Checked = true;
						}
						else
						{
							rdRunOverwrite.Checked = true;
						}
						if (_allocator5Settings.ActiveScenarioOnly)
						{
							rdActiveScenario.Checked = true;
						}
						else
						{
							rdAllScenarios.Checked = true;
						}
					}
					btnRunDelete.Enabled = false;
					// When reallocating, the user cannot change scenario scope or run mode;
					// whatever is currently checked stays in effect.
					if (chkReallocate.Checked)
					{
						rdActiveScenario.Enabled = false;
						rdAllScenarios.Enabled = false;
						rdRunIncrement.Enabled = false;
						rdRunOverwrite.Enabled = false;
					}
				}
				// This check sits outside the page chain, so it runs after the finish branch and
				// re-enables setup-only there regardless of the branch's outcome.
				if (wzdAllocator5.SelectedPage == wzdFinishPage) // If on the finish page, the "Save" button allows changes and resetup without running the component
				{
					btnSetupOnly.Enabled = true;
				}
			}
			catch (Exception ex)
			{
				// Any failure during page setup is shown to the user, and the page is left partly
				// loaded.
				CVError.ShowError(this, "Error loading wizard page: " + ex.Message, ex.StackTrace);
			}
		}

		// Evaluates existing allocation changes
		private void EvaluateChanges(WizardPage currentPage)
		{
			// currentPage selects which page's controls are compared with _allocator5Settings. A
			// difference sets existingAllocationModified, which this method never resets, and
			// clears the saved collections that depend on that choice so later pages rebuild them.
			try
			{
				if (currentPage == wzdWelcomePage)
				{
					// This is the only branch that checks for null settings. The other branches
					// dereference _allocator5Settings directly.
					if (_allocator5Settings != null)
					{
						// Switching land-use-specific mode invalidates capacity, desirability,
						// land uses, short codes and all growth values, both saved and in-form.
						// Saved tables are dropped only when the no-tables option is chosen.
						if (rdLuSpecific.Checked != _allocator5Settings.LandUseSpecific)
						{
							existingAllocationModified = true;
							_allocator5Settings.CapacityAttributes.Clear();
							_allocator5Settings.DesirabilityAttributes.Clear();
							_allocator5Settings.IncludedLandUses.Clear();
							_allocator5Settings.LandUseShortCodes.Clear();
							_allocator5Settings.GrowthAmount = String.Empty;
							if (rdNoTables.Checked)
							{
								_allocator5Settings.TableCollection.Clear();
							}
							_allocator5Settings.GrowthAmountsByLandUse.Clear();
							_allocator5Settings.GrowthComponentsByLandUse.Clear();
							_allocator5Settings.GrowthComponentValues.Clear();
							growthAmountsByLandUse.Clear();
							growthCVComponentValues.Clear();
							growthCVComponentsByLandUse.Clear();

							// Each reset to the first entry is guarded because setting
							// SelectedIndex to 0 on an empty combo throws.
							if (cmbCapacityAttribute.Items.Count > 0)
							{
								cmbCapacityAttribute.SelectedIndex = 0;
							}
							if (cmbDesirabilityAttribute.Items.Count > 0)
							{
								cmbDesirabilityAttribute.SelectedIndex = 0;
							}
						}

						// Toggling table use clears the same set of values as toggling
						// land-use-specific mode.
						if (rdUseTables.Checked != _allocator5Settings.UseTables)
						{
							existingAllocationModified = true;
							_allocator5Settings.CapacityAttributes.Clear();
							_allocator5Settings.DesirabilityAttributes.Clear();
							_allocator5Settings.IncludedLandUses.Clear();
							_allocator5Settings.LandUseShortCodes.Clear();
							_allocator5Settings.GrowthAmount = String.Empty;
							if (rdNoTables.Checked)
							{
								_allocator5Settings.TableCollection.Clear();
							}
							_allocator5Settings.GrowthAmountsByLandUse.Clear();
							_allocator5Settings.GrowthComponentsByLandUse.Clear();
							_allocator5Settings.GrowthComponentValues.Clear();
							growthAmountsByLandUse.Clear();
							growthCVComponentValues.Clear();
							growthCVComponentsByLandUse.Clear();
							
							if (cmbCapacityAttribute.Items.Count > 0)
							{
								cmbCapacityAttribute.SelectedIndex = 0;
							}
							if (cmbDesirabilityAttribute.Items.Count > 0)
							{
								cmbDesirabilityAttribute.SelectedIndex = 0;
							}
						}

						// Toggling subregions clears less: included land uses and short codes are
						// kept because they do not depend on subregions. subregionsAdded records
						// the new state.
						if (rdUseSubregions.Checked != _allocator5Settings.UseSubregions)
						{
							existingAllocationModified = true;
							_allocator5Settings.CapacityAttributes.Clear();
							_allocator5Settings.DesirabilityAttributes.Clear();
							_allocator5Settings.GrowthAmount = String.Empty;
							if (rdNoTables.Checked)
							{
								_allocator5Settings.TableCollection.Clear();
							}
							_allocator5Settings.GrowthAmountsByLandUse.Clear();
							_allocator5Settings.GrowthComponentsByLandUse.Clear();
							_allocator5Settings.GrowthComponentValues.Clear();
							growthAmountsByLandUse.Clear();
							growthCVComponentValues.Clear();
							growthCVComponentsByLandUse.Clear();

							if (cmbCapacityAttribute.Items.Count > 0)
							{
								cmbCapacityAttribute.SelectedIndex = 0;
							}
							if (cmbDesirabilityAttribute.Items.Count > 0)
							{
								cmbDesirabilityAttribute.SelectedIndex = 0;
							}
							if (rdUseSubregions.Checked)
							{
								subregionsAdded = true;
							}
							else
							{
								subregionsAdded = false;
							}
						}
					}
				}
				else if (currentPage == wzdCapacityPage)
				{
					// A single, non-land-use capacity attribute is stored under the empty-string
					// key. It is compared with the combo text through its alias name.
					if (_allocator5Settings.CapacityAttributes.ContainsKey(String.Empty) && cmbCapacityAttribute.Text != GetAliasName(_allocator5Settings.CapacityAttributes[String.Empty]))
					{
						existingAllocationModified = true;
						_allocator5Settings.CapacityAttributes.Clear();
					}
				}
				else if (currentPage == wzdCapacityLuSubregionsPage)
				{
					// The first land-use entry that is missing or differs clears all saved
					// capacity attributes and stops the loop. Values here are compared as stored,
					// without converting field names.
					foreach (KeyValuePair<string, string> kvp in capacityAttributesByLandUse)
					{
						if (_allocator5Settings.CapacityAttributes.ContainsKey(kvp.Key)) // All keys should be contained, but just to be safe
						{
							if (_allocator5Settings.CapacityAttributes[kvp.Key] != kvp.Value)
							{
								existingAllocationModified = true;
								_allocator5Settings.CapacityAttributes.Clear();
								break;
							}
						}
						else
						{
							existingAllocationModified = true;
							_allocator5Settings.CapacityAttributes.Clear();
							break;
						}
					}
					// The competition setting counts as a change only while virtual parcels are
					// on. It clears nothing.
					if (chkVirtualParcels.Checked && chkLargeFeatsCompete.Checked != _allocator5Settings.VirtualParcelsLandUsesCompete)
					{
						existingAllocationModified = true;
					}
				}
				else if (currentPage == wzdDesirabilityPage)
				{
					if (_allocator5Settings.DesirabilityAttributes.ContainsKey(String.Empty) && cmbDesirabilityAttribute.Text != GetAliasName(_allocator5Settings.DesirabilityAttributes[String.Empty]))
					{
						existingAllocationModified = true;
						_allocator5Settings.DesirabilityAttributes.Clear();
					}
					// A randomness change sets only randomnessValueModified, which keeps LoadPage
					// from resetting the slider. It does not mark the allocation as modified.
					int randomnessValue = 0;
					string assumptionName = Allocator5Elements.GetAssumptionName(cmbAllocationLayers.Text);
					if (this.Analysis.Assumptions.Contains(assumptionName))
					{
						randomnessValue = Convert.ToInt32(((ICVElement) this.Analysis.Assumptions[assumptionName]).GetValue(this.Analysis.Scenarios[this.Analysis.ActiveMapName]).AsNumber());
						if (trkRandomness.Value != randomnessValue)
						{
							randomnessValueModified = true;
						}
					}
				}
				else if (currentPage == wzdDesirabilityLuSubregionsPage)
				{
					// Desirability values are converted with GetFieldName before comparison. The
					// randomness check sits inside the loop, so it runs once per entry until a
					// break, and not at all when the dictionary is empty.
					foreach (KeyValuePair<string, string> kvp in desirabilityAttributesByLandUse)
					{
						if (_allocator5Settings.DesirabilityAttributes.ContainsKey(kvp.Key)) // All keys should be contained, but just to be safe
						{
							if (_allocator5Settings.DesirabilityAttributes[kvp.Key] != GetFieldName(kvp.Value))
							{
								existingAllocationModified = true;
								_allocator5Settings.DesirabilityAttributes.Clear();
								break;
							}
						}
						else
						{
							existingAllocationModified = true;
							_allocator5Settings.DesirabilityAttributes.Clear();
							break;
						}
						int randomnessValue = 0;
						string assumptionName = Allocator5Elements.GetAssumptionName(cmbAllocationLayers.Text);
						if (this.Analysis.Assumptions.Contains(assumptionName))
						{
							randomnessValue = Convert.ToInt32(((ICVElement) this.Analysis.Assumptions[assumptionName]).GetValue(this.Analysis.Scenarios[this.Analysis.ActiveMapName]).AsNumber());
							if (trkRandomnessLuSubs.Value != randomnessValue)
							{
								randomnessValueModified = true;
							}
						}
					}
				}
				else if (currentPage == wzdLandUsePage)
				{
					// Changing how land uses are assigned clears land uses, codes, capacity,
					// desirability and growth amounts, and records the new method in the settings
					// right away.
					if (rdAllocatorAssignsLandUses.Checked != _allocator5Settings.AllocatorAssignsLUs)
					{
						existingAllocationModified = true;
						_allocator5Settings.IncludedLandUses.Clear();
						_allocator5Settings.LandUseShortCodes.Clear();
						_allocator5Settings.CapacityAttributes.Clear();
						_allocator5Settings.DesirabilityAttributes.Clear();
						growthAmountsByLandUse.Clear();
						_allocator5Settings.AllocatorAssignsLUs = rdAllocatorAssignsLandUses.Checked;
					}
					// With the feature-attribute method, a null saved attribute counts as a
					// change, as does different combo text.
					if (rdLandUsesAssigned.Checked) // Feature attribute
					{
						if (_allocator5Settings.AllocationLayerLandUseAttribute != null)
						{
							if (cmbLandUseAttribute.Text != _allocator5Settings.AllocationLayerLandUseAttribute)
							{
								existingAllocationModified = true;
								_allocator5Settings.IncludedLandUses.Clear();
								_allocator5Settings.LandUseShortCodes.Clear();
								_allocator5Settings.CapacityAttributes.Clear();
								_allocator5Settings.DesirabilityAttributes.Clear();
								growthAmountsByLandUse.Clear();
							}
						}
						else
						{
							existingAllocationModified = true;
							_allocator5Settings.IncludedLandUses.Clear();
							_allocator5Settings.LandUseShortCodes.Clear();
							_allocator5Settings.CapacityAttributes.Clear();
							_allocator5Settings.DesirabilityAttributes.Clear();
							growthAmountsByLandUse.Clear();
						}
					}
					// With the standalone-table method, both the table and the attribute are
					// compared. A null in either saved value counts as a change.
					if (rdAllocatorAssignsLandUses.Checked) // Standalone table
					{
						if (_allocator5Settings.AssignLUsTable != null)
						{
							if (cmbContainingTable.Text != _allocator5Settings.AssignLUsTable)
							{
								existingAllocationModified = true;
								_allocator5Settings.IncludedLandUses.Clear();
								_allocator5Settings.LandUseShortCodes.Clear();
								_allocator5Settings.CapacityAttributes.Clear();
								_allocator5Settings.DesirabilityAttributes.Clear();
								growthAmountsByLandUse.Clear();
							}
						}
						else
						{
							existingAllocationModified = true;
							_allocator5Settings.IncludedLandUses.Clear();
							_allocator5Settings.LandUseShortCodes.Clear();
							_allocator5Settings.CapacityAttributes.Clear();
							_allocator5Settings.DesirabilityAttributes.Clear();
							growthAmountsByLandUse.Clear();
						}
						if (_allocator5Settings.AssignLUsAttribute != null)
						{
							if (cmbAssignedLandUsesAttribute.Text != _allocator5Settings.AssignLUsAttribute)
							{
								existingAllocationModified = true;
								_allocator5Settings.IncludedLandUses.Clear();
								_allocator5Settings.LandUseShortCodes.Clear();
								_allocator5Settings.CapacityAttributes.Clear();
								_allocator5Settings.DesirabilityAttributes.Clear();
								growthAmountsByLandUse.Clear();
							}
						}
						else
						{
							existingAllocationModified = true;
							_allocator5Settings.IncludedLandUses.Clear();
							_allocator5Settings.LandUseShortCodes.Clear();
							_allocator5Settings.CapacityAttributes.Clear();
							_allocator5Settings.DesirabilityAttributes.Clear();
							growthAmountsByLandUse.Clear();
						}
					}
				}
				else if (currentPage == wzdGrowthAmountPage)
				{
					// When growth component values exist, the text in the combo must be one of
					// their keys. Otherwise the component collections are cleared and the amount
					// is flagged as modified.
					bool contains = false;
					if (growthCVComponentValues.Count > 0)
					{
						if (growthCVComponentValues.ContainsKey(cmbGrowthAmount.Text))
						{
							contains = true;
						}
						if (!contains)
						{
							growthAmountModified = true;
							growthCVComponentValues.Clear();
							growthCVComponentsByLandUse.Clear();
							_allocator5Settings.GrowthComponentsByLandUse.Clear();
						}
					}
					// A plain integer that the user typed is added to the combo so it stays
					// selectable. For example, "2500" is added, but "2,500" fails int.TryParse
					// with its default integer style and is not.
					if (_allocator5Settings.GrowthAmount != cmbGrowthAmount.Text)
					{
						growthAmountModified = true;

						// Add the new value to the growth amounts combo box
						int itemNumber = -1;
						if (int.TryParse(cmbGrowthAmount.Text, out itemNumber) && (!cmbGrowthAmount.Items.Contains(cmbGrowthAmount.Text)))
						{
							cmbGrowthAmount.Items.Add(cmbGrowthAmount.Text);
						}
					}
				}
				else if (currentPage == wzdGrowthLandUsesPage)
				{
					if (allocationExists)
					{
						// Only land uses present in both dictionaries are compared. A different
						// target type flags a modification without clearing anything.
						foreach (KeyValuePair<string, string> kvp in targetTypesByLandUse)
						{
							if (_allocator5Settings.TargetTypesByLandUse.ContainsKey(kvp.Key) && _allocator5Settings.TargetTypesByLandUse[kvp.Key] != kvp.Value)
							{
								existingAllocationModified = true;
							}
						}
					}
				}
				else if (currentPage == wzdGrowthLuSubregionsPage)
				{
					if (allocationExists)
					{
						// A change to either aggregation or the growth table name marks the
						// allocation as modified.
						if (_allocator5Settings.AggregateLUs != chkAggregateLuSubs.Checked)
						{
							existingAllocationModified = true;
						}
						if (_allocator5Settings.GrowthTable != cmbGrowthTableLuSubs.Text)
						{
							existingAllocationModified = true;
						}
					}
				}
				else if (currentPage == wzdCyclesPage)
				{
					if (allocationExists)
					{
						// GetCycles reads the chosen cycle count, which is compared with the saved
						// count.
						if (GetCycles() != _allocator5Settings.Cycles)
						{
							existingAllocationModified = true;
						}
					}
				}
				// This block runs on every call once the flag is set. It disables increment,
				// forces overwrite, enables setup-only and Save, and marks the allocation as not
				// run in this session.
				if (existingAllocationModified)
				{
					rdRunIncrement.Enabled = false;
					lblRunIncrementDesc.Enabled = false;
					rdRunIncrement.Checked = false;
					rdRunOverwrite.Checked = true;
					rdSetupOnly.Enabled = !rdRunIncrement.Enabled;
					btnSave.Enabled = !rdRunIncrement.Enabled;
					_allocator5Settings.AllocationRanInSession = false;
				}
			}
			catch (Exception ex)
			{
				// A failure part-way through can leave some collections cleared and the flag
				// unset. The error is only reported.
				CVError.ShowError(this, "Error modifying existing allocation values: " + ex.Message, ex.StackTrace);
			}
		}
	}
}
