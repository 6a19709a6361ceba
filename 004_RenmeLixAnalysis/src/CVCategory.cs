/*
 * Labels components of an analysis by matching each component's Category string against this
 * category's stored name, gathering matches from the owning analysis each time they are asked for.
 * Filter is the shared matcher for assumptions, attributes, indicators and dependents, while
 * charts and alerts run their own comparisons. Nothing is cached, so each call walks the analysis
 * collections again. A default formula condition is kept with a flag saying whether it was
 * explicitly set, and UpdateComponentsFormulaCondition applies per-bit switches to matching
 * attributes and indicators, raising a change event for each one altered.
 */
using System;
using System.Collections.Generic;
using System.Collections;

namespace RenmeLix.Analysis
{
    /// <summary>
    /// Functions as a way to label a component. While a component is directly associated with an analysis,
    /// it is only loosely linked to a category. The category of a component gives it associations with
    /// other components that use the same category
    /// </summary>
    internal class CVCategory : ICVCategory
    {

        public Guid ID { get { return _ID; } set { _ID = value; } }
        Guid _ID;

        private string _Name;
        private int _Index;

        public string Name 
        {
            get
            {
                //for backwards compatibility. not sure why the blank category is named General in some cases.
                if (_Name == "") return "General";
                return _Name; 
            }
            set
            {
                // Longer names are cut to their first 50 characters, and a null value throws here
                // because Length is read. The setter also reaches Analysis, so the analysis must
                // be assigned before any name is set.
                if (value.Length > 50) value = value.Substring(0, 50);
                _Name = value;
                Analysis.Dirty = true;
            }
                
        }

        public int Index
        {
            get {return _Index;}
            set { _Index = value; }
        }

        public ecv_ComponentType ComponentType
        {
            get
            {
                return ecv_ComponentType.Category;
            }
        }

        public string Description
        {
            get { return _Description; }
            set { _Description = value; }
        }

        public CVDependencyList Dependents
        {
            get
            {
                // A new list is built on every read from all analysis elements that pass Filter,
                // so repeated reads reflect the current analysis.
                CVDependencyList DependencyList = new CVDependencyList();
                DependencyList.AddComponents(Filter(Analysis.GetAllElements()), null);
                return DependencyList;
            }
        }

        public CVDependencyList Precedents
        {
            get
            {
                // Precedents is always an empty new list.
                return new CVDependencyList();
            }
        }

        private string _Description = "";

        public CVCategory(ICVAnalysis analysis)
        {
            _Analysis = analysis;

            // A new category starts with AlwaysExecute as its default, but the flag stays false
            // until a default is explicitly assigned.
            _fmlaConditions = ecv_FormulaExecutionCondition.AlwaysExecute;
            _setFmlaCondtions = false;
        }

        /// <summary>
        /// Chaining to the other constructor assigns _Analysis first, which the Name setter needs
        /// for Analysis.Dirty; each category made this way also gets a fresh Guid.
        /// </summary>
        internal CVCategory(ICVAnalysis analysis, string Name, int Index) : this(analysis)
        {
            this.Name = Name;
            this.ID = Guid.NewGuid();
            this.Index = Index;
        }

        ~CVCategory()
        {
        }

        public ICollection GetAssumptions()
        {
            return Filter(Analysis.Assumptions);
        }

        public ICollection GetAttributes(ICVLayer Layer)
        {
            return Filter(Layer.Attributes);
        }

        /// <summary>
        /// A chart is returned only when every one of its items has an element in this category. A
        /// chart with no items is also returned, because CategoryMatch starts as true and nothing
        /// clears it.
        /// </summary>
        public ICollection GetCharts()
        {
            ArrayList Properties = new ArrayList();
            bool CategoryMatch = false;
            foreach (ICVChart Chart in Analysis.Charts)
            {
                CategoryMatch = true;
                foreach (ICVChartItem ChartItem in Chart.Items)
                {
                    if (ChartItem.Element.Category != _Name)
                    {
                        CategoryMatch = false;
                    }
                }
                if (CategoryMatch) Properties.Add(Chart);
            }
            return Properties;
        }

        public ICollection GetIndicators()
        {
            return Filter(Analysis.Indicators);
        }

        public ICollection GetAlerts()
        {
            ArrayList Alerts = new ArrayList();
            foreach (ICVAlert Item in Analysis.Alerts)
            {
                // An alert belongs to the category that its linked element has.
                if (Item.LinkElement.Category == _Name)
                {
                    Alerts.Add(Item);
                }
            }
            return Alerts;
        }

        public ICVAnalysis Analysis
        {
            get { return _Analysis; }
            set { _Analysis = value; }
        }
        private ICVAnalysis _Analysis;

        /// <summary>
        /// Compares against the raw _Name, not Name, so a blank category reports "General" but
        /// matches only elements whose Category is "". Every entry must cast to ICVElement,
        /// otherwise the foreach throws.
        /// </summary>
        public ICollection Filter(ICollection Elements)
        {
            ArrayList e = new ArrayList();
            foreach (ICVElement item in Elements)
            {
                if (item.Category == _Name)
                {
                    e.Add(item);
                }
            }
            return e;
        }

        public string FullName
        {
            // Built from Name, so a blank category gives "Category:General".
            get { return "Category:" + Name; }
        }



        // The formula conditions for this category - i.e., the defaults to be set
        // on a component in the category when the component is created. Most will
        // have AlwaysCalculate.
        public ecv_FormulaExecutionCondition DefinedFormulaConditions
        {
            get
            {
                return _fmlaConditions;
            }

            set
            {
                _fmlaConditions = value;
                // Assigning a value marks the defaults as defined. Clearing the flag later through
                // FormulaConditionsDefined or SetFormulaConditionsDefined leaves the stored value
                // unchanged.
                _setFmlaCondtions = true;
            }
        }
        private ecv_FormulaExecutionCondition _fmlaConditions;

        public bool FormulaConditionsDefined
        {
            get
            {
                return _setFmlaCondtions;
            }

            set
            {
                _setFmlaCondtions = value;
            }
        }
        private bool _setFmlaCondtions;


        public void UpdateComponentsFormulaCondition(ecv_FormulaExecutionCondition[] conditions, bool[] switches)
        {
            // Each switch pairs with the condition at the same index. If the lengths differ, the
            // method returns without touching anything.
            if (conditions.Length != switches.Length)
                return;

            ecv_FormulaExecutionCondition currentCondition;
            ecv_FormulaExecutionCondition condition;

            // Go through the attributes and update their conditions if they are not supposed to be enforced
            ICollection attributes = Filter(_Analysis.Attributes);
            foreach (ICVAttribute att in attributes)
            {
                currentCondition = att.FormulaConditions;

                // A true switch ORs that condition's bits in and a false one clears them, applied
                // in order so later entries win on shared bits. Example: current 0101, conditions
                // {0010, 0100}, switches {true, false} gives 0111, then 0011.
                for (int i = 0; i < conditions.Length; i++)
                {
                    condition = conditions[i];
                    if (switches[i])
                    {
                        att.FormulaConditions |= condition;
                    }
                    else
                    {
                        att.FormulaConditions &= ~condition;
                    }
                }

                // The event fires only when the final value differs from the snapshot, so bits set
                // and then cleared in the same pass raise nothing.
                if (currentCondition != att.FormulaConditions)
                {
                    _Analysis.RaiseComponentChanged(new ComponentEventArgs(att));
                }
            }

            // Go through the indicators and update their conditions if they are not supposed to be enforced
            ICollection indicators = GetIndicators();
            // Indicators are selected through GetIndicators, which uses the same Filter on
            // Analysis.Indicators.
            foreach (ICVIndicator ind in indicators)
            {
                currentCondition = ind.FormulaConditions;

                for (int i = 0; i < conditions.Length; i++)
                {
                    condition = conditions[i];
                    if (switches[i])
                    {
                        ind.FormulaConditions |= condition;
                    }
                    else
                    {
                        ind.FormulaConditions &= ~condition;
                    }
                }

                if (currentCondition != ind.FormulaConditions)
                {
                    _Analysis.RaiseComponentChanged(new ComponentEventArgs(ind));
                }
            }
        }

        public void SetFormulaConditionsDefined(bool defined)
        {
            // Changes only the flag; the stored default condition is kept.
            _setFmlaCondtions = defined;
        }
    }
}
