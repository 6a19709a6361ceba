using ActiproSoftware.Wizard;
using RenmeLix.Analysis;
using RenmeLix.BasicUI;
using RenmeLix.Utility;
using System;
using System.Collections;
using System.Collections.Generic;
using System.Windows.Forms;

namespace RenmeLix.Suitability
{
    public partial class SuitabilityWizard : Form
    {
        #region Suitability_Wizard_Methods

        /// <summary>
        /// Sets the Tag of only the RadioButtons in the array to the resource string keyed by
        /// prefix plus control name. Other control types are skipped.
        /// </summary>
        void LoadControlTags(string sPrefix, Control[] controlarray)
        {
            for (int i = 0; i <= controlarray.GetUpperBound(0); i++)
            {
                if (controlarray[i] is RadioButton)
                {
                    controlarray[i].Tag = SResourceLoader.LoadString(sPrefix + controlarray[i].Name);
                }
            }
        }
        /// <summary>
        /// Sets each control's caption to the resource string keyed by prefix plus the control's
        /// Name, so a renamed control needs a matching resource key.
        /// </summary>
        void LoadControlText(string sPrefix, Control[] ControlArray)
        {
            for (int i = 0; i <= ControlArray.GetUpperBound(0); i++)
            {
                if (ControlArray[i] is CheckBox)
                {
                    ((CheckBox)ControlArray[i]).Text = SResourceLoader.LoadString(sPrefix + ((CheckBox)ControlArray[i]).Name);
                }
                else if (ControlArray[i] is Label)
                {
                    ((Label)ControlArray[i]).Text = SResourceLoader.LoadString(sPrefix + ((Label)ControlArray[i]).Name);
                }
                else if (ControlArray[i] is GroupBox)
                {
                    ((GroupBox)ControlArray[i]).Text = SResourceLoader.LoadString(sPrefix + ((GroupBox)ControlArray[i]).Name);
                }
                else if (ControlArray[i] is RadioButton)
                {
                    ((RadioButton)ControlArray[i]).Text = SResourceLoader.LoadString(sPrefix + ((RadioButton)ControlArray[i]).Name);
                }
                else
                {
                    // Any control type not handled above still gets its Text through the base
                    // Control property.
                    ControlArray[i].Text = SResourceLoader.LoadString(sPrefix + ControlArray[i].Name);
                }
            }
        }

        /// <summary>
        /// Opens a help topic by numeric id. The overload below opens it by page name.
        /// </summary>
        void OnHelp(int iTopic)
        {
            CVHtmlHelper.DisplayTopic(iTopic);
        }
        /// <summary>
        /// Open an HTML help topic based on name
        /// </summary>
        /// <param name="sPage">Page name</param>
        void OnHelp(string sPage)
        {
            CVHtmlHelper.DisplayTopic(sPage);
        }

        /// <summary>
        /// Restores with no layer name, so the alert is looked up by the bare element name.
        /// </summary>
        void RestoreAlert(string sElemName, ecv_ComponentType ElemType, ICVElement theLinkElement)
        {
            RestoreAlert(sElemName, ElemType, theLinkElement, "");
        }
        /// <summary>
        /// Puts a stored alert back into the analysis and links it to the new element. The key must
        /// be built exactly as StoreAlert built it, or the lookup misses.
        /// </summary>
        void RestoreAlert(string sElemName, ecv_ComponentType ElemType, ICVElement theLinkElement, string sLayerName)
        {
            // Attribute alerts are keyed as "Layer:Name" because the same attribute name can exist
            // on several layers. For example, layer "Parcels" and attribute "Slope" give
            // "Parcels:Slope".
            if (ElemType == ecv_ComponentType.Attribute && sLayerName != "")
            {
                sElemName = sLayerName + ":" + sElemName;
            }
            // If nothing was stored under this key, no alert is restored and nothing is raised.
            if (_htSAlerts.ContainsKey(sElemName))
            {
                ((ICVAlert)_htSAlerts[sElemName]).LinkElement = theLinkElement;
                // The alert is added to the collection before the added event is raised, so
                // listeners find it already in Analysis.Alerts.
                ComponentEventArgs e = new ComponentEventArgs((ICVAnalysisComponent)((ICVAlert)_htSAlerts[sElemName]));
                Analysis.Alerts.Add((ICVAnalysisComponent)((ICVAlert)_htSAlerts[sElemName]));
                Analysis.RaiseComponentAdded(e);
            }
        }
        /// <summary>
        /// From a given string, find it's index (if it has one) and generate the next unique index name
        /// where the user is adding a new named item but gave a existing name
        /// </summary>
        string ReturnNextIndexName(string sName)
        {
            // Builds a new name by bumping a trailing number: "Factor2" becomes "Factor3", and
            // "Factor" becomes "Factor1". An empty or all-space name throws.
            bool bFound = false;
            int j;
            string sSpaces = "";
            sName = sName.Trim(' ');
            string sID = sName;   ///...store the original index name incase we need it later

            j = sID.Length;
            bFound = true;
            if (sID != "")
            {
                // Drops characters from the front until what is left is an integer. If nothing is
                // left, the name has no numeric suffix.
                while (IsAnInteger(sID) == false)
                {       ///...find the ID (if there is one)
                    sID = sID.Substring(sID.Length - (sID.Length - 1));   ///...chop it off
                    if (sID == "")
                    {                     ///... then there was no ID
                        bFound = false;
                        break;
                    }
                }
            }
            else
            {
                // A blank name cannot be given a unique index, so the caller gets an error instead
                // of a result.
                throw new Exception(SResourceLoader.LoadString("err_ReturnNextIndexName"));
            }

            if (bFound == false)
            {       ///...no Id found, create one
                sName = sName + "1";
            }
            else
            {        /// ...go ahead and create the new ID
                // Leading spaces inside the numeric part are counted and written back, so the
                // spacing between the text and the number is kept.
                if (sID.Trim(' ').Length < sID.Length)
                {
                    int n = sID.Length - sID.Trim(' ').Length;  ///... how many skipped spaces?
                    for (j = 1; j <= n; j++)
                    {
                        sSpaces = sSpaces + " ";
                    }
                }
                // Removes the numeric part, then appends the kept spaces and the number plus one.
                // Convert.ToInt32 throws if the suffix is too large for an int.
                sName = sName.Substring(0, sName.Length - sID.Length);
                sName = sName + sSpaces + Convert.ToString(Convert.ToInt32(sID) + 1);
            }
            return sName;
        }
        /// <summary>
        /// Chooses the help page for the current wizard page. On pages not listed here, the
        /// previous _HelpTopic is left unchanged.
        /// </summary>
        void SetHelp()
        {
            if (wzdSuitability.SelectedPage == wzdStart)
            {
                _HelpTopic = @"Suitability_Wizard\Setting_up_suitability_measures.htm";
            }
            else if (wzdSuitability.SelectedPage == wzdFactors_New)
            {
                _HelpTopic = @"Suitability_Wizard\Creating_a_new_suitability_factor.htm";
            }
            else if (wzdSuitability.SelectedPage == wzdFactors_VariableWeighting)
            {
                _HelpTopic = @"Suitability_Wizard\Creating_a_new_suitability_factor.htm";
            }
            else if (wzdSuitability.SelectedPage == wzdFactorSummary)
            {
                _HelpTopic = @"Suitability_Wizard\Setting_up_suitability_factors.htm";
            }
            else if (wzdSuitability.SelectedPage == wzdDeleteSuitability)
            {
                _HelpTopic = @"Suitability_Wizard\Setting_up_suitability_factors.htm";
            }
        }
        /// <summary>
        /// Store the alert linked to the given element
        /// </summary>
        void StoreAlert(string sElemName, ecv_ComponentType ElemType)
        {
            // Stores with no layer name, so the alert is keyed by the bare element name.
            StoreAlert(sElemName, ElemType, "");
        }
        /// <summary>
        /// Finds the first alert linked to an element of this type and name, and saves it in
        /// _htSAlerts so RestoreAlert can put it back later. Only the first match is kept.
        /// </summary>
        void StoreAlert(string sElemName, ecv_ComponentType ElemType, string sLayerName)
        {
            try
            {
                ICVAlert elemAlert;
                IEnumerator e = Analysis.Alerts.GetEnumerator();
                while (e.MoveNext())
                {
                    elemAlert = (ICVAlert)e.Current;
                    if (elemAlert.LinkType == ElemType &&
                        ((ICVAnalysisComponent)(elemAlert.LinkElement)).Name == sElemName)
                    {
                        // The layer prefix is added only after the match, because the alert's
                        // linked element carries the bare name.
                        if (ElemType == ecv_ComponentType.Attribute && sLayerName != "")
                        {
                            sElemName = sLayerName + ":" + sElemName;
                        }
                        // Indexer assignment replaces any alert stored earlier under the same key
                        // instead of throwing.
                        _htSAlerts[sElemName] = elemAlert;
                        break;
                    }
                }
            }
            catch (Exception e)
            {
                // A failure is reported to the user and not rethrown, so the caller carries on
                // without a stored alert.
                CVError.ShowError(this, SResourceLoader.CreateString("err_StoreAlert", new string[] { sElemName }), e);
            }
        }

        /// <summary>
        /// Stores a CVValueCollection that represents all the values of the given assumption in
        /// all scenarios for future reference
        /// </summary>
        /// <param name="assumption">The ICVAssumption that we want to store all the value's of</param>
        private void StoreAssumptionValues(ICVAssumption assumption)
        {
            // Takes a snapshot of the assumption's value in every current scenario, keyed by
            // scenario name. A later store for the same assumption name replaces the earlier one.
            CVValueCollection valueColl = new CVValueCollection();
            foreach (ICVScenario scen in (IEnumerable)Analysis.Scenarios)
            {
                valueColl.Add(scen.Name, assumption.GetValue(scen));
            }
            _assumptionValues[assumption.Name] = valueColl;

        }
        /// <summary>
        /// Restores a CVValueCollection that represents all the values of the given assumption in
        /// all scenarios
        /// </summary>
        /// <param name="assumption">The ICVAssumption that we want to store all the value's of</param>
        private void RestoreAssumptionValues(ICVAssumption assumption)
        {
            CVValueCollection valColl = null;
            // If no snapshot exists for this assumption name, the assumption is left as it is.
            if(_assumptionValues.ContainsKey(assumption.Name))
            {
                valColl = _assumptionValues[assumption.Name];
                ICVScenario curScen;
                foreach (string strScenName in valColl.ScenarioNames)
                {
                    curScen = Analysis.Scenarios[strScenName];
                    // Scenarios removed since the snapshot was taken are skipped. Scenarios added
                    // since then keep their current values.
                    if (curScen != null)
                    {
                        assumption.SetValue(curScen, valColl[strScenName]);
                    }
                }
            }
        }

        /// <summary>
        /// Verify the provided formula. This method also takes into account the context of 
        /// where the formula string is coming from.
        /// </summary>
        bool VerifyFormula(string sFormulaString, string sComponentName, ecv_ComponentType Type, ICVLayer HostLayer)
        {
            // Shows errors to the user (not quiet).
            return VerifyFormula(sFormulaString, sComponentName, Type, HostLayer, false);
        }
        /// <summary>
        /// Verify the provided formula. This method also takes into account the context of 
        /// where the formula string is coming from.
        /// </summary>
        bool VerifyFormula(string sFormulaString, string sComponentName, ecv_ComponentType Type)
        {
            // With no host layer, the attribute-only "__layer" variable is set to null if Type is
            // an attribute.
            return VerifyFormula(sFormulaString, sComponentName, Type, null, false);
        }
        /// <summary>
        /// Verify the provided formula. This method also takes into account the context of 
        /// where the formula string is coming from.
        /// </summary>
        bool VerifyFormula(string sFormulaString, string sComponentName, ecv_ComponentType Type, ICVLayer HostLayer, bool bQuietValidate)
        {
            // Returns true only when parsing and verifying produce no errors and no warnings. A
            // warning alone also makes it fail.
            bool bRet = true;
            int j = 1;
            int iTotal = 0;
            string sDetailMessage = "";
            string sComponentType = null;
            ICVFormulaErrorCollector errColl = null;
            ICVFormula f = null;

            try
            {
                ICVFormulaParser parser = _Analysis.FormulaEngine.CreateFormulaParser();
                errColl = _Analysis.FormulaEngine.CreateErrorCollector();
                f = parser.Parse(sFormulaString);
                if (Type == ecv_ComponentType.Attribute)
                {
                    // Attribute formulas are verified against their host layer through the
                    // "__layer" local variable. This must be set before Verify.
                    f.SetLocalVariable("__layer", HostLayer);
                }
                f.Verify(errColl);

                // The combined count of errors and warnings decides whether a blank line separates
                // the two sections of the message.
                iTotal = errColl.Errors.Count + errColl.Warnings.Count;
                if (errColl.Errors.Count > 0)
                {
                    sDetailMessage = "Triggered Error(s):" + System.Environment.NewLine;
                    foreach (CVFormulaVerifyException error in errColl.Errors)
                    {
                        sDetailMessage = sDetailMessage + "(" + Convert.ToString(j) + ") " + error.Message + System.Environment.NewLine;
                    }
                    if (j < iTotal) { sDetailMessage += System.Environment.NewLine; }
                    j = j + 1;
                }
                j = 1;
                if (errColl.Warnings.Count > 0)
                {
                    sDetailMessage += "Triggered Warning(s):" + System.Environment.NewLine;
                    foreach (CVFormulaVerifyException warning in errColl.Warnings)
                    {
                        sDetailMessage = sDetailMessage + "(" + Convert.ToString(j) + ") " + warning.Message + System.Environment.NewLine;
                    }
                    if (j < iTotal) { sDetailMessage += System.Environment.NewLine; }
                    j = j + 1;
                }

                // A non-empty message is thrown so that verify failures and parse exceptions share
                // one reporting path in the catch block.
                if (sDetailMessage != "")
                {
                    sDetailMessage = System.Environment.NewLine + sDetailMessage;
                    throw new Exception(sDetailMessage);
                }
                return bRet;
            }
            catch (Exception e)
            {
                bRet = false;
                // In quiet mode the failure is returned as false with no dialog.
                if (!bQuietValidate)
                {
                    // Only indicator and attribute types get a caption. Any other type passes a
                    // null component type into the message.
                    if (Type == ecv_ComponentType.Indicator)
                    {
                        sComponentType = "indicator";
                    }
                    else if (Type == ecv_ComponentType.Attribute)
                    {
                        sComponentType = HostLayer.Name + " layer attribute";
                    }
                    CVError.ShowError(this, SResourceLoader.CreateString("err_VerifyFormula", new string[] { sComponentType, sComponentName }), e);
                }
                else
                {
                    return bRet;
                }
            }
            // Reached only after a failure has been shown to the user.
            return false;
        }
        #endregion
        /// <summary>
        /// Column order of the delete list. The values are used as column indexes.
        /// </summary>
        private enum DeleteHeader
        {
            Name,
            Type,
            Category
        };

        /// <summary>
        /// Column order of the factor field list. The values are used as column indexes.
        /// </summary>
        private enum FieldHeaders
        {
            Name,
            Formula,
            TargetLayer,
            Weighted,
            Required
        };
    }

    /// <summary>
    /// class used to tag ICVElements added in the new/variable suitability factor lists
    /// </summary>
    class FactorElement
    {

        /// <summary>
        /// The ICVElement this tag wraps.
        /// </summary>
        ICVElement _element;          //...represents the ICVElement (combination of ICVAttribute and ICVFormulaComponent) object added to the factor list
        bool _elementEdited;   //...flag for whether or not this element has been edited...affects rules used below
        string _factorName;     //...the intended name of the factor the element belongs to

        /// <summary>
        /// New elements start out marked as edited and with no factor name.
        /// </summary>
        public FactorElement(ICVElement element)
        {
            _element = element;
            _elementEdited = true;
            _factorName = "";
        }
        /// <summary>
        /// Same as above, but the caller sets the edited flag.
        /// </summary>
        public FactorElement(ICVElement element, bool edited)
            : this(element)
        {
            _elementEdited = edited;
        }
        /// <summary>
        /// Same as above, but also sets the name of the factor the element belongs to.
        /// </summary>
        public FactorElement(ICVElement element, string factorName, bool edited)
            : this(element, edited)
        {
            _factorName = factorName;
        }
        /// <summary>
        /// Gets the ICVElement object contained within this instance.
        /// </summary>
        public ICVElement Element
        {
            get
            {
                return _element;
            }
        }
        public bool IsEdited
        {
            get
            {
                return _elementEdited;
            }
            set
            {
                _elementEdited = value;
            }
        }
        public string FactorName
        {
            get
            {
                return _factorName;
            }
            set
            {
                _factorName = value;
            }
        }
    }


    /// <summary>
    /// root raw element class...used to keep the root element and raw attribute associated together
    /// </summary>
    class RootRawElements
    {
        /// <summary>
        /// Keeps a factor's root formula element, its top-level raw attribute and the elements
        /// added for variable weighting together in one record.
        /// </summary>
        FactorElement _RawAttribute;     //...top level attribute
        FactorElement _RootElement;      //...root element with rule, option of tied to top level attribute or, other attributes
        List<FactorElement> _rawElements;  //...variable lists only...the elements the the user added that will be tired to the variable weight

        /// <summary>
        /// Wraps both objects in new FactorElements, each marked as edited.
        /// </summary>
        public RootRawElements(ICVFormulaElement elRoot, ICVAttribute attrRaw)
            : this(new FactorElement(elRoot), new FactorElement(attrRaw))
        {

        }
        public RootRawElements(FactorElement elRoot, FactorElement elRaw)
        {
            _RootElement = elRoot;
            _RawAttribute = elRaw;
            // Starts with an empty, non-null list of raw elements.
            _rawElements = new List<FactorElement>();
        }
        ~RootRawElements()
        {
            RootElement = null;
            _RawAttribute = null;
            _rawElements.Clear();
            _rawElements = null;
        }

        public FactorElement RootElement
        {
            get
            {
                return _RootElement;
            }
            set
            {
                _RootElement = value;
            }
        }

        public FactorElement RawAttribute
        {
            get
            {
                return _RawAttribute;
            }
            set
            {
                _RawAttribute = value;
            }
        }

        public List<FactorElement> RawElements
        {
            get
            {
                return _rawElements;
            }
            set
            {
                _rawElements = value;
            }
        }
        
    }

    /// <summary>
    /// object to store needed information about factor listviewitems in the final factor overview page
    /// </summary>
    class FactorSummaryTag
    {
        string _Name;                                 //...Name of the suitability factor
        ICVAttribute _Attribute;                       //...the top-level attribute of this factor
        ICVAttribute _TargetField;                     //...the actual target field (if an overlap or grid attribute, it is the actual classifier attribute)
        ICVLayer _TargetLayer;                         //...the actual target layer (if an overlap or grid attribute, it is Zones)
        string _WhereClause;                          //...where clause tag as defined in the factor page
        string _Rule;                                 //...higher better, lower better tag as defined in the factor page
        string _FormulaType;                          //...the tag of the formula type used with this suitability factor
        string _MaxDistance;                          //...the tag of the max distance used with a proximity distance factor
        string _RequiredOperator;                     //...the tag of the operator used with a required factor
        string _RequiredInput;                        //...the tag of the input (points or streams) used with a required factor
        string _ProximityType;                        //...whether the proximity factor is "in" or "within" the set distance
        bool _isRequired;                             //...whether this factor is a required factor or not
        bool _hasYesNo;                               //...whether this factor has an associated yes/no assumption
        bool _bLocatedRule;                           //...if the rule has been located in the factor on OK/Next
        bool _bValidatedData;                         //...if the data hyperlinks were visited, this will remain true
        bool _bValidatedTag;                          //...a flag to indicate if the current tag is valid...if this isn't valid a red x will be placed on the prompt
        bool _isWeighted;                             //...whether this is a weighted factor or not
        bool _isEdited;                               //...whether or not this factor was just edited or not
        bool _loadedStored;                           //...flag to denote whether or not we have loaded the stored info for the hyperlinked data associated with this factor
        string _yesNoAssumptionName;                 //... Used to gather the proper choice result in the formula generation phase

        /// <summary>
        /// A new tag starts as edited, weighted, validated and not required, with an empty formula
        /// type and no yes/no assumption. The string fields not set here start as null.
        /// </summary>
        public FactorSummaryTag(string sName, string sWhereClause, string sRule,
                ICVLayer targetCVLayer, ICVAttribute targetCVAttribute)
        {
            this.Name = sName;
            this.Attribute = null;
            this.WhereClause = sWhereClause;
            this.Rule = sRule;
            this.TargetLayer = targetCVLayer;
            this.TargetField = targetCVAttribute;
            this.FormulaType = "";
            _bLocatedRule = false;
            this.ValidatedData = true;
            this.ValidatedTag = true;
            _isEdited = true;
            _isWeighted = true;
            _hasYesNo = false;
            _isRequired = false;
            _loadedStored = false;
            _yesNoAssumptionName = "";
        }
        ~FactorSummaryTag()
        {
            this.TargetLayer = null;
            this.TargetField = null;
        }
        public string Name
        {
            get
            {
                return _Name;
            }
            set
            {
                _Name = value;
            }
        }
        public ICVAttribute Attribute
        {
            get
            {
                return _Attribute;
            }
            set
            {
                _Attribute = value;
            }
        }
        public bool LocatedRule
        {
            get
            {
                return _bLocatedRule;
            }
            set
            {
                _bLocatedRule = value;
            }
        }
        public string FormulaType
        {
            get
            {
                return _FormulaType;
            }
            set
            {
                _FormulaType = value;
            }
        }
        public string ProximityType
        {
            get
            {
                return _ProximityType;
            }
            set
            {
                _ProximityType = value;
            }
        }
        public string MaxDistance
        {
            get
            {
                return _MaxDistance;
            }
            set
            {
                _MaxDistance = value;
            }
        }
        public string RequiredOperator
        {
            get
            {
                return _RequiredOperator;
            }
            set
            {
                _RequiredOperator = value;
            }
        }
        public string RequiredInput
        {
            get
            {
                return _RequiredInput;
            }
            set
            {
                _RequiredInput = value;
            }
        }
        public bool IsRequired
        {
            get
            {
                return _isRequired;
            }
            set
            {
                _isRequired = value;
            }
        }

        public bool HasYesNoAssumption
        { 
            get
            { 
                return _hasYesNo; 
            } 
            set 
            { 
                _hasYesNo = value;
            } 
        }

        public string YesNoAssumptionName
        { 
            get 
            { return _yesNoAssumptionName; } 
            set 
            { _yesNoAssumptionName = value; } 
        }

        public string WhereClause
        {
            get
            {
                return _WhereClause;
            }
            set
            {
                _WhereClause = value;
            }
        }
        public string Rule
        {
            get
            {
                return _Rule;
            }
            set
            {
                _Rule = value;
            }
        }
        public bool ValidatedData
        {
            get
            {
                return _bValidatedData;
            }
            set
            {
                _bValidatedData = value;
            }
        }
        public bool ValidatedTag
        {
            get
            {
                return _bValidatedTag;
            }
            set
            {
                _bValidatedTag = value;
            }
        }

        public ICVLayer TargetLayer
        {
            get
            {
                return _TargetLayer;
            }
            set
            {
                _TargetLayer = value;
            }
        }
        public ICVAttribute TargetField
        {
            get
            {
                return _TargetField;
            }
            set
            {
                _TargetField = value;
            }
        }

        public bool IsEdited
        {
            get
            {
                return _isEdited;
            }
            set
            {
                _isEdited = value;
            }
        }

        public bool IsWeighted
        {
            get
            {
                return _isWeighted;
            }
            set
            {
                _isWeighted = value;
            }
        }
        public bool LoadedStoredInfo
        {
            get
            {
                return _loadedStored;
            }
            set
            {
                _loadedStored = value;
            }
        }

        public override string ToString()
        {
            return this.Name;
        }
        /// <summary>
        /// Two tags are equal when their user-visible settings match. Edit, validation and load
        /// flags, Attribute and YesNoAssumptionName are not compared. Layer and field are compared
        /// by reference.
        /// </summary>
        public override bool Equals(Object obj)
        {
            FactorSummaryTag ftag = obj as FactorSummaryTag;
            if (ftag == null)
                return false;

            // Equals is overridden without GetHashCode, so tags should not be used as hash keys
            // where value equality is expected.
            if (this.Name != ftag.Name)
                return false;
            if (this.Rule != ftag.Rule)
                return false;
            if (this.TargetField != ftag.TargetField)
                return false;
            if (this.TargetLayer != ftag.TargetLayer)
                return false;
            if (this.WhereClause != ftag.WhereClause)
                return false;
            if (this.FormulaType != ftag.FormulaType)
                return false;
            if (this.IsWeighted != ftag.IsWeighted)
                return false;
            if (this.IsRequired != ftag.IsRequired)
                return false;
            if (this.RequiredOperator != ftag.RequiredOperator)
                return false;
            if (this.RequiredInput != ftag.RequiredInput)
                return false;
            if (this.MaxDistance != ftag.MaxDistance)
                return false;
            if (this.ProximityType != ftag.ProximityType)
                return false;
            if (this.HasYesNoAssumption != ftag.HasYesNoAssumption)
                return false;
            return true;
        }
    }

    /// <summary>
    /// Sorter for ListViewItems - Ascending
    /// </summary>
    class ListViewItemSortA : IComparer
    {
        private int col;

        public ListViewItemSortA()
        {
            this.col = 0;
        }
        public ListViewItemSortA(int column)
        {
            this.col = column;
        }
        public int Compare(object x, object y)
        {
            // Null texts sort first.
            return String.Compare(((ListViewItem)x).SubItems[this.col].Text, ((ListViewItem)y).SubItems[this.col].Text);
        }
    }

    /// <summary>
    /// Sorter for ListViewItems - Descending
    /// </summary>
    class ListViewItemSortD : IComparer
    {
        private int col;

        public ListViewItemSortD()
        {
            this.col = 0;
        }
        public ListViewItemSortD(int column)
        {
            this.col = column;
        }
        public int Compare(object x, object y)
        {
            return String.Compare(((ListViewItem)y).SubItems[this.col].Text, ((ListViewItem)x).SubItems[this.col].Text);
        }
    }

    /// <summary>
    /// A very simple subclassed collection that lists all ICVValue's for a given assumption
    /// in all scenarios
    /// </summary>
    class CVValueCollection : Dictionary<string, ICVValue>
    {
        public CVValueCollection() : base()
        {
        }
        public KeyCollection ScenarioNames
        {
            get { return this.Keys; }
        }
        /// <summary>
        /// Unlike the Dictionary indexer, this returns null for an unknown scenario instead of
        /// throwing. It has no setter, so values are added with Add.
        /// </summary>
        public ICVValue this[string scenarioName]
        {
            get 
            {
                if(this.ContainsKey(scenarioName))
                {
                    return base[scenarioName];
                }
                return null;
            }
        }
    }
}
