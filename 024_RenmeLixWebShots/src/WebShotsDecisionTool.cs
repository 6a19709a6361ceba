/*
 * Keeps the settings of the WebShots decision tool in memory and moves them to and from the
 * string-keyed settings dictionary that the host analysis hands to Save and Load. Save turns each
 * component collection into a hashtable of component name to description, and each ordered list
 * into a hashtable keyed "0", "1", "2". Load reverses this. Whether the settings-initialized key
 * is present decides how the component hashtables are read. When that key is absent, Load accepts
 * the older layouts, adds descriptions from separate hashtables once all collections are built,
 * and clears logo values that match resource strings. The remaining members are COM registration
 * hooks, fixed decision-tool answers and plain property wrappers over the fields.
 */
using System;
using System.Collections;
using System.Runtime.InteropServices;
using System.Windows.Forms;
using ESRI.ArcGIS.Framework;
using ESRI.ArcGIS.ArcMapUI;
using RenmeLix.Analysis;

namespace RenmeLix.WebShots
{
    /// <summary>
    /// COM-visible decision tool. Its Guid and ProgId attributes repeat the ClassId and ProgId
    /// constants declared further down, so a change to one must be made to the other as well.
    /// </summary>
    [Guid("E0331DD6-D296-40ed-855F-6C6DCC12CA34")]
    [ComVisible(true)]
    [ProgId("RenmeLix.WebShots.DecisionTool")]
    public class WebShotsDecisionTool : ICVDecisionTool
    {
        #region Member variables
        //key names for the saved settings
        private const string _sANALYSISDESC = "WebShot Analysis Description";
        /// <summary>
        /// These strings are the exact keys Save writes and Load matches in its switch. Renaming
        /// one means settings saved under the old text are skipped by the default case.
        /// </summary>
        private const string _sASSUMPTIONDESCRIPTIONS = "WebShot Assumption Descriptions";
        private const string _sASSUMPTIONS = "Assumptions Exported to WebShots";
		private const string _sAUTHOR = "WebShots Author";
        private const string _sCHARTDESCRIPTIONS = "WebShot Chart Descriptions";
        private const string _sDIRPATHREPORTS = "Reports Directory Path";
        private const string _sIMAGETITLE = "Webshots Logo Image Title";
        private const string _sIMAGEURL = "Webshots Logo Image URL";
        private const string _sINCLUDEAFFECTEDCOMPONENTS = "Include Affected Charts and Indicators in Presentation?";
        private const string _sINCLUDEDATETIME = "Include Date/Time in Presentation Summary?";
        private const string _sINDICATORDESCRIPTIONS = "WebShot Indicator Descriptions";
        private const string _sLINKTOREPORTS = "Link To Reports?";
        private const string _sOPENWEBSHOTS = "Open WebShots Presentation After Wizard Closes?";
        private const string _sPRESENTATIONGRAPHIC = "Path to Presentation Graphic";
        private const string _sREPORTASSUMPTIONS = "Assumptions Reported in WebShot Presentation";
        private const string _sREPORTCHARTS = "Charts Reported in WebShot Presentation";
        private const string _sREPORTINDICATORS = "Indicators Reported in WebShot Presentation";
        private const string _sREPORTS = "Reports Listed For Presentation";
        private const string _sSCENARIODESCRIPTIONS = "WebShot Scenario Descriptions";
        private const string _sSCENARIOS = "Scenarios Exported to WebShots";
        private const string _sSLIDESHOW = "Slide Show Order";
	    private const string _sSUMMARY = "WebShots Summary";
        private const string _sTITLE = "WebShots Title";
        private const string _sWEBSHOTVALUES = "WebShot Settings";
        private const string _sWSASSUMPTIONDEFAULTS = "Defaults for Each WebShot Assumption";
        private const string _sWSASSUMPTIONNEWVALUES = "New Values for Each WebShot Assumption";
        private const string _sWSASSUMPTIONUSEVALUES = "Use Values for Each WebShot Assumption";
        private const string _sAddGraphic           = "Add Graphic?";
        /// <summary>
        /// Load checks whether this key is present, not what its value is. Save always writes it,
        /// so any dictionary that has been saved once is read in the newer name-to-description
        /// layout.
        /// </summary>
        private const string _settingsInitialized   = "WebShots Settings Initialized";
        /// <summary>
        /// Stored as the enum's integer value in string form, and parsed back with Convert.ToInt32.
        /// </summary>
        private const string _mapQuality            = "Output Map Image Quality";
        
        //a List of the reports that will be listed in the slide show, in the order that they will appear in the lst agenda.
        private ArrayList _alReports;
        /// <summary>
        /// Slide show entries and WebShot values are kept as ordered lists. They are saved through
        /// ArrayToHash and restored through HashToArray.
        /// </summary>
        private ArrayList _alSlideShow;
        private ArrayList _alWebShotValues;
        
        //the current Analysis, which we use to populate the variable assumptions and the names of other variables stored in other tools.
		private ICVAnalysis _Analysis;
        
        //boolean variables for each of the Webshot settings, which need initialization.
	    private bool _bIncludeAffectedComponents;
        private bool _bIncludeDateTime;
        private bool _bLinkToReports;
        private bool _bOpenWebShots;

        //WebShot Description Components
        private WSDescriptionComponents _variableAssumptions;
        /// <summary>
        /// Each collection holds components of one type, such as assumption, chart, indicator or
        /// scenario, each with a name and a WebShot description.
        /// </summary>
        private WSDescriptionComponents _reportAssumptions;
        private WSDescriptionComponents _reportCharts;
        private WSDescriptionComponents _reportIndicators;
        private WSDescriptionComponents _reportScenarios;

        //Hashtables to hold the WebShot assumption defaults and values.
        private Hashtable _htWSAssumptionDefaults;
        /// <summary>
        /// Load replaces these three tables wholesale with the saved hashtables, and Save writes
        /// back the same instances.
        /// </summary>
        private Hashtable _htWSAssumptionNewValues;
        private Hashtable _htWSAssumptionUseValues;

        //string variables for each of the Webshot settings, which need initialization.
        private string _sAnalysisDescription;
        private string _sPathToGraphic;
        private string _sReportsDirPath;
        private string _sWebShotsAuthor;
        private string _sWebShotsImageTitle;
        private string _sWebShotsImageURL;
        private string _sWebShotsSummary;
        private string _sWebShotsTitle;

        /// <summary>
        /// Mirrors the saved initialized flag. Load's choice of layout depends on whether the key
        /// is present, not on this field.
        /// </summary>
        private bool   _initialized;

        /// <summary>
        /// Defaults to Better until Load reads a saved integer.
        /// </summary>
        private OutputMapQuality _outMapQuality;

        private bool _addGraphic;
        #endregion

        #region Construction and Destruction

        /// <summary>
        /// Every field is set by InitTool, so a new tool starts with empty collections and default
        /// flags.
        /// </summary>
        public WebShotsDecisionTool()
        {
            InitTool();
        }

        /// <summary>
        /// Calls InitTool, which replaces every collection with a new instance rather than emptying
        /// it. A caller still holding one of the old collections keeps its contents.
        /// </summary>
        public void ClearTool()
        {
            InitTool();
        }

        /// <summary>
        /// Shared reset used by both the constructor and ClearTool, so the two always start from
        /// the same state.
        /// </summary>
        private void InitTool()
        {
            // The reports list starts as null, not empty. ArrayToHash treats null as empty, so
            // Save still writes an empty hashtable.
            _alReports = null;
            _alSlideShow = new ArrayList();
            _alWebShotValues = new ArrayList();

            _bIncludeAffectedComponents = true;
            _bIncludeDateTime = true;
            _bLinkToReports = false;
            _bOpenWebShots = false;

            _variableAssumptions = new WSDescriptionComponents();
            _reportAssumptions = new WSDescriptionComponents();
            _reportCharts = new WSDescriptionComponents();
            _reportIndicators = new WSDescriptionComponents();
            _reportScenarios = new WSDescriptionComponents();

            _htWSAssumptionDefaults = new Hashtable();
            _htWSAssumptionNewValues = new Hashtable();
            _htWSAssumptionUseValues = new Hashtable();

            _sAnalysisDescription = "";
            _sPathToGraphic = "";
            _sReportsDirPath = "";
            _sWebShotsAuthor = "";
            _sWebShotsImageTitle = "";
            _sWebShotsImageURL = "";
            _sWebShotsSummary = "";
            _sWebShotsTitle = "";
         
            _initialized = false;

            // Default map image quality used when the settings hold no saved value.
            _outMapQuality = OutputMapQuality.Better;

            _addGraphic     = false;
        }
        #endregion

        #region class factory registration
        //handle registration and unregistration of class as a decision tool

        [ComRegisterFunction()]
        [ComVisible(false)]
        public static void OnRegister(string regKey)
        {
            // Any exception from the helper is swallowed, so the registration callback itself
            // never throws.
            try
            {
                //register the control somewhere that our DLL can be tested against as a decision tool
                CVDecisionTool.Register(regKey);
            }
            catch (System.Exception)
            {
                //eat it
            }
        }

        [ComUnregisterFunction()]
        [ComVisible(false)]
        public static void OnUnregister(string regKey)
        {
            // Same handling as OnRegister: any failure while unregistering is swallowed.
            try
            {
                //unregister the control as a decision tool
                RenmeLix.Analysis.CVDecisionTool.Unregister(regKey);
            }
            catch (System.Exception)
            {
                //eat it
            }

        }
         #endregion 
        #region implements RenmeLix.Analysis.ICVDecisionTool
        /// <summary>
        /// ClassId must stay equal to the Guid attribute on the class, because CLSID is built from
        /// this string.
        /// </summary>
        public const string ClassId = "E0331DD6-D296-40ed-855F-6C6DCC12CA34";
        public const string InterfaceId = "CC525C15-2423-4e99-A1F2-925C74B7D4C1";
        public const string EventsId = "27205100-C51D-4568-9C7B-A787529FDAF7";
        public const string ProgId = "RenmeLix.WebShots.DecisionTool";

        //our class guid
        public System.Guid CLSID { get { return new System.Guid(ClassId); } }


        /// <summary>
        /// The host uses this class name to find the tool's command. The existing comment notes the
        /// interface stays inactive without a command.
        /// </summary>
        public string CommandID
        {
            get
            {
                //return the command class name here - if we don't have a command then the interface won't be active
                return "RenmeLix.WebShots.WebShotsWizardCmd";
            }
        }
        public string CommandCategory
        {
            get
            {
                //return the command category here - if we don't have a command then the interface won't be active
                return "Presentation";
            }
        }

        /// <summary>
        /// Reads every recognised key in one pass and ignores unknown keys. Keys must be strings,
        /// because the foreach casts each one to string. Description hashtables found under the
        /// older keys are only held during the loop and applied afterwards. This matters because
        /// hashtable key order is not fixed, so a description table may come up before the
        /// collection it belongs to. Always returns true, even when some entries could not be
        /// converted.
        /// </summary>
        public bool Load(System.Collections.IDictionary  settings)
        {
            Hashtable htReportAssumptionDescriptions = null;
            Hashtable htReportChartDescriptions = null;
            Hashtable htReportIndicatorDescriptions = null;
            Hashtable htReportScenarioDescriptions = null;
            WSDescriptionComponents wsComponents;

            // Key presence picks the layout. For example, a saved {"Pop":"growth"} read with the
            // key present gives a component named Pop whose description is "growth".
            bool bIsInitialized = settings.Contains(_settingsInitialized);

            // Properties are set through their setters. Values not present in the dictionary keep
            // whatever InitTool or an earlier Load left there.
            foreach (string sKey in settings.Keys)
            {
                switch (sKey)
                {
                    case _sANALYSISDESC:
                           AnalysisDescription = System.Convert.ToString(settings[sKey]);
                        break;
                    case _sASSUMPTIONDESCRIPTIONS:
                        htReportAssumptionDescriptions = settings[sKey] as Hashtable;
                        break;
                    case _sASSUMPTIONS:
                        // Assumptions and scenarios pass valuesAreBool as true. In the older
                        // layout {"Pop":"True","Jobs":"False"}, only Pop becomes a component.
                        wsComponents = HashToWSComponentCollection((Hashtable)settings[sKey],
                                                   ecv_ComponentType.Assumption, 
                                                   bIsInitialized, 
                                                   true);
                        // The helper returns null when conversion throws, and in that case the
                        // collection already in place is kept.
                        if (wsComponents != null)
                            Assumptions = wsComponents;
                        break;
                    case _sAUTHOR : 
                        WebShotsAuthor = System.Convert.ToString(settings[sKey]);
                        break;
                    case _sCHARTDESCRIPTIONS:
                        htReportChartDescriptions = settings[sKey] as Hashtable;
                        break;
                    case _sDIRPATHREPORTS: 
                        ReportsDirPath = System.Convert.ToString(settings[sKey]);
                        break;
                    case _sIMAGETITLE: 
                        WebShotsImageTitle = System.Convert.ToString(settings[sKey]);
                        break;
                    case _sIMAGEURL : 
                        WebShotsImageURL = System.Convert.ToString(settings[sKey]);
                        break;
                    case _sINCLUDEAFFECTEDCOMPONENTS:
                        IncludeAffectedComponents = System.Convert.ToBoolean(settings[sKey]);
                        break;
                    case _sINCLUDEDATETIME:
                        IncludeDateTime = System.Convert.ToBoolean(settings[sKey]);
                        break;
                    case _sINDICATORDESCRIPTIONS:
                        htReportIndicatorDescriptions = settings[sKey] as Hashtable;
                        break;
                    case _sLINKTOREPORTS:
                        LinkToReports = System.Convert.ToBoolean(settings[sKey]);
                        break;
                    case _sOPENWEBSHOTS:
                        OpenWebShots = System.Convert.ToBoolean(settings[sKey]);
                        break;
                    case _sPRESENTATIONGRAPHIC:
                        PathToGraphic = System.Convert.ToString(settings[sKey]);
                        break;
                    case _sREPORTASSUMPTIONS:
                        // Report assumptions, charts and indicators pass valuesAreBool as false.
                        // In the older layout each value is the component name, so {"0":"Pop"}
                        // gives a component named Pop.
                        wsComponents = HashToWSComponentCollection((Hashtable)settings[sKey], 
                                                   ecv_ComponentType.Assumption, 
                                                   bIsInitialized, 
                                                   false);
                        if (wsComponents != null)
                            ReportAssumptions = wsComponents;
                        break;
                    case _sREPORTCHARTS:
                        wsComponents= HashToWSComponentCollection((Hashtable)settings[sKey], 
                                                   ecv_ComponentType.Chart, 
                                                   bIsInitialized, 
                                                   false);
                        if (wsComponents != null)
                            ReportCharts = wsComponents;
                        break;
                    case _sREPORTINDICATORS:
                        wsComponents= HashToWSComponentCollection((Hashtable)settings[sKey], 
                                                  ecv_ComponentType.Indicator, 
                                                  bIsInitialized, 
                                                  false);
                        if (wsComponents != null)
                            ReportIndicators = wsComponents;
                        break;
                    case _sREPORTS :
                        // The setter turns the "0", "1"… keyed hashtable back into the ordered
                        // reports list.
                        ReportsHash  = (Hashtable)settings[sKey];
                        break;
                    case _sSCENARIODESCRIPTIONS:
                        htReportScenarioDescriptions = settings[sKey] as Hashtable;
                        break;
                    case _sSCENARIOS:
                        wsComponents= HashToWSComponentCollection((Hashtable)settings[sKey], 
                                                   ecv_ComponentType.Scenario, 
                                                   bIsInitialized, 
                                                   true);
                        if (wsComponents != null)
                            Scenarios = wsComponents;
                        break;
                    // The slide show order is rebuilt from the numeric string keys, so the order
                    // of the list follows the key numbers, not the hashtable's enumeration order.
                    case _sSLIDESHOW : SlideShowHash = (Hashtable)settings[sKey];
                        break;
                    case _sSUMMARY:
						WebShotsSummary = System.Convert.ToString(settings[sKey]);
						break;
                    case  _sWEBSHOTVALUES: 
                        WebShotValuesHash = (Hashtable)settings[sKey];
                        break;
                    case _sTITLE:
                        WebShotsTitle = System.Convert.ToString(settings[sKey]);
                        break;
                    case _sWSASSUMPTIONDEFAULTS:
                        WSAssumptionDefaults = (Hashtable)settings[sKey]; 
                        break;
                    case _sWSASSUMPTIONNEWVALUES:
                        WSAssumptionNewValues = (Hashtable)settings[sKey]; 
                        break;
                    case _sWSASSUMPTIONUSEVALUES:
                        WSAssumptionUseValues = (Hashtable)settings[sKey]; 
                        break;
                    case _settingsInitialized:
                        SettingsInitialized = System.Convert.ToBoolean(settings[sKey]);
                        break;
                    case _mapQuality:
                        // Enum.ToObject does not check the integer, so a saved number outside the
                        // defined members becomes an unnamed enum value instead of an error.
                        MapQuality = (OutputMapQuality)Enum.ToObject(typeof(OutputMapQuality), System.Convert.ToInt32(settings[sKey]));
                        break;
                    case _sAddGraphic:
                        AddGraphic = System.Convert.ToBoolean(settings[sKey]);
                        break;
                    default :
                        //nothing
                        break;
                }
            }

            // Only the older layout needs this second pass. It runs after the loop so that every
            // component collection already exists when descriptions are matched to it by component
            // name.
            if (!bIsInitialized)
            {
                // The assumption description table is applied to the Assumptions collection
                // (_variableAssumptions), not to ReportAssumptions.
                if (htReportAssumptionDescriptions != null)
                    Load40Descriptions(htReportAssumptionDescriptions, ref _variableAssumptions);

                if (htReportScenarioDescriptions != null)
                    Load40Descriptions(htReportScenarioDescriptions, ref _reportScenarios);

                if (htReportChartDescriptions != null)
                    Load40Descriptions(htReportChartDescriptions, ref _reportCharts);

                if (htReportIndicatorDescriptions != null)
                    Load40Descriptions(htReportIndicatorDescriptions, ref _reportIndicators);

                // A graphic path equal to the resource string, ignoring case, is cleared to empty.
                if (string.Compare(_sPathToGraphic, WSResourceLoader.LoadString("str_CVLogo"), true) == 0)
                    _sPathToGraphic = string.Empty;

                if (string.Compare(_sWebShotsImageTitle, WSResourceLoader.LoadString("str_CVLogoTitle"), true) == 0)
                    _sWebShotsImageTitle = string.Empty;

                // The logo URL is cleared when it equals the resource value, ignoring case.
                // Otherwise it is compared again with the last four characters removed from both
                // strings.
                string sCVLogoImageURL = WSResourceLoader.LoadString("str_CVLogoURL");
                if (string.Compare(_sWebShotsImageURL, sCVLogoImageURL, true) == 0)
                    _sWebShotsImageURL = string.Empty;
                else
                {
                    // Both strings must be longer than four characters, so Remove never gets a
                    // negative start. For example, "abcdWXYZ" and "ABCD1234" both become "abcd"
                    // ignoring case, and the URL is cleared.
                    if ((sCVLogoImageURL.Length > 4) && (_sWebShotsImageURL.Length > 4))
                    {
                        // The resource value is shortened here only for the comparison that
                        // follows.
                        sCVLogoImageURL = sCVLogoImageURL.Remove(sCVLogoImageURL.Length - 4);
                        if (string.Compare(_sWebShotsImageURL.Remove(_sWebShotsImageURL.Length - 4), sCVLogoImageURL, true) == 0)
                            _sWebShotsImageURL = string.Empty;
                    }
                }

            }

            // Returns true whatever was read, including when some component conversions came back
            // as null.
            return true;
        }

        /// <summary>
        /// Builds one component per key of the data table, typed as compType. Each component gets
        /// the description stored under the same key in hsh40Descs, if that table exists and has
        /// one.
        /// </summary>
        WSDescriptionComponents Convert40To41_Key(Hashtable hsh40Data,
                              Hashtable hsh40Descs, ecv_ComponentType compType)
        {
            WSDescriptionComponent desc;
            WSDescriptionComponents wsComponentColl = new WSDescriptionComponents();
            foreach (string sKey in hsh40Data.Keys)
            {
                desc = new WSDescriptionComponent(sKey, compType);
                if (hsh40Descs != null)
                    if (hsh40Descs.ContainsKey(sKey))
                        desc.WSDescription = hsh40Descs[sKey].ToString();
                wsComponentColl.Add(desc);
            }
            return wsComponentColl;
        }

        /// <summary>
        /// Same as Convert40To41_Key, except that the values of the data table are used as
        /// component names, and descriptions are looked up by those values.
        /// </summary>
        WSDescriptionComponents Convert40To41_Value(Hashtable hsh40Data,
                              Hashtable hsh40Descs, ecv_ComponentType compType)
        {
            WSDescriptionComponent desc;
            WSDescriptionComponents wsComponentColl = new WSDescriptionComponents();
            foreach (string sValue in hsh40Data.Values)
            {
                desc = new WSDescriptionComponent(sValue, compType);
                if (hsh40Descs != null)
                    if (hsh40Descs.ContainsKey(sValue))
                        desc.WSDescription = hsh40Descs[sValue].ToString();
                wsComponentColl.Add(desc);
            }
            return wsComponentColl;
        }

        /// <summary>
        /// Changes the existing components in place and only fills in descriptions for names
        /// present in the table. Components with no matching name keep their current description.
        /// </summary>
        void Load40Descriptions(Hashtable hsh40Descs, ref WSDescriptionComponents reportComps)
        {
            foreach (WSDescriptionComponent wsComponent in reportComps)
                if (hsh40Descs.ContainsKey(wsComponent.ComponentName))
                    wsComponent.WSDescription = hsh40Descs[wsComponent.ComponentName].ToString();
        }

        /// <summary>
        /// Overwrites each key the tool owns and leaves other entries in the dictionary untouched.
        /// No separate description keys are written, because each component hashtable already
        /// carries name-to-description pairs.
        /// </summary>
        public void Save(System.Collections.IDictionary  settings)
        {
            settings[_sANALYSISDESC] = AnalysisDescription;
            // A component hashtable maps ComponentName to WSDescription. If two components share a
            // name, the later one replaces the earlier.
            settings[_sASSUMPTIONS] = WSReportComponentsToHash(_variableAssumptions);
            settings[_sAUTHOR] = WebShotsAuthor;
            settings[_sDIRPATHREPORTS] = ReportsDirPath;
            settings[_sIMAGETITLE] = WebShotsImageTitle;
            settings[_sIMAGEURL] = WebShotsImageURL;
            settings[_sINCLUDEAFFECTEDCOMPONENTS] = IncludeAffectedComponents.ToString();
            settings[_sINCLUDEDATETIME] = IncludeDateTime.ToString();
            settings[_sLINKTOREPORTS] = LinkToReports.ToString();
            settings[_sOPENWEBSHOTS] = OpenWebShots.ToString();
            settings[_sPRESENTATIONGRAPHIC] = PathToGraphic;
            settings[_sREPORTASSUMPTIONS] = WSReportComponentsToHash(_reportAssumptions);
            settings[_sREPORTCHARTS] = WSReportComponentsToHash(_reportCharts);
            settings[_sREPORTINDICATORS] = WSReportComponentsToHash(_reportIndicators);
            settings[_sREPORTS] = ReportsHash;
            // Scenarios are saved under the same key Load reads into Scenarios, so they round-trip
            // through the same collection.
            settings[_sSCENARIOS] = WSReportComponentsToHash(_reportScenarios);
            settings[_sSLIDESHOW] = SlideShowHash;
			settings[_sSUMMARY] = WebShotsSummary;
            settings[_sTITLE] = WebShotsTitle;
            settings[_sWEBSHOTVALUES] = WebShotValuesHash;
            settings[_sWSASSUMPTIONDEFAULTS] = WSAssumptionDefaults;
            settings[_sWSASSUMPTIONNEWVALUES] = WSAssumptionNewValues;
            settings[_sWSASSUMPTIONUSEVALUES] = WSAssumptionUseValues;
            // Writing this key guarantees that the next Load reads the component hashtables as
            // name-to-description pairs.
            settings[_settingsInitialized] = SettingsInitialized.ToString();
            // The enum is saved as its integer in string form, for example "2" for a member whose
            // value is 2, and Load turns it back with Convert.ToInt32.
            settings[_mapQuality] = ((int)MapQuality).ToString();

            settings[_sAddGraphic] = AddGraphic.ToString();
        }

       public string Name
        {
            get
            {
                return "WebShots";
            }
        }

        public bool RequiresLicense
        {
            get
            {
                return false;
            }
        }
        public int LicenseModule
        {
            get
            {
                return 0;
            }
        }
        
        public void Shutdown()
        {
            // nothing to do (yet)
        }

        /// <summary>
        /// Only stores the analysis reference and returns true. The second argument is not read.
        /// </summary>
        public bool Start(ICVAnalysis analysis, long SecretNumber)
        {
            _Analysis = analysis;

            return true;
        }

        /// <summary>
        /// Forwards to the other overload with 0, so moduleEnabled has no effect.
        /// </summary>
        public bool Start(ICVAnalysis analysis, bool moduleEnabled)
        {
            return Start(analysis, 0);
        }

        public ecv_DecisionToolStatus Status
        {
            get
            {
                return ecv_DecisionToolStatus.Enabled;
            }
        }

        /// <summary>
        /// Returns true for every value passed in.
        /// </summary>
        public bool VerifySecretNumber(long iSecret)
        {
            return true; 
        }

        /// <summary>
        /// Returns false without reading the template analysis.
        /// </summary>
        public bool LoadFromTemplate(ICVAnalysis templateAnalysis)
        {
           return false; 
        }


        #endregion

        #region variable maintenance
        public string AnalysisDescription
        {
            get { return _sAnalysisDescription; }
            set { _sAnalysisDescription = value; }
        }

        public WSDescriptionComponents Assumptions
        {
            get { return _variableAssumptions; }
            set { _variableAssumptions = value; }
        }

        public bool IncludeAffectedComponents
        {
            get { return _bIncludeAffectedComponents; }
            set { _bIncludeAffectedComponents = value; }
        }

        public bool IncludeDateTime
        {
            get{ return _bIncludeDateTime; }
            set{ _bIncludeDateTime = value; }
        }

        public bool LinkToReports
        {
            get { return _bLinkToReports; }
            set { _bLinkToReports = value; }
        }

        public bool OpenWebShots
        {
            get { return _bOpenWebShots; }
            set { _bOpenWebShots = value; }
        }

        public string PathToGraphic
        {
            get { return _sPathToGraphic; }
            set { _sPathToGraphic = value; }
        }

        public WSDescriptionComponents ReportAssumptions
        {
            get { return _reportAssumptions; }
            set  { _reportAssumptions = value; }
        }

        public WSDescriptionComponents ReportCharts
        {
            set { _reportCharts= value; }
            get { return _reportCharts; }
        }

        public WSDescriptionComponents ReportIndicators
        {
            get { return _reportIndicators; }
            set { _reportIndicators = value; }
        }

        /// <summary>
        /// May be null until it is set or until Load reads saved reports.
        /// </summary>
        public ArrayList ReportsArray
        {
            set{ _alReports = value; }
            get{ return _alReports; }  	
        }

        /// <summary>
        /// Private adapter between the ordered list and the numeric-keyed hashtable used only for
        /// persistence.
        /// </summary>
        private Hashtable ReportsHash
        {
            // For example, {"0":"A","1":"B"} becomes the list [A, B].
            set{ ReportsArray = HashToArray(value); }
            get{ return ArrayToHash(ReportsArray); }  
        }

        public string ReportsDirPath
        {
            get{ return _sReportsDirPath; }
            set { _sReportsDirPath = value; }
        }

        public WSDescriptionComponents Scenarios
        {
            get { return _reportScenarios; }
            set { _reportScenarios = value; }
        }

        public ArrayList SlideShow
        {
            get{ return _alSlideShow; }
            set  { _alSlideShow = value; }
            
        }

        /// <summary>
        /// Same adapter pattern as ReportsHash, used for the slide show list.
        /// </summary>
        private Hashtable SlideShowHash
        {
            get { return ArrayToHash(this.SlideShow); }
            set { SlideShow = HashToArray(value); }
        }

        public string WebShotsAuthor
        {
            get { return _sWebShotsAuthor; }
            set { _sWebShotsAuthor = value; }
        }

        public string WebShotsImageTitle
        {
            get { return _sWebShotsImageTitle; }
            set { _sWebShotsImageTitle = value; }
        }

        public string WebShotsImageURL
        {
            get { return _sWebShotsImageURL; }
            set { _sWebShotsImageURL = value; }
        }

        public bool AddGraphic
        {
            set { _addGraphic = value; }
            get { return _addGraphic; }
        }

        public string WebShotsSummary
        {
            get { return _sWebShotsSummary; }
            set { _sWebShotsSummary = value; }
        }

        public string WebShotsTitle
        {
            get { return _sWebShotsTitle; }
            set { _sWebShotsTitle = value; }
        }

        public ArrayList WebShotValuesArray
        {
            get{ return _alWebShotValues; }
            set  { _alWebShotValues = value; }
            
        }

        private Hashtable WebShotValuesHash
        {
            get { return ArrayToHash(this.WebShotValuesArray); }
            set { WebShotValuesArray = HashToArray(value); }
        }

        public Hashtable WSAssumptionDefaults
        {
            get { return _htWSAssumptionDefaults; }
            set { _htWSAssumptionDefaults = value; }
        }

        public Hashtable WSAssumptionNewValues
        {
            get { return _htWSAssumptionNewValues; }
            set { _htWSAssumptionNewValues = value; }
        }

        public Hashtable WSAssumptionUseValues
        {
            get { return _htWSAssumptionUseValues; }
            set { _htWSAssumptionUseValues = value; }
        }

        /// <summary>
        /// Save writes this value, but Load's format choice depends only on whether the key exists.
        /// </summary>
        public bool SettingsInitialized
        {
            set { _initialized = value; }
            get { return _initialized; }
        }

        #region Advanced User Settings

        /// <summary>
        /// Persisted under the map quality key as an integer string.
        /// </summary>
        public OutputMapQuality MapQuality
        {
            set { _outMapQuality = value;  }
            get { return _outMapQuality; }
        }

        #endregion

        #endregion

        #region Utility functions
        /// <summary>
        /// Reads the keys "0" through Count-1 in order. A missing key adds null, because the
        /// Hashtable indexer returns null for absent keys. For example, {"0":a,"2":c} has Count 2
        /// and gives [a, null], and c is dropped.
        /// </summary>
        private ArrayList HashToArray(Hashtable htValue)
        {
            ArrayList alValue = new ArrayList();
            // A null or empty table gives an empty list, never null.
            if (htValue != null && htValue.Count > 0)
                for (int i = 0; i <= htValue.Count - 1; i++)
                  alValue.Add(htValue[Convert.ToString(i)]);
            return alValue;
        }

        /// <summary>
        /// Inverse of HashToArray: [a, b] becomes {"0":a, "1":b}. A null or empty list gives an
        /// empty hashtable.
        /// </summary>
        private Hashtable ArrayToHash(ArrayList alValue)
        {
            Hashtable htValue = new  Hashtable();
            int iCounter = 0;
            if (alValue != null && alValue.Count > 0)
                foreach (object oValue in alValue)
                {
                   htValue[Convert.ToString(iCounter)] = oValue;
                   ++iCounter;
                }
            return htValue;
        }

        /// <summary>
        /// Builds a new collection from a saved hashtable. Any exception, such as a null table, a
        /// non-string key, a null value or text that is not a boolean, makes it return null, so the
        /// caller keeps its existing collection.
        /// </summary>
        private WSDescriptionComponents HashToWSComponentCollection(
                Hashtable hashTbl, 
                ecv_ComponentType compType, 
                bool is41Format, 
                bool valuesAreBool)
        {
            try
            {
                WSDescriptionComponent wsDescComponent;
                WSDescriptionComponents wsDescCollection = new WSDescriptionComponents();
                // The order of components follows the hashtable's enumeration order, which is not
                // guaranteed to be the saved order.
                foreach (string sKey in hashTbl.Keys)
                {
                    // In the newer layout the key is the component name and the value is its
                    // description.
                    if (is41Format)
                    {
                        wsDescComponent = new WSDescriptionComponent(sKey, compType);
                        wsDescComponent.WSDescription = hashTbl[sKey].ToString();
                        wsDescCollection.Add(wsDescComponent);
                    }
                    else
                    {
                        // Older layout for assumptions and scenarios: the value is a boolean flag,
                        // and only names whose value converts to true are kept.
                        if (valuesAreBool)
                        {
                            if (System.Convert.ToBoolean(hashTbl[sKey].ToString()))
                            {
                                wsDescComponent = new WSDescriptionComponent(sKey, compType);
                                wsDescCollection.Add(wsDescComponent);
                            }
                        }
                        else
                        {
                            // Older layout for report components: the key is ignored and the value
                            // supplies the component name.
                            wsDescComponent = new WSDescriptionComponent(hashTbl[sKey].ToString(), compType);
                            wsDescCollection.Add(wsDescComponent);
                        }
                    }

                }
                // Reached only when every entry converted without throwing.
                return wsDescCollection;
            }
            catch (Exception)
            {
               //Eat any exceptions and continue.
            }
            // Reached only through the catch block.
            return null;
        }

        /// <summary>
        /// Flattens a collection into name-to-description pairs for Save. A null collection gives
        /// an empty hashtable.
        /// </summary>
        private Hashtable WSReportComponentsToHash(WSDescriptionComponents compColl)
        {
            Hashtable htValue = new Hashtable();
            // A component whose description is null is still stored, with a null value under its
            // name.
            if (compColl != null)
                foreach (WSDescriptionComponent wsDescComponent in compColl)
                    htValue[wsDescComponent.ComponentName] = wsDescComponent.WSDescription;
            return htValue;
        }
        #endregion
    }
}
