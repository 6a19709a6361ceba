/*
 * Holds the in-memory models used around a risk assessment: hazard events with their recurrence
 * and probability, the collection that saves and loads them through nested dictionaries, boundary
 * AOIs with comparers for sorting, and export settings. HazusAOICollection refuses duplicates and
 * keeps a list of parent FIPS codes that GetFilteredList checks before filtering by parent.
 * HazardEvent keeps Recurrence and Probability in step whenever either is set. Each Save writes
 * plain keys into a caller-supplied dictionary and the matching Load reads them back, leaving
 * missing keys at their defaults. ExportSettings copies itself through ApplySettings, which Clone
 * uses.
 */
using System;
using System.Collections.Generic;
using System.Collections;
using System.ComponentModel;

using ESRI.ArcGIS.Geodatabase;
using RenmeLix.Analysis;


namespace RenmeLix.HazusRiskAssessment
{
    #region Hazard Event Classes


    /// <summary>
    /// A typed list of HazardEvent objects backed by CollectionBase; it adds copying, match-based
    /// lookup and dictionary persistence.
    /// </summary>
    public class HazardEventCollection : System.Collections.CollectionBase
    {

        public HazardEventCollection() : base() { }

        public int Add(HazardEvent hazardEvent)
        {
            return List.Add(hazardEvent);
        }

        public HazardEvent this[int index]
        {
            get
            {
                return (HazardEvent)List[index];
            }
            set
            {
                List[index] = (HazardEvent)value;
            }
        }

        public void Remove(HazardEvent hazardEvent)
        {                         
            List.Remove(hazardEvent);
        }

        /// <summary>
        /// Builds each copy from the seven-argument constructor, so its probability is derived
        /// again from Recurrence, then copies IsEdited and ScenarioName, which that constructor
        /// does not take. For example, an event whose Probability was set to 0.3 holds Recurrence
        /// 3, and its copy reports a probability of about 0.333.
        /// </summary>
        public HazardEventCollection Clone()
        {
            HazardEventCollection newColl = new HazardEventCollection();
            HazardEvent newItem;
            foreach (HazardEvent item in this)
            {
                newItem = new HazardEvent(item.Name, item.StudyRegion, item.RegionID, item.HazardType, item.EventType, item.Recurrence, item.ScenarioID);
                newItem.IsEdited = item.IsEdited;
                newItem.ScenarioName = item.ScenarioName;
                newColl.Add(newItem);
            }

            return newColl;
        }

        /// <summary>
        /// Calls the Equals method for each item in the Collection to see if the HazardEvent object
        /// exists in this collection.
        /// </summary>
        /// <param name="hazardEvent">A HazardEvent object to find a match of in this list.</param>
        /// <returns></returns>
        public bool ContainsMatch(HazardEvent hazardEvent)
        {
            if (List.Contains(hazardEvent) == true)
            {
                return true;
            }

            foreach (HazardEvent item in this)
            {
                // Uses HazardEvent.Equals, so an event from a different instance with the same
                // type, recurrence, study region and compatible scenario name counts as present.
                if (item.Equals(hazardEvent) == true)
                {
                    return true;
                }
            }

            return false;
        }

        /// <summary>
        /// Expects every value in settings to be a Hashtable written by HazardEvent.Save; keys are
        /// ignored. Events are added in the dictionary's enumeration order, which for a Hashtable
        /// need not follow the HazardEvent_N numbering.
        /// </summary>
        public void Load(System.Collections.IDictionary settings)
        {
            HazardEvent newEvent;
            System.Collections.IDictionary hazardDict;
            foreach (System.Collections.DictionaryEntry de in settings)
            {
                // The cast throws InvalidCastException if any entry holds another type.
                hazardDict = (System.Collections.Hashtable)de.Value;
                newEvent = new HazardEvent();
                newEvent.Load(hazardDict);
                this.Add(newEvent);
            }
        }

        /// <summary>
        /// Writes one nested Hashtable per event under keys HazardEvent_0, HazardEvent_1 and so on;
        /// three events give keys _0 to _2. IDictionary.Add throws if a key is already present, and
        /// any error is wrapped in a general exception.
        /// </summary>
        public void Save(System.Collections.IDictionary settings)
        {
            //save the parameters
            try
            {               
                System.Collections.IDictionary hDict = null;
                int hazardIdx = 0;
                foreach (HazardEvent item in this)
                {  
                    hDict = new System.Collections.Hashtable();
                    item.Save(hDict);
                    settings.Add("HazardEvent_" + hazardIdx.ToString(), hDict);
                    hazardIdx++;
                }
            }
            catch (Exception ex)
            {
                throw new Exception("Hazard Event Collection Save Error", ex);
            }       
        }
    }

    /// <summary>
    /// One hazard scenario for a study region. Recurrence is the return period in years and
    /// Probability is its inverse, and setting either property updates the other.
    /// </summary>
    public class HazardEvent 
    {
        private string _studyRegion;
        private int _regionID;
        private ecv_RAHazardEventType _hazardType;
        private string _hazardEvent;
        private int _recurrence;
        private string _name;
        private Guid _scenarioID;
        private double _probability;
        private string _scenarioName;
        /// <summary>
        /// Starts true for every new instance and is carried over by HazardEventCollection.Clone;
        /// it is not written by Save.
        /// </summary>
        private bool _edited;

        /// <summary>
        /// Defaults describe a once-a-year event: recurrence 1 and probability 1, with region ID -1
        /// and empty names.
        /// </summary>
        public HazardEvent()
        {
            this._name = "";
            this._studyRegion = "";
            this._hazardType = ecv_RAHazardEventType.None;
            this._hazardEvent = "";
            this._recurrence = 1;
            this._probability = 1;
            this._scenarioID = Guid.Empty;
            this._edited = true;
            this._scenarioName = "";
            this._regionID = -1;
        }

        /// <summary>
        /// Recurrence goes through its property so the probability is derived; the name defaults to
        /// region and type joined by an underscore, such as "Coast_Flood" for region "Coast" and
        /// type Flood.
        /// </summary>
        public HazardEvent(string studyRegion, int regionID, ecv_RAHazardEventType hType, string hEvent, int recurrence) : this()
        {                       
            _studyRegion = studyRegion;
            _regionID = regionID;
            _hazardType = hType; 
            _hazardEvent = hEvent;
            Recurrence = recurrence;

            _name = _studyRegion + "_" + _hazardType.ToString();
        }

        
        public HazardEvent(string studyRegion, int regionID, string hType, string hEvent, int recurrence) : this()
        {
            // Enum.Parse ignores case here, so "flood" and "FLOOD" both work; an unknown name
            // throws ArgumentException before any other field is set.
            _hazardType = (ecv_RAHazardEventType)Enum.Parse(typeof(ecv_RAHazardEventType),hType, true);

            _studyRegion = studyRegion;
            _regionID = regionID;
            _hazardEvent = hEvent;
            Recurrence = recurrence;

            _name = _studyRegion + "_" + _hazardType.ToString();
        }

        /// <summary>
        /// Runs the typed constructor first, then replaces its generated name with the given one
        /// and sets the scenario ID.
        /// </summary>
        public HazardEvent(string name,string studyRegion, int regionID, ecv_RAHazardEventType hType, string hEvent, int recurrence, Guid scenarioID) 
            : this(studyRegion, regionID, hType, hEvent, recurrence)
        {
            _name = name;
            _scenarioID = scenarioID;
        }    

        public string Name
        {
            get
            {
                return this._name;
            }
            set
            {
                this._name = value;
            }
        }

        public int RegionID
        {
            get
            {
                return this._regionID;
            }
            set
            {
                this._regionID = value;
            }
        }

        public string StudyRegion
        {
            get
            {
                return this._studyRegion;
            }
            set
            {
                this._studyRegion = value;
            }
        }

        public ecv_RAHazardEventType HazardType
        {
            get
            {
                return this._hazardType;
            }
            set
            {
                this._hazardType = value;
            }
        }

        public string EventType
        {
            get
            {
                return this._hazardEvent;
            }
            set
            {
                this._hazardEvent = value;
            }
        }

        /// <summary>
        /// Setting 100 gives probability 0.01, and setting 0 gives probability 0 rather than
        /// dividing by zero.
        /// </summary>
        public int Recurrence
        {
            get
            {
                return this._recurrence;
            }
            set
            {
                this._recurrence = value;

                if (_recurrence == 0)
                {
                    this._probability = 0;
                }
                else
                {
                    this._probability = 1.0 / (double)(_recurrence);
                }
            }
        }

        /// <summary>
        /// Formats the stored recurrence as a fraction: 100 becomes "1/100" and 0 becomes "1/0".
        /// </summary>
        public string RecurrenceString
        {
            get
            {
                return "1/" + this._recurrence.ToString();
            }
        }

        public double Probability
        {
            get
            {
                return this._probability;
            }
            // The recurrence is rounded from 1/probability while the probability keeps the value
            // given. For example, 0.3 gives 1/0.3 ≈ 3.33 and recurrence 3; 0.4 gives 2.5, which
            // Convert.ToInt32 rounds to the even value 2.
            set
            {
                _probability = value;

                if (_probability == 0)
                {
                    this._recurrence = 0;
                }
                else
                {
                    this._recurrence = Convert.ToInt32(1 / _probability);
                }
            }
        }

        public string ProbabilityString
        {
            get
            {
                // G2 keeps two significant digits: 0.01 prints as "0.01" and 1/3 as "0.33".
                return this._probability.ToString("G2");
            }
        }

        public Guid ScenarioID
        {
            get
            {
                return this._scenarioID;
            }
            set
            {
                this._scenarioID = value;
            }
        }

        public string ScenarioName
        {
            get
            {
                return this._scenarioName;
            }
            set
            {
                this._scenarioName = value;
            }
        }

        public bool IsEdited
        {
            get
            {
                return _edited;
            }
            set
            {
                _edited = value;
            }
        }

        public override bool Equals(Object obj)
        {         
            // Reference equality first, so an instance always equals itself without comparing
            // fields.
            if (base.Equals(obj) == true)
            {
                return true;
            }
            
            HazardEvent he = obj as HazardEvent;
            if (he == null)
            {
                return false;
            }
    
            //we'll consider two hazard events the same if the event type, study region name, and recurrence are the same
            //ignoring the hazard event name and user-specified ID
            if (he.HazardType != this.HazardType || 
                he.Recurrence != this.Recurrence ||
                String.Compare(he.StudyRegion, this.StudyRegion, true) != 0 ||
                (!string.IsNullOrEmpty(he.ScenarioName) && !string.IsNullOrEmpty(this.ScenarioName) &&
                String.Compare(he.ScenarioName, this.ScenarioName, true) != 0)
                )               
            {
                return false;
            }


            return true;
        }

        /// <summary>
        /// Keys that are missing keep the values set by the constructor. Recurrence is set through
        /// its property, so probability is recomputed from it.
        /// </summary>
        public void Load(System.Collections.IDictionary settings)
        {
            if (settings["Name"] != null)
            {
                _name = System.Convert.ToString(settings["Name"]);
            }

            if (settings["StudyRegionName"] != null)
            {
                _studyRegion = System.Convert.ToString(settings["StudyRegionName"]);
            }

            if (settings["StudyRegionID"] != null)
            {
                _regionID = System.Convert.ToInt32(settings["StudyRegionID"]);
            }

            if (settings["HazardType"] != null)
            {
                _hazardType = (ecv_RAHazardEventType)Enum.Parse(typeof(ecv_RAHazardEventType), System.Convert.ToString(settings["HazardType"]), true);
            }

            if (settings["Recurrence"] != null)
            {
                Recurrence = System.Convert.ToInt32(settings["Recurrence"]);
            }

            // The stored text must parse as a GUID; otherwise the Guid constructor throws
            // FormatException and the later keys are not read.
            if (settings["ScenarioID"] != null)
            {
                _scenarioID = new System.Guid(System.Convert.ToString(settings["ScenarioID"]));
            }

            if (settings["ScenarioName"] != null)
            {
                _scenarioName = System.Convert.ToString(settings["ScenarioName"]);
            }
        }

        /// <summary>
        /// Overwrites these keys in the given dictionary with the indexer, so saving twice into one
        /// dictionary is allowed. EventType and IsEdited are not among the keys.
        /// </summary>
        public void Save(System.Collections.IDictionary settings)
        {
            settings["Name"] = this._name;
            settings["StudyRegionName"] = this._studyRegion;
            settings["StudyRegionID"] = this._regionID;
            settings["HazardType"] = this._hazardType.ToString();
            // Probability is not saved; on load it is recomputed from the recurrence.
            settings["Recurrence"] = this._recurrence;
            settings["ScenarioID"] = this._scenarioID.ToString();
            settings["ScenarioName"] = this._scenarioName;
        }
    }
    #endregion

    #region AOI Classes


    /// <summary>
    /// Orders AOIs by FIPS code text; when either argument is not a HazusAOI, both are compared by
    /// their ToString results.
    /// </summary>
    public class HazusAOIFipsComparer : System.Collections.IComparer
    {
        public int Compare(Object x, Object y)
        {
            HazusAOI h1 = x as HazusAOI;
            HazusAOI h2 = y as HazusAOI;

            if (h1 == null || h2 == null)
            {
                return x.ToString().CompareTo(y.ToString());
            }
            
            return h1.FipsCode.CompareTo(h2.FipsCode);
        }
    }

    /// <summary>
    /// Orders by parent code and then by name, by comparing the two joined strings; for example
    /// "06" + "Alameda" sorts before "06" + "Butte", and every "06..." key sorts before "08...".
    /// </summary>
    public class HazusAOIParentFipsComparer : System.Collections.IComparer
    {
        public int Compare(Object x, Object y)
        {
            HazusAOI h1 = x as HazusAOI;
            HazusAOI h2 = y as HazusAOI;

            if (h1 == null || h2 == null)
            {
                return x.ToString().CompareTo(y.ToString());
            }

            string x1 = h1.ParentFipsCode + h1.Name;
            string x2 = h2.ParentFipsCode + h2.Name;
            return x1.CompareTo(x2);
        }
    }

    public class HazusAOINameComparer : System.Collections.IComparer
    {
        public int Compare(Object x, Object y)
        {
            HazusAOI h1 = x as HazusAOI;
            HazusAOI h2 = y as HazusAOI;

            if (h1 == null || h2 == null)
            {
                return x.ToString().CompareTo(y.ToString());
            }
            return h1.Name.CompareTo(h2.Name);
        }
    }

    /// <summary>
    /// A typed AOI list that skips duplicates and records each distinct parent FIPS code seen, for
    /// quick checks in GetFilteredList.
    /// </summary>
    public class HazusAOICollection : System.Collections.CollectionBase
    {
        public enum ecv_SortMethod
        {
            Name,
            Fips,
            ParentFipsAndName
        }

        /// <summary>
        /// Grows in Add and the indexer setter and is emptied only by Clear.
        /// </summary>
        private System.Collections.ArrayList _parentFips;

        protected System.ComponentModel.PropertyDescriptor _SortProperty;
        protected System.ComponentModel.ListSortDirection _SortDirection;

        public HazusAOICollection() : base() 
        {
            _parentFips = new System.Collections.ArrayList();
        }

        /// <summary>
        /// Returns -1 instead of an index when the same instance or an AOI with the same FIPS code
        /// and name is already present; otherwise stores the item and records its parent code.
        /// </summary>
        public int Add(HazusAOI infoObject)
        {
            if (List.Contains(infoObject))
            {
                //we won't add an object we alredy have
                return -1;
            }

            if (ContainsMatch(infoObject))
            {
                //we won't add an object that has the same attributes
                return -1;
            }

            int result = List.Add(infoObject);

            if (!_parentFips.Contains(infoObject.ParentFipsCode))
            {
                _parentFips.Add(infoObject.ParentFipsCode);
            }

            return result;
        }

        /// <summary>
        /// Each item passes through Add, so duplicates in c are dropped silently; every element
        /// must be a HazusAOI or the foreach cast throws.
        /// </summary>
        public void AddRange(ICollection c)
        {
            foreach (HazusAOI info in c)
            {
                Add(info);
            }
        }


        public bool Contains(HazusAOI infoObject)
        {
            return List.Contains(infoObject);
        }

        /// <summary>
        /// Checks to see whether the specified info object appears exactly or matches any in the collection.
        /// </summary>
        /// <param name="infoObject">A InfoObject to check for.</param>
        /// <returns>True if there is a match, false otherwise.</returns>
        public bool ContainsMatch(HazusAOI infoObject)
        {
            foreach (HazusAOI info in this)
            {
                if (info.Equals(infoObject))
                    return true;
            }
            return false;
        }

        public HazusAOI this[int index]
        {
            get
            {
                return (HazusAOI)List[index];
            }
            // Unlike Add, replaces the slot without the duplicate check, but still records the new
            // parent code.
            set
            {
                List[index] = (HazusAOI)value;
                if (!_parentFips.Contains(value.ParentFipsCode))
                {
                    _parentFips.Add(value.ParentFipsCode);
                }
            }
        }


        public void Remove(HazusAOI infoObject)
        {
            List.Remove(infoObject);
        }

        /// <summary>
        /// Hides the base Clear so the parent-code list is emptied along with the items.
        /// </summary>
        public new void Clear()
        {
            base.Clear();
            _parentFips.Clear();
        }

        /// <summary>
        /// Remove records from this record set whose FIPS codes are not in the target list.
        /// </summary>
        /// <param name="targetFips">A list of valid feature keys.</param>
        public void Intersect(List<string> targetFips)
        {
            // Items to drop are gathered first because removing from the list while enumerating it
            // would throw. For example, codes "01","02","03" with target ["02"] removes the first
            // and third items.
            System.Collections.ArrayList removeList = new System.Collections.ArrayList();

            foreach (HazusAOI item in this)
            {
                if (targetFips.Contains(item.FipsCode) == false)
                {

                    removeList.Add(item);
                }
            }

            foreach (HazusAOI item in removeList)
            {
                Remove(item);
            }
        }

        public void Sort(ecv_SortMethod method)
        {
            System.Collections.IComparer comparer;
            switch (method)
            {
                case ecv_SortMethod.Name:
                    comparer = new HazusAOINameComparer();
                    break;

                case ecv_SortMethod.Fips:
                    comparer = new HazusAOIFipsComparer();
                    break;

                case ecv_SortMethod.ParentFipsAndName:
                    comparer = new HazusAOIParentFipsComparer();
                    break;

                default:
                    comparer = new HazusAOINameComparer();
                    break;
            }

            // Sorts the underlying ArrayList in place in ascending order; an unknown method falls
            // back to ordering by name.
            InnerList.Sort(comparer); 
        }
        

        /// <summary>
        /// Returns a new collection holding the same AOI instances whose parent code equals the one
        /// given; the parent-code list is only a quick first check and an entry there does not
        /// guarantee any matches.
        /// </summary>
        public HazusAOICollection GetFilteredList(string parentFipsCode)
        {
            HazusAOICollection aoiList = new HazusAOICollection();

            if (_parentFips.Contains(parentFipsCode))
            {
                foreach (HazusAOI item in List)
                {
                    if (item.ParentFipsCode == parentFipsCode)
                    {
                        aoiList.Add(item);
                    }
                }
            }
            return aoiList;
        }

        /// <summary>
        /// Items already in the requested state raise no PropertyChanged, because the IsSelected
        /// setter only notifies on change.
        /// </summary>
        public void SetSelection(bool select)
        {
            foreach (HazusAOI item in this)
            {
                item.IsSelected = select;
            }
        }

        public List<string> GetFipsCodes()
        {
            List<string> fipsCodes = new List<string>();
            foreach (HazusAOI item in this)
            {
                fipsCodes.Add(item.FipsCode);
            }

            return fipsCodes;
        }

        /// <summary>
        /// Returns the codes in the collection's current order, so a preceding Sort decides the
        /// output order.
        /// </summary>
        public List<string> GetSelectedFipsCodes()
        {
            List<string> fipsCodes = new List<string>();
            foreach (HazusAOI item in this)
            {
                if (item.IsSelected == true)
                {
                    fipsCodes.Add(item.FipsCode);
                }
            }

            return fipsCodes;
        }
    }

    /// <summary>
    /// A custom object that stores Hazus AOI info .
    /// </summary>
    public class HazusAOI : INotifyPropertyChanged
    {
        #region Local Variable Declarations

        //note: these store the IDs and Names of the source features
        private string _fips;
        private string _name;

        private string _parentFips;

        private bool _selected;

        #endregion

        #region Constructors

        public HazusAOI(string fipsCode, string regionName, ecv_RABoundaryType featureType)
        {
            this._fips = fipsCode;
            this._name = regionName;
            // The parent code is derived once here from the type passed in and is not recomputed
            // later.
            this._parentFips = GetParentFipsCode(this._fips, featureType);
            this._selected = false;
        }

        /// <summary>
        /// Takes the leading digits of the code: counties keep 2 and tracts keep 5. For example,
        /// county "06037" gives "06" and tract "06037101100" gives "06037". State codes, and codes
        /// shorter than the prefix, give an empty string.
        /// </summary>
        public static string GetParentFipsCode(string fipsCode, ecv_RABoundaryType featureType)
        {
            string parentFips = "";
            int substrLength;
            switch (featureType)
            {
                case ecv_RABoundaryType.County :
                    substrLength = 2;
                    break;
                case ecv_RABoundaryType.Tract :
                    substrLength = 5;
                    break;
                default :
                    substrLength = -1;
                    break;
            }

            if (substrLength == -1 || fipsCode.Length < substrLength)
            {
                parentFips = "";
            }
            else
            {
                parentFips = fipsCode.Substring(0, substrLength);
            }

            return parentFips;
        }

        #endregion

        #region Properties

        public string FipsCode
        {
            get
            {
                return this._fips;
            }
        }

        public string Name
        {
            get
            {
                return this._name;
            }
        }

        public bool IsSelected
        {
            get
            {
                return this._selected;
            }
            // Compares first so that bound views are notified only when the value actually
            // changes.
            set
            {
                if (this._selected != value)
                {
                    this._selected = value;
                    this.NotifyPropertyChanged("IsSelected");
                }
            }
        }

        public string ParentFipsCode
        {
            get
            {
                return this._parentFips;
            }
        }

        #endregion

        #region Utility Methods

        /// <summary>
        /// Two AOIs are equal when both FIPS code and name match case-sensitively; selection state
        /// and parent code take no part.
        /// </summary>
        public override bool Equals(Object obj)
        {
            if (base.Equals(obj) == true)
            {
                return true;
            }

            HazusAOI hfc = obj as HazusAOI;
            if (hfc == null)
            {
                return false;
            }

            if (String.Compare(hfc.FipsCode, this.FipsCode) != 0 ||
                String.Compare(hfc.Name, this.Name) != 0)
            {
                return false;
            }

            return true;
        }
        #endregion

        #region INotifyPropertyChanged Members

        public event System.ComponentModel.PropertyChangedEventHandler PropertyChanged;

        /// <summary>
        /// Copies nothing and checks the handler for null so that raising with no subscribers is
        /// skipped.
        /// </summary>
        private void NotifyPropertyChanged(string propName)
        {
            if (this.PropertyChanged != null)
            {
                this.PropertyChanged(this, new System.ComponentModel.PropertyChangedEventArgs(propName));
            }
        }
        #endregion

    }

    #endregion


    #region Support Classes
    /// <summary>
    /// Groups the choices for an export: lookup maps, multipliers, target study region and source
    /// building layer. It can copy itself and persist to a dictionary; the region and layer objects
    /// themselves are stored only as an ID and a name.
    /// </summary>
    public class ExportSettings : ICloneable, IDisposable
    {
        private BOMultiplerCollection _multipliers;
        private S360_UDFLookupCollection _boLookupMaps;
        private S360_UDFLookupCollection _efLookupMaps;

        private HazusStudyRegion _targetStudyRegion;

        private ICVLayer _sourceBldgLayer;
        private bool _selBldgsOnly;
        private ecv_ExportBldgLayerType _bldgLayerType;
        private string _sourceBldgLyrName;
        /// <summary>
        /// Kept apart from _targetStudyRegion so a region ID read by Load remains available when no
        /// region object is set.
        /// </summary>
        private int _studyRegionID;

        public ExportSettings()
        {
            this._boLookupMaps = new S360_UDFLookupCollection();
            this._efLookupMaps = new S360_UDFLookupCollection();

            this._multipliers = new BOMultiplerCollection();
        
            this._targetStudyRegion = null;      
            this._sourceBldgLayer = null;
            this._selBldgsOnly = false;
            this._bldgLayerType = ecv_ExportBldgLayerType.Buildout;
            this._sourceBldgLyrName = "";
            this._studyRegionID = -1;
        }

        public S360_UDFLookupCollection LandUseCodeMaps
        {
            get { return _boLookupMaps; }
            set { _boLookupMaps = value; }
        }

        public BOMultiplerCollection Multiplers
        {
            get { return _multipliers; }
            set { _multipliers = value; }
        }

        public S360_UDFLookupCollection EFCodeMaps
        {
            get { return _efLookupMaps; }
            set { _efLookupMaps = value; }
        }

        public HazusStudyRegion TargetHazusRegion
        {
            get
            {
                return this._targetStudyRegion;
            }
            // Setting null leaves the previously stored region ID in place; only a non-null region
            // updates it.
            set
            {
                this._targetStudyRegion = value;
                if (_targetStudyRegion != null)
                {
                    this._studyRegionID = this._targetStudyRegion.ID;
                }
            }
        }

        public int TargetHazusRegionID
        {
            get
            {
                return this._studyRegionID;
            }
        }

        public ICVLayer SourceBuildingLayer
        {
            get
            {
                return this._sourceBldgLayer;
            }
            // Keeps the stored name in step with the layer: its name when set, an empty string
            // when cleared.
            set
            {
                this._sourceBldgLayer = value;
                if (_sourceBldgLayer != null)
                {
                    this._sourceBldgLyrName = _sourceBldgLayer.Name;
                }
                else
                {
                    this._sourceBldgLyrName = "";
                }

            }
        }

        public string SourceBuildingLayerName
        {
            get
            {
                return _sourceBldgLyrName;
            }
        }

        public bool UseSelectedBuildings
        {
            get
            {
                return _selBldgsOnly;
            }
            set
            {
                _selBldgsOnly = value;
            }
        }

        public ecv_ExportBldgLayerType BuildingLayerType
        {
            get
            {
                return this._bldgLayerType;
            }
            set
            {
                if (value != _bldgLayerType)
                {
                    this._bldgLayerType = value;
                }
            }
        }     

        /// <summary>
        /// Calls Clone on the source's lookup maps and multipliers, but shares the region and layer
        /// objects by reference. The ID and layer name are then copied from the source fields, so
        /// they match even when the source holds no region or layer object.
        /// </summary>
        public void ApplySettings(ExportSettings settings)
        {        
            this._boLookupMaps = settings.LandUseCodeMaps.Clone();
            this._efLookupMaps = settings._efLookupMaps.Clone();
            this._multipliers = settings.Multiplers.Clone();
            this._targetStudyRegion = settings.TargetHazusRegion;
            this._sourceBldgLayer = settings.SourceBuildingLayer;
            this._selBldgsOnly = settings.UseSelectedBuildings;
            this.BuildingLayerType = settings.BuildingLayerType;
            this._studyRegionID = settings.TargetHazusRegionID;
            this._sourceBldgLyrName = settings.SourceBuildingLayerName;
          
        }

        public object Clone()
        {
            ExportSettings copy = new ExportSettings();
            copy.ApplySettings(this);
            return copy;
        }

        /// <summary>
        /// Passes each nested dictionary to the Load method of the existing collection instead of
        /// replacing it. The layer object and the region object are not restored, only their name
        /// and ID.
        /// </summary>
        public void Load(System.Collections.IDictionary settings)
        {
            if (settings["BOLookups"] != null)
            {
                this._boLookupMaps.Load((System.Collections.IDictionary)settings["BOLookups"]);
            }
            if (settings["EFLookups"] != null)
            {
                this._efLookupMaps.Load((System.Collections.IDictionary)settings["EFLookups"]);
            }
            if (settings["BOMultipliers"] != null)
            {
                this._multipliers.Load((System.Collections.IDictionary)settings["BOMultipliers"]);
            }
            if (settings["BldgLyrName"] != null)
            {
                this._sourceBldgLyrName = Convert.ToString(settings["BldgLyrName"]);
            }
            if (settings["BldgLyrType"] != null)
            {
                // The type name is parsed without regard to case; an unknown name throws
                // ArgumentException.
                this._bldgLayerType = (ecv_ExportBldgLayerType)Enum.Parse(typeof(ecv_ExportBldgLayerType), Convert.ToString(settings["BldgLyrType"]), true);
            }
            if (settings["RegionID"] != null)
            {
                this._studyRegionID = Convert.ToInt32(settings["RegionID"]);
            }
        }

        public void Save(System.Collections.IDictionary settings)
        {
            System.Collections.IDictionary boLookupDict = new System.Collections.Hashtable();
            this._boLookupMaps.Save(boLookupDict);
            settings["BOLookups"] = boLookupDict;

            System.Collections.IDictionary efLookupDict = new System.Collections.Hashtable();
            this._efLookupMaps.Save(efLookupDict);
            settings["EFLookups"] = efLookupDict;

            System.Collections.IDictionary multsDict = new System.Collections.Hashtable();
            this._multipliers.Save(multsDict);
            settings["BOMultipliers"] = multsDict;

            settings["BldgLyrName"] = this._sourceBldgLyrName;
            settings["BldgLyrType"] = this._bldgLayerType.ToString();
            // The region ID is written as text; Load turns it back into an int with
            // Convert.ToInt32.
            settings["RegionID"] = this._studyRegionID.ToString();
        }

        #region IDisposable Members

        /// <summary>
        /// An explicit interface member, reachable only through an IDisposable reference or a using
        /// block; it only drops the reference to the source layer.
        /// </summary>
        void IDisposable.Dispose()
        {
            if (_sourceBldgLayer != null)
            {
                try
                {
                    _sourceBldgLayer = null;
                }
                catch (Exception)
                {
                    throw;
                }
            }
        }

        #endregion
    }
    #endregion
}
