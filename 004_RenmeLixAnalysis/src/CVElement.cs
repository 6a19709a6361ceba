/*
 * Defines the shared base for analysis elements of three kinds: assumptions, attributes and
 * indicators. Each element keeps its name, type, category, description, units and one value per
 * scenario, and writes most edits through private setters that also mark the owning analysis as
 * dirty. The element finds its linked elements through the analysis, either direct links only or
 * the full chain from the scheduler. When a formula fails, it builds a readable error message and
 * shows it in a dialog whose answer tells the caller whether to abort, retry or ignore.
 */
using System;

using ESRI.ArcGIS.Geodatabase;

using RenmeLix.Utility;
using RenmeLix.BasicUI;
using MessageBox = RenmeLix.BasicUI.MessageBox;
using ProgressBar = RenmeLix.BasicUI.ProgressBar;
using MessageBoxButtons = RenmeLix.BasicUI.MessageBoxButtons;
using MessageBoxIcon = RenmeLix.BasicUI.MessageBoxIcon;
using System.Collections;
using System.Windows.Forms;
using System.Runtime.InteropServices;
using System.Globalization;

namespace RenmeLix.Analysis
{
	/// <summary>
	/// Base class for analysis elements.
	/// </summary>
    abstract class CVElement : ICVElement, ICVAnalysisComponent
    {
        #region member variables
        /// <summary>
        /// Generated only by the full constructor; the one-argument constructor leaves it as
        /// Guid.Empty until ID is set.
        /// </summary>
        protected Guid _ID;
        /// <summary>
        /// There is no public setter, so the type can only be given through the full constructor.
        /// </summary>
        protected ecv_ComponentType _Type;
        protected string _Name;
        protected Guid _CategoryID;
        protected string _Description;
        protected string _Units;
        /// <summary>
        /// Most property setters read this through Analysis to mark the analysis dirty, so it must
        /// be set before any of them runs.
        /// </summary>
        protected ICVAnalysis _Analysis = null;
        /// <summary>
        /// Holds one value per scenario and is indexed by the scenario object.
        /// </summary>
        protected CVValueHelper _Values = new CVValueHelper();
        #endregion

        #region Properties

        public Guid ID
        {
            get { return _ID; }
            // Routes through the private setter, which does not mark the analysis dirty, unlike
            // Description, Units and Category.
            set { PID = value; }
        }

        private Guid PID
        {
            set { _ID = value; }
        }

        public ecv_ComponentType ComponentType
        {
            get { return this.Type; }
        }

        public ecv_ComponentType Type
        {
            get { return _Type; }
        }

        private ecv_ComponentType PType
        {
            set { _Type = value; }
        }

        public string Name
        {
            get { return _Name; }
            set { PName = value; }
        }

        private string PName
        {
            set 
            {
                // Names are cut to their first 50 characters, so a 60-character name keeps 50. The
                // value must not be null, because its Length is read.
                if (value.Length > 50)
                    value = value.Substring(0, 50);
                _Name = value; 
            }
        }

        public string Category
        {
            // The stored ID is cast to object so the collection is indexed by ID rather than by
            // the name indexer the setter uses.
            get { return this.Analysis.Categories[(object)this._CategoryID].Name; }
            set
            {
                ICVCategoryCollection categories = this.Analysis.Categories;
                // An empty string maps to the collection's own name for the empty category, so an
                // element is never left without a category.
                if (value == "")
                    value = this.Analysis.Categories.EmptyName;

                // NewCategory returns the name under which the category was created, and the
                // lookup below uses that name rather than the one passed in.
                if (!categories.Contains(value))
                    value = categories.NewCategory(value);
                // Only the ID is stored; Category is read back through the collection, so renaming
                // a category changes what this property returns.
                PCategoryID = categories[value].ID;
            }
        }

        private Guid PCategoryID
        {
            set
            {
                _CategoryID = value;
                this.Analysis.Dirty = true;
            }
        }

        public Guid CategoryID
        {
            get { return _CategoryID; }
            set { PCategoryID = value; }
        }

        public string Description
        {
            get { return _Description; }
            set { PDescription = value; }
        }

        private string PDescription
        {
            set 
            {
                _Description = value; 
                this.Analysis.Dirty = true;
            }
        }

        public string Units
        {
            get { return _Units; }
            set { PUnits = value; }
        }

        private string PUnits
        {
            set 
            {
                _Units = value; 
                this.Analysis.Dirty = true;
            }
        }

		#endregion

		#region methods
		
		public CVElement(ICVAnalysis analysis) 
		{
			_Analysis = analysis;
		}
		
		/// <summary>
		/// Chaining to this(analysis) stores the analysis first, which the dirty-marking setters
		/// and the Category setter below need.
		/// </summary>
		protected CVElement(ICVAnalysis analysis, string Name, ecv_ComponentType Type, string Category, string Description, string Units) : this (analysis)
		{
			PName = Name;
            PType = Type;
			PDescription = Description;
            PUnits = Units;
            // Uses the public Category setter, so a category that does not exist yet is created as
            // a side effect of building the element.
            this.Category = Category;
			PID = System.Guid.NewGuid();			
		}

        public virtual ecv_UpdateResult Update(ICVScenario Scenario)
        {
            // The base default reports success without doing anything; subclasses override it to
            // recompute their values.
            return ecv_UpdateResult.Succeeded;
        }

        public virtual ecv_UpdateResult IncrementalUpdate(ICVScenario Scenario, CVRowChanges modifiedRow)
        {
            // The base default reports failure, so an element only supports incremental updates
            // when a subclass overrides this.
            return ecv_UpdateResult.Failed;
        }

        public CVDependencyList GetLinked(ecv_LinkType Direction, ICollection scenarios, ecv_ComponentType FilterType)
        {
            return GetLinked(Direction, scenarios, FilterType, false);
        }

        public CVDependencyList GetLinked(ecv_LinkType Direction, ICollection scenarios)
        {
            return GetLinked(Direction, scenarios, ecv_ComponentType.All, false);
        }

        /// <summary>
        /// OnlyNeighbors chooses between direct links from Analysis.Links and the whole transitive
        /// chain from the scheduler. The scheduler's chain contains this element itself, so it is
        /// removed each time. The result is always a new list, filtered by component type unless
        /// FilterType is All.
        /// </summary>
        public CVDependencyList GetLinked(ecv_LinkType Direction, ICollection scenarios, ecv_ComponentType FilterType, bool OnlyNeighbors)
        {
            // first get the linked components  
            CVDependencyList UnfilteredLinked = null;
            switch (Direction)
            {
                case ecv_LinkType.Precedents:
                    if (OnlyNeighbors)
                    {
                        UnfilteredLinked = this.Analysis.Links.GetLinkedElements(this, scenarios, ecv_LinkType.Precedents);
                    }
                    else
                    {
                        // TraceElement walks precedents; the element's own entry is removed so
                        // callers see only other components.
                        UnfilteredLinked = this.Analysis.Scheduler.TraceElement(this, scenarios);
                        UnfilteredLinked.RemoveComponent(this, null);
                    }
                    break;
                case ecv_LinkType.Dependents:
                    if (OnlyNeighbors)
                    {
                        UnfilteredLinked = this.Analysis.Links.GetLinkedElements(this, scenarios, ecv_LinkType.Dependents);
                    }
                    else
                    {
                        UnfilteredLinked = this.Analysis.Scheduler.ScheduleElement(this, scenarios);
                        UnfilteredLinked.RemoveComponent(this, null);
                    }
                    break;
                case ecv_LinkType.All:
                    if (OnlyNeighbors)
                    {
                        UnfilteredLinked = this.Analysis.Links.GetLinkedElements(this, scenarios, ecv_LinkType.All);
                    }
                    else
                    {
                        UnfilteredLinked = this.Analysis.Scheduler.TraceElement(this, scenarios);
                        UnfilteredLinked.RemoveComponent(this, null);

                        // For All, the dependents from ScheduleElement are appended to the
                        // precedents. They again contain this element, so the removal is repeated
                        // after AddRange.
                        UnfilteredLinked.AddRange(this.Analysis.Scheduler.ScheduleElement(this, scenarios));
                        UnfilteredLinked.RemoveComponent(this, null);
                    }
                    break;
            }

            CVDependencyList FilteredLinked = new CVDependencyList();

            if (FilterType == ecv_ComponentType.All)
            {
                FilteredLinked.AddRange(UnfilteredLinked);
            }
            else
            {
                // Keeps only the dependencies whose component type matches exactly; for example,
                // filtering on Indicator drops every assumption and attribute.
                foreach (CVDependency dependency in UnfilteredLinked)
                {
                    if (dependency.Component.ComponentType == FilterType)
                        FilteredLinked.Add(dependency);
                }
            }
            return FilteredLinked;
        }

        public override string ToString()
        {
            string strType = this._Type.ToString();
            // Produces text such as "(Indicator) Cost" from the enum name and the possibly
            // truncated name.
            return "(" + strType + ") " + this.Name;
        }

        #endregion

        protected ecv_FormulaErrorStatus ReportFormulaError(Exception ex)
        {
            return ReportFormulaError(ex, false);
        }

        /// <summary>
        /// Logs the exception, then builds the message in three steps: a lead sentence, an optional
        /// layer suffix, and a detail chosen by exception type. With bShowOptions the user picks
        /// the returned status. Without it, only an OK box is shown and Ignore is always returned.
        /// </summary>
        protected ecv_FormulaErrorStatus ReportFormulaError(System.Exception ex, bool bShowOptions)
        {
            string strError = null;
            string componentType = null;

            LogFile.LogError(ex);

            // determine the component type for reporting
            switch (this._Type)
            {
                case ecv_ComponentType.Assumption:
                    componentType = CVResourceLoader.LoadString("str_assumption");
                    break;
                case ecv_ComponentType.Attribute:
                    componentType = CVResourceLoader.LoadString("str_attribute");
                    break;
                case ecv_ComponentType.Indicator:
                    componentType = CVResourceLoader.LoadString("str_indicator");
                    break;
            }

            strError = "Formula execution failed for the " + componentType + " '" + Name + "'";

            if (this._Type == ecv_ComponentType.Attribute)
            {
                // For an attribute, the layer name is appended, for example "Formula execution
                // failed for the Attribute 'Cost' in layer 'Parcels'". The Attribute type is
                // assumed to implement ICVAttribute.
                // not all attributes have host layers
                try
                {
                    // The cast or the layer lookup can throw for attributes without a host layer;
                    // the exception is swallowed so the message simply has no layer part.
                    strError = strError + " in layer '" + ((ICVAttribute)this).Layer.Name + "'";
                }
                catch (Exception)
                {
                }
            }

            // The more specific formula exception subclasses are tested before the general branch,
            // so each gets its own closing advice.
            if (ex is CVFormulaException)
            {
                // handle a formula exception error
                if (ex is CVFormulaComponentMissingException)
                {
                    // for a missing component we inform the user that the component is missing
                    strError = strError + " because a required analysis component is missing:";
                    strError = strError + Environment.NewLine + Environment.NewLine + "\t" + ex.Message + "." + Environment.NewLine + Environment.NewLine;
                    strError = strError + "You must add this component to your analysis before this formula can execute.";
                }
                else if (ex is CVFormulaNoHostLayerException)
                {
                    strError = strError + ":" + Environment.NewLine + Environment.NewLine + "\t" + ex.Message + Environment.NewLine + Environment.NewLine;                    
                    strError = strError + "You must fix this formula before the element can update";
                }
                else
                {
                    strError = strError + ":" + Environment.NewLine + Environment.NewLine + "\t" + ex.Message + Environment.NewLine + Environment.NewLine;
                    strError = strError + "You must fix this formula before the component can update";
                }
            }
            else if (ex is AnalysisException)
            {
                // Both prefix checks ignore case: the first through the ignoreCase flag with
                // invariant culture, the second by lowering the message.
                if (ex.Message.StartsWith("faulty formula", true, System.Globalization.CultureInfo.InvariantCulture))
                {
                    strError = strError + " because the formula is invalid.  You must correct the formula before this component can update.";
                }
                else if (ex.Message.ToLower().StartsWith("invalid layer"))
                {
                    strError += " because the host layer is not valid.";
                }
                else
                {
                    // for other analysis exceptions we just report the exception from the inner formula tokenize, parse or execute code
                    strError = strError + ":" + Environment.NewLine + Environment.NewLine + "\t" + ex.Message;
                }
            }
            else if(ex is COMException)
            {
                COMException comex = (COMException)ex;
                //since the user is not shown the assignment code, attempt to be gentle here.
                if(comex.ErrorCode == -2147217395)// hex code 0x8004100D
                {
                    strError += " because the value returned by the formula is incompatible with the attribute's data type.";
                    strError = strError  + Environment.NewLine + Environment.NewLine + "You must correct the problem before this component's formula can execute.";
                }
                else
                    strError = strError + ":" + Environment.NewLine + Environment.NewLine + "\t" + comex.Message + Environment.NewLine + "\t" + comex.StackTrace;
            }
            else
            {
                strError = strError + ":" + Environment.NewLine + Environment.NewLine + "\t" + ex.Message;
            }

            if (bShowOptions)
            {
                RenmeLix.BasicUI.MessageBox box = new RenmeLix.BasicUI.MessageBox();
                box.Message = strError;
                box.Text = "Formula Execution Error";
                // Each button carries the integer value of an ecv_FormulaErrorStatus member, so
                // the number Display returns can be cast straight back to the enum.
                box.AddButton("Abort", (int)ecv_FormulaErrorStatus.Abort, true);
                box.AddButton("Retry", (int)ecv_FormulaErrorStatus.Retry);
                box.AddButton("Ignore", (int)ecv_FormulaErrorStatus.Ignore, false, true);
                box.AddButton("Ignore All", (int)ecv_FormulaErrorStatus.IgnoreAll);
                box.Image = RenmeLix.BasicUI.MessageBox.Images.Exclamation;
                box.ForceWidth = 400;
                box.LeftAlign = true;

                // The dialog is owned by the application's main window, and the call returns once
                // the user presses a button.
                return (ecv_FormulaErrorStatus)box.Display(this.Analysis.Application.FormsManager.AppWindow);
            }
            else
            {
                RenmeLix.BasicUI.MessageBox.Show(this.Analysis.Application.FormsManager.AppWindow, strError, "Formula Execution Error", MessageBoxButtons.OK, MessageBoxIcon.Exclamation, MessageBoxDefaultButton.Button1, (string)null, 400, true);
                // With no choice offered, the caller is told to ignore the error and carry on.
                return ecv_FormulaErrorStatus.Ignore;
            }
        }

        /// <summary>
        /// Virtual, so subclasses can compute or fetch values differently; the public GetValue
        /// always calls through here.
        /// </summary>
        protected virtual ICVValue MyGetValue(ICVScenario Scenario)
        {
            return this._Values[Scenario];
        }

        protected virtual void MySetValue(ICVScenario Scenario, ICVValue Value)
        {
            // Storing null still marks the analysis dirty, but it raises no value-changed event;
            // only non-null values notify listeners.
            _Values[Scenario] = Value;
            this.Analysis.Dirty = true;

            if (Value != null)
                this.Analysis.RaiseElementValueChanged(this, Scenario);
        }

        #region ICVElement Members
        ~CVElement()
        {
        }

        public CVDependencyList Dependents
        {
            // Passes null scenarios and OnlyNeighbors true, so only directly linked dependents are
            // returned, with no filtering.
            get { return this.GetLinked(ecv_LinkType.Dependents, null, ecv_ComponentType.All, true); }
        }

        public CVDependencyList Precedents
        {
            // Mirrors Dependents: direct precedents only, with null scenarios.
            get { return this.GetLinked(ecv_LinkType.Precedents, null, ecv_ComponentType.All, true); }
        }

        public ICVValue GetValue(ICVScenario Scenario)
        {
            return this.MyGetValue(Scenario);
        }

        public void SetValue(ICVScenario Scenario, ICVValue Value)
        {
            this.MySetValue(Scenario, Value);
        }

        #endregion

        #region ICVAnalysisComponent Members

        public ICVAnalysis Analysis
        {
            get { return _Analysis; }
            set { _Analysis = value; }
        }

        /// <summary>
        /// Gives a type-qualified name such as "Assumption:Rate", or "Attribute:Parcels:Cost" when
        /// the attribute's host layer resolves. It returns null for any type other than the three
        /// handled.
        /// </summary>
        public string FullName
        {
            get
            {
                switch (this.Type)
                {
                    case ecv_ComponentType.Assumption:
                        return "Assumption:" + this.Name;
                    case ecv_ComponentType.Attribute:
                        string attributeName;
                        // not all attributes have host layers
                        try
                        {
                            attributeName = "Attribute:" + ((ICVAttribute)this).Layer.Name + ":" + this.Name;
                        }
                        catch (Exception)
                        {
                            attributeName = "Attribute:" + this.Name;
                        }
                        return attributeName;
                    case ecv_ComponentType.Indicator:
                        return "Indicator:" + this.Name;
                    default:
                        return null;
                }
                
            }
        }

        #endregion
    }
}
