using System;
using System.Collections;
using System.Collections.Generic;
using System.Windows.Forms;

using ESRI.ArcGIS.Carto;
using ESRI.ArcGIS.Geodatabase;
using RenmeLix.BasicUI;
using MessageBox = RenmeLix.BasicUI.MessageBox;
using ProgressBar = RenmeLix.BasicUI.ProgressBar;
using MessageBoxButtons = RenmeLix.BasicUI.MessageBoxButtons;
using MessageBoxIcon = RenmeLix.BasicUI.MessageBoxIcon;
using RenmeLix.ProgressMonitor;
using RenmeLix.Utility;

namespace RenmeLix.Analysis
{
    /// <summary>
    /// An ordered list of components and their active scenarios, which can be updated, traced, etc.
    /// </summary>
    public class CVSchedule : CVDependencyList
    {
        public CVSchedule()
            : base()
        {
        }
        public CVSchedule(CVDependencyList values)
            : base(values)
        {
        }

        public override int AddComponent(ICVAnalysisComponent comp, ICollection scenarios)
        {
            if ((scenarios == null) || (scenarios.Count == 0))
            {
                return base.AddComponent(comp, comp.Analysis.Scenarios);
            }
            else
            {
                return base.AddComponent(comp, scenarios);
            }
        }

        public override void InsertComponent(int index, ICVAnalysisComponent comp, ICollection scenarios)
        {
            if ((scenarios == null) || (scenarios.Count == 0))
            {
                base.InsertComponent(index, comp, comp.Analysis.Scenarios);
            }
            else
            {
                base.InsertComponent(index, comp, scenarios);
            }
        }
    }


    /// <summary>
    /// The Analysis Framework Scheduler is a service object that can be queried for schedules, traces,
    /// and to execute updates.  
    /// </summary>
    internal class CVScheduler : ICVScheduler
	{
        ICVAnalysis _Analysis;

        /// <summary>
        /// Create the scheduler service object and hook up to Analysis events
        /// </summary>
        /// <param name="analysis"></param>
        public CVScheduler(ICVAnalysis analysis)
        {
            _Analysis = analysis;
            _Analysis.UpdatesComplete += new AnalysisUpdatesCompleteEventHandler(AnalysisUpdateComplete);
        }

        /// <summary>
        /// Unhook from Analysis events
        /// </summary>
        public void Dispose()
        {
            if (_Analysis != null)
            {
                _Analysis.UpdatesComplete -= new AnalysisUpdatesCompleteEventHandler(AnalysisUpdateComplete);
            }
        }

        private ICVAnalysis Analysis
        {
            get 
            {
                return this._Analysis; 
            }
        }

        /// <summary>
        /// Internal helper that takes a collection of components and a collection of scenarios and
        /// returns a collection of CVDependency items.  The given list is used to set the 
        /// list of scenarios for each component.  If no scenarios are given, then all scenarios
        /// are assigned to each component.
        /// </summary>
        /// <param name="elements"></param>
        /// <param name="scenarios"></param>
        /// <returns></returns>
        private CVDependencyList MakeScheduleItemList(ICollection elements, ICollection scenarios)
        {
            CVDependencyList ScheduleItems = new CVDependencyList();

            if ((scenarios == null) || (scenarios.Count == 0))
            {
                // Add all scenarios.
                foreach (ICVElement Element in elements)
                {
                    ScheduleItems.AddComponent(Element, Element.Analysis.Scenarios);
                }
            }
            else
            {
                foreach (ICVElement Element in elements)
                {
                    ScheduleItems.AddComponent(Element, scenarios);
                }
            }
            return ScheduleItems;
        }

        /// <summary>
        /// Internal helper method to retrieve the list of scenarios for a list of CVDependency items.
        /// </summary>
        /// <param name="items"></param>
        /// <returns></returns>
        private CVScenarioList GetScenarios(CVDependencyList items)
        {
            CVScenarioList scenarios = new CVScenarioList();
            foreach (CVDependency d in items)
            {
                // Add in one scenario at a time so we avoid dupes.
                foreach (ICVScenario scn in d.Scenarios)
                {
                    if (!scenarios.Contains(scn))
                    {
                        scenarios.Add(scn);
                    }
                }
            }
            return scenarios;
        }
        #region ICVSchedule Members

        /// <summary>
        /// Creates a schedule from a specific component and scenario.
        /// </summary>
        /// <param name="element"></param>
        /// <param name="scenario"></param>
        /// <returns></returns>
        public CVSchedule ScheduleElement(ICVElement element, ICollection scenarios)
        {
            ArrayList arr = new ArrayList();
            arr.Add(element);
            return MyScheduler(MakeScheduleItemList(arr, scenarios), true);
        }

        /// <summary>
        /// Schedule a collection of elements.
        /// </summary>
        /// <param name="elements"></param>
        /// <param name="scenarios"></param>
        /// <returns></returns>
        public CVSchedule ScheduleElements(ICollection elements, ICollection scenarios)
        {
            return MyScheduler(MakeScheduleItemList(elements, scenarios), true);
        }

        /// <summary>
        /// Executes a dynamic update on a specific (component, scenario) pair.
        /// </summary>
        /// <param name="item"></param>
        /// <param name="scenario"></param>
        /// <returns></returns>
        public CVSchedule Schedule(CVDependency item)
        {
            CVDependencyList basesched = new CVDependencyList();
            basesched.Add(item);
            return MyScheduler(basesched, true);
        }

        /// <summary>
        /// Performs a dependency trace on the given list of components/scenarios and returns 
        /// a schedule.
        /// </summary>
        /// <param name="items"></param>
        /// <returns></returns>
        public CVSchedule Schedule(CVDependencyList items)
        {
            return MyScheduler(items, true);
        }

        /// <summary>
        /// Traces precedents for the given element and scenario.
        /// </summary>
        /// <param name="Element"></param>
        /// <param name="scenario"></param>
        /// <returns></returns>
        public CVSchedule TraceElement(ICVElement Element, ICollection scenarios)
        {
            ArrayList arr = new ArrayList();
            arr.Add(Element);
            return MyScheduler(MakeScheduleItemList(arr, scenarios), false);
        }

        /// <summary>
        /// Traces precedents, including intermediate components.
        /// </summary>
        /// <param name="Elements"></param>
        /// <returns></returns>
        public CVSchedule TraceElements(ICollection Elements, ICollection scenarios)
        {
            return MyScheduler(MakeScheduleItemList(Elements, scenarios), false);
        }

        #endregion

        #region Internal Methods
        /// <summary>
        /// Returns a schedule between a specific component and scenario.  Internal use only.
        /// </summary>
        /// <param name="FromElement"></param>
        /// <param name="ToElement"></param>
        /// <param name="scenario"></param>
        /// <returns></returns>
        private CVSchedule DirectSchedule(ArrayList FromElements, ArrayList ToElements,
            ICVScenario scenario)
        {
            // Get a schedule starting at FromElement
            CVSchedule cvFromElementSchedule;
            CVSchedule chrono;
            CVDependencyList DependentElement;

            cvFromElementSchedule = MyScheduler(MakeScheduleItemList(FromElements, new CVScenarioList(scenario)), true);

            // Get a schedule starting at ToElement
            DependentElement = MyScheduler(MakeScheduleItemList(ToElements, new CVScenarioList(scenario)), false);

            chrono = new CVSchedule();
            foreach (CVDependency item in cvFromElementSchedule) {
                if (DependentElement.ContainsComponent(item.Component, item.Scenarios)) {
                    chrono.Add(item);
                }
            }

            return chrono;
        }

        /// <summary>
        /// Returns a collection of CVDependency objects as a sorted schedule to be updated.  
        /// This is an implementation of the Kahn's topological sort based on in-degrees.  
        /// Re-entrant.
        /// </summary>
        /// <param name="element"></param>
        /// <param name="scenario"></param>
        /// <param name="bForward"></param>
        /// <returns></returns>
        private CVSchedule MyScheduler(CVDependencyList basesched, bool bForward)
        {
            // simulate in-degree / out-degree different based on direction.
            CVSchedule chrono = new CVSchedule();
            CVSchedule zeroDegree = new CVSchedule();

            ICVAnalysisComponent thisElement = null;
            ICVAnalysisComponent dependElement = null;
            ICVAnalysisComponent embeddedLast = null;
            CVDependency thisDependency = null;
            CVSchedule newSchedule = new CVSchedule();

            CVSchedule cyclicItems = new CVSchedule();
            CVScenarioList scenarios = null;

            // A loop guard. If more than 100 moves per item in cyclicItems pile up, the loop is
            // treated as a circular reference, because reordering cannot settle. For example, with
            // 3 items the limit is 300 moves.
            const int EXCESS_HITS_FOR_CIRCULAR_REF = 100;

            bool hasRelationship;
            bool toolHasRelationship = false;
            ecv_LinkType forwardLinkType;
            ecv_LinkType reverseLinkType;

            // An empty input gives an empty schedule. With exactly one input item, that component
            // is remembered, so a move that brings it back to the front can be reported as
            // circular.
            if (basesched.Count == 0)
            {
                return newSchedule;
            }
            else if (basesched.Count == 1)
            {
                // Used to detect self reference.
                embeddedLast = basesched[0].Component;
            }
            else
            {
                // Multiple schedule items don't embed, and the basesched items are not 
                // part of a circular reference.
                embeddedLast = null;
            }

            // Sort items not expressed into groups
            if (bForward)
            {
                forwardLinkType = ecv_LinkType.Precedents;
                reverseLinkType = ecv_LinkType.Dependents;
            }
            else
            {
                forwardLinkType = ecv_LinkType.Dependents;
                reverseLinkType = ecv_LinkType.Precedents;
            }

            // Give all the selected components a pred value.  Then, we'll iterate through the list
            // starting with the items that have zero preds.  We keep track of the order in which these
            // items are inserted to insert the pred items right before, as we encounter the front of the pred list.
            foreach (CVDependency item in basesched)
            {
                thisDependency = item;
                thisElement = item.Component;
                scenarios = item.Scenarios;

                hasRelationship = this.Analysis.Links.HasLink(thisElement, forwardLinkType);
                toolHasRelationship = this.Analysis.Links.HasLink(thisElement, reverseLinkType);

                // An item with no forward link starts the order. An item with no reverse link can
                // safely go last. Any other item needs positioning in cyclicItems.
                if (!hasRelationship)
                {
                    if (!chrono.ContainsComponent(thisElement, scenarios))
                    {
                        chrono.AddComponent(thisElement, scenarios);
                    }
                }
                else if (!toolHasRelationship)
                {
                    if (!zeroDegree.ContainsComponent(thisElement, scenarios))
                    {
                        zeroDegree.AddComponent(thisElement, scenarios);
                    }
                }
                else
                {
                    if (!cyclicItems.ContainsComponent(thisElement, scenarios))
                    {
                        cyclicItems.AddComponent(thisElement, scenarios);
                    }
                }
            }

            // chrono is not changed inside this loop, so enumerating it is allowed. Only
            // zeroDegree and cyclicItems grow here.
            foreach (CVDependency item in chrono)
            {
                thisDependency = item;
                thisElement = item.Component;

                foreach (CVDependency depElement in this.Analysis.Links.GetLinkedElements(thisElement, item.Scenarios, reverseLinkType))
                {
                    dependElement = depElement.Component;
                    scenarios = depElement.Scenarios;

                    toolHasRelationship = Analysis.Links.HasLink(dependElement, reverseLinkType);

                    // Decrement the pred count from all depending items
                    if (toolHasRelationship)
                    {
                        if (!cyclicItems.ContainsComponent(dependElement, scenarios))
                        {
                            cyclicItems.AddComponent(dependElement, scenarios);
                        }
                    }
                    else
                    {
                        if (!zeroDegree.ContainsComponent(dependElement, scenarios))
                        {
                            zeroDegree.AddComponent(dependElement, scenarios);
                        }
                    }
                }
            }

            // After the positives are added, Go back through the list doing a pred depth search on items that have already been added.
            // use embeddedLast to indicate self-reference checking.  Always do an insert when we find a new item, and always remove an old item.
            // When successful, the order can be: 
            // A, B, A', B', C, C'

            int nCurrentItem;
            int idxItemFound;
            int nMoveRefs;

            nCurrentItem = 0;
            idxItemFound = 0;
            nMoveRefs = 0;

            // The loop runs over cyclicItems while that list grows and reorders. Count is read
            // again on each pass, so appended items are visited too.
            for (nCurrentItem = 0; nCurrentItem < cyclicItems.Count; nCurrentItem++)
            {
                thisDependency = cyclicItems[nCurrentItem];
                thisElement = thisDependency.Component;

                // nInsertOffset starts at 1, so each linked item that was already placed earlier
                // is moved directly after the current item. Successive moves keep their relative
                // order.
                int nInsertOffset = 1;
                foreach (CVDependency depElement in this.Analysis.Links.GetLinkedElements(thisElement, thisDependency.Scenarios, reverseLinkType))
                {
                    dependElement = depElement.Component;
                    scenarios = depElement.Scenarios;

                    toolHasRelationship = Analysis.Links.HasLink(dependElement, reverseLinkType);
                    if (toolHasRelationship)
                    {
                        idxItemFound = cyclicItems.IndexOfElement(dependElement, scenarios);

                        // A linked item that is not yet in the list is appended. Appending keeps
                        // it after the current item without any move.
                        if (idxItemFound < 0)
                        {
                            // Add reference to dependElement at the end of the list.  This is the unembedded case.
                            cyclicItems.AddComponent(dependElement, scenarios);
                        }
                        else if (idxItemFound <= nCurrentItem)
                        {
                            // The linked item sits before the current one, so it is moved after
                            // it. The insert happens first, while the earlier index is still
                            // valid, and then that earlier copy is removed. The removal shifts the
                            // current item down by one, so the pointer is decremented to visit it
                            // again.
                            if (idxItemFound < nCurrentItem)
                            {
                                // We are moving up.  Check for circular references.
                                if ((idxItemFound == 0) && (dependElement == embeddedLast))
                                {
                                    // Circular.
                                    throw new AnalysisException("Circular reference detected: " + embeddedLast.Name, ecv_ErrorLevel.Fatal);
                                }
                                // Insert copy, removing prev reference.  Adjust index for 
                                // insert/remove.
                                cyclicItems.InsertComponent(nCurrentItem + nInsertOffset,
                                    dependElement, scenarios);
                                cyclicItems.RemoveAt(idxItemFound);

                                // Reset iteration pointer to before this item (i.e., about to be moved down).
                                nCurrentItem--;
                                nInsertOffset++;
                                nMoveRefs++;
                            }
                            else if (idxItemFound == nCurrentItem)
                            {
                                // Self-reference.
                                throw new AnalysisException("Self reference detected: " + thisElement.Name, ecv_ErrorLevel.Fatal);
                            }
                        }
                    }
                    else
                    {
                        if (!zeroDegree.ContainsComponent(dependElement, scenarios))
                        {
                            zeroDegree.AddComponent(dependElement, scenarios);
                        }
                    }
                }

                // Check for excess hits - indicates loop that's not detected at the current item.  
                if (nMoveRefs > (EXCESS_HITS_FOR_CIRCULAR_REF * cyclicItems.Count))
                {
                    // Most likely loop.
                    throw new AnalysisException("Circular reference detected (excess hits): " + thisElement.Name, ecv_ErrorLevel.Fatal);
                }

            }

            // The final list is the zero-pred items in order, followed by the non-zero preds.
            newSchedule.AddRange(chrono);
            newSchedule.AddRange(cyclicItems);
            newSchedule.AddRange(zeroDegree);

            return newSchedule;
        }

        /// <summary>
        /// Schedule attributes that depend on column names.  
        /// Select attributes that don't depend on columns as well as 
        /// attributes that do depend on columns recently removed.
        /// </summary>
        /// <param name="Elements">the type CVElement</param>
        /// <param name="scenarios"></param>
        /// <param name="HostLayer">the type CVLayer</param>
        /// <param name="DelayedSchedule"></param>
        /// <returns></returns>
        public CVSchedule DelayScheduleElements(ICollection Elements, ICollection scenarios, ICVLayer HostLayer, ref CVDependencyList DelayedSchedule)
        {
            // Elements already in DelayedSchedule are excluded before scheduling. DelayedSchedule
            // is passed by ref and is replaced with a re-sorted copy as items are added.
            CVSchedule ElementSchedule = null;
            CVDependencyList PreCreatedColumnSchedule = new CVDependencyList();

            CVScenarioList componentScenarios = null;

            ArrayList ElementsLeft = new ArrayList(Elements);
            ICVAnalysisComponent Component = null;

            bool EarlyComputeUpdateRequired = false;
            bool isPreSelect = false;

            foreach (CVDependency item in DelayedSchedule)
            {
                if (ElementsLeft.Contains(item.Component))
                {
                    ElementsLeft.Remove(item.Component);
                }
            }

            ElementSchedule = ScheduleElements(ElementsLeft, scenarios);

            foreach (CVDependency sched in ElementSchedule)
            {
                Component = sched.Component;
                componentScenarios = sched.Scenarios;
                isPreSelect = false;
                // With no host layer, every scheduled item is delayed.
                if (HostLayer == null)
                {
                    // Probably an assumption.
                    EarlyComputeUpdateRequired = true;
                }
                else if (Component.ComponentType == ecv_ComponentType.Attribute)
                {
                    ICVAttribute attr = (ICVAttribute)Component;

                    // Take attributes that are not self referential off the schedule.
                    if (attr.Layer.Dataset == HostLayer.Dataset)
                    {
                        EarlyComputeUpdateRequired = false;
                        ICVFormula formula = attr.Formula;
                        if (formula != null && !formula.IsEmpty)
                        {
                            EarlyComputeUpdateRequired = CVFormulaInfo.IsFormulaSelfReferential(attr.Formula, HostLayer.Name);
                        }
                    }
                    else
                    {
                        // Different dataset, definitely schedule it.
                        EarlyComputeUpdateRequired = true;
                    }

                    // User-defined, schedule it - the early update will trigger an actual
                    // dialog.
                    if (EarlyComputeUpdateRequired && attr.HasUserFormula)
					{
                        isPreSelect = true;
                    }
                }
                else
                {
                    EarlyComputeUpdateRequired = true;
                }

                if (isPreSelect)
                {
                    // Do early pre-select update.
                    PreCreatedColumnSchedule.AddComponent(Component, componentScenarios);
                }
                else if (EarlyComputeUpdateRequired)
                {
                    // Do delayed update after column creation.
                    DelayedSchedule.Add(sched);
                    // The whole delayed list is re-sorted after each addition, so its order always
                    // respects dependencies. This runs once per delayed item.
                    DelayedSchedule = Schedule(DelayedSchedule);
                }
            }

            // Now remove any references to the delayed schedule from the update schedule.
            // Remove everything from delayed schedule from element schedule.
            foreach (CVDependency sched in DelayedSchedule)
            {
                ElementSchedule.RemoveComponent(sched.Component, sched.Scenarios);
            }

            // Also remove everything from the early delayed schedule from element schedule.
            foreach (CVDependency sched in PreCreatedColumnSchedule)
            {
                ElementSchedule.RemoveComponent(sched.Component, sched.Scenarios);
            }

            return ElementSchedule;
        }


        /// <summary>
        /// Executes a delayed update schedule with access to added/edited data in the given row.
        /// Goes through the schedule back to back, updating the attribute and inserting it into the
        /// row as the value as the value is changed so that subsequent attributes will get the updated
        /// version of the attribute.
        /// </summary>
        /// <param name="Schedule"></param>
        /// <param name="updatedRow"></param>
        /// <param name="delayedSchedule"></param>
        public void RowUpdate(CVDependencyList Schedule, CVRowChanges updatedRow, ref CVDependencyList delayedSchedule)
        {
            // Go through schedule and update the row with the columns.
            // Do the update, going through the schedule, and update the row
            // with new values as they're computed. The scheduler will use the 
            // row for attribute values rather than the layer.
            if (Schedule != null)
            {
                // Update the fields with their existing values in the row changes collection, while also 
                // making a note of the index for the updated fields.
                Dictionary<Guid, int> FieldIndexCache = new Dictionary<Guid, int>();
                foreach (CVDependency depend in Schedule)
                {
                    ICVAttribute attr = depend.Component as ICVAttribute;
                    // Only attributes on the row's own layer are tracked. The current field value
                    // is recorded as the original value before the update overwrites it.
                    if (attr != null && attr.Layer == updatedRow.Layer)
                    {
                        attr = (ICVAttribute)depend.Component;
                        int nFieldIndex = updatedRow.ArcRow.Fields.FindField(attr.FieldProps.Name);
                        object obj = updatedRow.GetChangedValue(attr.ID);
                        if (obj == null)
                        {
                            object val = updatedRow.ArcRow.get_Value(nFieldIndex);
                            CVRowValue newField = updatedRow.Add(attr.Name, attr.Layer.Name, attr.ID);
                            newField.OriginalValue = val;
                        }
                        // Dictionary.Add throws if the same attribute ID appears twice in
                        // Schedule.
                        FieldIndexCache.Add(attr.ID, nFieldIndex);
                    }
                }

                // Do update with changed attrs
                RowUpdate(Schedule, updatedRow.ArcRow);

                // Now relocate the new fields AFTER they've been computed, and update them
                // in the attributes changed collection.
                foreach (Guid guid in FieldIndexCache.Keys)
                {
                    Object val = updatedRow.ArcRow.get_Value(FieldIndexCache[guid]);
                    CVRowValue newField = updatedRow.GetChangedValue(guid);
                    newField.Value = val;
                }
            }

            WaitCursor.Show();

            // ok, now run the update with this row, but let CV incremental updates figure out what to compute.
            CVScenarioList delayScenarios = GetScenarios(delayedSchedule);

            // Fire start update event.
            foreach (ICVScenario scenario in delayScenarios)
            {
                this.Analysis.RaiseBeforeUpdates(scenario); // First instance of update - column add.
            }

            // BeforeUpdates has already fired for the delayed scenarios even when the delayed list
            // is empty. In that case no matching after-event is raised.
            if (delayedSchedule.Count > 0)
            {
                bool cancelled = false;
                try
                {
                    // iterate through delayedSchedule;
                    int nIndex = 0;

                    WaitCursor.Push();

                    // Do incremental update.
                    ecv_UpdateResult updResult;

                    CVDependencyList updatedSchedule = new CVDependencyList();

                    ICVElement element;

                    // Turn off display refresh during these updates.
                    ecv_EditEvents origActiveEditEvents = this.Analysis.ActiveEditEvents;
                    this.Analysis.ActiveEditEvents = ecv_EditEvents.None;

                    foreach (CVDependency depend in delayedSchedule)
                    {
                        element = depend.Component as ICVElement;
                        if (element != null)
                        {
                            foreach (ICVScenario scenario in depend.Scenarios)
                            {
                                updResult = element.IncrementalUpdate(scenario, updatedRow);
                                if (updResult == ecv_UpdateResult.Succeeded)
                                {
                                    updatedSchedule.Add(depend);
                                }
                                else if (updResult == ecv_UpdateResult.Cancelled)
                                {
                                    cancelled = true;
                                    break;
                                }
                                // Otherwise do nothing...
                            }
                        }
                        nIndex++;

                        if (cancelled)
                        {
                            break;
                        }
                    }

                    // Restore active events
                    this.Analysis.ActiveEditEvents = origActiveEditEvents;

                    // Fire end update event, if anything got updated.
                    if (updatedSchedule.Count > 0)
                    {
                        // Counts are compared only as a heuristic. updatedSchedule gains one entry
                        // per succeeding scenario, so an item with several scenarios can push the
                        // count past the delayed count.
                        bool allAttributesUpdated = updatedSchedule.Count == delayedSchedule.Count;
                        foreach (ICVScenario scenario in delayScenarios)
                        {
                            this.Analysis.RaiseAfterAttributeUpdates(scenario); // replaced "end" event - some updates could have been cancelled
                            if (allAttributesUpdated)
                            {
                                this.Analysis.RaiseAfterUpdates(scenario);
                            }
                        }

                        // Clear any updated ones from the schedule so that we don't 
                        // try and update them again.
                        foreach (CVDependency depend in updatedSchedule)
                        {
                            delayedSchedule.Remove(depend);
                        }
                        ClearLookups(updatedSchedule);
                    }
                }
                catch (Exception ex)
                {
                    throw new AnalysisException("Analysis incremental update failed", ex, ecv_ErrorLevel.Critical);
                }
                finally
                {
                    WaitCursor.Pop();
                }
            }
        }

        /// <summary>
        /// Executes an update schedule against the given row.
        /// </summary>
        /// <param name="Schedule"></param>
        /// <param name="ArcRow"></param>
        public void RowUpdate(CVDependencyList Schedule, IRow ArcRow)
        {
            if (Schedule.Count == 0)
            {
                return;
            }

            WaitCursor.Show();
            ICVAttribute attr = null;
            CVScenarioList updatedScenarios = new CVScenarioList();

            // May be off the UI thread.
            // Do the update.
            foreach (CVDependency depend in new CVSchedule(Schedule))
            {
                updatedScenarios.AddRangeUnique(depend.Scenarios);
                if (depend.Component.ComponentType == ecv_ComponentType.Attribute)
                {
                    attr = (ICVAttribute)depend.Component;
                    foreach (ICVScenario scenario in depend.Scenarios)
                    {
                        // Ignore results.
                        attr.RowUpdate(scenario, ArcRow);
                    }
                }
            }

            WaitCursor.Clear();

            // Fire update event.
            foreach (ICVScenario scenario in updatedScenarios)
            {
                this.Analysis.RaiseAfterAttributeUpdates(scenario);
            }
        }

        /// <summary>
        /// Cleans up temporary calculations of the updated formula elements.
        /// </summary>
        /// <param name="updateElements"></param>
        private void AnalysisUpdateComplete(ICVAnalysisComponentCollection updateElements)
        {
            ICVFormulaElement formulaElement;
            foreach (ICVAnalysisComponent component in updateElements)
            {
                try
                {
                    formulaElement = component as ICVFormulaElement;
                    if (formulaElement != null)
                    {
                        formulaElement.Formula.CleanupTemporaryCalculations();
                    }
                }
                catch (Exception)
                {
                }
            }
        }

        /// <summary>
        /// Update the scheduled items.  Determines an update cycle to follow that is optimized for
        /// a full update.
        /// </summary>
        /// <param name="Schedule"></param>
        public void Update(CVDependencyList Schedule)
        {
            Update(Schedule, null);
        }

        public void Update(CVDependencyList Schedule, IWin32Window parentForm)
        {
            bool hasAttributes = HasAttributes(Schedule);
            bool cancelled = false;

            // create an initial cv schedule.
            // Check the error and info condition.  Emit error if nothing found, 
            // or found something with no scenarios left.
            ICVAnalysisComponent updatingComponent = null;

            CVScheduler.UpdateInfo updInfo = null;
            int updated;
            string message;
            ProgressMonitorForm progform = null;

            bool doFullUpdate = true;

            ICVScenario scenario = null;

            CVSchedule origSchedule = new CVSchedule(Schedule);
            string errMessage = "";

            ecv_UpdateResult UpdResult = ecv_UpdateResult.Succeeded;

            CVScenarioList allScenarios = null;
            AnalysisWorkspace analysisWs = null;
            bool wsEditing = false;

            // An empty schedule returns before BeginUpdate, so no edit session is opened and no
            // events are raised.
            if (Schedule.Count == 0)
            {
                return;
            }

            // Check for SDE workspace edit - open edit session.
            updInfo = BeginUpdate(origSchedule);
            if (!updInfo.Success)
            {
                // abort
                return;
            }

            CVDependencyList updatedSchedule = new CVDependencyList();

            LogFile.Log("Executing Schedule: " + origSchedule.Count.ToString() + " items");

            // Go through the items, calling update for each.
            try
            {
                progform = ProgressMonitorForm.Push();
                progform.Reset();
                progform.Title = "Scenario 360 - Dynamic Update";
                progform.ShowOverallValue = origSchedule.Count > 1;

                // recompute a full set of scenarios.
                if (parentForm == null)
                {
                    parentForm = Analysis.Application.FormsManager.AppWindow;
                }

                if (!progform.Visible)
                {
                    progform.Show(parentForm);
                }

                progform.SetAsForegroundWindow();

                WaitCursor.Push();

                allScenarios = GetScenarios(origSchedule);
                foreach (ICVScenario scn in allScenarios)
                {
                    Analysis.RaiseBeforeUpdates(scn);   // Second instance of update - from other sources.
                }

                updated = 0;
                foreach (CVDependency depend in origSchedule)
                {
                    updatingComponent = depend.Component;
                    foreach (ICVScenario cvScenario in depend.Scenarios)
                    {
                        scenario = cvScenario;

                        // ensure the component is updatable.
                        // get confirmation from the user

                        if (progform.Cancelled)
                        {
                            // we should confirm 
                            DialogResult result = System.Windows.Forms.MessageBox.Show("Are you sure you want to cancel this update?  "
                                                                                 + "Cancelling will not revert the values that have already been updated back to their previous values.  "
                                                                                 + "You may need to force an update later to correct this problem.",
                                                                                 "Cancel Update", System.Windows.Forms.MessageBoxButtons.YesNo, System.Windows.Forms.MessageBoxIcon.Question);
                            if (result == DialogResult.Yes)
                            {
                                cancelled = true;
                                break;
                            }
                        }

                        // Failures inside a single component are collected into errMessage, and
                        // the loop continues; they are shown when the run ends. Only errors
                        // outside this block abort the whole run.
                        try
                        {
                            // might want a better heuristic.
                            if (updatingComponent.ComponentType == ecv_ComponentType.Attribute
                                || updatingComponent.ComponentType == ecv_ComponentType.Indicator)
                            {
                                LogFile.Log("updating " + updatingComponent.Name);
                                UpdResult = ((ICVElement)updatingComponent).Update(scenario);

                                if (UpdResult == ecv_UpdateResult.Cancelled)
                                {
                                    cancelled = true;
                                    break;
                                }
                                else if (UpdResult != ecv_UpdateResult.Failed)
                                {
                                    updatedSchedule.Add(depend);
                                }
                            }
                            else if (updatingComponent.ComponentType == ecv_ComponentType.Assumption)
                            {
                                // Raise the attributechanged event for every attribute that depends on this attribute
                                // we're gonna do it all the time.  We're assuming the value has been changed.  Sort of cheating, but...
                                Analysis.RaiseElementUpdated((ICVElement)updatingComponent, scenario);
                            }
                        }
                        catch (Exception)
                        {
                            // just keep trucking
                            errMessage += "Faulty update: " + updatingComponent.Name + System.Environment.NewLine;
                        }
                    }   // for graph nodes with scenarios

                    updated++;
                    // The percentage is item-based, not scenario-based. For example, 3 of 8 items
                    // gives 3*100/8 = 37. Multiplying before dividing keeps integer precision.
                    progform.OverallValue = updated * 100 / (origSchedule.Count);

                    if (cancelled)
                    {
                        break;
                    }
                }   // for each item in updatedList

                if (wsEditing)
                {
                    // Stop edit session.
                    analysisWs.StopEditing(true);
                }
                System.Threading.Thread.Sleep(200);
            }
            catch (Exception e)
            {
                // Out of general update loops - serious stuff.  Clean up and notify UI.
                if (wsEditing)
                {
                    // Abort all edit sessions
                    analysisWs.StopEditing(false);
                }

                if (scenario != null)
                {
                    message = "Cannot complete element updates for: " + scenario.Name;
                }
                else
                {
                    message = "Analysis update failed";
                }

                throw new AnalysisException(message, e, ecv_ErrorLevel.Critical);
            }
            finally
            {
                // clean up the scheduler.
                progform.Hide();
                ProgressMonitorForm.Pop();

                if (analysisWs != null)
                {
                    analysisWs.Dispose();
                    analysisWs = null;
                }

                if (hasAttributes)
                {
                    // refresh all the views
                    this.Analysis.Document.RefreshView(null);
                }

                WaitCursor.Pop();

                // doFullUpdate is always true here, so edit operations are always stopped and
                // saved, even after an error or a cancel.
                EndUpdate(updInfo, doFullUpdate);
                ClearLookups(updatedSchedule);
            }

            LogFile.Log("All updates completed");
            
            // Raise final scenario update events.
            foreach (ICVScenario scn in allScenarios)
            {
                scenario = scn;

                if (hasAttributes)
                {
                    this.Analysis.RaiseAfterAttributeUpdates(scn);  // end attribute event.
                }
                this.Analysis.RaiseAfterUpdates(scn); // replaced "end update" event.
            }

            if (errMessage != "")
            {
                MessageBox.Show(parentForm, errMessage, "Dynamic Update", MessageBoxButtons.OK, MessageBoxIcon.Error);
            }

            LogFile.Log("Schedule Finished");
        }

        /// <summary>
        /// Sees whether a set of dependencies has any attributes within it.  This is used to determine whether to refresh
        /// the table document within after an update.
        /// </summary>
        /// <param name="Schedule"></param>
        /// <returns></returns>
        private bool HasAttributes(CVDependencyList Schedule)
        {
            foreach (CVDependency item in Schedule)
            {
                if (item.Component.ComponentType == ecv_ComponentType.Attribute)
                {
                    return true;
                }
            }
            return false;
        }

        /// <summary>
        /// Hook for wrapping updates in start workspace edit, start operation, and save at end.
        /// </summary>
        /// <returns></returns>
        private UpdateInfo BeginUpdate(CVDependencyList schedule)
        {
            ICVLayer layer = null;
            IWorkspaceEdit wsEdit = null;
            bool success = false;

            ArrayList workspaces = new UniqueArrayList();
            ArrayList stopEditing = new UniqueArrayList();

            ecv_EditEvents priorEvents = ecv_EditEvents.None;
            priorEvents = this.Analysis.ActiveEditEvents;

            foreach (CVDependency item in schedule)
            {
                if (item.Component.ComponentType == ecv_ComponentType.Attribute)
                {
                    layer = ((ICVAttribute)item.Component).Layer;
                    if (ArcHelper.IsSDELayer(layer))
                    {
                        workspaces.Add(ArcHelper.GetWorkspace(layer));
                    }
                }
            }

            try
            {
                foreach (IWorkspace ws in workspaces)
                {
                    wsEdit = (IWorkspaceEdit)ws;
                    if (!(wsEdit.IsBeingEdited()))
                    {
                        wsEdit.StartEditing(false);
                        stopEditing.Add(ws);
                    }
                    wsEdit.StartEditOperation();
                }
                success = true;
            }
            catch (Exception)
            {
                // SDE workspace is not in versioned mode, or is not editable...

                RenmeLix.BasicUI.MessageBox.Show(null, "RenmeLix encountered an error while trying to edit an SDE workspace.  " +
                                "Please ensure that your SDE database is available and that your datasets are " +
                                "registered as versioned.", "RenmeLix Error", MessageBoxButtons.OK, MessageBoxIcon.Exclamation);
                success = false;
            }

            if (success)
            {
                // Stop the views from refreshing.
                this.Analysis.ActiveEditEvents = ecv_EditEvents.None;
            }

            return new UpdateInfo(success, workspaces, stopEditing, priorEvents);
        }

        /// <summary>
        /// Edit operations are closed before edit sessions are stopped, as geodatabase editing
        /// requires. The prior edit-event setting is restored only if BeginUpdate succeeded.
        /// </summary>
        private void EndUpdate(UpdateInfo info, bool save)
        {
            if (info.Success)
            {
                IWorkspaceEdit wsEdit = null;
                foreach (IWorkspace ws in info.EditWorkspaces)
                {
                    wsEdit = (IWorkspaceEdit)ws;
                    if (save)
                    {
                        wsEdit.StopEditOperation();
                    }
                    else
                    {
                        wsEdit.AbortEditOperation();
                    }
                }
                foreach (IWorkspace ws in info.StopEditingWorkspaces)
                {
                    wsEdit = (IWorkspaceEdit)ws;
                    wsEdit.StopEditing(save);
                }

                Analysis.ActiveEditEvents = info.PriorEditEvents;
            }
        }

        private void ClearLookups(CVDependencyList updatedSchedule)
        {
            ICVFormulaElement formElement;
            foreach (CVDependency item in updatedSchedule)
            {
                try
                {
                    formElement = item.Component as ICVFormulaElement;
                    if (formElement != null && formElement.Formula != null)
                    {
                        formElement.Formula.ClearLookups();
                    }
                }
                catch (Exception)
                {
                }
            }
        }

        /// <summary>
        /// A snapshot of what BeginUpdate opened. EndUpdate closes exactly these workspaces and
        /// restores the recorded edit events.
        /// </summary>
        private class UpdateInfo
        {
            private bool _Success = false;
            private ArrayList _EditWorkspaces = null;
            private ArrayList _StopEditing = null;
            private ecv_EditEvents _Events;

            public UpdateInfo(bool success, ICollection editWorkspaces, ICollection stopEditingWorkspaces, ecv_EditEvents events)
            {
                _Success = success;
                _EditWorkspaces = new ArrayList(editWorkspaces);
                _StopEditing = new ArrayList(stopEditingWorkspaces);
                _Events = events;
            }

            public ArrayList EditWorkspaces
            {
                get { 
                    return _EditWorkspaces;
                }
            }

            public bool Success
            {
                get
                {
                    return _Success;
                }
            }
            public ecv_EditEvents PriorEditEvents
            {
                get
                {
                    return _Events;
                }
            }
            public ArrayList StopEditingWorkspaces
            {
                get
                {
                    return _StopEditing;
                }
            }
        }
        #endregion
    }
}
