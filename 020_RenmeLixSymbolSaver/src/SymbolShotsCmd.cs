/*
 * Puts a toggle for the Symbol Shots window on the host's command bars. Enabled walks from the
 * RenmeLix extension to its active analysis and then to the Symbol Saver tool, and leaves the
 * reason in the status message when any link is missing. Checked and OnClick both read
 * SymbolShotsDialog's single instance, so the button state follows the window however it was
 * closed.
 */
using System;
using System.Runtime.InteropServices;
using ESRI.ArcGIS.ADF.CATIDs;
using ESRI.ArcGIS.Framework;
using RenmeLix.Analysis;
using RenmeLix.Utility;

namespace RenmeLix.SymbolSaver
{
    /// <summary>
    /// The Symbol Shots command (written for this build): it shows the Symbol Shots window of the
    /// active analysis, or closes it when it shows, and is checked while it shows.
    /// SymbolSaverDecisionTool places it.
    /// </summary>
    [Guid("36E0D2AA-FD3D-4D81-BF03-1B9214488CA2")]
    [ProgId("RenmeLix.SymbolSaver.SymbolShotsCmd")]
    [ComVisible(true)]
    public class SymbolShotsCmd : BaseCommand
    {
        public const string ClassId = "36E0D2AA-FD3D-4D81-BF03-1B9214488CA2";
        /// <summary>
        /// SymbolSaverDecisionTool.CommandID returns this ProgId, which is how the tool names its
        /// command.
        /// </summary>
        public const string ProgId = "RenmeLix.SymbolSaver.SymbolShotsCmd";

        [ComRegisterFunction]
        [ComVisible(false)]
        public static void OnRegister(string regKey)
        {
            // Adds the class to the MxCommands component category; unlike the decision tool's
            // functions, an exception here is not caught.
            MxCommands.Register(regKey);
        }

        [ComUnregisterFunction]
        [ComVisible(false)]
        public static void OnUnRegister(string regKey)
        {
            MxCommands.Unregister(regKey);
        }

        /// <summary>
        /// Enabled overwrites _sMessage on every query, so _sDefaultMessage keeps the text to
        /// return to once the tool is usable again.
        /// </summary>
        public SymbolShotsCmd()
            : base("SymbolShotsCmd", "Symbol Shots", CVResourceLoader.LoadBitmap("SymbolShots_16.bmp"))
        {
            _sDefaultMessage = "Save and apply named sets of the layers' symbols.";
            _sMessage = _sDefaultMessage;
            _sToolTip = "Show the Symbol Shots of this analysis";
            _sCategory = "Scenario360";
        }

        public override bool Enabled
        {
            get
            {
                ICVApplication extension = Extension;
                ICVAnalysis analysis = extension == null ? null : extension.ActiveAnalysis;
                ICVDecisionTool tool = analysis == null ? null : analysis.Tools[new Guid(SymbolSaverDecisionTool.ClassId)];

                // The first missing link decides the message: with no analysis the tool is never
                // looked up, and a tool that exists but was never started or was shut down reports
                // Disabled, giving the same text as a missing one.
                if (analysis == null)
                    _sMessage = "There is no active analysis.";
                else if (tool == null || tool.Status != ecv_DecisionToolStatus.Enabled)
                    _sMessage = "Symbol Saver tool is unavailable.";
                else
                {
                    _sMessage = _sDefaultMessage;
                    return true;
                }
                return false;
            }
        }

        public override bool Checked
        {
            get { return SymbolShotsDialog.InstanceVisible; }
        }

        public override void OnClick()
        {
            // Toggles: a showing window is closed, otherwise one is opened for the analysis active
            // at the moment of the click.
            if (SymbolShotsDialog.InstanceVisible)
                SymbolShotsDialog.Instance.Close();
            else
                SymbolShotsDialog.Show(Extension.ActiveAnalysis);
        }

        public override void OnCreate(object hook)
        {
            // The hook is the host application; the Extension lookup below goes through the base
            // class after this is set.
            base.Application = (IApplication)hook;
        }

        private ICVApplication Extension
        {
            get { return (ICVApplication)base.FindMxExtension("RenmeLix.MxExtension.MxExtension"); }
        }
    }
}
