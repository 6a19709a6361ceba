/*
 * Keeps the per-analysis state of a suitability decision tool that registers itself with COM. That
 * state is the measure attributes, the attributes to preserve, the last edited measure, an
 * indexing flag, and a versioned collection of factor summaries for each measure id. Start must
 * run first, since Load, Save and AddAttributeFactor all reach the analysis it stores. Load
 * resolves stored Guid strings back into attributes, and Save writes them out again, turning each
 * factor collection into a nested Hashtable keyed by factor name. The edit methods change the
 * factor table between loads and saves, and NeedToUpdateFactors checks each collection's version
 * against a fixed threshold.
 */
using System;
using System.Collections;
using System.Data;
using System.Windows.Forms;
using System.Runtime.InteropServices;
using RenmeLix.Analysis;
using ActiproSoftware.Wizard;
using ESRI.ArcGIS.Geodatabase;
using ESRI.ArcGIS.ADF.CATIDs;
using ESRI.ArcGIS.Framework;
using ESRI.ArcGIS.esriSystem;
using ESRI.ArcGIS.Geometry;


namespace RenmeLix.Suitability
{
	/// <summary>
	/// Summary description for SuitabilityDecisionTool.
	/// </summary>

	[ComVisible(true)]
	[GuidAttribute(ClassId)]
	[ProgId(ProgId)]
	public class SuitabilityDecisionTool : ICVDecisionTool
    {
		/// <summary>
		/// Set only by Start. Load uses it to resolve ids, and Save and AddAttributeFactor use its
		/// Version, so calling any of these before Start throws a NullReferenceException.
		/// </summary>
		private ICVAnalysis _Analysis;
		private ArrayList _AttributeList;
		private ICVAttribute _attrLastMeasure;
		/// <summary>
		/// Scratch table that Save rebuilds each time it runs. After Load it is the very Hashtable
		/// object taken from the settings, not a copy.
		/// </summary>
		private Hashtable _htAttributes;
		private Hashtable _htPreserveAttributes;
		/// <summary>
		/// Filled by Load from the keys of the stored preserve table, and written back by Save as
		/// an id-to-0 map in which only the keys matter.
		/// </summary>
		private ArrayList _PreserveAttributeList;


		private ecv_DecisionToolStatus _Status;
		private bool _createAttributeIndexes;
		/// <summary>
		/// Maps an attribute id string, in Guid.ToString form, to its StoredFactorCollection. Load
		/// can add entries for ids that did not resolve to an attribute, but Save writes factors
		/// only for attributes in the list, so those entries are dropped on the next save.
		/// </summary>
		private Hashtable _htAttributeFactors;

		#region Constants
			// Constants
			private const string _KEY_ATTRIBUTES = "The list of suitability measure attributes stored in this analysis.";
			/// <summary>
			/// These descriptive strings are the actual keys in the settings dictionary, so
			/// changing any text leaves earlier saved settings unread under that key.
			/// </summary>
			private const string _KEY_LASTMEASURE = "The last suitability measure modified by the user.";
			private const string _KEY_PRESERVEATTRIBUTES = "The list of attributes referenced by the suitability calculations and not to be deleted.";
			private const string _KEY_CREATEINDEXES = "Automatically create attribute indexes";
			/// <summary>
			/// Stored inside each factor-collection Hashtable next to the factor names. Its value
			/// is a Version rather than a Hashtable, which is how HashtableToFactorCollection skips
			/// it when it reads factors.
			/// </summary>
			private const string _KEY_VERSION = "CreatedAtAnalysisVersion";
			/// <summary>
			/// Collections with no version, or a version below 4.3.70, are reported by
			/// NeedToUpdateFactors as needing an update.
			/// </summary>
			private Version _updatedVersion;

			/// <summary>
			/// The same value feeds the COM GuidAttribute and CLSID, and CLSID is the key
			/// LoadFromTemplate uses to find this tool's settings in another analysis.
			/// </summary>
			public const string ClassId = "648E78B7-7B17-4c5e-BCA8-760B8F15CF8F";
			public const string InterfaceId = "DDFFCC3D-C4CE-494a-898A-42D81AAD1CDD";
			public const string EventsId = "F1B4259C-314A-410c-9F23-F4344D587C73";
			public const string ProgId = "RenmeLix.Suitability.DecisionTool";
		#endregion

		#region ICVTool
		/// <summary>
		/// Starts with empty lists and tables, no last measure, and automatic indexing switched on.
		/// </summary>
		public SuitabilityDecisionTool()
		{
			_AttributeList = new ArrayList();
			_attrLastMeasure = null;
			_htAttributes = new Hashtable();
			_htPreserveAttributes = new Hashtable();
			_PreserveAttributeList = new ArrayList();
			_createAttributeIndexes = true;
			_htAttributeFactors = new Hashtable();
			_updatedVersion = new Version(4, 3, 70);
		}

		/// <summary>
		/// Runs during COM registration and hands the work to CVDecisionTool.Register. Any
		/// exception is caught and ignored, so registration itself goes on.
		/// </summary>
		[ComRegisterFunction,ComVisibleAttribute(false)]
		public static void OnRegister( string regKey )
		{
			try
			{
				CVDecisionTool.Register( regKey );
			}
			catch (Exception )
			{

			}
		}

		[ComUnregisterFunction,ComVisibleAttribute(false)]
		public static void OnUnregister( string regKey )
		{
			try
			{	
				CVDecisionTool.Unregister( regKey );
			}
			catch (Exception )
			{

			}
		}


 

		public static string ToolName
		{
			get{return "Suitability";}
		}
		public Guid CLSID
		{
			get{return new System.Guid(ClassId);}

		}

		public string CommandID
		{
			get{return "RenmeLix.Suitability.SuitabilityCmd";}
		}

		public string CommandCategory
		{
			get{return "3cvdecision";}
		}

		public string Name
		{
			get{return "Suitability";}
		}

		public bool RequiresLicense
		{
			get{return false;}
		}
		public int LicenseModule
		{
			get{return 0;}
		}
		public void Shutdown()     
		{

		}
		/// <summary>
		/// Only stores the analysis; the number argument is not read and the result is always true.
		/// </summary>
		public bool Start(ICVAnalysis analysis, long SecretNumber)
		{
			_Analysis = analysis;
			 
			return true;
		}

		/// <summary>
		/// Forwards with 0, so moduleEnabled has no effect on the result.
		/// </summary>
		public bool Start(ICVAnalysis analysis, bool moduleEnabled)
		{
			return Start(analysis, 0);
		}



		/// <summary>
		/// Always reports Enabled; the _Status field is not consulted.
		/// </summary>
		public ecv_DecisionToolStatus Status
		{
			get{return ecv_DecisionToolStatus.Enabled;}

		}

		public bool VerifySecretNumber( long iSecret)
		{
			return true;
		}



		/// <summary>
		/// Each section is read only when its key is present, so a missing key leaves the current
		/// state unchanged. The lists are appended to and never cleared, which means loading twice
		/// can list an attribute twice; Save removes duplicates by id. A malformed id string makes
		/// new Guid throw a FormatException.
		/// </summary>
		public bool Load(IDictionary settings)
		{
			string sLastMeasure;
			ICVAttribute attr;

			if (settings.Contains(_KEY_ATTRIBUTES))
			{
				AttributeHash = (Hashtable)settings[_KEY_ATTRIBUTES];
				// An id that GetByID cannot resolve is left out of the list, but its factors are
				// still loaded below.
				foreach (string sAttrID in AttributeHash.Keys)
				{
                    attr = _Analysis.Attributes.GetByID(new Guid(sAttrID));

                    if (attr != null)
                    {
                        _AttributeList.Add(attr);
                    }

                    //load factors for this attribute.
                    if (AttributeHash[sAttrID] is Hashtable)
                    {
                        StoredFactorCollection factorColl = HashtableToFactorCollection(AttributeHash[sAttrID] as Hashtable);
                        // The factor table is never cleared, so when Load runs twice on the same
                        // instance, for example Load followed by LoadFromTemplate, the later
                        // factors replace the earlier ones for the same id.
                        _htAttributeFactors[sAttrID] = factorColl;
                    }
				}
			}

			// Load Last Measure
			if (settings.Contains(_KEY_LASTMEASURE))
			{
				sLastMeasure = Convert.ToString(settings[_KEY_LASTMEASURE]);
				// Save writes an empty string when there is no last measure. Blank or whitespace
				// text therefore leaves LastMeasure as it was instead of being parsed as a Guid.
				if (sLastMeasure.Trim() != "")
				{
					LastMeasure = _Analysis.Attributes.GetByID(new Guid(sLastMeasure));
				}
			}

			// Load Preserve Attributes
			if (settings.Contains(_KEY_PRESERVEATTRIBUTES))
			{
				PreserveAttributeHash = (Hashtable)settings[_KEY_PRESERVEATTRIBUTES];
				foreach (string sAttributeID in PreserveAttributeHash.Keys)
				{
					attr  = _Analysis.Attributes.GetByID(new Guid(sAttributeID));

					if (attr != null)
					{
						_PreserveAttributeList.Add(attr);
					}
				}					
			}

			// Load Automatic Indexing
			if (settings.Contains(_KEY_CREATEINDEXES))
			{
					Boolean result = true;
                    // TryParse sets result to false when parsing fails. So "True" or "true" keeps
                    // indexing on, while text such as "1" or "yes" turns it off.
                    Boolean.TryParse(settings[_KEY_CREATEINDEXES].ToString(), out result);
                    _createAttributeIndexes = result;
			}

			return true;
		}
 


		/// <summary>
		/// Writes the attribute ids with their factors, the last measure, the preserve ids and the
		/// indexing flag into the given dictionary.
		/// </summary>
		public void Save(IDictionary settings)
		{
			// Save attributes
			if (Attributes != null)
			{
				if (Attributes.Count > 0)
				{
					// A fresh table each time keeps removed attributes from lingering. The
					// settings entry then refers to this same object.
					AttributeHash = new Hashtable();

					foreach (ICVAttribute attr in _AttributeList)
					{
						if (!AttributeHash.ContainsKey(attr.ID.ToString()))
                        {
							// An attribute with no recorded factors is saved as an empty
							// collection stamped with the analysis version. When factors exist,
							// that stored collection replaces the default.
							StoredFactorCollection factorColl = new StoredFactorCollection(_Analysis.Version); //will contain deserialized attribute factors
                            if (_htAttributeFactors.ContainsKey(attr.ID.ToString()))
                            {
                                factorColl = _htAttributeFactors[attr.ID.ToString()] as StoredFactorCollection;
							}

							AttributeHash.Add(attr.ID.ToString(), FactorCollectionToHash(factorColl)); 
						}
					}
					// When the list is empty an existing entry is blanked below, so an older
					// stored list does not remain in the settings.
					settings[_KEY_ATTRIBUTES] = AttributeHash;
				}
				else if (settings.Contains(_KEY_ATTRIBUTES))
				{
					settings[_KEY_ATTRIBUTES] = new Hashtable();
				}
			}

			// Save Last Measure
			if (LastMeasure != null)
			{					
				// Stored as the Guid string that Load turns back into an attribute.
				settings[_KEY_LASTMEASURE] = LastMeasure.ID.ToString();
			}
			else
			{
				if (settings.Contains(_KEY_LASTMEASURE))
				{
					settings[_KEY_LASTMEASURE] = "";
				}
			}

			// Save Preserve Attributes
			if (PreserveAttributes.Count > 0)
			{
 				// Unlike the attribute list, an empty preserve list leaves any existing stored
 				// entry untouched.
 				PreserveAttributeHash = new Hashtable();

				foreach (ICVAttribute attr in _PreserveAttributeList)
				{
					if (!PreserveAttributeHash.ContainsKey(attr.ID.ToString()))
					{
						PreserveAttributeHash.Add(attr.ID.ToString(), 0);
					}
				}
				settings[_KEY_PRESERVEATTRIBUTES] = PreserveAttributeHash;
			}


			// Save Automatic Indexing
			settings[_KEY_CREATEINDEXES] = _createAttributeIndexes;
		}


		/// <summary>
		/// Merges the template's settings into the current state through Load. Ids are resolved
		/// against the analysis given to Start, not the template, so attributes missing there are
		/// not listed.
		/// </summary>
		public bool LoadFromTemplate(ICVAnalysis templateAnalysis)
		{
			Load(templateAnalysis.Tools.GetToolSettings(CLSID));
			return true;
		}

		#endregion

		#region Public Members

		private Hashtable AttributeHash
		{
			get { return _htAttributes; }
			set { _htAttributes = value; }
		}
		/// <summary>
		/// Returns the live list, so callers that add or remove items change what Save writes.
		/// </summary>
		public IList Attributes
		{
			get{return _AttributeList;}
		}

		private Hashtable PreserveAttributeHash
		{
			get { return _htPreserveAttributes; }
			set { _htPreserveAttributes = value; }
		}

		public IList PreserveAttributes
		{
			get{return _PreserveAttributeList;}
		}

		public ICVAttribute LastMeasure
		{
			get{return _attrLastMeasure;}
			set{_attrLastMeasure = value;}
		}

		public bool AutomaticallyIndexAttributes
		{
			get{return _createAttributeIndexes;}
			set{_createAttributeIndexes = value;}
		}

        /// <summary>
        /// Empties the collection in place and keeps the entry and its Version. NeedToUpdateFactors
        /// therefore gives the same answer after clearing as before.
        /// </summary>
        public void ClearAttributeFactors(ICVAttribute suitabilityAttribute)
        {
            if (suitabilityAttribute == null) { return; }
            StoredFactorCollection factorColl;
            string sAttrID = suitabilityAttribute.ID.ToString();
            if (_htAttributeFactors.ContainsKey(sAttrID))
            {
                factorColl = _htAttributeFactors[sAttrID] as StoredFactorCollection;
                factorColl.Clear();
                _htAttributeFactors[sAttrID] = factorColl;
            }
        }

		/// <summary>
		/// Example: factors "Slope" and "Roads" at version 4.3.70 become {"Slope": table, "Roads":
		/// table, "CreatedAtAnalysisVersion": Version}. Hashtable.Add throws an ArgumentException
		/// on a duplicate name, and a factor named like the version key would clash with it.
		/// </summary>
		private Hashtable FactorCollectionToHash(StoredFactorCollection factorColl)
		{
			Hashtable htFactorCollection = new Hashtable();
			foreach(StoredFactorSummary fct in factorColl)
			{
                Hashtable htFactorSummary = fct.ToHashtable();
				htFactorCollection.Add(fct.Name, htFactorSummary);
			}
            if (factorColl.Version != null)
            {
                htFactorCollection.Add(_KEY_VERSION, factorColl.Version);
            }
            return htFactorCollection;
		}

        /// <summary>
        /// Every value that is a Hashtable becomes one summary, so the version entry and any other
        /// non-table value are skipped. Factor order follows Hashtable enumeration, not the order
        /// they were saved in.
        /// </summary>
        private StoredFactorCollection HashtableToFactorCollection(Hashtable hshTbl)
        {
            StoredFactorCollection factorColl = new StoredFactorCollection();

            StoredFactorSummary factorSummary;
            Hashtable htTemp;
            foreach (object oTemp in hshTbl.Values)
            {
                if (oTemp is Hashtable)
                {
                    htTemp = oTemp as Hashtable;
                    factorSummary = new StoredFactorSummary();
                    factorSummary.ParseHashtable(htTemp);
                    factorColl.Add(factorSummary);
                }
            }
            bool bContainsKeyVersion = hshTbl.ContainsKey(_KEY_VERSION);
            if (bContainsKeyVersion)
            {
                try
                {
                    // For example "4.3" parses to 4.3, whose missing build number ranks it below
                    // 4.3.70. Unparseable text falls to the catch, and the null version then
                    // counts as needing an update.
                    factorColl.Version = new Version(hshTbl[_KEY_VERSION].ToString());
                }
                catch
                {
                    factorColl.Version = null;
                }
            }
            else
            {
                factorColl.Version = null;
            }
                       
    


            return factorColl;
        }

        /// <summary>
        /// Builds a stored summary from the tag and files it under the measure's id. Rule and
        /// FormulaType strings are parsed only when they exactly match a defined enum name;
        /// otherwise they fall back to Higher and Undefined.
        /// </summary>
        internal void AddAttributeFactor(ICVAttribute suitabilityAttribute, FactorSummaryTag summaryTag)
        {
            FactorRule eRule = FactorRule.Higher;
            if (Enum.IsDefined(typeof(FactorRule),summaryTag.Rule))
            {
                eRule = (FactorRule)Enum.Parse(typeof(FactorRule),summaryTag.Rule);
            }
            
            StoredFactorSummary factorSummary = new StoredFactorSummary(summaryTag.Name, summaryTag.WhereClause, eRule, Guid.Empty, Guid.Empty);
            
            

            FactorType eFormulaType = FactorType.Undefined;
            if (Enum.IsDefined(typeof(FactorType), summaryTag.FormulaType))
            {
                eFormulaType = (FactorType)Enum.Parse(typeof(FactorType),summaryTag.FormulaType);
            }

            factorSummary.FormulaType = eFormulaType;

            // Optional tag parts are copied only when present, so a null leaves the summary's own
            // default in place.
            if (summaryTag.Attribute != null)
            {
                factorSummary.Attribute = summaryTag.Attribute.ID;
            }

            if (summaryTag.TargetLayer != null)
            {
                factorSummary.TargetLayer = summaryTag.TargetLayer.ID;
            }

            if (summaryTag.TargetField != null)
            {
                factorSummary.TargetField = summaryTag.TargetField.ID;
            }

            bool bIsRequired = summaryTag.IsRequired;
            factorSummary.IsRequired = bIsRequired;

            if (summaryTag.MaxDistance != null)
            {
                factorSummary.MaxDistance = summaryTag.MaxDistance;
            }

            if (summaryTag.RequiredOperator != null)
            {
                factorSummary.RequiredOperator = summaryTag.RequiredOperator;
            }

            if (summaryTag.RequiredInput != null)
            {
                factorSummary.RequiredInput = summaryTag.RequiredInput;
            }

            if (summaryTag.ProximityType != null)
            {
                factorSummary.ProximityType = summaryTag.ProximityType;
            }

            factorSummary.IsWeighted = summaryTag.IsWeighted;

            factorSummary.HasYesNoOption = summaryTag.HasYesNoAssumption;


            StoredFactorCollection factorColl;
            string attrID = suitabilityAttribute.ID.ToString();
            // An existing collection gets the summary added with replacement by name and is
            // restamped with the analysis version, which marks it as current. A null
            // suitabilityAttribute throws before either branch.
            if (_htAttributeFactors.ContainsKey(attrID))
            {
                factorColl = _htAttributeFactors[attrID] as StoredFactorCollection;
                factorColl.Add(factorSummary, true);
                factorColl.Version = _Analysis.Version;
                _htAttributeFactors[attrID] = factorColl;
            }
            else
            {
                factorColl = new StoredFactorCollection(_Analysis.Version);
                factorColl.Add(factorSummary, true);
                _htAttributeFactors.Add(attrID, factorColl);
            }

        }

        /// <summary>
        /// Acts only when the attribute is in the list and then drops its factors too. The preserve
        /// list and LastMeasure are not changed.
        /// </summary>
        public void RemoveSuitabilityAttribute(ICVAttribute attribute)
        {
            if (Attributes.Contains(attribute))
            {
                Attributes.Remove(attribute);
                if (_htAttributeFactors.Contains(attribute.ID.ToString()))
                {
                    _htAttributeFactors.Remove(attribute.ID.ToString());
                }
            }
        }

        /// <summary>
        /// Returns null when no factors were ever stored for the id, so callers must check the
        /// result.
        /// </summary>
        internal StoredFactorCollection GetFactorSummaries(Guid suitabilityAttributeID)
        {
            string sAttributID = suitabilityAttributeID.ToString();
            if (_htAttributeFactors.ContainsKey(sAttributID))
            {
                return _htAttributeFactors[sAttributID] as StoredFactorCollection;
            }
            return null;
        }

        /// <summary>
        /// Worked cases: a missing collection or a null version gives true. Version 4.3.69 gives
        /// true, while 4.3.70 and 4.4 give false.
        /// </summary>
        internal bool NeedToUpdateFactors(Guid suitabilityAttributeID)
        {
            StoredFactorCollection factorColl = GetFactorSummaries(suitabilityAttributeID);
            Version factorVersion = null;
            if (factorColl != null)
            {
                factorVersion = factorColl.Version;
            }
            if (factorVersion == null || (factorVersion.CompareTo(_updatedVersion) < 0)) //if code version is greater than the attribute factor version then need to update.
            {
                return true;
            }
            else
            {
                return false;
            }
        }
		#endregion
		
	}

    /// <summary>
    /// Collection class inherits from the List collection class.
    /// The new class stores factor summaries together with a version.
    /// </summary>
    internal class StoredFactorCollection : System.Collections.Generic.List<StoredFactorSummary>
    {
        private Version _version;
        /// <summary>
        /// Leaves Version null, which HashtableToFactorCollection then sets from the stored data.
        /// </summary>
        public StoredFactorCollection()
            : base()
        { }

        public StoredFactorCollection(Version version)
            : this()
        {
            _version = version; //should be the low end of the range on the analysis.
        }

        public void Add(StoredFactorSummary factorSummary, bool replaceIfExisting)
        {
            if (factorSummary != null)
            {
                // Matching uses the string indexer, so a summary counts as existing when its
                // Name, the key it is saved under, matches, not its Attribute id (empty for every
                // factor without one). Without replaceIfExisting a duplicate is silently dropped.
                StoredFactorSummary storedFactorSummary = this[factorSummary.Name];
                if (storedFactorSummary != null)
                {
                    if (replaceIfExisting)
                    {
                        // The found summary's position is reused, so the replacement keeps its
                        // place in the list order.
                        int i = IndexOf(storedFactorSummary);
                        if (i >= 0 && i < base.Count)
                        {
                            RemoveAt(i);
                        }
                        Insert(i, factorSummary);
                    }
                }
                else
                {
                    Add(factorSummary);
                }
            }
        }

        public Version Version
        {
            get { return _version; }
            set { _version = value; }
        }

        /// <summary>
        /// A string key matches Name with case-sensitive equality, and a Guid key matches the
        /// Attribute id by comparing strings. The first match is returned; any other key type, or
        /// no match, gives null.
        /// </summary>
        public StoredFactorSummary this[object key]
        {
            get
            {
                if (key is string)
                {
                    foreach (StoredFactorSummary summary in this)
                    {
                        if (summary.Name == (string)key)
                        {
                            return summary;
                        }
                    }
                }
                else if (key is Guid)
                {
                    string sAttrID = key.ToString();
                    foreach (StoredFactorSummary summary in this)
                    {
                        if (summary.Attribute.ToString() == sAttrID)
                        {
                            return summary;
                        }
                    }
                }
                return null;
            }
        }
    }

	/// <summary>
	/// Summary description for SuitabilityHelp.
	/// </summary>
	public class SuitabilityHelp
	{
		// Html help file
		public const string HTML_HELP_FILE = "Scenario_360_help.chm";

		// suitability analysis wizard
		public const string Setting_up_suitability_measures = @"Suitability_Wizard\Setting_up_suitability_measures.htm";

		// suitability analysis factor editor
		public const string Creating_a_new_suitability_factor = @"Suitability_Wizard\Creating_a_new_suitability_factor.htm";
		/// <summary>
		/// Paths relative to the root of the compiled help file named above.
		/// </summary>
		public const string Setting_up_suitability_factors = @"Suitability_Wizard\Setting_up_suitability_factors.htm";

		/// <summary>
		/// The fragment after the hash selects an anchor inside the topic page.
		/// </summary>
		public const string Specifying_a_TimeScope_build_order = @"TimeScope\Setting_up_a_TimeScope_analysis\Specifying_a_TimeScope_build_order.htm#a3";

		public const int FactorTypes = 121;
		public const int ProximityFactorType = 170;
	}
}
