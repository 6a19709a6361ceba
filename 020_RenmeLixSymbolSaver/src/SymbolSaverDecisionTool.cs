/*
 * Keeps an analysis's symbol shots and moves them to and from its tool settings. Load clears the
 * list and rebuilds each shot from one dictionary stored under the shots key. Save writes the
 * shots back under that key as an ArrayList of SymbolShot.Save results. Start stores the analysis
 * and Shutdown drops it, and Status depends on that reference.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Runtime.InteropServices;
using RenmeLix.Analysis;

namespace RenmeLix.SymbolSaver
{
    /// <summary>
    /// The Symbol Saver decision tool: it holds the analysis's symbol shots and keeps them in the
    /// tool settings of the analysis. SymbolShotsDialog finds it by ClassId in analysis.Tools. Its
    /// command, SymbolShotsCmd, goes on the Tools menu.
    /// </summary>
    [Guid("6F1E7999-64F3-47FB-AF20-3DFDF6161214")]
    [ComVisible(true)]
    [ProgId("RenmeLix.SymbolSaver.DecisionTool")]
    public class SymbolSaverDecisionTool : ICVDecisionTool
    {
        #region GUIDs
        /// <summary>
        /// Kept equal to the Guid attribute's text, so CLSID gives the same id that COM registers.
        /// </summary>
        public const string ClassId = "6F1E7999-64F3-47FB-AF20-3DFDF6161214";
        public const string ProgId = "RenmeLix.SymbolSaver.DecisionTool";
        #endregion

        /// <summary>
        /// Settings key of the list of shots, each saved as SymbolShot.Save gives it.
        /// </summary>
        private const string _sSHOTS = "Symbol Shots";

        /// <summary>
        /// Load clears and refills this same list without replacing it, so a reference taken
        /// earlier from Shots also sees the loaded shots.
        /// </summary>
        private List<SymbolShot> _Shots = new List<SymbolShot>();
        /// <summary>
        /// Set by Start and cleared by Shutdown; Status reads it.
        /// </summary>
        private ICVAnalysis _Analysis;

        public SymbolSaverDecisionTool()
        {
        }

        #region COM Registration Function(s)
        [ComRegisterFunction]
        [ComVisible(false)]
        public static void OnRegister(string regKey)
        {
            // Any exception from CVDecisionTool.Register is caught and dropped, so OnRegister
            // itself never throws.
            try
            {
                CVDecisionTool.Register(regKey);
            }
            catch (Exception)
            {
            }
        }

        [ComUnregisterFunction]
        [ComVisible(false)]
        public static void OnUnregister(string regKey)
        {
            // Same as OnRegister: unregistration failures are dropped.
            try
            {
                CVDecisionTool.Unregister(regKey);
            }
            catch (Exception)
            {
            }
        }
        #endregion

        #region Shots
        /// <summary>
        /// The shots in the order they were made.
        /// </summary>
        public List<SymbolShot> Shots
        {
            get { return _Shots; }
        }

        /// <summary>
        /// Names follow the order of Shots, and duplicates are kept; with no shots the list is
        /// empty.
        /// </summary>
        public List<string> GetShotNames()
        {
            List<string> names = new List<string>();
            foreach (SymbolShot shot in _Shots)
                names.Add(shot.Name);
            return names;
        }
        #endregion

        #region ICVDecisionTool
        public string Name
        {
            get { return "Symbol Saver"; }
        }

        public Guid CLSID
        {
            get { return new Guid(ClassId); }
        }

        public string CommandID
        {
            get { return SymbolShotsCmd.ProgId; }
        }

        public string CommandCategory
        {
            get { return "SymbolSaver"; }
        }

        /// <summary>
        /// The shots saved with the analysis replace those held.
        /// </summary>
        public bool Load(IDictionary settings)
        {
            _Shots.Clear();
            // Without the key the tool keeps no shots, and Load still returns true.
            if (settings.Contains(_sSHOTS))
            {
                // Each element must be an IDictionary, or the cast in the foreach throws
                // InvalidCastException.
                foreach (IDictionary shotSettings in (IList)settings[_sSHOTS])
                    _Shots.Add(new SymbolShot(shotSettings));
            }
            return true;
        }

        public void Save(IDictionary settings)
        {
            ArrayList shots = new ArrayList();
            foreach (SymbolShot shot in _Shots)
                shots.Add(shot.Save());
            // Replaces any earlier value under the key; with no shots it writes an empty
            // ArrayList, which Load reads back as zero shots.
            settings[_sSHOTS] = shots;
        }

        public bool RequiresLicense
        {
            get { return false; }
        }

        public int LicenseModule
        {
            get { return 0; }
        }

        public bool Start(ICVAnalysis analysis, long SecretNumber)
        {
            _Analysis = analysis;
            return true;
        }

        public bool Start(ICVAnalysis analysis, bool moduleEnabled)
        {
            // Forwards the call with 0, so the moduleEnabled argument has no effect.
            return Start(analysis, 0);
        }

        public void Shutdown()
        {
            _Analysis = null;
        }

        public ecv_DecisionToolStatus Status
        {
            // Disabled before the first Start and after Shutdown, Enabled in between.
            get { return _Analysis == null ? ecv_DecisionToolStatus.Disabled : ecv_DecisionToolStatus.Enabled; }
        }

        public bool VerifySecretNumber(long iSecret)
        {
            return true;
        }

        public bool LoadFromTemplate(ICVAnalysis templateAnalysis)
        {
            // Returns false and copies nothing from the template analysis.
            return false;
        }
        #endregion
    }
}
