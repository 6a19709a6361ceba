/*
 * Opens the publishing settings dialog for the active analysis's publishing tool. The command is
 * enabled only while that tool's status is Enabled. OnClick shows the dialog under the same
 * invariant-number culture swap as the publish command and restores the user's culture afterwards.
 */
using System;
using System.Runtime.InteropServices;
using System.Drawing;
using System.Windows.Forms;

using System.Globalization;

using ESRI.ArcGIS.ADF.CATIDs;
using ESRI.ArcGIS.ArcMapUI;
using ESRI.ArcGIS.esriSystem;
using ESRI.ArcGIS.Framework;
using ESRI.ArcGIS.Geodatabase;
using ESRI.ArcGIS.Carto;
using ESRI.ArcGIS.Display;

using RenmeLix.Analysis;
using RenmeLix.BasicUI;
using RenmeLix.Utility;
using MessageBoxButtons = System.Windows.Forms.MessageBoxButtons;
using MessageBoxIcon = System.Windows.Forms.MessageBoxIcon;

namespace RenmeLix.Publish
{
    /// <summary>
    /// Command that opens the settings used when publishing the analysis.
    /// </summary>
    [ComVisible(true)]
    [Guid("382F01C4-E6A5-41fe-9FAA-2D4EC397D491")]
    [ProgId("RenmeLix.Publish.PublishSettingsCmd")]
    public class PublishSettingsCommand : BaseCommand
    {

		#region COM Registration Function(s)
		[ComRegisterFunction()]
		static void ComRegister(string regKey)
		{
			MxCommands.Register(regKey);
		}

		[ComUnregisterFunction()]
		static void ComUnregister(string regKey)
		{
			MxCommands.Unregister(regKey);
		}
		#endregion

        #region C.Ctor

        public const string ClassId = "382F01C4-E6A5-41fe-9FAA-2D4EC397D491";
        public const string ProgId = "RenmeLix.Publish.PublishSettingsCmd";

        private IntPtr _hBitmap;

        public PublishSettingsCommand()
            : base("PublishSettingsCmd", "Publish Settings...")
		{
            _sToolTip = "Analysis Publisher Settings";
			// This command's message is fixed, unlike the publish command, which rewrites its
			// message in Enabled.
			_sMessage = "Edit the settings used when publishing your analysis.";

            ResourceLoader resources = new ResourceLoader(
                System.Reflection.Assembly.GetExecutingAssembly(),
                "RenmeLix.Publish.Resources");

			_Bitmap = resources.LoadBitmap("PublishSettings-16.gif");
            _hBitmap = _Bitmap.GetHbitmap();

			_iHelpContextId = 540;
        }
		#endregion

		public override bool Enabled
		{
			get
			{
                ICVApplication app = this.FindMxExtension("RenmeLix.MxExtension.MxExtension") as ICVApplication;
				if (app != null && app.ActiveAnalysis != null)
				{
					// Checks only the tool's status; unlike publishing, the Publisher extension
					// state plays no part.
					PublishTool publishTool = PublishTool.GetPublishTool(app.ActiveAnalysis);

					if (publishTool != null && publishTool.Status == RenmeLix.Analysis.ecv_DecisionToolStatus.Enabled)
					{
						return true;
					}
				}
				return false;
			}
		}

        public override void OnClick()
        {
            PublishTool publishTool;
            ICVApplication app = this.FindMxExtension("RenmeLix.MxExtension.MxExtension") as ICVApplication;
            // Without the extension or an active analysis, a click does nothing.
            if (app != null && app.ActiveAnalysis != null)
            {
                publishTool = PublishTool.GetPublishTool(app.ActiveAnalysis);

                if (publishTool != null)
                {
                    // Work around for culture settings
                    // Make sure the culture is set before parsing or writing the xml file.
                    System.Globalization.CultureInfo oldCI = System.Globalization.CultureInfo.CurrentCulture;
                    try
                    {
                        CultureInfo ci = new CultureInfo(oldCI.Name);
                        // Numbers read or written by the dialog's XML use the invariant format
                        // while it is open.
                        ci.NumberFormat = CultureInfo.InvariantCulture.NumberFormat;
                        System.Threading.Thread.CurrentThread.CurrentCulture = ci;

                        PublishSettingsDialog dlg = new PublishSettingsDialog(publishTool);
                        // The dialog is modal and gets the tool itself; its result is not checked
                        // here.
                        dlg.ShowDialog(AppWindow);
                    }
                    catch
                    {
                        // Rethrows unchanged; the catch exists only alongside the finally that
                        // restores the culture.
                        throw;
                    }
                    finally
                    {
                        System.Threading.Thread.CurrentThread.CurrentCulture = oldCI;
                    }
                 }
                else
                {
                    // Shown only when an analysis is active but has no publishing tool.
                    System.Windows.Forms.MessageBox.Show(AppWindow,
                        "Unable to locate the Analysis Publisher tool.",
                        "Scenario 360", MessageBoxButtons.OK, MessageBoxIcon.Stop);     
                }
 
            }
        }

        public override int Bitmap
        {
            get
            {
                // Returns the constructor's bitmap handle narrowed to an int.
                return _hBitmap.ToInt32();
            }
        }
    }
}
