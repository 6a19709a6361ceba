/*
 * Implements a COM-visible decision tool that holds WebShots presentation settings in memory and
 * moves them to and from a host-supplied settings dictionary. Load walks every key in the
 * dictionary and routes each one to a property. Component collections are rebuilt by
 * HashToWSComponentCollection, and list settings are rebuilt from hashtables keyed "0", "1", … by
 * HashToArray. When the initialized marker key is absent, Load treats the data as the older
 * layout: after the loop it merges separately stored descriptions into the collections and blanks
 * image settings that still equal resource defaults. Save writes the settings back in the newer
 * layout, and InitTool resets all state from both the constructor and ClearTool.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Drawing;
using System.Runtime.InteropServices;
using System.Windows.Forms;

using ESRI.ArcGIS.ADF.CATIDs;

using RenmeLix.Analysis;
using RenmeLix.Maps;

namespace RenmeLix.WebShots
{
    /// <summary>
    /// The Guid text here is the same as ClassId, which CLSID returns, so the identity reported to
    /// the host matches the one COM registration uses; change both together.
    /// </summary>
    [Guid("E0331DD6-D296-40ed-855F-6C6DCC12CA34")]
    [ProgId("RenmeLix.WebShots.DecisionTool")]
    [ComVisible(true)]
    public class WebShotsDecisionTool : RenmeLix.Analysis.ICVDecisionTool
    {
        #region class members

        /// <summary>
        /// These strings are the dictionary keys shared by Load and Save; changing any text means
        /// settings saved under the old key are silently skipped by Load's default case.
        /// </summary>
        private const string _sANALYSISDESC = "WebShot Analysis Description";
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
        private const string _sAddGraphic = "Add Graphic?";
        /// <summary>
        /// Load checks whether this key is present, not what its value is, to decide between the
        /// newer and older settings layouts.
        /// </summary>
        private const string _settingsInitialized = "WebShots Settings Initialized";
        /// <summary>
        /// Stored as the enum's integer value in string form, and parsed back with Convert.ToInt32
        /// in Load.
        /// </summary>
        private const string _mapQuality = "Output Map Image Quality";

        /// <summary>
        /// Must stay equal to the Guid attribute on the class; CLSID builds its Guid from this
        /// string.
        /// </summary>
        public const string ClassId  = "E0331DD6-D296-40ed-855F-6C6DCC12CA34";
        public const string InterfaceId = "CC525C15-2423-4e99-A1F2-925C74B7D4C1";
        public const string EventsId = "27205100-C51D-4568-9C7B-A787529FDAF7";
        public const string ProgId = "RenmeLix.WebShots.DecisionTool";

        /// <summary>
        /// Starts as null rather than an empty list; ReportsHash still works because ArrayToHash
        /// returns an empty hashtable for null.
        /// </summary>
        private ArrayList _alReports;
        private ArrayList _alSlideShow;
        private ArrayList _alWebShotValues;
        /// <summary>
        /// Set only by Start; InitTool does not touch it, so ClearTool keeps the analysis
        /// reference.
        /// </summary>
        private ICVAnalysis _Analysis;
        private bool _bIncludeAffectedComponents;
        private bool _bIncludeDateTime;
        private bool _bLinkToReports;
        private bool _bOpenWebShots;
        /// <summary>
        /// Exposed as Assumptions and saved under the _sASSUMPTIONS key, while _reportAssumptions
        /// uses _sREPORTASSUMPTIONS.
        /// </summary>
        private WSDescriptionComponents _variableAssumptions;
        private WSDescriptionComponents _reportAssumptions;
        private WSDescriptionComponents _reportCharts;
        private WSDescriptionComponents _reportIndicators;
        /// <summary>
        /// Exposed as Scenarios and saved under the _sSCENARIOS key.
        /// </summary>
        private WSDescriptionComponents _reportScenarios;
        /// <summary>
        /// These three hashtables are passed between the dictionary and the properties unchanged,
        /// with no key conversion.
        /// </summary>
        private Hashtable _htWSAssumptionDefaults;
        private Hashtable _htWSAssumptionNewValues;
        private Hashtable _htWSAssumptionUseValues;
        private string _sAnalysisDescription;
        private string _sPathToGraphic;
        private string _sReportsDirPath;
        private string _sWebShotsAuthor;
        private string _sWebShotsImageTitle;
        private string _sWebShotsImageURL;
        private string _sWebShotsSummary;
        private string _sWebShotsTitle;
        /// <summary>
        /// Mirrors the stored marker value; it does not affect which layout Load uses for parsing.
        /// </summary>
        private bool _initialized;
        private OutputMapQuality _outMapQuality;
        private bool _addGraphic;

        #endregion class members

        //required constructor
        public WebShotsDecisionTool()
        {
            // Puts every field into its default state so properties are usable before Load is
            // called.
            InitTool();
        }

        public void ClearTool()
        {
            // Resets settings to the same defaults as a new instance; the analysis given to Start
            // is kept.
            InitTool();
        }
        private void InitTool()
        {
            // Only the reports list starts as null; ReportsArray callers may therefore see null
            // until Load or a setter assigns a list.
            _alReports = null;
            _alSlideShow = new ArrayList();
            _alWebShotValues = new ArrayList();
            // Both presentation options default to on, while the report link and auto-open options
            // default to off.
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
            // Default quality used when no map quality key is loaded.
            _outMapQuality = OutputMapQuality.Better;
            _addGraphic = false;

        }
        #region COM Registration Function(s)

        [ComVisible(false)]
        [ComRegisterFunction()]
        public static void OnRegister(string regKey)
        {
            // Any exception from registration is caught and discarded, so a failure here leaves no
            // error for the registering process.
            try
            {
                // Registration work is delegated to the shared decision-tool helper, with the
                // registry key it was given.
                RenmeLix.Analysis.CVDecisionTool.Register(regKey);
            }
            catch (Exception)
            {
            }
        }

        [ComVisible(false)]
        [ComUnregisterFunction()]
        public static void OnUnregister(string regKey)
        {
            try
            {
                // Same pattern as OnRegister: exceptions are ignored.
                RenmeLix.Analysis.CVDecisionTool.Unregister(regKey);
            }
            catch (Exception) { };
        }

        #endregion COM Registration Function(s)

        #region ICVDecisionTool Implementations

        /// <summary>
        /// A new Guid is parsed from ClassId on every read.
        /// </summary>
        public System.Guid CLSID
        {
            // The CLSID of your decision tool.
            get { return new Guid(ClassId); }
        }

        public string CommandID
        {
            // The command ID of your decision tool. This is used to store your tool's
            // settings in a map or analysis file, that are later passed back to the tool
            // using the Load method (below).
            get { return "RenmeLix.WebShots.WebShotsWizardCmd"; }
        }

        public string CommandCategory
        {
            // This is the category your decision tool falls into. This is used when the user is asked
            // to pick a tool to determine where it should be placed on the presentations toolbar.
            // Examples:
            //    Presentation
            //    Chart
            //    Indicator
            //    Report
            //    Map
            //    Table
            get
            {
                return "Presentation";
            }
        }

        /// <summary>
        /// Applies each recognised key to its property, then, for older-layout data, merges
        /// descriptions and clears default image settings; unrecognised keys are ignored.
        /// </summary>
        public bool Load(IDictionary settings)
        {
            // Description tables are only collected during the loop and applied afterwards,
            // because dictionary key order is not fixed and the collections they describe must
            // already be loaded.
            Hashtable htAssumptionDescs = null;
            Hashtable htChartDescs = null;
            Hashtable htIndicatorDescs = null;
            Hashtable htScenarioDescs = null;

            WSDescriptionComponents wsTempComps;

            // True whenever the key exists, even if its stored value is "False". Since Save always
            // writes this key, anything saved by Save reloads in the newer layout.
            bool bSettingsInitialized = settings.Contains(_settingsInitialized);

            // The Load method is responsible for unpacking the settings provided by RenmeLix and assigning them
            // to the properties in your implementation.
            foreach (string key in settings.Keys)
            {
                // Each case replaces only its own property; settings missing from the dictionary
                // keep their current values.
                switch (key)
                {
                    case _sANALYSISDESC:
                        // Convert.ToString turns a null value into an empty string.
                        this.AnalysisDescription = Convert.ToString(settings[key]);
                        break;
                    case _sASSUMPTIONDESCRIPTIONS:
                        // The as-cast gives null for values that are not Hashtables, so those
                        // descriptions are simply not applied.
                        htAssumptionDescs = settings[key] as Hashtable;
                        break;
                    case _sASSUMPTIONS:
                        // In the newer layout the table maps name to description; in the older
                        // layout it maps name to a boolean flag, and only names flagged true are
                        // kept. A null result from a failed conversion leaves the previous
                        // collection in place, but the direct cast to Hashtable throws out of Load
                        // if the value is some other type.
                        wsTempComps = HashToWSComponentCollection((Hashtable)settings[key], ecv_ComponentType.eCT_Assumption, bSettingsInitialized, true);
                        if (wsTempComps != null)
                        {
                            this.Assumptions = wsTempComps;
                        }
                        break;
                    case _sAUTHOR:
                        this.WebShotsAuthor = Convert.ToString(settings[key]);
                        break;
                    case _sCHARTDESCRIPTIONS:
                        htChartDescs = settings[key] as Hashtable;
                        break;
                    case _sDIRPATHREPORTS:
                        this.ReportsDirPath = Convert.ToString(settings[key]);
                        break;
                    case _sIMAGETITLE:
                        this.WebShotsImageTitle = Convert.ToString(settings[key]);
                        break;
                    case _sIMAGEURL:
                        this.WebShotsImageURL = Convert.ToString(settings[key]);
                        break;
                    case _sINCLUDEAFFECTEDCOMPONENTS:
                        // Save writes booleans with bool.ToString, and Convert.ToBoolean accepts
                        // that text back without regard to case.
                        this.IncludeAffectedComponents = Convert.ToBoolean(settings[key]);
                        break;
                    case _sINCLUDEDATETIME:
                        this.IncludeDateTime = Convert.ToBoolean(settings[key]);
                        break;
                    case _sINDICATORDESCRIPTIONS:
                        htIndicatorDescs = settings[key] as Hashtable;
                        break;
                    case _sLINKTOREPORTS:
                        this.LinkToReports = Convert.ToBoolean(settings[key]);
                        break;
                    case _sOPENWEBSHOTS:
                        this.OpenWebShots = Convert.ToBoolean(settings[key]);
                        break;
                    case _sPRESENTATIONGRAPHIC:
                        this.PathToGraphic = Convert.ToString(settings[key]);
                        break;
                    case _sREPORTASSUMPTIONS:
                        // Older-layout report tables hold component names as values, so the keys
                        // are ignored, for example {"0":"Chart A"} yields one component named
                        // "Chart A".
                        wsTempComps = HashToWSComponentCollection((Hashtable)settings[key], ecv_ComponentType.eCT_Assumption, bSettingsInitialized, false);
                        if (wsTempComps != null)
                        {
                            this.ReportAssumptions = wsTempComps;
                        }
                        break;
                    case _sREPORTCHARTS:
                        wsTempComps = HashToWSComponentCollection((Hashtable)settings[key], ecv_ComponentType.eCT_Chart, bSettingsInitialized, false);
                        if (wsTempComps != null)
                        {
                            this.ReportCharts = wsTempComps;
                        }
                        break;
                    case _sREPORTINDICATORS:
                        wsTempComps = HashToWSComponentCollection((Hashtable)settings[key], ecv_ComponentType.eCT_Indicator, bSettingsInitialized, false);
                        if (wsTempComps != null)
                        {
                            this.ReportIndicators = wsTempComps;
                        }
                        break;
                    case _sREPORTS:
                        // The reports list is rebuilt from index keys "0".."n-1" through
                        // HashToArray.
                        this.ReportsHash = (Hashtable)settings[key];
                        break;
                    case _sSCENARIODESCRIPTIONS:
                        htScenarioDescs = settings[key] as Hashtable;
                        break;
                    case _sSCENARIOS:
                        wsTempComps = HashToWSComponentCollection((Hashtable)settings[key], ecv_ComponentType.eCT_Scenario, bSettingsInitialized, true);
                        if (wsTempComps != null)
                        {
                            this.Scenarios = wsTempComps;
                        }
                        break;
                    case _sSLIDESHOW:
                        this.SlideShowHash = (Hashtable)settings[key];
                        break;
                    case _sSUMMARY:
                        this.WebShotsSummary = Convert.ToString(settings[key]);
                        break;
                    case _sTITLE:
                        this.WebShotsTitle = Convert.ToString(settings[key]);
                        break;
                    case _sWEBSHOTVALUES:
                        this.WebShotValuesHash = (Hashtable)settings[key];
                        break;
                    case _sWSASSUMPTIONDEFAULTS:
                        this.WSAssumptionDefaults = (Hashtable)settings[key];
                        break;
                    case _sWSASSUMPTIONNEWVALUES:
                        this.WSAssumptionNewValues = (Hashtable)settings[key];
                        break;
                    case _sWSASSUMPTIONUSEVALUES:
                        this.WSAssumptionUseValues = (Hashtable)settings[key];
                        break;
                    case _settingsInitialized:
                        this.SettingsInitialized = Convert.ToBoolean(settings[key]);
                        break;
                    case _mapQuality:
                        // For example "2" becomes 2 and then that enum value; Enum.ToObject does
                        // not check that the number names a defined member.
                        this.MapQuality = (OutputMapQuality)Enum.ToObject(typeof(OutputMapQuality),Convert.ToInt32(settings[key]));
                        break;
                    case _sAddGraphic:
                        this.AddGraphic = Convert.ToBoolean(settings[key]);
                        break;
                    default:
                        break;
                }
            }


            // Old style settings: load in any old style descriptions

            if (!bSettingsInitialized)
            {
                // Assumption descriptions are merged into the collection loaded from
                // _sASSUMPTIONS, not into ReportAssumptions.
                if (htAssumptionDescs != null)
                {
                    Load40Descriptions(htAssumptionDescs, ref _variableAssumptions);
                }


                if (htScenarioDescs != null)
                {
                    // Scenario descriptions go to the collection that the Scenarios property
                    // exposes.
                    Load40Descriptions(htScenarioDescs, ref _reportScenarios);
                }


                if (htChartDescs != null)
                {
                    Load40Descriptions(htChartDescs, ref _reportCharts);
                }
                if (htIndicatorDescs != null)
                {
                    Load40Descriptions(htIndicatorDescs, ref _reportIndicators);
                }



                /* 	
                 * Checks for single property settings that should be deemed 'empty' for 
                 * principally backward-compatibility reasons.
                 */
                // If path to graphic has not changed, we will consider the setting irrelevant
                // and empty it. (As opposed to having a stale image.)
                if (String.Compare(this._sPathToGraphic, WSResourceLoader.LoadString("str_CVLogo"), true) == 0)
                    this._sPathToGraphic = "";

                // If image title has not changed, in this case the logo title, we will empty the setting
                if (String.Compare(this._sWebShotsImageTitle, WSResourceLoader.LoadString("str_CVLogoTitle"), true) == 0)
                    this._sWebShotsImageTitle = "";

                // If image URL has not changed, in this case the logo link, we will empty the setting
                String csCVLogoURL = WSResourceLoader.LoadString("str_CVLogoURL");
                // The first check compares the whole URL without regard to case. Failing that,
                // when both strings are longer than four characters, the last four are dropped
                // from each and the rest compared, so "abcd1234" and "abcdWXYZ" both become "abcd"
                // and the setting is cleared.
                if (String.Compare(this._sWebShotsImageURL, csCVLogoURL, true) == 0)
                    this._sWebShotsImageURL = "";
                else if (csCVLogoURL.Length > 4 && this._sWebShotsImageURL.Length > 4)
                {
                    // Compare without the last four characters.
                    csCVLogoURL = csCVLogoURL.Remove(csCVLogoURL.Length - 4);
                    // Remove(Length - 4) keeps everything except the final four characters.
                    String csImageURL = this._sWebShotsImageURL.Remove(this._sWebShotsImageURL.Length - 4);

                    if (String.Compare(csImageURL, csCVLogoURL, true) == 0)
                        this._sWebShotsImageURL = "";
                }

            }
            // Always reports success; a component table that fails conversion only leaves the
            // earlier collection unchanged.
            return true;
        }
        /// <summary>
        /// Builds one component per key of the data table, copying a description from the second
        /// table when it holds the same key; a null description table just leaves descriptions
        /// unset.
        /// </summary>
        private WSDescriptionComponents Convert40To41_Key(Hashtable hsh40Data, Hashtable hsh40Descs, ecv_ComponentType compType)
        {
            WSDescriptionComponent newComp;
            WSDescriptionComponents newComps = new WSDescriptionComponents();
            foreach (string csKey in hsh40Data.Keys)
            {
                newComp = new WSDescriptionComponent(csKey, compType);
                if (hsh40Descs != null)
                {
                    if (hsh40Descs.ContainsKey(csKey))
                        newComp.WSDescription = hsh40Descs[csKey].ToString();
                }
                newComps.Add(newComp);
            }
            return newComps;
        }
        /// <summary>
        /// Same as the key-based conversion but reads component names from the table's values, each
        /// of which must be a string for the foreach cast.
        /// </summary>
        private WSDescriptionComponents Convert40To41_Value(Hashtable hsh40Data, Hashtable hsh40Descs, ecv_ComponentType compType)
        {
            WSDescriptionComponent newComp;
            WSDescriptionComponents newComps = new WSDescriptionComponents();
            foreach (string csKey in hsh40Data.Values)
            {
                newComp = new WSDescriptionComponent(csKey, compType);
                if (hsh40Descs != null)
                {
                    if (hsh40Descs.ContainsKey(csKey))
                        newComp.WSDescription = hsh40Descs[csKey].ToString();
                }
                newComps.Add(newComp);
            }
            return newComps;
        }
        /// <summary>
        /// Updates the given collection's components in place: only components whose name appears
        /// in the table get a description, and table entries without a matching component are
        /// ignored.
        /// </summary>
        private void Load40Descriptions(Hashtable hsh40Descs, ref WSDescriptionComponents reportComps)
        {
            foreach (WSDescriptionComponent reportComp in reportComps)
            {
                if (hsh40Descs.ContainsKey(reportComp.ComponentName))
                    reportComp.WSDescription = hsh40Descs[reportComp.ComponentName].ToString();
            }
        }
        /// <summary>
        /// Booleans are written as "True"/"False" text and lists as index-keyed hashtables. The
        /// older description keys are not written, so a saved dictionary never goes through the
        /// older-layout merge again.
        /// </summary>
        public void Save(IDictionary settings)
        {
            //key names are arbitrary

            settings[_sANALYSISDESC] = AnalysisDescription;
            // Written as a name-to-description table, which is the layout Load expects once the
            // marker key is present.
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
            // Produces a new hashtable keyed "0".."n-1"; a null reports list is written as an
            // empty table.
            settings[_sREPORTS] = ReportsHash;
            settings[_sSCENARIOS] = WSReportComponentsToHash(_reportScenarios);
            settings[_sSLIDESHOW] = SlideShowHash;
            settings[_sSUMMARY] = WebShotsSummary;
            settings[_sTITLE] = WebShotsTitle;
            settings[_sWEBSHOTVALUES] = WebShotValuesHash;
            settings[_sWSASSUMPTIONDEFAULTS] = WSAssumptionDefaults;
            settings[_sWSASSUMPTIONNEWVALUES] = WSAssumptionNewValues;
            settings[_sWSASSUMPTIONUSEVALUES] = WSAssumptionUseValues;
            // Written on every save, even when false, because Load only looks for the key's
            // presence.
            settings[_settingsInitialized] = SettingsInitialized.ToString();
            // The enum is stored as its integer value so Load can rebuild it with Enum.ToObject.
            settings[_mapQuality] = ((int)MapQuality).ToString();
            settings[_sAddGraphic] = AddGraphic.ToString();
        }

        public string Name
        {
            // Returns the name of the tool
            get { return "WebShots"; }
        }

        public bool RequiresLicense
        {
            // We don't license our tool, and as such it isn't really required.
            get { return false; }
        }

        public int LicenseModule
        {
            // A RenmeLix module natural ID.
            // This determines where in the Analysis Options->Modules menu item that
            // the tool's license can be enabled from.
            get
            {
                // WebShots is functional whether or not the module is enabled,
                // so the value is zero.
                return 0;
            }
        }

        public void Shutdown()
        {
        }

        /// <summary>
        /// Stores the analysis for later use and always succeeds; the number passed in does not
        /// change the result.
        /// </summary>
        public bool Start(ICVAnalysis analysis, long SecretNumber)
        {
            //intial setup, called regardless of tool enabled
            _Analysis = analysis;

            return true;
        }

        public bool Start(ICVAnalysis analysis, bool moduleEnabled)
        {
            // Forwards with zero, so the moduleEnabled flag has no effect on setup.
            return this.Start(analysis, (long)0);
        }

        public ecv_DecisionToolStatus Status
        {
            // Return the status of the decision tool based on the present module
            // selection in the Options->Modules dialog in RenmeLix.
            get { return ecv_DecisionToolStatus.eDTS_Enabled; }
        }

        /// <summary>
        /// Accepts any value, so verification always passes.
        /// </summary>
        public bool VerifySecretNumber(long iSecret)
        {
            //no license
            return true;
        }

        #endregion ICVDecisionTool Implementations

        #region ADDITIONAL TOOL PROPERTIES

        public string AnalysisDescription
        {
            get { return _sAnalysisDescription; }
            set { _sAnalysisDescription = value; }
        }

        /// <summary>
        /// Returns the collection object itself, so callers that change it change what Save writes.
        /// </summary>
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
            get { return _bIncludeDateTime; }
            set { _bIncludeDateTime = value; }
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
            set { _reportAssumptions = value; }
        }
        public WSDescriptionComponents ReportCharts
        {
            get { return _reportCharts; }
            set { _reportCharts = value; }
        }
        public WSDescriptionComponents ReportIndicators
        {
            get { return _reportIndicators; }
            set { _reportIndicators = value; }
        }
        public ArrayList ReportsArray
        {
            get { return _alReports; }
            set { _alReports = value; }
        }
        /// <summary>
        /// Bridges the list property to the index-keyed hashtable form used in the settings
        /// dictionary.
        /// </summary>
        private Hashtable ReportsHash
        {
            get
            {
                // ArrayToHash returns an empty table when ReportsArray is still null.
                return ArrayToHash(ReportsArray);
            }
            set
            {
                this.ReportsArray = HashToArray(value);
            }
        }
        public string ReportsDirPath
        {
            get { return _sReportsDirPath; }
            set { _sReportsDirPath = value; }
        }
        public WSDescriptionComponents Scenarios
        {
            get { return _reportScenarios; }
            set { _reportScenarios = value; }
        }
        public ArrayList SlideShow
        {
            get { return _alSlideShow; }
            set { _alSlideShow = value; }
        }
        /// <summary>
        /// Same bridging as ReportsHash, for the slide show order list.
        /// </summary>
        private Hashtable SlideShowHash
        {
            get
            {
                return ArrayToHash(this.SlideShow);
            }
            set
            {
                this.SlideShow = HashToArray(value);
            }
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
            get { return _addGraphic; }
            set { _addGraphic = value; }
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
            get { return _alWebShotValues; }
            set { _alWebShotValues = value; }
        }

        /// <summary>
        /// Same bridging as ReportsHash, for the WebShot values list.
        /// </summary>
        private Hashtable WebShotValuesHash
        {
            get
            {
                return ArrayToHash(WebShotValuesArray);
            }
            set
            {
                this.WebShotValuesArray = HashToArray(value);
            }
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

        public bool SettingsInitialized
        {
            get { return _initialized; }
            set { _initialized = value; }
        }

        public OutputMapQuality MapQuality
        {
            get { return _outMapQuality; }
            set { _outMapQuality = value; }
        }


        #endregion ADDITIONAL TOOL PROPERTIES

        #region Private Methods

        /// <summary>
        /// Reads keys "0" through "Count-1" in order, so {"0":a,"1":b} becomes [a, b]. Keys outside
        /// that sequence are never read: {"0":a,"5":b} becomes [a, null]. A null or empty table
        /// gives an empty list.
        /// </summary>
        private ArrayList HashToArray(Hashtable htValue)
        {
            ArrayList alTemp = new ArrayList();
            int i;
            if (htValue != null)
            {
                if (htValue.Count > 0)
                {
                    for (i = 0; i <= htValue.Count - 1; i++)
                    {
                        // Keys must be the decimal strings ArrayToHash writes; a missing key adds
                        // null rather than throwing.
                        alTemp.Add(htValue[Convert.ToString(i)]);
                    }

                }
            }

            return alTemp;
        }

        /// <summary>
        /// Inverse of HashToArray: [a, b] becomes {"0":a,"1":b}, and null or empty input gives an
        /// empty table.
        /// </summary>
        private Hashtable ArrayToHash(ArrayList alValue)
        {
            Hashtable htTemp = new Hashtable();
            int i = 0;
            if (alValue != null)
            {
                if (alValue.Count > 0)
                {
                    foreach (object item in alValue)
                    {
                        htTemp[Convert.ToString(i)] = item;
                        i++;
                    }

                }
            }
            return htTemp;
        }

        /// <summary>
        /// Has three modes. The newer layout makes name-to-description components. The older
        /// boolean layout keeps only names whose value parses as true. The older value layout uses
        /// each value as the component name. Any exception during the walk makes the whole result
        /// null.
        /// </summary>
        private WSDescriptionComponents HashToWSComponentCollection(Hashtable hashTbl, ecv_ComponentType compType, bool is41Format, bool valuesAreBool)
        {
            WSDescriptionComponent reportComp;
            WSDescriptionComponents reportComps;
            try
            {
                reportComps = new WSDescriptionComponents();
                foreach (string csCompName in hashTbl.Keys)
                {
                    if (is41Format)
                    {
                        reportComp = new WSDescriptionComponent(csCompName, compType);
                        // A null description value throws here, which discards the whole
                        // collection through the catch.
                        reportComp.WSDescription = hashTbl[csCompName].ToString();
                        reportComps.Add(reportComp);

                    }
                    else if (valuesAreBool)
                    {
                        // A value such as "False" skips the name; a value that is not boolean text
                        // throws FormatException, so the whole result becomes null.
                        if (Convert.ToBoolean(hashTbl[csCompName].ToString()))
                        {
                            reportComp = new WSDescriptionComponent(csCompName, compType);
                            reportComps.Add(reportComp);
                        }
                    }
                    else
                    {
                        // The key is ignored here; the component is named after the value.
                        reportComp = new WSDescriptionComponent(hashTbl[csCompName].ToString(), compType);
                        reportComps.Add(reportComp);
                    }
                }
            }
            catch (Exception)
            {
                // Null tells Load to keep the collection it already had.
                return null;
            }

            return reportComps;
        }

        /// <summary>
        /// Inverse of the newer-layout conversion: each component becomes a name-to-description
        /// entry, and a null collection gives an empty table.
        /// </summary>
        private Hashtable WSReportComponentsToHash(WSDescriptionComponents compColl)
        {
            Hashtable hash = new Hashtable();
            if (compColl != null)
            {

                foreach (WSDescriptionComponent comp in compColl)
                {
                    // If two components share a name, the later description overwrites the earlier
                    // one; a null name throws, because Hashtable keys cannot be null.
                    hash[comp.ComponentName] = comp.WSDescription;
                }
            }
            return hash;
        }

        #endregion Private Methods

    }
}
