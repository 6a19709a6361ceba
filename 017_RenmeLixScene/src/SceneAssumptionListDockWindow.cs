/*
 * Provides a floating dockable window for the scene application that hosts an
 * AssumptionControlWindow. COM registration builds the class's CLSID registry key and passes it to
 * SxDockableWindows. OnCreate builds the control from the scene extension's forms manager and
 * activates it. Caption, ChildHWND, Name and UserData read from that control, and OnDestroy closes
 * and releases it. Before the control is created, or after it is destroyed, the field is null and
 * the properties report empty text, a zero handle and null user data.
 */
#region
using System;
using System.Runtime.InteropServices;
using System.Windows.Forms;

using ESRI.ArcGIS.ADF.CATIDs;
using ESRI.ArcGIS.Display;
using ESRI.ArcGIS.Framework;
using ESRI.ArcGIS.Carto;
using ESRI.ArcGIS.Geodatabase;
using ESRI.ArcGIS.Geometry;
using ESRI.ArcGIS.esriSystem;
using ESRI.ArcGIS.SystemUI;
using ESRI.ArcGIS.CatalogUI;
using ESRI.ArcGIS.Catalog;
using ESRI.ArcGIS.Analyst3D;
using ESRI.ArcGIS.ArcMapUI;
using ESRI.ArcGIS.ADF;

using RenmeLix.Analysis;
using RenmeLix.AnalysisUI;
using RenmeLix.BasicUI;
using MessageBoxButtons = RenmeLix.BasicUI.MessageBoxButtons;
using MessageBoxIcon = RenmeLix.BasicUI.MessageBoxIcon;
using ESRI.ArcGIS.ArcScene;

using MessageBox = RenmeLix.BasicUI.MessageBox;
#endregion

namespace RenmeLix.Scene
{
    /// <summary>
    /// Summary description for SceneAssumptionsListDockWindow.
    /// </summary>
    [Guid("3954BE25-11EA-48E1-824B-29FDE890C947")]
    [ClassInterface(ClassInterfaceType.None)]
    [ProgId("RenmeLix.Scene.SceneAssumptionListDockWindow")]
    public class SceneAssumptionListDockWindow : IDockableWindowDef, IDockableWindowInitialPlacement
    {
        #region GUID
        public const string ClassID = "3954BE25-11EA-48E1-824B-29FDE890C947";
        public const string ProgID = "RenmeLix.Scene.SceneAssumptionListDockWindow";
        #endregion

        #region COM Registration Function(s)
        [ComRegisterFunction(), ComVisible(false)]
        static void RegisterFunction(Type registerType)
        {
            // Required for ArcGIS Component Category Registrar support
            ArcGISCategoryRegistration(registerType);
        }

        [ComUnregisterFunction(), ComVisible(false)]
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
            // The doubled braces in the format string produce literal braces, so the GUID
            // 3954BE25-11EA-48E1-824B-29FDE890C947 yields
            // HKEY_CLASSES_ROOT\CLSID\{3954BE25-11EA-48E1-824B-29FDE890C947}, which is the same
            // key the unregistration method builds.
            string regKey = string.Format("HKEY_CLASSES_ROOT\\CLSID\\{{{0}}}", registerType.GUID);
            SxDockableWindows.Register(regKey);
        }

        /// <summary>
        /// Required method for ArcGIS Component Category unregistration -
        /// Do not modify the contents of this method with the code editor.
        /// /// </summary>
        private static void ArcGISCategoryUnregistration(Type registerType)
        {
            string regKey = string.Format("HKEY_CLASSES_ROOT\\CLSID\\{{{0}}}", registerType.GUID);
            SxDockableWindows.Unregister(regKey);
        }
        #endregion
        #endregion


        #region Members
        /// <summary>
        /// Null until OnCreate builds the control, and null again after OnDestroy; every getter
        /// below checks it, so the window can be queried before creation or after teardown.
        /// </summary>
        AssumptionControlWindow _userCntrl = null;
		#endregion

		#region IDockableWindowDef Members

		string IDockableWindowDef.Caption
		{
			get
			{
                if (_userCntrl == null)
                {
                    return "";
                }
                return _userCntrl.Text;
			}
		}

		int IDockableWindowDef.ChildHWND
		{
			get
			{
                if (_userCntrl == null)
                {
                    return 0;
                }
                return _userCntrl.Handle.ToInt32();
			}
		}

		string IDockableWindowDef.Name
		{
			get
			{
                
                
                if (_userCntrl == null)
                {
                    return "";
                }
                return _userCntrl.Name;
			}
		}

		void IDockableWindowDef.OnCreate(object hook)
		{

            ICVApplication cvApp = SceneExtension.Instance;
            // When there is no scene extension instance, nothing is created and the window stays
            // empty.
            if (cvApp != null)
            {
                try
                {
                       // If the constructor throws, the field stays null; if Activate throws, the
                       // field already holds the new control even though the error dialog is
                       // shown.
                       _userCntrl = new AssumptionControlWindow(cvApp.FormsManager);
                       _userCntrl.Activate();  
                }
                catch (Exception ex)
                {
                    // The failure is reported to the user instead of being passed on to the
                    // caller, with the stack trace supplied as extra detail.
                    MessageBox.Show(cvApp.FormsManager.AppWindow, "Error creating Assumption Control Window: " + ex.Message, "Startup Error", MessageBoxButtons.OK,
                        MessageBoxIcon.Error, MessageBoxDefaultButton.Button1, ex.StackTrace, 400);
                }
                
            }
		}

		void IDockableWindowDef.OnDestroy()
		{
			
			if (_userCntrl != null)
			{
				_userCntrl.Close();
				_userCntrl.Dispose();
				// Clearing the field makes a repeated OnDestroy do nothing and returns the getters
				// to their empty values.
				_userCntrl = null;
			}
			
		}

		object IDockableWindowDef.UserData
		{
			get
			{
				// Hands back the hosted control itself, or null when none exists.
				return _userCntrl;
			}
		}

		#endregion
        
        #region IDockableWindowInitialPlacement Members

        public esriDockFlags DockPosition
        {
            // The window is first shown floating, 650 wide by 300 high, with no neighbour set.
            get { return esriDockFlags.esriDockFloat; }
        }

        public int Height
        {
            get { return 300; }
        }

        public UID Neighbor
        {
            get { return null; }
        }

        public int Width
        {
            get { return 650; }
        }

        #endregion
    }
}
