using System;
using System.Runtime.InteropServices;

using Microsoft.Win32;

using RenmeLix.Analysis;
using RenmeLix.AnalysisUI;
using RenmeLix.BasicUI;
using RenmeLix.Utility;

namespace RenmeLix.Scene
{
    [
        Guid("0A73C7D4-4417-491A-829F-F7EDE7E665D6"),
        ComVisible(true),
        ProgId("RenmeLix.Scene.OpenAnalysisCmd")
    ]
    public class OpenAnalysisCmd : BaseCommand
    {
        #region Constants

        public const string ClassId = "0A73C7D4-4417-491A-829F-F7EDE7E665D6";
        public const string InterfaceId = "94937227-010D-4982-97BE-A4852BA8EBB2";
        public const string EventsId = "F34AE0D4-4135-477E-A926-2FBB6ECDA274";
        public const string ProgId = "RenmeLix.Scene.OpenAnalysisCmd";

        #endregion

        public OpenAnalysisCmd()
            : base("OpenAnalysis", "Open Analysis", "cvtoolbar_start.bmp")
        {
            _bRequireAnalysis = false;      // you can run this without loading an analysis first
            _iHelpContextId = CVWinHelper.Start_a_Scenario_360_Analysis;
        }

        // Called when the command button is clicked
        public override void OnClick()
        {
            try {
                // open welcome-to-cv dialog
                string sAn = null;
                WelcomeToCV dlg = new WelcomeToCV(RenmeLix.Scene.SceneExtension.Instance);
                // Hides the option to create a new analysis.
                dlg.ShowNewAnalysis = false;
                if (dlg.ShowDialog() == System.Windows.Forms.DialogResult.OK) {
                    if (dlg.Choice == ecv_WelcomeChoice.BrowseToOpen) {
                        // c:\cvfiles is only where the browser starts.
                        sAn = RenmeLix.BasicUI.FolderBrowser.Browse(AppWindow, @"c:\cvfiles", ecv_FolderBrowserMode.Analyses);
                        if (sAn == null) // cancel in dlg means back to welcome-to-cv dlg
                        {
                            // Cancelling reopens the welcome dialog by recursion. The return stops
                            // this call from also opening a file, and each cancel adds a stack
                            // frame.
                            this.OnClick();
                            return;
                        }
                    } 
                    else if (dlg.Choice == ecv_WelcomeChoice.UseHistoryLink) {
                        sAn = dlg.Link;
                    }
                    // For any other choice, sAn is still null when it is passed on.
                    RenmeLix.Scene.SceneExtension.Instance.OpenAnalysis(sAn, true); // second arg is for splash screen
                }
            }
            catch (Exception) 
            {
                // don't confuse, since WelcomeToCV already reported the error
            }

        }

        // if we go through a nested command group we need to make sure to 
        // end the instance for this (sub)commmand in addition to any managed
        // extension singleton
        ~OpenAnalysisCmd()
        {
            // Drops this command's reference to the application object.
            _App = null;
        }

        // you can always click OpenAnalysis
        public override bool Enabled
        {
            // No extra condition is applied beyond the base class.
            get { return (base.Enabled); }
        }
    }
}
