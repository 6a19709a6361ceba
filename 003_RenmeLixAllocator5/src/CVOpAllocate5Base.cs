/*
 * Allocates growth across the features of one layer over one or more cycles, with derived
 * operators supplying the data-specific steps through the abstract members. Execute reads the
 * settings through GetSettings and builds the capacity, desirability and land use lookups. It then
 * drives repeated Aggregate passes, and ProcessRow picks the work for each row from _Step: step 0
 * collects AllocationItems, step 1 writes the growth of the current cycle, step 2 writes the final
 * land use, capacity and total fields, and step 3 reloads desirability scores. Between passes the
 * abstract allocate methods distribute growth over the sorted collections, once per cycle.
 * Progress goes to the status bar and, when visible, to the progress monitor form, whose confirmed
 * cancel makes ProcessRow reject rows. GetDependents and GetPrecedents report the computed
 * attributes to the scheduler and drop desirability attributes that are fed by them.
 */
using System;
using System.Collections.Generic;
using System.Collections;
using System.Data;
using System.Windows.Forms;
using RenmeLix.Analysis;
using ESRI.ArcGIS.Carto;
using ESRI.ArcGIS.Framework;
using ESRI.ArcGIS.ADF;
using ESRI.ArcGIS.Geodatabase;
using ESRI.ArcGIS.Geometry;
using RenmeLix.Utility;
using RenmeLix.ProgressMonitor;
using ESRI.ArcGIS.esriSystem;
using RenmeLix.BasicUI;
using MessageBoxButtons = System.Windows.Forms.MessageBoxButtons;
using MessageBoxIcon = System.Windows.Forms.MessageBoxIcon;
using MessageBox = RenmeLix.BasicUI.MessageBox;


namespace RenmeLix.Allocator5
{
    /// <summary>
    /// Base class for the allocation formula operators.
    /// </summary>
    public abstract class CVOpAllocate5Base : CVAggregateFormula
    {
        /// <summary>
        /// Operand index of the target layer lookup; GetSettings, GetDependents and
        /// GetAllocationLayerName all resolve the allocation layer through this operand.
        /// </summary>
        public const int LayerField = 0;

        /// <summary>
        /// Operand index whose value Execute converts to the integer randomness factor; the pass
        /// numbers are also derived from it, 6 - 5 giving pass 1 and 6 - 4 giving pass 2.
        /// </summary>
        public const int RandomnessField = 6;

        /// <summary>
        /// Argument count given to the constructor; its absolute value also becomes the selection
        /// operand index.
        /// </summary>
        protected int _argCount;
        public bool luSpecific;



        /// <summary>
        /// Chooses which pass ProcessRow runs during Aggregate: 0 builds allocation items, 1 writes
        /// cycle growth, 2 writes final land use and total fields, 3 reloads desirability scores.
        /// Execute sets it before every Aggregate call.
        /// </summary>
        protected int _Step;
        /// <summary>
        /// Items keyed by feature OID or by "OID_landuse" strings; filled in pass 0, sorted and
        /// allocated into between passes, read again in passes 1 to 3, and cleared at the end of
        /// Execute.
        /// </summary>
        protected AllocationCollection _allocationCollection;
        /// <summary>
        /// Growth targets; Execute asks the derived class to build them only when this is still
        /// null after pass 0, and clears it to null at the end of each run.
        /// </summary>
        protected GrowthItemDictionary _growthCollection;
        protected Dictionary<string, AllocationCollection> _subregionDictionary;
        /// <summary>
        /// Collections for virtual parcels whose land uses do not compete, keyed by subregion text
        /// followed by the land use target type. Pass 0 indexes this dictionary directly, so every
        /// key a row produces must already exist.
        /// </summary>
        protected Dictionary<string, AllocationCollection> _vpDictionary;

        //Scenario Growth holder
		protected GrowthItemDictionary _scenarioGrowthCollection;
        /// <summary>
        /// Land use descriptions walked by the virtual parcel passes; each entry yields one
        /// allocation item per row.
        /// </summary>
        protected LandUseInfoDictionary landUseCollection;

	    /// <summary>
	    /// Included land use names from the settings. When the allocator assigns land uses one
	    /// candidate item is made per name per row; otherwise a row is kept only if its land use
	    /// field holds one of them.
	    /// </summary>
	    protected List<string> _landUses;
        /// <summary>
        /// Field index resolved per row in pass 1 from _sResultField.
        /// </summary>
        protected int _iResultField;
        protected int _iLandUseField;
        /// <summary>
        /// Name of the field pass 1 writes; Execute sets it per cycle, ProcessRow_VirtualParcel_1
        /// sets it per land use from _attrNameDict, and it is set to the assigned land use field
        /// before the final pass.
        /// </summary>
        protected string _sResultField;
        protected bool _bAssignLandUse;
        protected bool _bAssignVirtualParcels;
        protected bool _bAggregateLUs;
        /// <summary>
        /// True when more than one cycle is configured; the virtual parcel pass then picks its
        /// result field by cycle number plus land use short code.
        /// </summary>
        protected bool _bMultipleCycles;
        protected bool _bUseSubregions;
        protected string _currentSubregion;        
        protected string _currentLandUse;



	    /// <summary>
	    /// Cycle that pass 1 is writing; set just before Aggregate so growth is read from
	    /// AllocatedGrowthByCycle at this index.
	    /// </summary>
	    protected int _currentCycle;

        /// <summary>
        /// Formula text last used to fill settings; GetSettings reapplies the formula only when
        /// FormulaString differs from it or no stored settings exist.
        /// </summary>
        protected string    _formula;
        protected Allocator5Settings _settings;

        /// <summary>
        /// Field name to index cache filled by GetFieldIndexFromDict; recreated at each Execute, so
        /// within a run all rows are assumed to share one field layout.
        /// </summary>
        protected Dictionary<string, int> _allocFieldIndices;

        protected string _currentScenario;
        /// <summary>
        /// Sum of growth written during the final pass; Execute returns it instead of the
        /// allocation result when virtual parcels, several cycles or incremental growth are on.
        /// </summary>
        protected int _totalAllocGrowth;

	    protected IStatusBar _statusBar;
        private ProgressMonitorForm _progressMonitorForm;
	    /// <summary>
	    /// Set once the user confirms cancellation; ProcessRow then returns false for every row and
	    /// Execute skips the remaining allocation cycles.
	    /// </summary>
	    protected bool _cancelled;

        /// <summary>
        /// Rows counted since the last progress form update; reset to zero each time it reaches
        /// _iRow25.
        /// </summary>
        private int _iRowProg;
        private int _iRow;
        /// <summary>
        /// Rows between progress form updates, roughly one twenty-fifth of _nRows and never less
        /// than one.
        /// </summary>
        private int _iRow25;
        /// <summary>
        /// Expected number of pass 1 row visits over all cycles, used as the denominator of the
        /// progress percentage.
        /// </summary>
        private int _nRows;
        /// <summary>
        /// Rows per status bar step, returned by InitializeStepProgressBar.
        /// </summary>
        private int _stepInterval;
        private int _stepCounter;
        private Dictionary<string, int> _fieldIndexLookup;
        /// <summary>
        /// Result field names keyed by cycle number, by land use short code, or by both
        /// concatenated, depending on the mode.
        /// </summary>
        private Dictionary<string, string> _attrNameDict;

        /// <summary>
        /// Execute calls the overloads that take a table collection only when UseTables is set and
        /// the collection holds at least one table; without tables only the land use info
        /// dictionary is built, and only for land-use-specific settings.
        /// </summary>
        protected abstract void InitIndices(Allocator5Settings settings, Dictionary<string, IStandaloneTable> tableCollection);
        protected abstract void InitIndices(Allocator5Settings settings);
		protected abstract void CreateLandUseInfoDictionary(Allocator5Settings settings, Dictionary<string, IStandaloneTable> tableCollection);
        protected abstract void CreateLandUseInfoDictionary(Allocator5Settings settings);
		protected abstract void CreateGrowthDictionary(Allocator5Settings setttings, string scenarioName);
        protected abstract void CreateCapacityDictionary(Allocator5Settings settings);
        protected abstract void CreateDesirabilityDictionary(Allocator5Settings settings);
        protected abstract Dictionary<string, AllocationCollection> CreateVirtualParcelsDictionary(Allocator5Settings settings);
        protected abstract Dictionary<string, AllocationCollection> CreateVirtualParcelsDictionary(Allocator5Settings settings, List<string> targetTypes);

        protected abstract void SetCapAndDesFieldNames(Allocator5Settings settings, string scenarioName);
        protected abstract void SetProperties(Allocator5Settings settings, string scenarioName);
		protected abstract void SetCompetingLandUseProperties(Allocator5Settings settings, string scenarioName);
		protected abstract Allocator5Settings AssignSettings(Allocator5Settings settings, Hashtable existingSettings);

		protected abstract void AdjustDesirability(Allocator5Settings settings, Random rndSeed);
		
		protected abstract void AssignLandUses(Allocator5Settings settings);
        protected abstract void AssignRemainingCapacity(Allocator5Settings settings, string scenarioName);
        protected abstract void AssignClassificationValues(Allocator5Settings settings, string scenarioName);

        /// <summary>
        /// Allocation steps run once per cycle between Aggregate passes; Execute keeps the double
        /// result of whichever of the first two ran last.
        /// </summary>
        protected abstract double AllocateGrowth(Allocator5Settings settings, int cycle);
		protected abstract double AllocateGrowthToCompetingLandUses(Allocator5Settings settings, int cycle);
        protected abstract void AllocateGrowthToVirtualParcels(Allocator5Settings settings, int cycle);
        protected abstract void AllocateGrowthToVirtualParcels_Competing(Allocator5Settings settings, int cycle);

	    protected abstract int CalcTotalGrowth(Allocator5Settings settings, string scenarioName);
        protected abstract void CalcRemainingCapacity(Allocator5Settings settings, string scenarioName);
        protected abstract void CalcPreviousGrowth(Allocator5Settings settings, string scenarioName);
		protected abstract int CalcTotalVirtualParcelsGrowth(Allocator5Settings settings, string scenarioName);

        /// <summary>
        /// Called in pass 0 for each candidate item; a false return keeps the item out of the
        /// collections, though for assigned land uses its remaining capacity and subregion are
        /// still copied to the parent item.
        /// </summary>
        protected abstract bool SetProperties_Values(Allocator5Settings settings, AllocationItem allocItem, IRow row, string landUse);


        /// <summary>
        /// Used only in the final pass; Execute adds its result to _totalAllocGrowth when there are
        /// several cycles or growth is incremental.
        /// </summary>
        protected abstract int CalcRowTotalGrowth(Allocator5Settings settings, IRow row, bool hasAllocItem);
        protected abstract void StoreAllocationValues(Allocator5Settings settings, IRow row, AllocationItem allocItem);

        public abstract void AssignSettingsFromFormula(ref Allocator5Settings settings);
		
        /// <summary>
        /// Registers the operator as a function with argCount operands and one numeric result; the
        /// selection operand sits at the absolute value, so an argCount of -7 or 7 both give index
        /// 7.
        /// </summary>
        public CVOpAllocate5Base(ICVAnalysis analysis, string sName, int argCount)
            : base(analysis, sName, ecv_OperatorType.Function, argCount, 1, ecv_FormulaReturnType.Number)
        {
            SetInfo("Allocate resources to the features in a layer based on score.", "");
            AddKeywords(new string[] { "allocate", "score", "resource" });
            AddCategories(new string[] { "NoAttribute" });

            _iTargetField = LayerField;
            _iSelectionField = System.Math.Abs(argCount);
            _argCount = argCount;
            _formula = string.Empty;
        }

        /// <summary>
        /// Time of the last forced message pump; StepProgressForm pumps messages at most once every
        /// two seconds.
        /// </summary>
        private DateTime LastDoEvents = DateTime.MinValue;

		
        /// <summary>
        /// Runs the whole allocation and returns either the last allocation result, the summed
        /// written growth, or -1 when settings limit allocation to another scenario.
        /// </summary>
        public override object Execute()
        {
            ICVScenario scenario = null;
			
			// Returned unchanged for a single cycle without virtual parcels or increments; stays 0
			// if cancellation skips every allocation cycle.
			double allocation = 0.0;
            _totalAllocGrowth = 0;

            // One unseeded generator is reused for every cycle, so each AdjustDesirability call
            // continues the same sequence.
            Random rnd = new Random();
			

            
            _allocationCollection = new AllocationCollection();
            

            _scenarioGrowthCollection = new GrowthItemDictionary();

            // Scenario comes from the "__scenario" local variable, falling back to the base
            // scenario when it is not set.
            scenario = (ICVScenario)GetLocalVariable("__scenario", true);
            Allocator5Settings allocSettings = GetSettings();
            if (scenario == null)
            {
                scenario = Analysis.Scenarios.BaseScenario;
            }

            // Names are compared in lower case, so "Base" and "base" count as the same scenario.
            if (allocSettings.ActiveScenarioOnly && (allocSettings.ScenarioName.ToLower() != scenario.Name.ToLower()))
            {
                return -1;
            }
			
            //For the Randomness factor
            allocSettings.RandomnessFactor = Convert.ToInt32(GetOperand(CVOpAllocate5Base.RandomnessField).Execute());
            

			// Settings flags are copied into fields so ProcessRow, called once per row, can branch
			// on them directly.
			_bAssignLandUse = allocSettings.AllocatorAssignsLUs;
			_bAssignVirtualParcels = allocSettings.AssignVirtualParcels;
			_bAggregateLUs = allocSettings.AggregateLUs;
			_landUses = allocSettings.IncludedLandUses;
			_iLandUseField = allocSettings.LandUseFieldIndex;
            _bUseSubregions = allocSettings.UseSubregions;
            
			_allocFieldIndices = new Dictionary<string, int>();

			_currentScenario = scenario.Name;

			// Any count above 1 turns on multi-cycle field naming; a count of 1 uses the single
			// total field.
			_bMultipleCycles = false;
			if (allocSettings.Cycles > 1)
			{
				_bMultipleCycles = true;
			}

			// Stored before the dictionaries are built because ProcessRow and the helpers read
			// _settings rather than this local.
			_settings = allocSettings;
            if (allocSettings.UseTables)
            {
                if (allocSettings.TableCollection.Count > 0)
				{
					InitIndices(allocSettings, allocSettings.TableCollection);
                    CreateCapacityDictionary(allocSettings);
                    CreateDesirabilityDictionary(allocSettings);
                    if (allocSettings.LandUseSpecific)
                    {
						CreateLandUseInfoDictionary(allocSettings, allocSettings.TableCollection);
                    }
				}
			}
			else
			{
				if (allocSettings.LandUseSpecific)
				{
					CreateLandUseInfoDictionary(allocSettings);
				}
			}


            // Default size for the status bar when the allocation layer is not found.
            int recordCount = 100;

			// The layer is found by id here, while UpdateSuitability and GetDependents find it by
			// name.
			ICVLayer layer = Analysis.Layers[allocSettings.AllocationLayerId];
			if (layer != null)
			{
				recordCount = ArcHelper.GetRecordCount(scenario, layer);
			}

			// Status bar is sized for the pass 0 rows; _stepCounter counts rows between bar steps.
			_stepInterval = InitializeStepProgressBar(recordCount, "Building allocation...");
			_stepCounter = 0;

			// The progress form is used only when its shared instance is visible; any exception
			// while reading it leaves progress to the status bar alone.
			_progressMonitorForm = null;
			try
			{
				_progressMonitorForm = ProgressMonitorForm.Instance;
				if (_progressMonitorForm.Visible == false)
				{
					_progressMonitorForm = null;
				}
				else
				{
					_progressMonitorForm.StepValue = 0;
				}
			}
			catch (Exception)
			{
				_progressMonitorForm = null;
			}

			// Cleared first so CheckProgressFormCancelled asks the user afresh for this run.
			_cancelled = false;
			_cancelled = CheckProgressFormCancelled();
			
			if (!_cancelled)
			{
				// build indices
				_fieldIndexLookup = new Dictionary<string, int>();

				//assign virtual parcel land uses?
				if (allocSettings.AssignVirtualParcels)
				{
					// The returned dictionary is not kept here; pass 0 reads _vpDictionary
					// directly.
					CreateVirtualParcelsDictionary(allocSettings);
				}
				// Pass 0 collects allocation items; with the update cursor ProcessRow flags
				// changed rows through _updateRow instead of calling Store.
				_Step = 0;
				_useUpdateCursor = true;
				Aggregate();   //builds allocation items
			}

			if (!_cancelled)
			{
				// Growth targets are built after pass 0 and only when not already present.
				if (_growthCollection == null)
				{
                    CreateGrowthDictionary(allocSettings, scenario.Name);
				}

				// Progress denominator: for non-competing virtual parcels the items of every
				// subregion collection, otherwise the items of the main collection, times the
				// cycle count; 400 items over 3 cycles give 1200.
				if ((allocSettings.AssignVirtualParcels) && (!(allocSettings.VirtualParcelsLandUsesCompete))) 
				{
					_nRows = 0;
					foreach (AllocationCollection vpCollection in _vpDictionary.Values)
					{
						_nRows += vpCollection.Count;
					}
                    _nRows *= allocSettings.Cycles;
				}
				else
				{
					_nRows = _allocationCollection.Count * allocSettings.Cycles;
				}

                _iRowProg = 0;
                _iRow = 0;
                // Integer division then a floor of one: 1200 rows give 48 rows per update, while
                // 10 rows give 0 and are raised to 1.
                _iRow25 = System.Convert.ToInt32(Math.Floor(Math.Max(1.0, _nRows / 25)));

                // Starts the two-second interval StepProgressForm uses before pumping messages.
                LastDoEvents = DateTime.Now;

                //Need to see if the landUses are competing in this case otherwise we are sorting wrong
                //do it now for those cases where we aren't adjusting the Desirability
                if ((allocSettings.RandomnessFactor == 0))
                {
                    // With no randomness the scores are never adjusted, so the collections are
                    // sorted once here; with randomness this sort is skipped.
                    if ((allocSettings.AssignVirtualParcels) && (!(allocSettings.VirtualParcelsLandUsesCompete)))
                    {
                        foreach (AllocationCollection virtualParcelCollection in _vpDictionary.Values)
                        {
                            virtualParcelCollection.SortByCapAndDesirability();
                        }
                    }
                    else
                    {
                        _allocationCollection.SortByCapAndDesirability();
                    }
                }

				// Result not used; the call only records a confirmed cancel in _cancelled for the
				// checks below.
				CheckProgressFormCancelled();
			}
			
			if (_statusBar != null)
			{
				_statusBar.HideProgressBar();
			}

			// run second pass on all features to apply land use if relevant
			// second pass always required to apply allocation field in any case
			_Step = CVOpAllocate5Base.RandomnessField - 5;
			// The pass set just above is 6 - 5 = 1, the pass that writes growth for the current
			// cycle.
			_useUpdateCursor = true;

			if (!_cancelled)
			{
				// Cycle result field names; for virtual parcels with one cycle they are replaced
				// by names keyed by land use short code.
				_attrNameDict = Allocator5Elements.GetCycles_LU_AllocatedAttributes(allocSettings);

				// Virtual parcel runs write one field per land use per cycle in pass 1.
				if (allocSettings.AssignVirtualParcels)
				{
                    if (allocSettings.Cycles == 1)
                    {
                        _attrNameDict = Allocator5Elements.GetAllocatedGrowthByLUAttributes(allocSettings);
                    }
                    
					// Cycles run from 1 to Cycles inclusive, matching the AllocatedGrowthByCycle
					// indices zeroed in pass 0.
					for (int i = 1; i < allocSettings.Cycles + 1; i++)
					{					
						// Random adjustment runs in the first cycle and in later ones unless the
						// option is noUpdate; without randomness and with score updating, the
						// collection is re-sorted from the second cycle on because pass 3 has
						// reloaded the scores.
						if ((allocSettings.RandomnessFactor > 0) && ((allocSettings.UpdateMethod != AllocationUpdateOption.noUpdate) || (i == 1)))
						{
							AdjustDesirability(allocSettings, rnd);
						}
                        //If they want to update desirability score they must also want to do more than one cycle
                        // so the code below shouldn't cause any problems
                        else if ((allocSettings.RandomnessFactor == 0) && (allocSettings.UpdateMethod == AllocationUpdateOption.updateDesirabilityScore) && (i > 1))
                        {
                            _allocationCollection.SortByCapAndDesirability();
                        }

						if (allocSettings.VirtualParcelsLandUsesCompete)
						{
							AllocateGrowthToVirtualParcels_Competing(allocSettings, i);
						}
						else
						{
							AllocateGrowthToVirtualParcels(allocSettings, i);
						}

						// A confirmed cancel skips this cycle's write pass as well as the cycles
						// after it.
						if (CheckProgressFormCancelled())
						{
							break;
						}

						// Cycle is recorded before Aggregate so pass 1 reads this cycle's
						// allocated values.
						_currentCycle = i;
						Aggregate();

						// Between cycles, never after the last, dependent desirability attributes
						// are recalculated by the scheduler; pass 3 then copies the new scores
						// into the items and the step returns to 1.
						if ((allocSettings.UpdateMethod == AllocationUpdateOption.updateDesirabilityScore) && (i != allocSettings.Cycles))
						{
							UpdateSuitability(scenario);
							_Step = 3;
							Aggregate();
							_Step = 1;
						}

						if (_cancelled)
						{
							break;
						}
					}
				}
				else
				{
					for (int i = 1; i < allocSettings.Cycles + 1; i++)
					{					
						if ((allocSettings.RandomnessFactor > 0) && ((allocSettings.UpdateMethod != AllocationUpdateOption.noUpdate) || (i == 1)))
						{
							AdjustDesirability(allocSettings, rnd);
						}
                        //If they want to update desirability score they must also want to do more than one cycle
                        // so the code below shouldn't cause any problems
                        else if ((allocSettings.RandomnessFactor == 0) && (allocSettings.UpdateMethod == AllocationUpdateOption.updateDesirabilityScore) && (i > 1))
                        {
                            _allocationCollection.SortByCapAndDesirability();
                        }


                        // Single-cycle runs write the total growth field; multi-cycle runs look up
                        // the field for cycle i, so _attrNameDict must hold a key for every cycle
                        // number.
                        if (allocSettings.Cycles == 1)
                        {
                            _sResultField = "AlctdGrowth_Total";
                        }
                        else
                        {
                            _sResultField = (string)_attrNameDict[i.ToString()];
                        }


						// The allocation result of each cycle replaces the previous one and
						// becomes the return value unless the total growth takes its place.
						if (allocSettings.AllocatorAssignsLUs)
						{
							allocation = AllocateGrowthToCompetingLandUses(allocSettings, i);
						}
						else
						{
							allocation = AllocateGrowth(allocSettings, i);
						}
						
						_currentCycle = i;
						Aggregate();

						if ((allocSettings.UpdateMethod == AllocationUpdateOption.updateDesirabilityScore) && (i != allocSettings.Cycles))
						{
							UpdateSuitability(scenario);
							_Step = 3;
							Aggregate();
							_Step = 1;
						}

						if (_cancelled)
						{
							break;
						}
					}
					if (_statusBar != null)
					{
						_statusBar.HideProgressBar();
					}
				}
			}

            // 6 - 4 gives pass 2, the final pass that stores land use, remaining capacity and
            // growth totals; it runs even after a cancel, but ProcessRow then rejects every row.
            _Step = CVOpAllocate5Base.RandomnessField - 4;
            _sResultField = "Assigned_Land_Use";
            Aggregate();

            // These modes return the summed growth written in pass 2 instead of the last
            // allocation result.
            if (_settings.AssignVirtualParcels || _settings.Cycles > 1 || _settings.IncrementGrowth)
            {
                allocation = _totalAllocGrowth;
            }

			// Progress indicators are reset whether the run finished or was cancelled.
			if (_progressMonitorForm != null)
			{
				_progressMonitorForm.StepValue = 0;
			}
			if (_statusBar != null)
			{
				_statusBar.HideProgressBar();
			}

            // Collections are cleared and released so the next Execute starts empty; a null
            // _growthCollection is also what makes the next run rebuild it.
            if (_allocationCollection != null)
            {
                _allocationCollection.Clear();
                _allocationCollection = null;
            }
            if (_growthCollection != null)
            {
                _growthCollection.Clear();
                _growthCollection = null;
            }
            if (_scenarioGrowthCollection != null)
            {
                _scenarioGrowthCollection.Clear();
                _scenarioGrowthCollection = null;
            }
            if (_vpDictionary != null)
            {
                _vpDictionary.Clear();
                _vpDictionary = null;
            }


            if (_fieldIndexLookup != null)
            {
                _fieldIndexLookup.Clear();
                _fieldIndexLookup = null;
            }
            

            return allocation;
        }

        /// <summary>
        /// Checking without a collector passes null to the base check.
        /// </summary>
        public override void Verify()
        {
            Verify(null);
        }

        public override void Verify(ICVFormulaErrorCollector ErrList)
        {
            base.Verify(ErrList);
		}


        /// <summary>
        /// Recalculates desirability attributes between cycles. The scheduler delays the total
        /// allocated growth attribute and returns the collected elements; each desirability
        /// attribute then marks every collected element outside its own precedents, plus allocator
        /// outputs among them (indicators whose formula contains "Allocate5", assumptions named
        /// after the allocation layer, allocator attributes). What remains becomes the scenario's
        /// delayed schedule and is updated at once.
        /// </summary>
        private void UpdateSuitability(ICVScenario scenario)
        {
            try
            {

                Allocator5Settings allocSettings = GetSettings();

                List<string> desirabilityAttributes = new List<string>(allocSettings.DesirabilityAttributes.Values);
                ICVLayer sourceLayer = Analysis.Layers[allocSettings.AllocationLayerId];
                string desAttrName = null;
                ICVAttribute desAttr = null;
                CVDependencyList desAttrPrecedents;
                CVDependencyList elementDependencies = new CVDependencyList();
                CVDependencyList elementPrecedents = new CVDependencyList();
                ArrayList scheduledAttrs = new ArrayList();
                // Total growth attribute is found by layer name, while the desirability attributes
                // are read from the layer found by id.
                ICVAttribute allocatedGrowthAttr = Analysis.Layers[allocSettings.AllocationLayerName].Attributes["AlctdGrowth_Total"];

                scheduledAttrs.Add(allocatedGrowthAttr);

                List<string> allocatorAttributeNames = Allocator5Elements.GetAllocatorAttributeNames(allocSettings);

                // elementPrecedents comes back from the scheduler through the ref argument and is
                // what the loops below filter.
                Analysis.Scheduler.DelayScheduleElements(scheduledAttrs, new CVScenarioList(scenario), null, ref elementPrecedents);

                foreach (string desirabilityFieldName in allocSettings.DesirabilityAttributes.Values)
                {
                    // Desirability settings hold field names, so each is mapped to its attribute
                    // name before the lookup.
                    desAttrName = sourceLayer.Attributes.GetByFieldName(desirabilityFieldName).Name;
                    desAttr = sourceLayer.Attributes[desAttrName];

                    if (desAttr != null)
                    {

                        desAttrPrecedents = desAttr.GetLinked(ecv_LinkType.Precedents, new CVScenarioList(scenario));


                        // Within the desirability attribute's precedents, only allocator outputs
                        // are marked; the attribute itself is never marked.
                        foreach (CVDependency dep in elementPrecedents)
                        {
                            if (dep.Component != desAttr)
                            {
                                if (!desAttrPrecedents.ContainsComponent(dep.Component, null))
                                {
                                    elementDependencies.AddComponent(dep.Component, new CVScenarioList(scenario));
                                }
                                else
                                {
                                    switch (dep.Component.ComponentType)
                                    {
                                        case ecv_ComponentType.Indicator:
                                            ICVIndicator ind = (ICVIndicator)dep.Component;

                                            if (ind.FormulaString.Contains("Allocate5"))
                                            {
                                                elementDependencies.AddComponent(dep.Component, new CVScenarioList(scenario));
                                            }
                                            break;
                                        case ecv_ComponentType.Assumption:
                                            ICVAssumption ass = (ICVAssumption)dep.Component;

                                            if (ass.Name.Contains(allocSettings.AllocationLayerName))
                                            {
                                                elementDependencies.AddComponent(dep.Component, new CVScenarioList(scenario));

                                            }

                                            break;
                                        case ecv_ComponentType.Attribute:
                                            ICVAttribute att = (ICVAttribute)dep.Component;
                                            if (allocatorAttributeNames.Contains(att.Name))
                                            {
                                                elementDependencies.AddComponent(dep.Component, new CVScenarioList(scenario));
                                            }
                                            break;
                                    }


                                }
                            }
                        }
                    }

                }

                // Removal happens after the loops so the list is not changed while being
                // enumerated.
                foreach (CVDependency remElement in elementDependencies)
                {
                    elementPrecedents.RemoveComponent(remElement.Component, new CVScenarioList(scenario));
                }

                // The filtered list is kept on the scenario and also passed straight to the
                // scheduler update.
                scenario.DelayedSchedule = elementPrecedents;
                

                Analysis.Scheduler.Update(elementPrecedents);
            }
            catch (Exception ex)
            { }
        }

        /// <summary>
        /// Reports as dependents the target attribute when the lookup names one and every allocator
        /// attribute present on the allocation layer, then merges the base dependents.
        /// </summary>
        public override CVDependencyList GetDependents(string HostLayerName, bool immediate)
        {
            CVDependencyList dependencyList = null;


            dependencyList = new CVDependencyList();
                            

            // A lookup without a layer is bound to the host layer before its element is read.
            ICVLookup lookup = GetLookup(LayerField);

            if (!lookup.LayerSpecified)
            {
                lookup.LayerName = HostLayerName;
            }

            if (lookup.Type == ecv_LookupType.Attribute)
            {
                ICVElement el = lookup.GetElement();
                dependencyList.AddComponent(el, null);
            }

			// Allocator attributes are added once each, skipping names not present on the layer.
			Allocator5Settings allocSettings = GetSettings();
			List<string> computedAttrs = Allocator5Elements.GetAllocatorAttributeNames(allocSettings);

			ICVLayer sourceLayer = Analysis.Layers[allocSettings.AllocationLayerName];


			foreach (string attrName in computedAttrs)
			{
				ICVAttribute attr = sourceLayer.Attributes[attrName];
				if ((attr != null) && (!dependencyList.ContainsComponent(attr, null)))
				{
					dependencyList.AddComponent(attr, null);
				}
			}

            
            CombineDependencyLists(dependencyList, base.GetDependents(HostLayerName, immediate));
            return dependencyList;
        }

        /// <summary>
        /// Starts from a copy of the base precedents and removes each desirability attribute whose
        /// own precedents contain one of this operator's dependents, such as a score computed from
        /// allocated growth, so the formula is not listed as depending on a value it feeds.
        /// </summary>
        public override CVDependencyList GetPrecedents(string HostLayerName, bool immediate)
        {
            CVDependencyList preCedentList = null;
            
            
            preCedentList = new CVDependencyList();
            
            //note: I made this a copy statement because .AddRange wasn't working when I made it an =
            //      and I wanted a new copy of the dependencies
            preCedentList.AddRange(base.GetPrecedents(HostLayerName, immediate));

            // Dependents are gathered with an empty host layer name and immediate set to true.
            CVDependencyList dependentList = this.GetDependents("", true);

            Allocator5Settings allocSettings = GetSettings();
            List<string> desirabilityAttributes = new List<string>(allocSettings.DesirabilityAttributes.Values);
            ICVLayer sourceLayer = Analysis.Layers[allocSettings.AllocationLayerId];

            ICVAttribute desAttr;
            
            CVDependencyList desAttrPrecedents;
            foreach (string desirabilityFieldName in allocSettings.DesirabilityAttributes.Values)
            {
                // The attribute is taken straight from the field name lookup, unlike
                // UpdateSuitability which goes through the attribute name.
                desAttr = sourceLayer.Attributes.GetByFieldName(desirabilityFieldName);


                if (desAttr != null)
                {
                    desAttrPrecedents = desAttr.GetLinked(ecv_LinkType.Precedents, null);

                    foreach (CVDependency dependent in dependentList)
                    {
                        if (desAttrPrecedents.ContainsComponent(dependent.Component,null))
                        {
                            preCedentList.ContainsComponent(desAttr, null);
                            preCedentList.RemoveComponent(desAttr, null);

                            // One matching dependent is enough to drop the attribute, so the
                            // search stops.
                            break;
                        }
                    }

                }
            }

            
            return preCedentList;
        }

        #region AggregateFormula Calls

        /// <summary>
        /// Called by the base aggregate loop for each row; returns false once cancelled. Changed
        /// rows are flagged through _updateRow under the update cursor and stored directly
        /// otherwise.
        /// </summary>
        public override bool ProcessRow(IRow row) {

			// This value is used to manage 'Step' or the
			// first and second pass continual feedback the base
			// uses to make two finds of table data in various instances
            if (CheckProgressFormCancelled())
            {
                return false;
            }

            // Pass 0 builds items only; it writes to the row just for previous growth in
            // incremental runs.
            if (_Step == 0)
            {

				// This section performs the pre-computation tasks of collating
				// the data for the layer that is to be allocated to.
				
				
				if (_bAssignVirtualParcels)
				{
					ProcessRow_VirtualParcel_0(row);

				}
				else
				{
					string landUse;
					// With the allocator choosing land uses each row gets a parent item keyed by
					// OID with zero growth per cycle, plus one candidate per included land use
					// keyed "OID_name" with spaces turned into underscores, so OID 12 and "Single
					// Family" give "12_Single_Family".
					if (_bAssignLandUse)
					{
						int growthIndex;
						AllocationItem allocItem = new AllocationItem(row.OID);

						for (int i = 1; i <= _settings.Cycles; i++)
						{
							allocItem.AllocatedGrowthByCycle[i] = 0;
						}

						_allocationCollection.Add(allocItem);
						landUse = string.Empty;


                        // Incremental runs read back the land use already assigned; candidates for
                        // other land uses are then left out so an assigned feature only grows in
                        // its own use.
                        if (_settings.IncrementGrowth)
                        {
                            growthIndex = GetFieldIndexFromDict(row, "Assigned_Land_Use");
                            if (growthIndex != -1)
                            {
                                landUse = Allocator5Utility.DBNullValueCheck(row.get_Value(growthIndex), "").ToString();
                            }

                            allocItem.AssignedLandUse = landUse;
                        }

						foreach (string ccLandUsename in _landUses)
						{
							AllocationItem newAllocItem;
							string lu = string.Empty;
							lu = ccLandUsename;
							if (lu.IndexOf(" ") > -1)
							{
								lu = lu.Replace(" ", "_");
							}

							newAllocItem = new AllocationItem(Convert.ToString(row.OID) + "_" + lu);
							newAllocItem.FeatureId = row.OID;
							newAllocItem.CandidateLandUse = ccLandUsename;

                            // A candidate joins the collection only if its values load and no land
                            // use is fixed or it matches. Remaining capacity is recorded on the
                            // parent for every land use, and the subregion is overwritten each
                            // time, so the last land use in the list sets it.
                            if (SetProperties_Values(_settings, newAllocItem, row, ccLandUsename))
							{
								if ((string.IsNullOrEmpty(landUse)) || (landUse == ccLandUsename))
								{
									_allocationCollection.Add(newAllocItem.UIDString, newAllocItem);
									allocItem.RelatedUIDs.Add(newAllocItem.UIDString);
								}
							}
                            
                            allocItem.RemainingCapacityByLanduse[ccLandUsename] = newAllocItem.RemainingCapacity;
                            allocItem.Subregion = newAllocItem.Subregion;
						}
					}
					else
					{
						// Without land use assignment a row is used only if its land use is in the
						// included list; an empty list accepts every row, with an empty land use
						// argument.
						if (_landUses.Count > 0)
						{
							landUse = row.get_Value(_iLandUseField) as string;
							if (_landUses.Contains(landUse))
							{
								AllocationItem newAllocItem = new AllocationItem(row.OID);
								newAllocItem.UID = row.OID;
								newAllocItem.LandUse = landUse;
								if (SetProperties_Values(_settings, newAllocItem, row, landUse))
								{
									_allocationCollection.Add(newAllocItem);
								}

							}
						}
						else
						{
							AllocationItem newAllocItem = new AllocationItem(row.OID);
							newAllocItem.UID = row.OID;
                            if (SetProperties_Values(_settings, newAllocItem, row, ""))
                            {
                                _allocationCollection.Add(newAllocItem);
                            }

						}	
					}
				}
				

				// Incremental runs copy the current total into the previous growth field before
				// allocation overwrites it; a missing total field or a null value stores 0.
				if (!_settings.AssignVirtualParcels && _settings.IncrementGrowth)
				{
					int prevGrowthIndex = this.GetFieldIndexFromDict(row, "AlctdGrowth_Previous");
					int prevGrowth = 0;

					if (prevGrowthIndex > -1)
					{
						int allocGrowthIndex = this.GetFieldIndexFromDict(row, "AlctdGrowth_Total");
						if (allocGrowthIndex != -1)
						{
							prevGrowth = Convert.ToInt32(Allocator5Utility.DBNullValueCheck(row.get_Value(allocGrowthIndex), 0));
						}
						row.set_Value(prevGrowthIndex, prevGrowth);
						if (_useUpdateCursor)
						{
							_updateRow = true;
						}
						else
						{
							row.Store();
						}
					}
					else
					{
						// A missing previous growth field leaves the row flagged as unchanged.
						_updateRow = false;
					}
				}
                

                // One status bar step per pass 0 row, grouped by the interval from
                // InitializeStepProgressBar.
                StepProgressBar(_stepInterval, ref _stepCounter);



            }
			else if (_Step == 1) // Allocate the values
            {
				// This section performs the meat of the work for the tools:
				// It steps through the layer and assigns the allocation attribute value based
				// on how much growth is supposed to be allocated to the feature and assigns a 
				// land use if required.
				
				if (_bAssignVirtualParcels)
				{
					ProcessRow_VirtualParcel_1(row);
				}
				else
				{
					// Result field resolved per row through the cache.
					_iResultField = GetFieldIndexFromDict(row, _sResultField);

					AllocationItem allocItem = null;
					object resultValue;
					double growthFieldValue = 0;

					bool performUpdate = true;

					// use the computed and stored allocated growth value, look up the feature in
					// the allocation collection               
					allocItem = _allocationCollection.GetItem(row.OID);
					// Growth comes from the item: its total for fixed land uses, this cycle's
					// share when land uses are assigned. Rows without an item get 0, except that
					// incremental runs writing the total field keep existing non-null values.
					if (allocItem != null)
					{
						growthFieldValue = allocItem.AllocatedGrowth;

						if (_settings.AllocatorAssignsLUs)
						{
							growthFieldValue = allocItem.AllocatedGrowthByCycle[_currentCycle];
						}
                        StepProgressForm();
					}
					else if ((_settings.IncrementGrowth) && (_sResultField == "AlctdGrowth_Total"))
					{
						performUpdate = false;
					}

					resultValue = row.get_Value(_iResultField);

					// Writes only when the stored value is null or differs; a stored 5 and
					// computed 5 leave the row alone, while a null is replaced even when updating
					// is off.
					if ((Convert.IsDBNull(resultValue)) || ((Convert.ToDouble(resultValue) != growthFieldValue) && (performUpdate)))
					{
						row.set_Value(_iResultField, (object)growthFieldValue);
						if (_useUpdateCursor)
						{
							_updateRow = true;
						}
						else
						{
							row.Store();
						}
					}
					else
					{
						_updateRow = false;
					}
				}
                


            }
            else if (_Step == 2) // Assign the land uses 
            {

				if (_settings.AssignVirtualParcels)
				{
					ProcessRow_VirtualParcel_2(row);
				}
				else
				{
					AllocationItem allocItem = null;

					// use the computed and stored allocated growth value, look up the feature in
					// the allocation collection               
					allocItem = _allocationCollection.GetItem(row.OID);
					// Pass 2 hands the row and its item, which may be null, to the derived class
					// to write the final values.
					StoreAllocationValues(_settings, row, allocItem);

					// Per-row totals are summed only in the modes where Execute returns the total.
					if ((_settings.Cycles > 1) || (_settings.IncrementGrowth))
					{
						_totalAllocGrowth += CalcRowTotalGrowth(_settings, row, (allocItem != null));
					}
				}

                // Every row in pass 2 is flagged or stored whether or not any value changed.
                if (_useUpdateCursor)
                {
                    _updateRow = true;
                }
                else
                {
                    row.Store();
                }
                StepProgressForm();
            }
            else if (_Step == 3) // update best desirability attribute
            {
                // Pass 3 reloads, for rows with an item, the score from the desirability field
                // that item used and resets the adjusted score to it, discarding earlier random
                // adjustment.
                AllocationItem allocItem = null;

                // use the computed and stored allocated growth value, look up the feature in
                // the allocation collection               
                allocItem = _allocationCollection.GetItem(row.OID);
                if (allocItem != null)
                {
                    foreach (KeyValuePair<string, string> fieldPair in _settings.DesirabilityAttributes)
                    {
                        string desField = fieldPair.Value;
                        int desFieldIndex = row.Fields.FindField(desField);

                        if (allocItem.DesirabilityFieldName == desField)
                        {
                            allocItem.DesirabilityScore = Convert.ToDouble(row.get_Value(desFieldIndex));
                            allocItem.AdjustedDesirabilityScore = allocItem.DesirabilityScore;                            
                        }
                    }
                }
            }
           
            return true; 
        }
			


        #endregion


		#region VirtualParcelMethods

        /// <summary>
        /// Builds one item per land use for a row, keyed "OID_name". Competing land uses go into
        /// the main collection and learn each other's keys; otherwise each goes into the virtual
        /// parcel collection for its subregion and target type. Each collection tracks its minimum
        /// and maximum desirability and total remaining capacity.
        /// </summary>
        private void ProcessRow_VirtualParcel_0(IRow row)
        {
            AllocationCollection allocCollection;

            int prevGrowthIndex;
            int prevGrowth;
            int allocGrowthIndex;

            bool performUpdate = false;

            string vpKey;

            ArrayList allocItems = new ArrayList();

            List<string> relatedUIDs = new List<string>();

            double relatedWeight = 0;

            // Items rejected by SetProperties_Values still take part in the previous growth
            // handling below.
            foreach (LandUseInfo ccLandUse in landUseCollection)
            {
                string lu = string.Empty;
                lu = ccLandUse.Name;
                if (lu.IndexOf(" ") > -1)
                {
                    lu = lu.Replace(" ", "_");
                }

                AllocationItem allocItem = new AllocationItem(Convert.ToString(row.OID) + "_" + lu);
                allocItem.FeatureId = row.OID;
                allocItem.CandidateLandUse = ccLandUse.Name;
                allocItem.LandUse = ccLandUse.Name;

                for (int i = 1; i <= _settings.Cycles; i++)
                {
                    allocItem.AllocatedGrowthByCycle[i] = 0;
                }

                if (SetProperties_Values(_settings, allocItem, row, ccLandUse.Name))
                {
                    if (_settings.VirtualParcelsLandUsesCompete)
                    {
                        allocItems.Add(allocItem);
                        relatedUIDs.Add(allocItem.UIDString);
                        allocCollection = _allocationCollection;                            
                    }
                    else
                    {
                        // The key uses the subregion set on the item by SetProperties_Values; the
                        // dictionary indexer throws if that key is absent.
                        vpKey = allocItem.Subregion + ccLandUse.TargetType;
                        allocCollection = _vpDictionary[vpKey];
                    }
                    allocCollection.Add(allocItem.UIDString, allocItem);
                    // Running extremes let the collection know its desirability range once pass 0
                    // ends.
                    if (allocItem.DesirabilityScore < allocCollection.MinDesirabilityScore)
                    {
                        allocCollection.MinDesirabilityScore = allocItem.DesirabilityScore;
                    }

                    if (allocItem.DesirabilityScore > allocCollection.MaxDesirabilityScore)
                    {
                        allocCollection.MaxDesirabilityScore = allocItem.DesirabilityScore;
                    }

                    allocCollection.TotalRemainingCapacity += allocItem.RemainingCapacity;

                }

                // Incremental runs copy allocated growth per land use into the previous growth
                // field and the item, and add prevGrowth / Capacity to the row's weight; 20 of
                // capacity 100 and 10 of capacity 50 give 0.4.
                if (_settings.IncrementGrowth)
                {
                    prevGrowthIndex = this.GetFieldIndexFromDict(row, Allocator5Elements.GetPreviousGrowthByLUAttribute(ccLandUse.ShortCode));
                    prevGrowth = 0;

                    if (prevGrowthIndex > -1)
                    {
                        allocGrowthIndex = this.GetFieldIndexFromDict(row, ccLandUse.AllocatedGrowthByLUFieldName);
                        if (allocGrowthIndex != -1)
                        {
                            prevGrowth = Convert.ToInt32(Allocator5Utility.DBNullValueCheck(row.get_Value(allocGrowthIndex), 0));
                        }
                        allocItem.PreviousGrowth = prevGrowth;
                        if (allocItem.Capacity > 0)
                        {
                            relatedWeight += (double)prevGrowth / (double)allocItem.Capacity;
                        }
                        row.set_Value(prevGrowthIndex, prevGrowth);
                        performUpdate = true;
                    }
                }

            }

            // Each competing item gets RemainingPercent = 1 - weight, 0.6 in the example above,
            // and a fresh list of its siblings' keys without its own.
            if (_settings.VirtualParcelsLandUsesCompete)
            {
                foreach (AllocationItem allocItem in allocItems)
                {
                    allocItem.RemainingPercent = 1 - relatedWeight;
                    allocItem.RelatedUIDs = new List<string>(relatedUIDs);
                    allocItem.RelatedUIDs.Remove(allocItem.UIDString);
                }
            }

            // The row is flagged or stored once, after all land uses, if any previous growth field
            // was written.
            if (performUpdate)
            {
                if (_useUpdateCursor)
                {
                    _updateRow = true;
                }
                else
                {
                    row.Store();
                }
            }
        }

        /// <summary>
        /// Writes this cycle's growth per land use into the field named by cycle and short code, or
        /// by short code alone with one cycle. Items are found with the same keys as pass 0, but
        /// the subregion is read from the row's subregion attribute; a missing collection or item
        /// gives 0.
        /// </summary>
        private void ProcessRow_VirtualParcel_1(IRow row)
        {
            string allocKey;
            AllocationItem allocItem = null;
            object resultValue;
            double growthFieldValue = 0;
            int resultFieldIndex = 0;
            int vpFieldIndex;
            string vpKey;

            bool performUpdate = false;
            bool performCompleteUpdate;
            foreach (LandUseInfo ccLandUse in landUseCollection)
            {
                performCompleteUpdate = true;
                if (!_settings.VirtualParcelsLandUsesCompete)
                {
                    // Need to concatenate any relevant subscripts if we are using them
                    vpKey = "";
                    
                    // The subregion prefix is empty when subregions are off or the attribute is
                    // missing, leaving the target type alone as the key.
                    if (_settings.UseSubregions)
                    {
                        vpFieldIndex = GetFieldIndexFromDict(row, _settings.AllocationLayerSubregionAttribute);
                        if (vpFieldIndex != -1)
                        {
                            vpKey = Allocator5Utility.DBNullValueCheck(row.get_Value(vpFieldIndex), "").ToString();
                        }
                    }
                    vpKey += ccLandUse.TargetType;


                    if (_vpDictionary.ContainsKey(vpKey))
                    {
                        AllocationCollection allocCollection = _vpDictionary[vpKey];
                        string lu = ccLandUse.Name;
                        
                        if (lu.IndexOf(" ") > -1)
                        {
                            lu = lu.Replace(" ", "_");
                        }
                        allocItem = allocCollection.GetItem(Convert.ToString(row.OID) + "_" + lu);
                    }
                    else
                    {
                        allocItem = null;
                    }
                }
                else
                {
                    string lu = ccLandUse.Name;
                    if (lu.IndexOf(" ") > -1)
                    {
                        lu = lu.Replace(" ", "_");
                    }
                    allocKey = Convert.ToString(row.OID) + "_" + lu;
                    allocItem = _allocationCollection.GetItem(allocKey);
                    
                }


                // Progress advances only for land uses that have an item.
                if (allocItem != null)
                {
                    growthFieldValue = allocItem.AllocatedGrowthByCycle[_currentCycle];
                    StepProgressForm();
                }
                else
                {
                    growthFieldValue = 0;
                }

                // Multi-cycle keys join the cycle number and short code, so cycle 2 and code "R"
                // give "2R".
                if (_bMultipleCycles)
                {
                    _sResultField = (string)_attrNameDict[((int)_currentCycle).ToString() + ccLandUse.ShortCode];
                }
                else
                {
                    _sResultField = (string)_attrNameDict[ccLandUse.ShortCode];
                    // With one cycle and incremental growth, land uses with no item keep their
                    // existing non-null values.
                    if ((_settings.IncrementGrowth) && (allocItem == null))
                    {
                        performCompleteUpdate = false;
                    }
                }


                resultFieldIndex = GetFieldIndexFromDict(row, _sResultField);
                // Fields absent from the row are skipped; the row is flagged or stored once after
                // all land uses if any field changed.
                if (resultFieldIndex != -1)
                {
                    resultValue = row.get_Value(resultFieldIndex);
                    if ((Convert.IsDBNull(resultValue)) || ((Convert.ToDouble(resultValue) != growthFieldValue) && (performCompleteUpdate)))
                    {
                        row.set_Value(resultFieldIndex, (object)growthFieldValue);
                        performUpdate = true;
                    }
                }

            }

            if (performUpdate)
            {
                if (_useUpdateCursor)
                {
                    _updateRow = true;
                }
                else
                {
                    row.Store();
                }
            }

        }

        /// <summary>
        /// Final virtual parcel pass: per land use it writes remaining capacity, 0 without an item,
        /// and total allocated growth summed over every cycle plus previous growth in incremental
        /// runs; cycles of 3 and 4 with previous growth 10 give 17. ProcessRow flags or stores the
        /// row afterwards.
        /// </summary>
        private void ProcessRow_VirtualParcel_2(IRow row)
        {
            int landUseFieldIndex;
            int growthTotal;
            int fieldIndex;
            string vpKey;

            AllocationItem allocItem;


            // Items are found with the same subregion and target type keys as in pass 1.
            foreach (LandUseInfo ccLandUse in landUseCollection)
            {
                if (!_settings.VirtualParcelsLandUsesCompete)
                {
                    // Need to concatenate any relevant subscripts if we are using them
                    vpKey = "";
                    
                    if (_settings.UseSubregions)
                    {
                        landUseFieldIndex = GetFieldIndexFromDict(row, _settings.AllocationLayerSubregionAttribute);
                        if (landUseFieldIndex != -1)
                        {
                            vpKey = Allocator5Utility.DBNullValueCheck(row.get_Value(landUseFieldIndex), "").ToString();
                        }
                    }
                    vpKey += ccLandUse.TargetType;


                    if (_vpDictionary.ContainsKey(vpKey))
                    {
                        AllocationCollection allocCollection = _vpDictionary[vpKey];
                        string lu = ccLandUse.Name;
                        if (lu.IndexOf(" ") > -1)
                        {
                            lu = lu.Replace(" ", "_");
                        }
                        allocItem = allocCollection.GetItem(Convert.ToString(row.OID) + "_" + lu);
                    }
                    else
                    {
                        allocItem = null;
                    }
                }
                else
                {
                    string lu = ccLandUse.Name;
                    if (lu.IndexOf(" ") > -1)
                    {
                        lu = lu.Replace(" ", "_");
                    }                    
                    allocItem = _allocationCollection.GetItem(Convert.ToString(row.OID) + "_" + lu);
                }


                // Remaining capacity
                fieldIndex = GetFieldIndexFromDict(row, ccLandUse.RemainingCapacityByLUFieldName);
                if (fieldIndex != -1)
                {
                    int remCap;

                    // Capacity is truncated to an integer for the field.
                    if (allocItem != null)
                    {
                        remCap = Convert.ToInt32(allocItem.RemainingCapacity);
                    }
                    else
                    {
                        remCap = 0;
                    }

                    row.set_Value(fieldIndex, remCap);
                }

                growthTotal = 0;
                fieldIndex = GetFieldIndexFromDict(row, ccLandUse.AllocatedGrowthByLUFieldName);

                if (fieldIndex != -1)
                {
                    if (allocItem != null)
                    {
                        for (int i = 1; i <= _settings.Cycles; i++)
                        {                            
                            growthTotal += Convert.ToInt32(allocItem.AllocatedGrowthByCycle[i]);
                        }                        
                    }

                    // Previous growth is added back so incremental runs write the running total,
                    // not just this run's growth.
                    if (_settings.IncrementGrowth)
                    {
                        int prevGrowthIndex = GetFieldIndexFromDict(row, Allocator5Elements.GetPreviousGrowthByLUAttribute(ccLandUse.ShortCode));
                        if (prevGrowthIndex != -1)
                        {
                            growthTotal += Convert.ToInt32(Allocator5Utility.DBNullValueCheck(row.get_Value(prevGrowthIndex), 0));
                        }
                    }

                    row.set_Value(fieldIndex, growthTotal);
                }
                
                // growthTotal stays 0 when the growth field is absent, so such land uses add
                // nothing to the returned total.
                _totalAllocGrowth += growthTotal;
            }


        }

		#endregion


	
        


		/// <summary>
		/// Returns the target lookup's layer name whether or not a layer was specified on it.
		/// </summary>
		public string GetAllocationLayerName()
		{
			ICVLookup lookup = GetLookup(LayerField);
			bool isLayerSpecified = lookup.LayerSpecified;
			string targetLayerName = lookup.LayerName;

            return targetLayerName;
		}


        /// <summary>
        /// Finds the allocator tool by a fixed id and takes the settings stored for the target
        /// layer's id, writing the layer name onto them. If none are stored or the formula text
        /// changed since the last call, settings are filled from the formula and the text
        /// remembered.
        /// </summary>
        protected Allocator5Settings GetSettings()
        {
            Guid guid = new Guid("254955AB-492D-43DF-9E12-E05ACE7B7BAC");
            Allocator5DecisionTool tool = (Allocator5DecisionTool)Analysis.Tools[guid];

            Allocator5Settings settings = null;
            Allocator5SettingsCollection settingsCollection = tool.SettingsCollection;

            string allocationLayerName = string.Empty;

            ICVLookup lookup = GetLookup(LayerField);

            bool isLayerSpecified = lookup.LayerSpecified;
            allocationLayerName = lookup.LayerName;


            ICVLayer layer = this.Analysis.Layers[allocationLayerName];

            // A missing layer or one without stored settings falls through to fresh settings built
            // from the formula.
            if (layer != null && settingsCollection.ContainsKey(layer.ID))
            {
                settings = settingsCollection[layer.ID];
                settings.AllocationLayerName = allocationLayerName;
            }

            //If the CollecitonKey doesn't exist or we don't have settings yet
            if ((FormulaString != _formula) || (settings == null))
            {
                // Stored settings are refilled from the formula when only the formula text
                // changed.
                if (settings == null)
                {
                    settings = new Allocator5Settings();
                }

                AssignSettingsFromFormula(ref settings);
                _formula = FormulaString;
            }
            
            return settings;
        }


        #region Helper Methods



		/// <summary>
		/// Returns the first operand whose runtime type is exactly the given type, so subclasses do
		/// not match, or null when none does.
		/// </summary>
		protected ICVFormula GetChildParameter(Type type)
		{
			ICVFormula task = null;

            for (int i = 0; i < base.Operands.Count; i++)
			{
				ICVFormula param = base.GetOperand(i);
				if (param.GetType() == type)
				{
					task = param;
					break;
				}
			}

			return (task);
		}



        #region ProgressBar Handling


        /// <summary>
        /// Counts rows in passes 1 and 2; every _iRow25 rows it sets the form to the percentage
        /// done, 600 of 1200 giving 50, skipping values at or above the form's maximum, and pumps
        /// messages at most every two seconds so the cancel button can respond.
        /// </summary>
        protected void StepProgressForm()
        {
            if (_progressMonitorForm != null)
            {
                _iRowProg++;
                _iRow++;

                // Nothing happens without a visible progress form, so the counters then stay
                // unchanged.
                if (_iRowProg == _iRow25)
                {
                    _iRowProg = 0;
                    WaitCursor.Show();

                    int newStepValue = 1;
                    if (_nRows > 0)
                    {
                        newStepValue = _iRow * 100 / _nRows;
                    }
                    if (newStepValue < _progressMonitorForm.MaxStepValue)
                    {
                        _progressMonitorForm.StepValue = newStepValue;
                        if (DateTime.Now.Subtract(LastDoEvents).TotalSeconds >= 2)
                        {
                            Application.DoEvents();
                            LastDoEvents = DateTime.Now;
                        }
                    }
                }
            }
        }

        /// <summary>
        /// Asks for confirmation only when a cancel is pending and not yet confirmed; the form flag
        /// is reset either way, so after a No the run continues and the question returns only when
        /// cancel is pressed again.
        /// </summary>
        protected bool CheckProgressFormCancelled()
        {
            if (!_cancelled && _progressMonitorForm != null && _progressMonitorForm.Cancelled)
            {
                if (MessageBox.Show("Are you sure you want to cancel this update?  Cancelling will not revert the values that have already been updated back to their previous values.  You may need to force an update later to correct this problem.", "Allocator 5 - Cancel Update", MessageBoxButtons.YesNo, MessageBoxIcon.Question) == DialogResult.Yes)
                {
                    _cancelled = true;
                }
                
                _progressMonitorForm.Cancelled = false;
            }

            return _cancelled;
        }


	    /// <summary>
	    /// Advances the status bar once per stepInterval calls while it is visible. A bar sitting
	    /// at either end of its range is shown again from the application's status bar with the
	    /// same message, range and step and restarted at the minimum, so it keeps moving.
	    /// </summary>
	    protected void StepProgressBar(int stepInterval, ref int itemCounter)
	    {
		    itemCounter++;  
		
		    // The counter keeps growing while the bar is hidden and is reset only when a step is
		    // taken.
		    if (_statusBar.Visible && (itemCounter >= stepInterval))    
		    {
			    itemCounter = 0;                        
		    
			    int pos = _statusBar.ProgressBar.Position;
			    if (pos == _statusBar.ProgressBar.MaxRange || pos == _statusBar.ProgressBar.MinRange)
			    {
				    string msg = _statusBar.ProgressBar.Message;
				    int max = _statusBar.ProgressBar.MaxRange;
				    int min = _statusBar.ProgressBar.MinRange;
				    int stp = _statusBar.ProgressBar.StepValue;

				    _statusBar.HideProgressBar();
				    Application.DoEvents();
				    IApplication application = Analysis.Document.Document.Parent as IApplication;
				    _statusBar = application.StatusBar;

				    _statusBar.ShowProgressBar(msg, min, max, stp, true);
				    _statusBar.ProgressBar.Position = min;
				    Application.DoEvents();
			    }
			    
			    _statusBar.StepProgressBar();
		    }




	    }

	    /// <summary>
	    /// Sizes the bar to at most 100 steps: above 100 records each step covers count / 100 rows,
	    /// 2500 giving 25 per step, otherwise one row per step with count steps. The status bar is
	    /// taken from the application owning the document.
	    /// </summary>
	    protected int InitializeStepProgressBar(int collectionCount, string msg)
	    {
		    int stepInterval;
		    int stepBuckets;
		    // Integer division drops the remainder, so 250 records give 2 per step and the bar
		    // fills before the last rows.
		    if (collectionCount > 100)
		    {
			    stepInterval = collectionCount / 100;
			    stepBuckets = 100;
		    }
		    else
		    {
			    stepInterval = 1;
			    stepBuckets = collectionCount;
		    }
		    
		    if (_statusBar != null)
		    {
			    _statusBar.HideProgressBar();
			    Application.DoEvents();
		    }
		    IApplication application = Analysis.Document.Document.Parent as IApplication;
		    _statusBar = application.StatusBar;

		    _statusBar.ShowProgressBar(msg, 0, stepBuckets, 1, true);
		    _statusBar.ProgressBar.Position = 0;
		
		    return stepInterval;
	    }

		/// <summary>
		/// Found indexes are cached by name, but -1 results are not, so a missing field is searched
		/// again on every row.
		/// </summary>
		protected int GetFieldIndexFromDict(IRow row, string fieldName)
		{
			int fieldIndex = -1;
			if (!_allocFieldIndices.ContainsKey(fieldName))
			{
				fieldIndex = row.Fields.FindField(fieldName);
				if (fieldIndex != -1)
				{
					_allocFieldIndices[fieldName] = fieldIndex;
				}
			}
			else
			{
				fieldIndex = _allocFieldIndices[fieldName];
			}

			return fieldIndex;
		}



	



        #endregion

        #endregion
    }
}
