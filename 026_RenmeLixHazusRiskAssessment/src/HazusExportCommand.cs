/*
 * Adds an ArcMap command, registered with COM and with the ArcMap command category, that opens a
 * dialog for exporting building data to Hazus UDF datasets. When the user confirms with OK, it
 * runs the export engine against the active analysis. The host polls Enabled, which runs an
 * ordered chain of checks: the active analysis, a decision tool found by a fixed GUID, the edit
 * session, the base scenario, its spatial reference, a registry lookup and the focus map's layers.
 * The reason for the first failure is left in _sMessage. OnClick fetches two decision tools by
 * GUID and passes the same two Settings objects first to the dialog and then to the engine.
 */
using System;
using System.Runtime.InteropServices;
using System.Windows.Forms;

using ESRI.ArcGIS.ADF.CATIDs;
using ESRI.ArcGIS.Carto;
using ESRI.ArcGIS.Geodatabase;
using ESRI.ArcGIS.esriSystem;
using RenmeLix.Analysis;



namespace RenmeLix.HazusRiskAssessment
{
	/// <summary>
	/// The Guid attribute repeats ClassId; the registration functions read it back through
	/// Type.GUID to build the registry key.
	/// </summary>
	[Guid("45EC8F3E-DC39-4303-B64D-B2107BB1CB1C")]
	[ComVisible(true)]
	[ProgId("RenmeLix.HazusRiskAssessment.HazusExportCommand")]
    public sealed class HazusExportCommand : BaseCommand
	{
        #region COM Registration Function(s)

        /// <summary>
        /// Runs when the assembly is registered for COM interop and forwards to the category
        /// registration helper.
        /// </summary>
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
            // Doubled braces in the format string emit literal braces, so the key reads
            // HKEY_CLASSES_ROOT\CLSID\{guid} with the class GUID wrapped in braces.
            string regKey = string.Format("HKEY_CLASSES_ROOT\\CLSID\\{{{0}}}", registerType.GUID);
            MxCommands.Register(regKey);

        }
        /// <summary>
        /// Required method for ArcGIS Component Category unregistration -
        /// Do not modify the contents of this method with the code editor.
        /// </summary>
        private static void ArcGISCategoryUnregistration(Type registerType)
        {
            // Builds exactly the same key as registration, so unregistration targets the entry
            // that registration added.
            string regKey = string.Format("HKEY_CLASSES_ROOT\\CLSID\\{{{0}}}", registerType.GUID);
            MxCommands.Unregister(regKey);

        }

        #endregion
        #endregion

        public const string ClassId = "45EC8F3E-DC39-4303-B64D-B2107BB1CB1C";
        public const string InterfaceId = "F0C950C4-12EC-4999-A8A3-9D9A1F93BCB9";
        public const string EventsId = "FA2A883E-D302-4151-A28F-7DCB09E58F15";
        public const string ProgId = "RenmeLix.HazusRiskAssessment.HazusExportCommand";

        /// <summary>
        /// Caches only a positive registry result: it is never reset to false after construction,
        /// so while Hazus is not found the registry is searched again on every Enabled poll.
        /// </summary>
        private bool _hazusIsInstalled;

        public HazusExportCommand()
            : base("HazusExporterCommand",
                   "Hazus Risk Assessment Exporter",
                   RenmeLix.HazusRiskAssessment.Properties.Resources.cvtoolbar_hazusExport)
        {
            //these are defaults and may be modified in the Enabled property
            _sDefaultMessage = "Export building data to Hazus UDF datasets";
            // _sMessage starts as the default; Enabled overwrites it with the reason the command
            // is disabled and restores the default once every check passes.
            _sMessage = _sDefaultMessage;
			_sToolTip = "Open the Hazus Risk Assessment Exporter";
		    _iHelpContextId = 10;
		    _sCategory = "Scenario360";	// any string, appears in Customize dialog Commands List

            _hazusIsInstalled = false;

            System.Windows.Forms.Application.EnableVisualStyles();
        }

        public override void OnClick()
        {
            // The first GUID is the same one Enabled tests, so the command is normally disabled
            // while this tool is missing; the null check still guards the lookup.
            HazusRADecisionTool hazusTool = (HazusRADecisionTool)Extension.ActiveAnalysis.Tools[new Guid("A8842375-ED65-4fae-A5A5-FFD1EF40B375")];
            if (hazusTool == null)
            {
                RenmeLix.BasicUI.MessageBox.Show(this.AppWindow, _sCaption + " could not be loaded.", "Hazus Risk Assessment Exporter Error", MessageBoxButtons.OK, MessageBoxIcon.Error);
                return;
            }

            // This second tool is not checked in Enabled, so its absence is reported only here,
            // after the click.
            HazusRAExportDecisionTool dtool = (HazusRAExportDecisionTool)Extension.ActiveAnalysis.Tools[new Guid("79E2EF2F-92D6-462B-A1C5-D8ACB59DA29A")];
            if (dtool == null)
            {
                RenmeLix.BasicUI.MessageBox.Show(this.AppWindow, _sCaption + " could not be loaded.", "Hazus Risk Assessment Exporter Error", MessageBoxButtons.OK, MessageBoxIcon.Error);
                return;
            }
            

            // The dialog gets both Settings objects, and the engine below gets the same objects,
            // so any changes the dialog makes to them carry into the export.
            var exportTool = new ExportToUDF(Extension.FormsManager, hazusTool.Settings, dtool.Settings);

            try
            {
                //Show the dialog
                DialogResult result = exportTool.ShowDialog();

                //Run the UDF exporter if the user selected OK
                if (result == DialogResult.OK)
                {
                    // The export runs only on OK; Cancel or closing the dialog skips it.
                    var exportEngine = new ExportToUDFEngine(Extension.ActiveAnalysis, hazusTool.Settings, dtool.Settings);
                    exportEngine.RunExportProcess();
                }

                exportTool.Dispose();
            }
            catch (Exception ex)
            {
                // Exceptions from the dialog or the export are shown to the user instead of
                // propagating to the host.
                Utilities.ShowError(ex);
            }
        }

        #region Overriden Class Methods

        public override string Tooltip
        {
            get
            {
                return _sToolTip;
            }
        }

		/// <summary>
		/// The checks run in a fixed order, and the first one that fails returns false with its own
		/// message. For example, with no base scenario, the spatial reference, Hazus and point
		/// layer checks are never reached.
		/// </summary>
		public override bool Enabled
		{
			get
			{
				bool returnValue = false;
				ICVAnalysis analysis = null;

				//make sure the active analysis is not null
				analysis = Extension.ActiveAnalysis;
                if (analysis == null)
                {
                    _sMessage = _sCaption + " Disabled: There is no active analysis.";
                    return returnValue;
                }


                //get the tool
                ICVDecisionTool tool = null;
                tool = analysis.Tools[new Guid("A8842375-ED65-4fae-A5A5-FFD1EF40B375")];
                // Disabled and InvalidLicense are tested separately so that an unlicensed tool
                // gets the license-specific message.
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
                    _sMessage = _sCaption + " is unavailable - please end your editing session before using the Export tool.";
                    return returnValue;
                }


                //need a scenario
                if (analysis.Scenarios.BaseScenario == null)
                {
                    _sMessage = _sCaption + " is unavailable - there must be at least one scenario in your analysis.";
                    return returnValue;
                }


                //need defined spatial ref
                if(!ArcHelper.IsDataFrameSpatRefSet(analysis.Scenarios.BaseScenario.Map))
                {
                    _sMessage = _sCaption + " is unavailable - the base scenario must have a defined spatial reference.";
                    return returnValue;
                }


                // Two uninstall registry locations are searched for HAZUS-MH: the native view and
                // the Wow6432Node view that holds 32-bit programs on 64-bit Windows.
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

                if (!_hazusIsInstalled)
                {
                    _sMessage = _sCaption + " is unavailable - Hazus-MH must be installed to use this tool.";
                    return returnValue;
                }

                //check if must have point layer
                if (!HasPointLayer())
                {
                    _sMessage = _sCaption + " Disabled: At least ONE POINT layer must be in the scenario.";
                    return returnValue;
                }

                //all checks passed
                returnValue = true;
                _sMessage = _sDefaultMessage;
                
                return returnValue;
			}
		}

        /// <summary>
        /// Returns true as soon as any data layer in the focus map is a feature layer with point or
        /// multipoint geometry. A map with only line or polygon layers gives false, and an
        /// exception while collecting or walking the layers is swallowed and also gives false.
        /// </summary>
        private bool HasPointLayer()
        {
            IMap theMap = null;
            theMap = ((ESRI.ArcGIS.ArcMapUI.IMxDocument)base.Application.Document).FocusMap;
                
            // An empty map skips the layer walk and falls through to false.
            if (theMap.LayerCount > 0)
            {

                try
                {
                    System.Collections.ArrayList layerArray = ArcHelper.GetLayerArray((IBasicMap)theMap, ArcID.IDataLayer);

                    //look at each of the layers
                    foreach (ILayer theLayer in layerArray)
                    {
                        if (theLayer is IFeatureLayer2)
                        {
                            IFeatureLayer2 featLayer = (IFeatureLayer2)theLayer;
                            if (featLayer.ShapeType == ESRI.ArcGIS.Geometry.esriGeometryType.esriGeometryPoint ||
                                featLayer.ShapeType == ESRI.ArcGIS.Geometry.esriGeometryType.esriGeometryMultipoint)
                            {
                                return true;
                            }
                        }
                    }
                }
                catch (Exception) { }
            }

            return false;
        }
        #endregion

        #region Private Methods

        private ICVApplication Extension
        {
            get
            {
                // Looks the extension up by name on every access rather than holding a reference.
                return (ICVApplication)FindMxExtension("RenmeLix.MxExtension.MxExtension");
            }
        }
        #endregion

	}
}
