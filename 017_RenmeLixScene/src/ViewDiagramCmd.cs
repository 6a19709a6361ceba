/*
 * A COM-registered toolbar command shows or hides the analysis diagram form held by the scene
 * extension's forms manager. A click hides the form if it is visible; otherwise it shows the form
 * and then tries to turn off its setup option. The checked state reads the same visibility, so the
 * button follows the form.
 */
using System;
using System.Windows.Forms;
using ESRI.ArcGIS.SystemUI;
using ESRI.ArcGIS.Carto;
using ESRI.ArcGIS.Display;
using RenmeLix.Analysis;
using RenmeLix.AnalysisUI;
using RenmeLix.Utility;
using System.Runtime.InteropServices;

namespace RenmeLix.Scene {
    [Guid("BCC9F8DE-26EA-4E06-9A9F-624AB8F3AA2F")]
    [ComVisible(true)]
    [ProgId("RenmeLix.Scene.Diagram")]
    public class ViewDiagramCmd : BaseCommand {
        /// <summary>
        /// ClassId repeats the Guid attribute value so the COM identity is also available as a
        /// constant.
        /// </summary>
        public new const string ClassId = "BCC9F8DE-26EA-4E06-9A9F-624AB8F3AA2F";
        public new const string InterfaceId = "7FDECEEF-C1DD-41F2-B80A-4C185FF91FEB";
        public new const string EventsId = "B2182989-D89D-4030-B15C-6A93ABCBA068";
        public const string ProgId = "RenmeLix.Scene.Diagram";

        #region Constructor
        public ViewDiagramCmd()
            : base("ShowDiagram", "Diagram", "cvtoolbar_diagram.bmp") {
            _iHelpContextId = CVWinHelper.Analysis_Diagram;
        }
        #endregion

        // -------------------
        #region "Overridden Properties and Methods"
        public override void OnClick()
        {
            ICVFormsManager fm;
            fm = SceneExtension.FormsManager;

            if (fm.IsFormVisible(ecv_Form.AnalysisDiagram)) fm.HideForm(ecv_Form.AnalysisDiagram);
            else
            {
                fm.ShowForm(ecv_Form.AnalysisDiagram);
                // Any failure in the lookup or the cast to TSLayoutView is swallowed, leaving the
                // form shown with its setup setting unchanged.
                try { ((TSLayoutView)fm.GetForm(ecv_Form.AnalysisDiagram)).AllowSetup = false; }
                catch (Exception) { }
            }
        }

        public override bool Checked {
            // Visibility is queried on each read rather than cached, so the checked state matches
            // the form even when it is closed elsewhere.
            get { return SceneExtension.FormsManager.IsFormVisible(ecv_Form.AnalysisDiagram); }
        }
        #endregion


        // -----------------
        #region Destructor
        ~ViewDiagramCmd() {
            // The finalizer only drops the reference to the application object.
            _App = null;
        }
        #endregion
    } // End Class
}
