/*
 * Exposes a COM-registered export decision tool that a host analysis loads and drives through the
 * ICVDecisionTool members, reporting a fixed name, command ID, category and license module. Start
 * records the analysis, sets the status and creates a fresh ExportSettings object. Load, Save and
 * Settings all work on that object, so they have no effect or return null until Start has run. The
 * two Start overloads differ in that the boolean one refuses to enable the tool when the module is
 * not licensed.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Runtime.InteropServices;
using Microsoft.Win32;

using RenmeLix.Analysis;
using RenmeLix.BasicUI;

namespace RenmeLix.HazusRiskAssessment
{
    /// <summary>
    /// Hazus Risk Assessment Export Decision Tool
    ///
    /// This decision tool creates a tabular file format suitable for importing Hazus results into RenmeLix for reporting and analysis
    /// </summary>
    [
        ProgId("RenmeLix.HazusRiskAssessment.ExportDecisionTool"),
        Guid(ClassId),
        ComVisible(true)
    ]
    public class HazusRAExportDecisionTool : ICVDecisionTool
    {
        /// <summary>
        /// ClassId feeds both the Guid attribute and the CLSID property, so changing it changes the
        /// COM identity under which the tool is registered and looked up.
        /// </summary>
        public const string ClassId = "79E2EF2F-92D6-462B-A1C5-D8ACB59DA29A";
        public const string InterfaceId = "4EF79236-0559-4EF6-8A73-68C925A81C41";
        public const string EventsId = "ECA47FEE-FEE6-4C25-9822-E68894B0CAE1";
        public const string ProgId = "RenmeLix.HazusRiskAssessment.ExportDecisionTool";

        /// <summary>Member data</summary>
        ICVAnalysis _Analysis;
        RiskAssessmentSettings _raSettings;
        ExportSettings _expSettings;
        /// <summary>
        /// Holds whatever Start last set; before any Start call it is the enum's default value.
        /// </summary>
        ecv_DecisionToolStatus _Status;

        // module number for licensing - 0 evaluation, all other numbers module specific
        private int _licModule = 2;

        #region Standard Class Constructor Configuration

        /// <summary>Member functions</summary>
        public HazusRAExportDecisionTool()
        {

        }

        #region REGISTRATION

        /// <summary>ComRegister</summary>
        [ComRegisterFunction()]
        [ComVisible(false)]
        public static void OnRegister(string regKey)
        {
            // Any exception from CVDecisionTool.Register is discarded, so COM registration of the
            // assembly goes on without reporting that the tool's own registration failed.
            try
            {
                CVDecisionTool.Register(regKey);
            }
            catch (Exception)
            {
            }
        }

        /// <summary>ComUnregister</summary>
        [ComVisible(false)]
        [ComUnregisterFunction()]
        public static void OnUnregister(string regKey)
        {
            try
            {
                // As with registration, failures here are swallowed and unregistration continues
                // silently.
                CVDecisionTool.Unregister(regKey);
            }
            catch (Exception)
            {
            }
        }

        #endregion

        #endregion


        #region ICVDecisionTool Members

        /// <summary>CLSID</summary>
        public Guid CLSID
        { get { return new Guid(ClassId); } }

        public string CommandID
        { 
            get
            {
                // This command ID is a fixed string independent of the ProgId above, so the two
                // can be changed separately.
                return "RenmeLix.HazusRiskAssessment.HazusExportCommand";
            }
        }
        
        public string CommandCategory
        { get { return "2zcvdecision"; } }

        /// <summary>Load</summary>
        public bool Load(System.Collections.IDictionary settings)
        {
            // _expSettings is created only in Start, so calling Load before Start returns false
            // and leaves the settings dictionary unread.
            if (_expSettings != null)
            {
                _expSettings.Load(settings);
                return true;
            }
            return false;
        }

        /// <summary>Save</summary>
        public void Save(System.Collections.IDictionary settings)
        {
            // Before Start there is no settings object, so Save writes nothing into the
            // dictionary.
            if (_expSettings != null)
            {
                _expSettings.Save(settings);
            }
        }

        public string Name { get { return "HazusRiskAssessmentExporter"; } }

        public bool RequiresLicense { get { return true; } } // require a license for this task

        // module number for licensing - 0 evaluation, all other numbers module specific
        public int LicenseModule { get { return _licModule; } }

        /// <summary>Shutdown</summary>
        public void Shutdown()
        {

        }

        public bool Start(ICVAnalysis analysis, long SecretNumber)
        {
            // Each call replaces the settings with a new ExportSettings, discarding anything
            // loaded earlier, so Load must follow Start rather than precede it.
            _Status = ecv_DecisionToolStatus.Enabled;
            _Analysis = analysis;
            _expSettings = new ExportSettings();
            return true;
        }

        public bool Start(ICVAnalysis analysis, bool moduleEnabled)
        { // enabled if 'moduleEnabled' is true
            // When the module is licensed this delegates to the other overload with 0; otherwise
            // the status becomes InvalidLicense, and the analysis and settings are left as they
            // were.
            if (moduleEnabled)
                return Start(analysis, 0);
            _Status = ecv_DecisionToolStatus.InvalidLicense;
            return false;
        }

        /// <summary>Status</summary>
        public ecv_DecisionToolStatus Status { get { return _Status; } }

        /// <summary>VerifySecretNumber</summary>
        public bool VerifySecretNumber(long iSecret)
        {
            // Returns true only when iSecret equals one of four fixed sums; each test subtracts
            // the constants and checks the remainder for zero.
            if (iSecret - 8982034 - 9283498230493 - 78574895 == 0)
                return true;
            if (iSecret - 8982034 - 9283498230494 - 78574895 == 0)
                return true;
            if (iSecret - 8982034 - 9283498230492 - 78574895 == 0)
                return true;
            return iSecret - 9834782734 - 9273751004686 == 0;
        }

        #endregion

        #region Properties

        /// <summary>
        /// Null until Start has been called.
        /// </summary>
        public ExportSettings Settings { get { return _expSettings; } }
        #endregion

        /// <summary>The settings live in this analysis alone; a template has none to pass on.</summary>
        public bool LoadFromTemplate(ICVAnalysis templateAnalysis)
        {
            return true;
        }

    }
}
