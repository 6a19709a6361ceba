/*
 * Wraps one layer of an analysis, tying an ArcGIS map layer or standalone table to an ICVDataset
 * whose attributes carry formulas and links. Its identity and display settings go through private
 * setters that mark the owning analysis dirty, so the analysis must be supplied before any of them
 * run. The dataset held in _LayerSource supplies the attributes and source properties;
 * GeometryType and SourceType fall back to locally stored values until those properties are valid.
 * Field alignment, source relinking and the linked default scenario each walk the attributes and
 * report changes back through the analysis.
 */
using System;
using System.Collections.Generic;
using System.Reflection;
using System.Collections;
using ESRI.ArcGIS.Carto;
using ESRI.ArcGIS.Geoprocessing;
using ESRI.ArcGIS.Geodatabase;
using RenmeLix.Utility;
using RenmeLix.BasicUI;

namespace RenmeLix.Analysis
{
    /// <summary>
    /// An analysis component of type Layer; its dependents are its own attributes, and it has no
    /// precedents of its own.
    /// </summary>
    class CVLayer : ICVLayer, ICVAnalysisComponent
    {

        private Guid _ID;
        private string _Name;
        private int _ArcLayerID;
        private string _Description;
        private bool _IsDynamic;
        /// <summary>
        /// Fallback geometry, returned while the source properties are missing or not valid.
        /// </summary>
        private ecv_GeometryType _Geometry;
        /// <summary>
        /// Fallback source type, used under the same condition as _Geometry.
        /// </summary>
        private ecv_DatasetType _SourceType;
        private ICVAnalysis _Analysis;
        private bool _bNoDeletePrompt;
        /// <summary>
        /// Tells whether _fmlaConditions has been defined; it is set by the
        /// DefinedFormulaConditions setter and can be cleared alone through
        /// SetFormulaConditionsDefined.
        /// </summary>
        private bool _setFmlaConditions;
        private ecv_FormulaExecutionCondition _fmlaConditions;
        private bool _isLinked;
        /// <summary>
        /// Default scenario for a linked layer; it is kept empty while the layer is not linked.
        /// </summary>
        private string _defScenarioName;

        ~CVLayer()
        {
            // this function is added with no implementation in case some one decides to use destructors
        }

        public CVLayer(ICVAnalysis analysis)
        {
            _Analysis = analysis;
            _setFmlaConditions = false;
            _fmlaConditions = ecv_FormulaExecutionCondition.AlwaysExecute;
            _isLinked = false;
            _defScenarioName = "";

        }

        /// <summary>
        /// The call to this(analysis) sets _Analysis first, because the PName, PDescription and
        /// PIsDynamic setters write Analysis.Dirty and need a non-null analysis. Each layer made
        /// here gets a fresh Guid.
        /// </summary>
        internal CVLayer(ICVAnalysis analysis, string Name, int ArcLayerID, string Description, bool Dynamic)
            : this(analysis)
        {
            this.PName = Name;
            this.PArcLayerID = ArcLayerID;
            this.PDescription = Description;
            this.PIsDynamic = Dynamic;
            this.PID = System.Guid.NewGuid();
        }


        public Guid ID
        {
            get { return this._ID; }
            // Setting the ID or ArcLayerID does not mark the analysis dirty; only the name,
            // description and dynamic flag do.
            set { PID = value; }
        }
        private Guid PID
        {
            set { _ID = value; }
        }

        public string Name
        {
            get { return this._Name; }
            set { PName = value; }
        }
        internal void SetName(string Name)
        {
            PName = Name;
        }

        private string PName
        {
            // A name is cut to at most 50 characters, so a 60-character name keeps its first 50. A
            // null value throws on the Length check.
            set
            {
                if (value.Length > 50)
                {
                    value = value.Substring(0, 50);
                }

                this._Name = value;
                this.Analysis.Dirty = true;
            }
        }
        public int ArcLayerID
        {
            get { return this._ArcLayerID; }
            set { PArcLayerID = value; }
        }
        private int PArcLayerID { set { _ArcLayerID = value; } }

        public string Description
        {
            get { return this._Description; }
            set { PDescription = value; }
        }
        private string PDescription
        {
            set { _Description = value; this.Analysis.Dirty = true; }
        }

        public bool IsDynamic
        {
            get { return this._IsDynamic; }
            set { PIsDynamic = value; }
        }

        internal void SetDynamic(bool IsDynamic)
        {
            PIsDynamic = IsDynamic;
        }
        private bool PIsDynamic
        {
            set
            {
                _IsDynamic = value;
                this.Analysis.Dirty = true;
            }
        }

        /// <summary>
        /// With bOn true only alerts that are switched on are returned; with bOn false the
        /// condition is always met and every attribute alert belonging to this layer is returned.
        /// </summary>
        public ICollection GetAlerts(bool bOn)
        {
            ArrayList l = new ArrayList();
            foreach (ICVAlert a in this.Analysis.Alerts.GetAlerts(ecv_ComponentType.Attribute))
            {
                if (a.AlertOn | !bOn)
                {
                    // Attribute-type alerts are expected to link to an ICVAttribute, and the cast
                    // throws if one does not.
                    if ((ICVLayer)((ICVAttribute)a.LinkElement).Layer == this)
                    {
                        l.Add(a);
                    }
                }

            }
            return l;

        }
        #region CVLayer Members
        /// <summary>
        /// The no-argument form checks for dependents.
        /// </summary>
        private bool HasLinks()
        {
            return HasLinks(ecv_LinkType.Dependents);
        }
        /// <summary>
        /// Returns true at the first linked component that is not an attribute of this same layer.
        /// Links between this layer's own attributes are skipped, and a null Attributes collection
        /// makes the foreach throw.
        /// </summary>
        private bool HasLinks(ecv_LinkType Direction)
        {
            foreach (ICVAttribute a in this.Attributes)
            {



                foreach (ICVAnalysisComponent c in a.GetLinked(Direction, null).GetComponentList())
                {
                    if (c.ComponentType == ecv_ComponentType.Attribute)
                    {
                        if ((ICVLayer)((ICVAttribute)c).Layer == (ICVLayer)this)
                        {
                            continue;
                        }
                        else
                        {
                            return true;
                        }
                    }
                    else
                    {
                        return true;
                    }
                }
            }
            return false;
        }

        /// <summary>
        /// Collects the same outside links that HasLinks looks for, with each component added only
        /// once. The Contains check makes this quadratic in the number of links.
        /// </summary>
        private ArrayList GetLinkedElements(ecv_LinkType Direction)
        {
            ArrayList l = new ArrayList();
            foreach (ICVAttribute a in this.Attributes)
            {
                bool keep = false;

                foreach (ICVAnalysisComponent c in a.GetLinked(Direction, null).GetComponentList())
                {
                    keep = true;

                    if (c.ComponentType == ecv_ComponentType.Attribute)
                    {
                        if ((ICVLayer)((ICVAttribute)c).Layer == (ICVLayer)this)
                        {
                            keep = false;
                        }
                    }

                    if (keep)
                    {
                        if (!l.Contains(c))
                        {
                            l.Add(c);
                        }
                    }
                }
            }
            return l;
        }



        #endregion

        public override string ToString()
        {
            return _Name;
        }

        #region ICVLayer Members

        public ICVDatasetAttributeCollection Attributes
        {
            get
            {
                // Null when no dataset has been assigned yet; callers that loop over Attributes
                // directly throw in that case.
                if (this._LayerSource == null)
                    return null;
                return this._LayerSource.Attributes;
            }
        }

        public ICVDataset Dataset
        {
            get
            {
                return this._LayerSource;
            }
            set
            {
                _LayerSource = value;
            }
        }

        public ecv_GeometryType GeometryType
        {
            get
            {
                if (this.SourceProps == null || this.SourceProps.Valid != ecv_Valid.True)
                {
                    return this._Geometry;
                }
                else
                {
                    return this.SourceProps.GeometryType;
                }
            }
            // The geometry can be set only while there are no source properties. Once a source is
            // attached, GeometryType comes from that source.
            set
            {
                if (this.SourceProps == null)
                {
                    _Geometry = value;
                }
                else
                {
                    throw new NotSupportedException("Can't set the geometry type of a layer being used in an analysis.");
                }
            }
        }

        /// <summary>
        /// Matches the fields of the template scenario's ArcGIS layer to the attributes by name,
        /// ignoring case. Matched attributes receive the current field properties, fields without
        /// an attribute get a new attribute wrapper, and attributes without a field are removed.
        /// The method does nothing unless the layer is valid.
        /// </summary>
        public void AlignFields(string TemplateScenario)
        {
            if (!this.IsValid)
            {
                return;
            }
            try
            {
                IDictionary fields = null;
                fields = ArcHelper.GetFields(((ICVLayer)this).GetArcLayer(TemplateScenario));
                ArrayList layerWork = null;
                // A snapshot of the attributes taken before the loop. Wrappers created below are
                // not in it, so the orphan pass never looks at them.
                layerWork = new ArrayList(this.Attributes);

                int NumFields = fields.Count;
                int NumAttributes = this.Attributes.Count;

                string alignmsg = "AppMgr::Field Count(" + NumFields.ToString() + ")/Attribute Count(" + NumAttributes.ToString() + ") misalignment in layer: " + this.Name;

                ICVAttribute wrapper = null;
                string name = null;
                string alias = null;
                ICVFieldProps fieldProps = null;
                bool found = false;
                foreach (int fieldKey in fields.Keys)
                {
                    found = false;
                    fieldProps = (ICVFieldProps)fields[fieldKey];
                    name = fieldProps.Name;
                    name = name.ToLower();
                    // The inner loop does not stop at the first match; when more than one
                    // attribute has the same field name, every one of them is updated.
                    foreach (ICVAttribute attribute in layerWork)
                    {
                        if (attribute.FieldName.ToLower() == name)
                        {
                            attribute.FieldProps = fieldProps;
                            found = true;
                        }
                    }
                    if (!found)
                    {
                        name = name.ToLower();

                        alias = fieldProps.AliasName;
                        // NewAttributeWrapper can return a wrapper whose name differs from the
                        // alias. The field alias is then rewritten on the layer that GetArcLayer()
                        // resolves, which is the active scenario map or else the base scenario,
                        // and may not be the template scenario.
                        wrapper = this.Attributes.NewAttributeWrapper(alias, fieldProps);
                        if (alias != wrapper.Name)
                        {
                            // set the field alias back because the alias name is not
                            // unique and thus changed
                            ArcHelper.ChangeFieldAlias(((ICVLayer)this).GetArcLayer(), name, wrapper.Name);
                        }
                    }
                }

                // look for orphan attributes.
                ArrayList toRemove = new ArrayList();
                foreach (ICVAttribute attribute in layerWork)
                {
                    found = false;
                    // An attribute whose FieldProps is null counts as an orphan without any field
                    // search.
                    if (attribute.FieldProps != null)
                    {
                        foreach (int fieldKey in fields.Keys)
                        {
                            fieldProps = (ICVFieldProps)fields[fieldKey];
                            if (fieldProps.Name.ToLower() == attribute.FieldName.ToLower())
                            {
                                attribute.FieldProps = fieldProps;
                                found = true;
                            }
                        }
                    }
                    if (!found)
                    {
                        toRemove.Add(attribute);
                    }
                }

                // Now get rid of the orphans.
                foreach (ICVAttribute attribute in toRemove)
                {
                    if (attribute.HasFormula)
                    {
                        // It is possible that orphaned attributes have dependents, which we want to preserve.
                        // Removing from the collection helps the link detection to find its dependents
                        // and not find the attribute to link to.

                        this.Attributes.RemoveAttributeWrapper(attribute);
                    }
                    else
                    {
                        this.Attributes.RemoveAttributeWrapper(attribute);
                    }
                }
            }
            catch (Exception e)
            {
                // Any failure is wrapped as a critical CVApplicationException and shown over the
                // application window; the method then returns normally, and whatever alignment
                // already took place stays in effect.
                try
                {
                    throw new CVApplicationException("Error aligning fields for layer " + this.Name, e, ecv_ErrorLevel.Critical);
                }
                catch (CVException cve)
                {
                    CVError.ShowError(this.Analysis.Application.FormsManager.AppWindow, cve);
                }
            }
        }

        /// <summary>
        /// Replaces OldAnalysisPath inside the stored workspace database path with NewAnalysisPath
        /// and repoints every scenario's layer. SDE and OLE DB workspaces are left as they are. The
        /// method returns false when the path is unchanged, for example when the old path is not
        /// found in it. SourceProps must be non-null.
        /// </summary>
        public bool ChangeLayerSource(string NewAnalysisPath, string OldAnalysisPath)
        {
            bool LinkFixed = false;

            bool bFilePath = false;
            if (this.IsDynamic)
            {
                bFilePath = true;
            }
            else
            {
                bFilePath = true;
            }
            if (bFilePath)
            {
                // The branches above both set bFilePath, so this block runs for dynamic and
                // non-dynamic layers alike.
                ICVWorkspaceProps wp = this.SourceProps.WorkspaceProperties;

                if ((wp.Type == ecv_WorkspaceType.SDE) || (wp.Type == ecv_WorkspaceType.OLEDB))
                {

                }
                else
                {
                    string sPath = wp.Database.ToLower();
                    // The old analysis path is matched whatever its case; the new path and the
                    // rest of the stored path keep their own case (a file system that tells case
                    // apart finds them). For example "C:\Proj\Old\data.gdb" with old "C:\Proj\Old"
                    // and new "D:\Work\New" becomes "D:\Work\New\data.gdb".
                    int iOld = sPath.IndexOf(OldAnalysisPath.ToLower(), StringComparison.Ordinal);
                    string NewFile = iOld < 0 ? sPath : wp.Database.Substring(0, iOld) + NewAnalysisPath + wp.Database.Substring(iOld + OldAnalysisPath.Length);
                    // The comparison ignores case, so a change only in letter case does not count
                    // as a broken link.
                    if (sPath.ToLower() != NewFile.ToLower())
                    {
                        // link is broken, attempt to fix it
                        try
                        {
                            // The ArcGIS layer's database is repointed before the analysis
                            // re-registers the source, so SetLayerSource sees the new path.
                            // LinkFixed is only set when both steps succeed; any failure is
                            // swallowed and the method returns false.
                            // Each scenario's map has its own copy of the layer.
                            foreach (ICVScenario scenario in this.Analysis.Scenarios)
                            {
                                IDataLayer arcLayer = ((ICVLayer)this).GetArcLayer(scenario.Name) as IDataLayer;
                                if (arcLayer != null) ArcHelper.UpdateLayerSourceDatabase(arcLayer, NewFile, ecv_WorkspaceType.Unknown);
                            }
                            this.Analysis.Layers.SetLayerSource(this);
                            LinkFixed = true;
                        }
                        catch (Exception)
                        {
                        }
                    }
                }
            }
            return LinkFixed;
        }

        /// <summary>
        /// A new list is built on each get, holding all of the layer's attributes.
        /// </summary>
        public CVDependencyList Dependents
        {
            get
            {
                CVDependencyList l = new CVDependencyList();
                l.AddComponents(this.Attributes, null);
                return l;
            }
        }


        public CVDependencyList Precedents
        {
            get
            {
                return new CVDependencyList();
            }
        }

        public ecv_ComponentType ComponentType
        {
            get { return ecv_ComponentType.Layer; }
        }

        public string FullName
        {
            get
            {
                return "Layer:" + this.Name;
            }
        }

        /// <summary>
        /// Resolves the data frame in the same way as GetArcLayer(""), described below.
        /// </summary>
        public object GetArcLayer()
        {
            return GetArcLayer("");
        }

        /// <summary>
        /// An empty name means the active map when that map is a scenario, and the base scenario
        /// otherwise; null is returned when no base scenario exists. A positive ArcLayerID finds a
        /// map layer by ID, and zero or a negative value finds a standalone table by the layer's
        /// name. An unknown scenario name goes straight to the Scenarios indexer.
        /// </summary>
        public object GetArcLayer(string DataFrameName)
        {

            if (DataFrameName == "")
            {
                if (this.Analysis.ActiveMapIsScenario)
                {
                    DataFrameName = this.Analysis.ActiveMapName;
                }
                else
                {
                    if (this.Analysis.Scenarios.BaseScenario == null)
                        return null;
                    DataFrameName = this.Analysis.Scenarios.BaseScenario.Name;
                }
            }

            if (this.ArcLayerID > 0)
                return ArcHelper.GetLayer(this.Analysis.Scenarios[DataFrameName].Map, this.ArcLayerID);
            else
                return ArcHelper.GetSTable(this.Analysis.Scenarios[DataFrameName].Map, this.Name);
        }

        public ICVAnalysis Analysis
        {
            get
            {
                return _Analysis;
            }
            set
            {
                _Analysis = value;
            }
        }

        /// <summary>
        /// Unlike HasLinks, this keeps links to the layer's own attributes. It merges the links of
        /// every attribute with the links held for the layer itself in the analysis, and each
        /// component appears once.
        /// </summary>
        public ICollection GetLinked(ecv_LinkType LinkDirection)
        {
            ArrayList returnVal = new ArrayList();

            foreach (ICVAttribute attr in this.Attributes)
            {
                foreach (ICVAnalysisComponent linkI in attr.GetLinked(LinkDirection, null).GetComponentList())
                {
                    if (!returnVal.Contains(linkI))
                    {
                        returnVal.Add(linkI);
                    }
                }
            }

            foreach (ICVAnalysisComponent linkI in this.Analysis.Links.GetLinkedElements(this, null, LinkDirection).GetComponentList())
            {
                if (!returnVal.Contains(linkI))
                {
                    returnVal.Add(linkI);
                }
            }

            return returnVal;
        }
        #endregion

        /// <summary>
        /// Returns null for a Null geometry without scanning. Otherwise it returns the first
        /// attribute of Geometry data type, or null when there is none.
        /// </summary>
        public ICVAttribute GetShapeAttribute()
        {
            if (this.GeometryType == ecv_GeometryType.Null)
            {
                return null;
            }
            foreach (ICVAttribute attribute in this.Attributes)
            {
                if (attribute.DataType == ecv_FieldType.Geometry)
                {
                    return attribute;
                }
            }
            return null;
        }

        #region ICVLayer Members


        public bool NoDeletePrompt
        {
            get
            {
                return _bNoDeletePrompt;
            }
            set
            {
                _bNoDeletePrompt = value;
            }
        }

        #endregion

        #region ICVLayer Members

        /// <summary>
        /// Arrays of different lengths are ignored without any change. Each condition flag is set
        /// or cleared in array order, so a later entry wins on shared bits. For example, conditions
        /// {A, B} with switches {true, false} set A and clear B on every attribute. A change event
        /// is raised only for attributes whose final value differs from their starting value.
        /// </summary>
        public void UpdateAttributesFormulaCondition(ecv_FormulaExecutionCondition[] conditions, bool[] switches)
        {
            if (conditions.Length != switches.Length)
            {
                return;
            }
            foreach (ICVAttribute a in this.Attributes)
            {
                ecv_FormulaExecutionCondition orgCondition = a.FormulaConditions;
                ecv_FormulaExecutionCondition c;
                for (int i = 0; i < conditions.Length; i++)
                {
                    c = conditions[i];
                    if (switches[i])
                        a.FormulaConditions = a.FormulaConditions | c;
                    else
                        a.FormulaConditions = a.FormulaConditions & ~c;
                }

                if (orgCondition != a.FormulaConditions)
                {
                    this._Analysis.RaiseComponentChanged(
                        new ComponentEventArgs(a));
                }
            }


        }

        /// <summary>
        /// Runs only over dynamic layers' formula attributes. UpdateLookupScenario returning true
        /// marks a formula whose lookup scenario was rewritten to _defScenarioName. Linked
        /// attributes, and attributes without the FormulaChanged condition, are updated through
        /// SetFormulaString; the rest go through the FormulaString property. A change event follows
        /// each update.
        /// </summary>
        private void UpdateAttributesFormulaLinks()
        {
            ICVFormula myFormula;
            foreach (ICVAttribute a in this.GetDynamicAttributes())
            {
                myFormula = (ICVFormula)(a.Formula);
                if (myFormula != null && !myFormula.IsEmpty &&
                    CVFormulaInfo.UpdateLookupScenario(a.Formula, this._defScenarioName, this.Name))
                {
                    if (a.IsLinked || (a.FormulaConditions & ecv_FormulaExecutionCondition.FormulaChanged)
                        != ecv_FormulaExecutionCondition.FormulaChanged)
                        a.SetFormulaString(myFormula.FormattedString);
                    else
                        a.FormulaString = myFormula.FormattedString;
                    this._Analysis.RaiseComponentChanged(
                        new ComponentEventArgs(a));
                }
            }

        }

        /// <summary>
        /// Unlinking forces the default scenario to empty. The comparison ignores case, so moving
        /// from "Base" to "base" triggers no formula update, though the stored name still takes the
        /// new casing.
        /// </summary>
        public void SetIsLinked(bool linked, string defaultScenario)
        {
            this._isLinked = linked;
            if (!this._isLinked) defaultScenario = "";
            bool change = string.Compare(_defScenarioName, defaultScenario, true) != 0;
            this._defScenarioName = defaultScenario;

            if (change)
            {
                this.UpdateAttributesFormulaLinks();
            }
        }

        /// <summary>
        /// Leaves the linked flag unchanged; on a layer that is not linked, any name is stored as
        /// empty.
        /// </summary>
        public void SetLinkedDefaultScenario(string scenarioName)
        {
            if (!this._isLinked) scenarioName = "";
            bool change = string.Compare(_defScenarioName, scenarioName, true) != 0;
            this._defScenarioName = scenarioName;

            if (change)
            {
                this.UpdateAttributesFormulaLinks();
            }

        }
        /// <summary>
        /// Can clear the defined flag without resetting the stored conditions, which keep their
        /// last value.
        /// </summary>
        public void SetFormulaConditionsDefined(bool defined)
        {
            this._setFmlaConditions = defined;
        }
        #endregion

        #region ICVLayer Members

        /// <summary>
        /// Returns an empty list for layers that are not dynamic or have no attributes, and
        /// otherwise every attribute that has a formula.
        /// </summary>
        public System.Collections.ICollection GetDynamicAttributes()
        {
            ArrayList l = new ArrayList();
            if (this.Attributes != null && this.IsDynamic)
            {
                foreach (ICVAttribute a in ((ICVLayer)this).Attributes)
                {
                    if (a.HasFormula)
                    {
                        l.Add(a);
                    }
                }
            }
            return l;
        }

        #endregion

        #region ICVLayer Members

        public ecv_FormulaExecutionCondition DefinedFormulaConditions
        {
            get
            {
                return _fmlaConditions;
            }
            set
            {

                _fmlaConditions = value;
                _setFmlaConditions = true;
            }
        }
        public bool FormulaConditionsDefined
        {
            get
            {
                return _setFmlaConditions;
            }
        }
        public bool IsLinked
        {
            get
            {
                return _isLinked;
            }
        }
        public string LinkedDefaultScenario
        {
            get
            {
                return this._defScenarioName;
            }
        }
        #endregion


        #region ICVLayer Members

        /// <summary>
        /// The dataset behind the layer. IsAligned, SourceName, SourcePath and the SourceProps
        /// setter dereference it without a null check.
        /// </summary>
        internal ICVDataset _LayerSource;
        public bool IsAligned
        {
            get
            {
                return this._LayerSource.DatasetProps != null;
            }

        }



        /// <summary>
        /// False when there are no source properties, and otherwise true only for Valid == True; an
        /// unknown or false validity counts as invalid.
        /// </summary>
        public bool IsValid
        {
            get
            {
                if (this.SourceProps == null)
                    return false;
                return this.SourceProps.Valid == ecv_Valid.True;
            }
        }





        public ICVDatasetProps SourceProps
        {
            get
            {
                if (this._LayerSource == null)
                    return null;
                return this._LayerSource.DatasetProps;
            }
            set
            {
                this._LayerSource.DatasetProps = value;
            }
        }
        public string SourceName
        {
            get
            {
                return this._LayerSource.SourceName;
            }
        }
        public string SourcePath
        {
            get
            {
                return this._LayerSource.SourcePath;
            }
        }
        public ecv_DatasetType SourceType
        {
            get
            {
                if (this.SourceProps != null && this.SourceProps.Valid == ecv_Valid.True)
                {
                    return this.SourceProps.Type;
                }
                else
                {
                    return this._SourceType;
                }
            }
            // Like GeometryType, the source type can be set only before source properties exist,
            // and the getter prefers the source's own type once it is valid.
            set
            {
                if (this.SourceProps == null)
                {
                    _SourceType = value;
                }
                else
                {
                    throw new NotSupportedException("Can't set the source type of a layer being used in an analysis.");
                }
            }

        }

        /// <summary>
        /// Dynamic layers, and layers whose attributes have dependents outside this layer, cannot
        /// be basemap sub-layers.
        /// </summary>
        public bool CanBeBasemapSubLayer
        {
            get
            {
                if (this.IsDynamic == true) return false;

                if (this.HasLinks()) return false;

                return true;
            }
        }
        #endregion
    }
}
