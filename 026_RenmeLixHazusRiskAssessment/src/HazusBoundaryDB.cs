/*
 * Opens the boundary geodatabase in a data directory on first use, keeps the state, county and
 * tract feature classes it holds, and looks up region names for lists of FIPS codes.
 * LookupRegionInfo asks GetBoundaryFeatureClass for a class; that method opens the workspace
 * through OpenHazusBoundaryWS when needed and caches each opened class by boundary type.
 * GetFeatureClassName and GetFieldName map a boundary type to its table and column names. COM
 * failures are rethrown as GDBSchemaException naming the database or class, and Dispose releases
 * the workspace and the cached classes. HazusStudyRegion is a separate holder for a study region's
 * ID, name and event options.
 */
using System;
using System.Collections.Generic;

using System.Data.OleDb;
using System.Data;

using System.ComponentModel;

using System.Runtime.InteropServices;
using System.IO;

using ESRI.ArcGIS.Geodatabase;

using RenmeLix.HazusRiskAssessment;
using ESRI.ArcGIS.ADF;
using ESRI.ArcGIS.DataSourcesGDB;
using ESRI.ArcGIS.esriSystem;

namespace RenmeLix.HazusRiskAssessment
{
    public class HazusBoundaryWorkspace : IDisposable
    {
        /// <summary>
        /// Null until the first GetBoundaryFeatureClass call opens it; every class in _featClsDict
        /// comes from this one workspace.
        /// </summary>
        private IWorkspace _bndryWS;
        /// <summary>
        /// Filled lazily, one entry per boundary type, so each feature class is opened at most once
        /// while the workspace stays open.
        /// </summary>
        private Dictionary<ecv_RABoundaryType, IFeatureClass> _featClsDict;
        private string _dataDir = "";

        /// <summary>
        /// Protected instance fields that a derived class can reassign; GetFeatureClassName and
        /// GetFieldName read them on every call rather than caching them.
        /// </summary>
        protected string FCNAME_STATES = "syState";
        protected string FCNAME_REGIONS = "syCounty";
        protected string FCNAME_UNITS = "syTract";
        protected string FIELD_STATES_FIPS = "StateFips";
        protected string FIELD_REGIONS_FIPS = "CountyFips";
        protected string FIELD_UNITS_ID_ = "Tract";

        protected string FIELD_STATES_NAME_ = "StateName";
        protected string FIELD_STATES_ABBREV = "State";
        protected string FIELD_REGIONS_NAME_ = "CountyName";
        /// <summary>
        /// Tract uses one column for both ID and name, so FindField returns the same index for both
        /// and LookupRegionInfo takes its no-query branch.
        /// </summary>
        protected string FIELD_UNITS_NAME = "Tract";


        /// <summary>
        /// Only the extension of this name chooses the workspace factory in OpenHazusBoundaryWS;
        /// ".mdb" leads to the Access factory.
        /// </summary>
        protected static string BOUNDARY_GDB_NAME = "syBoundary.mdb";
        
        public HazusBoundaryWorkspace(string dataDirectory)
        {
            _dataDir = dataDirectory;
            _bndryWS = null;
            _featClsDict = new Dictionary<ecv_RABoundaryType, IFeatureClass>();
        }

        public string DataDirectory
        {
            get
            {
                return this._dataDir;
            }
        }


        /// <summary>
        /// Any boundary type without a case here yields an empty class name.
        /// </summary>
        private string GetFeatureClassName(ecv_RABoundaryType hazusFeatureType)
        {
            string clsName = "";
            switch (hazusFeatureType)
            {
                case ecv_RABoundaryType.State:
                    clsName = FCNAME_STATES;
                    break;
                case ecv_RABoundaryType.County:
                    clsName = FCNAME_REGIONS;
                    break;
                case ecv_RABoundaryType.Tract:
                    clsName = FCNAME_UNITS;
                    break;
            }

            return clsName;
        }

        /// <summary>
        /// Opens the workspace on first use, then returns the cached class for this type or opens
        /// and caches it. A COM failure while opening the class becomes a GDBSchemaException that
        /// carries the class name and workspace path.
        /// </summary>
        public IFeatureClass GetBoundaryFeatureClass(ecv_RABoundaryType featureType)
        {
            if (_bndryWS == null)
            {
                OpenHazusBoundaryWS();
            }

            // Guards the case where opening did not throw but still left no workspace; callers
            // such as LookupRegionInfo treat a null result as a missing class.
            if (_bndryWS == null)
            {
                return null;
            }

            string clsName = GetFeatureClassName(featureType);
            IFeatureClass featCls = null;
            if (this._featClsDict.ContainsKey(featureType))
            {
                featCls = this._featClsDict[featureType];
            }

            if (featCls == null)
            {
                try
                {
                    IFeatureWorkspace fws = (IFeatureWorkspace)_bndryWS;
                    featCls = fws.OpenFeatureClass(clsName);
                    // Cached only after a successful open, so a failed attempt is retried on the
                    // next call.
                    _featClsDict[featureType] = featCls;
                }
                catch (System.Runtime.InteropServices.COMException ex)
                {
                    throw new GDBSchemaException("Feature class '" + clsName + "' could not be found or opened in the database " + _bndryWS.PathName,
                        ex);
                }
                catch (Exception ex)
                {
                    throw ex;
                }
            }

            return featCls;
        }

        /// <summary>
        /// Builds a property set whose "Database" is the data directory joined with
        /// BOUNDARY_GDB_NAME, and keeps the opened workspace in _bndryWS for later calls.
        /// </summary>
        private void OpenHazusBoundaryWS()
        {
            IWorkspaceFactory wsFact = null;
            IPropertySet propSet = new PropertySetClass();
            propSet.SetProperty("Database", Path.Combine(this._dataDir, BOUNDARY_GDB_NAME));       
            // For example "syBoundary.mdb" gives ".mdb", which is not ".gdb", so the Access
            // factory is used; a name ending ".GDB" would pick the file geodatabase factory
            // because of ToLower.
            if (Path.GetExtension(BOUNDARY_GDB_NAME).ToLower() == ".gdb")
            {
                wsFact = new FileGDBWorkspaceFactoryClass();
            }
            else
            {
                wsFact = new AccessWorkspaceFactoryClass();
            }

            try
            {               
                // The second argument of Open is the parent window handle; 0 means none.
                _bndryWS = wsFact.Open(propSet, 0);
            }
            catch (COMException ex)
            {
                // The message repeats the full path so the caller can see which directory was
                // searched.
                throw new GDBSchemaException("Could not open the database '" + Path.Combine(this._dataDir, BOUNDARY_GDB_NAME) + "'.  Check that the connection properties are valid.", ex);
            }
            catch (Exception ex)
            {
                throw ex;
            }
        }

        /// <summary>
        /// Same as the three-argument overload with stateAbbrev false, so state results carry the
        /// full state name.
        /// </summary>
        public virtual List<HazusAOI> LookupRegionInfo(List<string> fips, ecv_RABoundaryType featureType)
        {
            return LookupRegionInfo(fips, featureType, false);
        }

        /// <summary>
        /// Returns one HazusAOI per matching row, with the code and name read from the boundary
        /// class of the given type. Codes with no matching row produce nothing, and an empty or
        /// null list returns an empty list without opening the database.
        /// </summary>
        public virtual List<HazusAOI> LookupRegionInfo(List<string> fips, ecv_RABoundaryType featureType, bool stateAbbrev)
        {
            List<HazusAOI> results = new List<HazusAOI>();

            if (fips == null || fips.Count == 0)
            {
                return results;
            }

            IFeatureClass featCls = GetBoundaryFeatureClass(featureType);

            // GetBoundaryFeatureClass normally throws on COM errors itself; this covers a null
            // return.
            if (featCls == null)
            {
                string clsName = GetFeatureClassName(featureType);
                throw new GDBSchemaException(clsName + " feature class in " + Path.Combine(_dataDir, BOUNDARY_GDB_NAME) + " was not found.  Make sure the geodatabase and feature class exist and are accessible.");
            }

            string fieldName_fips = GetFieldName(featureType, ecv_RABoundaryField.Fips);
            string fieldName_name = GetFieldName(featureType, ecv_RABoundaryField.Name);

            // The abbreviation column replaces the name column only for states; stateAbbrev has no
            // effect for counties or tracts.
            if (featureType == ecv_RABoundaryType.State)
            {
                if (stateAbbrev == true)
                {
                    fieldName_name = FIELD_STATES_ABBREV;
                }
            }

            // FindField returns -1 when a column is absent, which is checked just below for both
            // fields.
            int fipsFieldId = featCls.FindField(fieldName_fips);
            int nameFieldId = featCls.FindField(fieldName_name);

            if (fipsFieldId == -1)
            {
                string clsName = GetFeatureClassName(featureType);
                throw new GDBSchemaException(fieldName_fips + " field is required but was not found in the feature class '" + clsName + "'.");
            }
            if (nameFieldId == -1)
            {
                string clsName = GetFeatureClassName(featureType);
                throw new GDBSchemaException(fieldName_name + " field is required but was not found in the feature class '" + clsName + "'.");
            }
            
            string myFips = "";

            // When both names resolve to one column (tracts), no query runs and each input code is
            // echoed as both code and name. For example, input "06037101100" gives an AOI with
            // that value for both, and the code is not checked against the table.
            if (fipsFieldId == nameFieldId)
            {
                foreach (string myFips_tmp in fips)
                {    
                    myFips = myFips_tmp;
                    HazusAOI aoi = new HazusAOI(myFips, myFips, featureType);
                    results.Add(aoi);
                }    
            }
            else
            {
                IQueryFilter qf = new QueryFilterClass();
                using (ComReleaser cr = new ComReleaser())
                {
                    // The list built from the input codes goes inside an IN (...) clause on the
                    // FIPS column, so all codes are fetched in one search.
                    string criteria = Utilities.CreateQueryList(new System.Collections.ArrayList(fips), true);
                    qf.WhereClause = fieldName_fips + " IN (" + criteria + ")";
                    // Recycling is true, so the same row object may be reused by each NextRow;
                    // values are read into strings before moving on. The ComReleaser frees the
                    // cursor when the using block ends.
                    ICursor cur = (ICursor)featCls.Search(qf, true);
                    cr.ManageLifetime(cur);

                    IRow row = cur.NextRow();
                    while (row != null)
                    {
                        myFips = ((System.Object)row.get_Value(fipsFieldId)).ToString();

                        // A null name in the table gives an AOI with an empty name instead of
                        // skipping the row.
                        if (!Convert.IsDBNull(row.get_Value(nameFieldId)))
                        {
                            HazusAOI aoi = new HazusAOI(myFips, ((System.Object)row.get_Value(nameFieldId)).ToString(), featureType);
                            results.Add(aoi);
                        }
                        else
                        {
                            HazusAOI aoi = new HazusAOI(myFips, "", featureType);
                            results.Add(aoi);
                        }
                        
                        row = cur.NextRow();
                    }
                }        
            }

            return results;
        }

        /// <summary>
        /// Pairs a boundary type with a column role; combinations without a case return an empty
        /// string, which FindField in LookupRegionInfo would then report as a missing field.
        /// </summary>
        public string GetFieldName(ecv_RABoundaryType featureClsType, ecv_RABoundaryField fieldType)
        {
            string fieldName = "";
            switch (featureClsType)
            {
                case ecv_RABoundaryType.State :
                    if (fieldType == ecv_RABoundaryField.Fips)
                    {
                           fieldName = FIELD_STATES_FIPS;
                    }
                    else if (fieldType == ecv_RABoundaryField.Name)
                    {
                            fieldName = FIELD_STATES_NAME_;
                    }
                    break;
                case ecv_RABoundaryType.County :
                    if (fieldType == ecv_RABoundaryField.Fips)
                    {
                            fieldName = FIELD_REGIONS_FIPS;
                    }
                    else if (fieldType == ecv_RABoundaryField.Name)
                    {
                            fieldName = FIELD_REGIONS_NAME_;
                    }
                    break;
                case ecv_RABoundaryType.Tract :
                    if (fieldType == ecv_RABoundaryField.Fips)
                    {
                            fieldName = FIELD_UNITS_ID_;
                    }
                    else if (fieldType == ecv_RABoundaryField.Name)
                    {
                            fieldName = FIELD_UNITS_NAME;
                    }
                    break;
            }

            return fieldName;
        }

        /// <summary>
        /// Checks only that the boundary database path exists in the directory, as either a file or
        /// a folder; it does not open it.
        /// </summary>
        public static bool IsHazusDataWS(string dataDir)
        {
            string boundaryWSPath = Path.Combine(dataDir, BOUNDARY_GDB_NAME);
            // A personal geodatabase is one file in ArcGIS and a folder in the ESRI stand-in.
            bool isHazus = File.Exists(boundaryWSPath) || Directory.Exists(boundaryWSPath);

            return isHazus;
        }

        #region IDisposable Members

        /// <summary>
        /// Releases the workspace and then each cached feature class, swallowing release errors so
        /// every object is attempted, and drops the dictionary.
        /// </summary>
        public void Dispose()
        {           
            
            if (_bndryWS != null)
            {
                try
                {
                    Marshal.ReleaseComObject(_bndryWS);
                }
                catch
                {
                }
            }

            if (_featClsDict != null)
            {
                foreach (ecv_RABoundaryType key in _featClsDict.Keys)
                {
                    try
                    {
                        Marshal.ReleaseComObject(_featClsDict[key]);
                    }
                    catch
                    {
                    }
                }

                try
                {
                    _featClsDict.Clear();
                    _featClsDict = null;
                }
                catch
                {
                }
            }
        }

        #endregion
    }

    /// <summary>
    /// Raised when the boundary database or one of its expected classes or columns cannot be found
    /// or opened; the inner exception keeps the COM error when there is one.
    /// </summary>
    public class GDBSchemaException : System.Exception
    {
        public GDBSchemaException() : base() { }
        public GDBSchemaException(string message) : base(message) { }
        public GDBSchemaException(string message, System.Exception innerEx) : base(message, innerEx) { }
    }

    #region Study Region Classes

    /// <summary>
    /// Holds a study region's numeric ID and name, fixed at construction, plus editable event
    /// options, description and last-access date.
    /// </summary>
    public class HazusStudyRegion
    {
        private string _name;
        private int _id;
        private ecv_RAHazardEventType _typeOptions;
        private string _desc;
        /// <summary>
        /// Kept as text exactly as assigned; no date parsing is done here.
        /// </summary>
        private string _lastDate;
        

        public HazusStudyRegion(int id, string name)
        {
            this._id = id;
            this._name = name;
            // A new region starts with no hazard event types until EventTypes is set.
            this._typeOptions = ecv_RAHazardEventType.None;
        }

        public int ID
        {
            get
            {
                return this._id;
            }
        }

        public string Name
        {
            get
            {
                return _name;
            }
        }

        public ecv_RAHazardEventType EventTypes
        {
            get
            {
                return this._typeOptions;
            }
            set
            {
                this._typeOptions = value;
            }
        }

        public string Description
        {
            get
            {
                return this._desc;
            }
            set
            {
                _desc = value;
            }
        }

        public string LastAccessDate
        {
            get
            {
                return _lastDate;
            }
            set
            {
                _lastDate = value;
            }
        }

        /// <summary>
        /// Two-letter abbreviations for the three hazard types; None and any other value give an
        /// empty string.
        /// </summary>
        public static string GetEventAbbreviation(ecv_RAHazardEventType eventType)
        {
            switch (eventType)
            {
                case ecv_RAHazardEventType.Earthquake :
                    return "Eq";
                case ecv_RAHazardEventType.Flood :
                    return "Fl";
                case ecv_RAHazardEventType.Hurricane :
                    return "Hu";
                default:
                    return "";
            }
        }
    }
    #endregion
}
