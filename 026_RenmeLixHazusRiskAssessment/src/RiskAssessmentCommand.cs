/*
 * Adds an ArcMap command, registered with COM and with the ArcMap command category, that opens the
 * Hazus risk assessment wizard for the active analysis. Enabled applies an ordered chain of checks
 * and writes the first failure's reason into _sMessage: active analysis, the decision tool found
 * by a fixed GUID and its status, the edit session, the base scenario, and a registry lookup for
 * HAZUS-MH. It has no spatial reference or point layer checks, unlike the export command. OnClick
 * fetches the decision tool again, passes its Settings to the modal wizard and disposes the wizard
 * afterwards.
 */
using System;
using System.Runtime.InteropServices;
using System.Windows.Forms;

using ESRI.ArcGIS.ADF.CATIDs;
using ESRI.ArcGIS.Geodatabase;
using ESRI.ArcGIS.esriSystem;
using RenmeLix.Analysis;



namespace RenmeLix.HazusRiskAssessment
{
    /// <summary>
    /// The Guid attribute repeats ClassId, which registration reads back through Type.GUID.
    /// </summary>
    [Guid("b96ad32c-4318-4e7f-9432-9d13d7d04ceb")]
	[ComVisible(true)]
    [ProgId("RenmeLix.HazusRiskAssessment.RiskAssessmentCommand")]
    public sealed class RiskAssessmentCommand : BaseCommand
	{
        #region COM Registration Function(s)

        [ComRegisterFunction()]
        [ComVisible(false)]
        static void RegisterFunction(Type registerType)
        {
            // Required for ArcGIS Component Category Registrar support
            ArcGISCategoryRegistration(registerType);
        }


        [ComUnregisterFunction()]
        [ComVisible(false)]
        static void UnregisterFunction(Type registerType)
        {
            // Required for ArcGIS Component Category Registrar support
            ArcGISCategoryUnregistration(registerType);
        }

        #region ArcGIS Component Category Registrar generated code
        /// <summary>
        /// Required method for ArcGIS Component Category registration -
        /// Do not modify the contents of this method with the code editor.
        /// </summary>
        private static void ArcGISCategoryRegistration(Type registerType)
        {
            // The doubled braces produce literal braces, giving HKEY_CLASSES_ROOT\CLSID\{guid} for
            // this class.
            string regKey = string.Format("HKEY_CLASSES_ROOT\\CLSID\\{{{0}}}", registerType.GUID);
            MxCommands.Register(regKey);

        }
        /// <summary>
        /// Required method for ArcGIS Component Category unregistration -
        /// Do not modify the contents of this method with the code editor.
        /// </summary>
        private static void ArcGISCategoryUnregistration(Type registerType)
        {
            // Builds the same key as registration so that unregistration removes that entry.
            string regKey = string.Format("HKEY_CLASSES_ROOT\\CLSID\\{{{0}}}", registerType.GUID);
            MxCommands.Unregister(regKey);

        }

        #endregion
        #endregion

        public const string ClassId = "b96ad32c-4318-4e7f-9432-9d13d7d04ceb";
        public const string InterfaceId = "CC45805C-3E1B-40ec-8AB9-CAA06AC759B4";
        public const string EventsId = "CD44EA03-08A3-4d18-A722-EE5965452F17";
        public const string ProgId = "RenmeLix.HazusRiskAssessment.RiskAssessmentCommand";

        /// <summary>
        /// Set only to true once the registry lookup succeeds, so a failed lookup is repeated on
        /// later Enabled polls.
        /// </summary>
        private bool _hazusIsInstalled;

        public RiskAssessmentCommand()
            : base("HazusRiskAssessmentCommand",
                  "Hazus Risk Assessment Wizard",
                  RenmeLix.HazusRiskAssessment.Properties.Resources.cvtoolbar_hazus16)
        {
            //these are defaults and may be modified in the Enabled property
            _sDefaultMessage = "Analyze hazard risks from Hazus";
            // Enabled replaces _sMessage with a reason when a check fails and puts this default
            // back when all checks pass.
            _sMessage = _sDefaultMessage;
            _sToolTip = "Open the Hazus Risk Assessment wizard";
            _iHelpContextId = 9;
            _sCategory = "Scenario360";  // any string, appears in Customize dialog Commands List

            _hazusIsInstalled = false;

            System.Windows.Forms.Application.EnableVisualStyles();
        }

        public override void OnClick()
        {
            // This is the same GUID that Enabled tests; the null check still reports a missing
            // tool instead of failing on the Settings access below.
            HazusRADecisionTool hazusTool = (HazusRADecisionTool)Extension.ActiveAnalysis.Tools[new Guid("A8842375-ED65-4fae-A5A5-FFD1EF40B375")];
            if (hazusTool == null)
            {
                RenmeLix.BasicUI.MessageBox.Show(this.AppWindow, "The Hazus Risk Assessment Decision Tool could not be loaded.", "Hazus Risk Assessment Error", MessageBoxButtons.OK, MessageBoxIcon.Error);
                return;
            }
            
            // The wizard is given the tool's Settings object itself, not a copy made here.
            var wizard = new RiskAssessmentWizard(Extension.FormsManager, hazusTool.Settings);
            try
            {
                // The dialog result is discarded; nothing runs after the wizard closes except
                // disposal.
                wizard.ShowDialog();

            }
            catch (Exception ex)
            {
                Utilities.ShowError(ex);
            }
            finally
            {
                // Disposal sits in finally, so it runs after both a normal close and an error. Its
                // own exceptions are swallowed so they cannot replace an error already shown.
                try
                {
                    wizard.Dispose();
                }
                catch { }
            }
        }

        #region Overriden Class Methods

        public override string Tooltip { get { return _sToolTip; } }

		/// <summary>
		/// The checks run in order and return false at the first failure. For example, with an
		/// active edit session, the scenario and Hazus checks are not reached and the message asks
		/// the user to end editing.
		/// </summary>
		public override bool Enabled
		{
			get
			{
				bool returnValue = false;
				ICVAnalysis analysis = null;

				//make sure the active analysis is not null
				analysis = this.Extension.ActiveAnalysis;
                if (analysis == null)
                {
                    _sMessage = _sCaption + " Disabled: There is no active analysis.";
                    return returnValue;
                }

                //check hazus decision tool
                ICVDecisionTool tool = null;
                tool = analysis.Tools[new Guid("A8842375-ED65-4fae-A5A5-FFD1EF40B375")];
                // A null or Disabled tool gives the generic message; InvalidLicense is tested next
                // to give the license message.
                if (tool == null || tool.Status == ecv_DecisionToolStatus.Disabled)
                {
                    _sMessage = _sCaption + " is unavailable.";
                    return returnValue;
                }

                //check if its licensed
                if (tool.Status == ecv_DecisionToolStatus.InvalidLicense)
                {
                    _sMessage = _sCaption + " is unavailable - license required.";
                    return returnValue;
                }


                //The CV version does not support the tool when an edit session is active
                if (analysis.EditingAnalysisWorkspace)
                {
                    _sMessage = _sCaption + " is unavailable - please end your editing session before using the Hazus Risk Assessment Wizard.";
                    return returnValue;
                }

                //need a scenario
                if (analysis.Scenarios.BaseScenario == null)
                {
                    _sMessage = _sCaption + " is unavailable - there must be at least one scenario in your analysis.";
                    return returnValue;
                }

                
                // Searches the native uninstall key first and then the Wow6432Node key, where
                // 32-bit programs on 64-bit Windows are listed; either match sets the cache.
                if (!_hazusIsInstalled)
                {
                    //check registry for hazus install
                    if (Utilities.IsProgramInstalled("SOFTWARE\\Microsoft\\Windows\\CurrentVersion\\Uninstall", "HAZUS-MH"))
                    {
                        _hazusIsInstalled = true;
                    }
                    else if (Utilities.IsProgramInstalled("SOFTWARE\\Wow6432Node\\Microsoft\\Windows\\CurrentVersion\\Uninstall", "HAZUS-MH"))
                    {
                        _hazusIsInstalled = true;
                    }
                }

                // Still false here means neither registry location matched, so the command stays
                // disabled.
                if (!_hazusIsInstalled)
                {
                    _sMessage = _sCaption + " is unavailable - Hazus-MH must be installed to use this tool.";
                    return returnValue;
                }


                //all checks passed
                returnValue = true;
                _sMessage = _sDefaultMessage;

                return returnValue;
			}
		}

		#endregion

		#region Private Methods

		private ICVApplication Extension
		{
			get
			{
                // Resolves the extension by name each time the property is read.
                return (ICVApplication)FindMxExtension("RenmeLix.MxExtension.MxExtension");
			}
		}

		#endregion

	}
}
