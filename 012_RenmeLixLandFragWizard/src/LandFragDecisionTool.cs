using System;
using System.Collections;
using System.Runtime.InteropServices;

using Microsoft.Win32;

using RenmeLix.Analysis;

namespace RenmeLix.LandFragWizard
{
	/// <summary>
	/// RenmeLix decision tool for the land fragmentation wizard.
	/// Keeps the last analysis settings and the temporary files created by the wizard.
	/// </summary>
	[Guid(RenmeLix.LandFragWizard.LandFragDecisionTool.ClassId)]
    [ComVisible(true)]
    public class LandFragDecisionTool : ICVDecisionTool
    {
        /// <summary>
        /// Looks up this tool's instance on the analysis by its class id. The cast fails if the
        /// entry registered under ClassId is not a LandFragDecisionTool.
        /// </summary>
        public static LandFragDecisionTool GetTool(ICVAnalysis analysis)
        {
            return (LandFragDecisionTool)analysis.Tools[new Guid(LandFragDecisionTool.ClassId)];
        }

        /// <summary>
        /// Owns every temporary file and folder the wizard registers. They are deleted on Shutdown
        /// and again from the finalizer.
        /// </summary>
        private TempFiles _TempFiles = new TempFiles();
        /// <summary>
        /// Settings of the most recent run. This is persisted under the "LastAnalysis" key by Save
        /// and restored by Load. It stays null until a run is stored or loaded.
        /// </summary>
        private LandFragAnalysis _LastAnalysis;
        private ICVAnalysis _Analysis;

        private ecv_DecisionToolStatus _Status;

        /// <summary>
        /// Returned by LicenseModule. Nothing here changes it after construction.
        /// </summary>
        private int _licModule = 1;
        

        /// <summary>
        /// RenmeLix Decision Tool CLSID registry key
        /// </summary>
        public const string ClassId = "CD1E4C0B-97A6-4E5A-8276-91AF745B3719";

        /// <summary>
        /// RenmeLix Decision Tool interface registry key
        /// </summary>
        public const string InterfaceId = "CCA6DA64-8B7F-4614-A56C-5FC3C7657F8C";

        /// <summary>
        /// RenmeLix Decision Tool eventinterface registry key
        /// </summary>
        public const string EventsId = "3E7924E2-F800-41FB-9FF7-321906C56421";

        /// <summary>
        /// RenmeLix Decision Tool programmatic identifier.
        /// </summary>
        public const string ProgId = "LandFrag.DecisionTool";

        public LandFragDecisionTool()
        {
        }

        /// <summary>
        /// This is a second chance to remove temporary files if Shutdown was never called.
        /// DeleteAll only drops entries it removed, so this repeats nothing Shutdown already
        /// finished.
        /// </summary>
        ~LandFragDecisionTool()
        {
            _TempFiles.DeleteAll();
        }

        #region Component Category Registration

        /// <summary>
        /// Registers the extension as a RenmeLix decision tool
        /// </summary>
        /// <param name="regKey">Registry Key</param>
        [ComRegisterFunction()]
        private static void ComRegister(String regKey)
        {
            CVDecisionTool.Register(regKey);
        }

        /// <summary>
        /// Unregisters the extension as a RenmeLix decision tool
        /// </summary>
        /// <param name="regKey">Registry Key</param>
        [ComUnregisterFunction()]
        private static void ComUnregister(String regKey)
        {
            CVDecisionTool.Unregister(regKey);
        }

        #endregion

        /// <summary>
        /// Settings stored here are what Save writes into the project. Setting null stops them from
        /// being saved.
        /// </summary>
        public LandFragAnalysis LastAnalysis
        {
            get { return _LastAnalysis; }
            set { _LastAnalysis = value; }
        }

        public TempFiles TemporaryFiles
        {
            get { return _TempFiles; }
        }

        #region ICVDecisionTool Members

        public Guid CLSID
        {
            get { return new Guid(LandFragDecisionTool.ClassId); }
        }

        public string CommandCategory
        {
            // Category string under which the tool is listed.
            get { return "3cvdecision"; }
        }

        public string CommandID
        {
            // Returning null places the tool in the Decision/Suitability menu, not under a
            // specific command.
            get { return null; /*show in Decision/Suitability menu*/ }
        }

        /// <summary>
        /// If the key is missing, LastAnalysis keeps its current value. A project without saved
        /// settings still loads successfully.
        /// </summary>
        public bool Load(IDictionary settings)
        {
            if (settings.Contains("LastAnalysis"))
            {
                // This uses _Analysis, which is only set by Start. If Load runs before Start, the
                // analysis is built with a null analysis.
                _LastAnalysis = new LandFragAnalysis(_Analysis);
                _LastAnalysis.Load((IDictionary)settings["LastAnalysis"]);
            }
            return true;
        }

        public string Name
        {
            get { return "LandFrag Decision Tools"; }
        }

        public bool RequiresLicense
        {
            get { return true; }
        }

        public int LicenseModule
        {
            get { return _licModule; }
        }

        /// <summary>
        /// Nothing is written when no analysis was stored, so Load later finds no "LastAnalysis"
        /// key.
        /// </summary>
        public void Save(IDictionary settings)
        {
            if (_LastAnalysis != null)
            {
                settings["LastAnalysis"] = _LastAnalysis.Save();
            }
        }

        public void Shutdown()
        {
            _TempFiles.DeleteAll();
        }

        /// <summary>
        /// SecretNumber is not checked here. VerifySecretNumber is a separate call.
        /// </summary>
        public bool Start(ICVAnalysis analysis, long SecretNumber)
        {
            _Analysis = analysis;
            _Status = ecv_DecisionToolStatus.Enabled;
            return true;
        }

        /// <summary>
        /// Alternative Start method to be used for license modules other than AAT,
        /// i.e. when RequiresLicense returns true.
        /// This method should determine if licensing of this module is valid.
        /// </summary>
        /// <param name="analysis">RenmeLix analysis object to which this decision tool is supplied.</param>
        /// <param name="moduleEnabled">True if license is valid, false otherwise.</param>
        /// <returns>True if tool started, false otherwise.</returns>
        public bool Start(ICVAnalysis analysis, bool moduleEnabled)
        {
            if (moduleEnabled)
            {
                // The licensed path passes 0 because the secret number is not used on this route.
                return Start(analysis, 0);
            }

            // A disabled license leaves the tool in the error state, and no analysis is attached.
            _Status = ecv_DecisionToolStatus.InvalidLicense;
            return false;
        }

        public ecv_DecisionToolStatus Status
        {
            get { return _Status; }
        }

        /// <summary>
        /// Accepts exactly one value: iSecret must equal the sum of the three constants.
        /// </summary>
        public bool VerifySecretNumber(long iSecret)
        {
            return (iSecret - 8982034 - 9283498230494 - 78574895) == 0;
        }

        /// <summary>
        /// Always false, so nothing is taken over from a template analysis.
        /// </summary>
        public bool LoadFromTemplate(ICVAnalysis templateAnalysis)
        {
            return false;
        }

        #endregion
    }


    public class LandFragUtil
    {
        public LandFragUtil()
        {
        }
    }
}
