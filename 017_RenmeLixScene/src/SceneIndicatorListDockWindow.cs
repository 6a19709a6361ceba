/*
 * Defines an ArcScene dockable window that hosts an IndicatorListView. COM registration adds the
 * class to the scene's dockable-window category under its CLSID key. When the framework calls
 * OnCreate, the control is built with the scene extension's forms manager, and a creation failure
 * is reported in a message box. OnDestroy closes and disposes the control. Caption, Name and
 * ChildHWND return empty or zero values while no control exists.
 */
using System;
using System.Runtime.InteropServices;
using RenmeLix.Analysis;
using RenmeLix.AnalysisUI;
using ESRI.ArcGIS.ADF.CATIDs;
using ESRI.ArcGIS.Display;
using ESRI.ArcGIS.esriSystem;
using ESRI.ArcGIS.Framework;
using RenmeLix.BasicUI;
using MessageBoxButtons = RenmeLix.BasicUI.MessageBoxButtons;
using MessageBoxIcon = RenmeLix.BasicUI.MessageBoxIcon;
using System.Windows.Forms;
using System.ComponentModel;


namespace RenmeLix.Scene
{
	[ClassInterface(ClassInterfaceType.None)]
	[Guid("5B584E2A-E5E1-4891-BC5C-5BD7966ACDEB")]
	[ProgId("RenmeLix.Scene.SceneIndicatorListDockWindow")]
	public class SceneIndicatorListDockWindow : IDockableWindowDef, IDockableWindowInitialPlacement
	{
		public const string ClassID = "5B584E2A-E5E1-4891-BC5C-5BD7966ACDEB";
		public const string ProgID = "RenmeLix.Scene.SceneIndicatorListDockWindow";

		#region COM Registration Function(s)
		[ComRegisterFunction]
		[ComVisible(false)]
		static void RegisterFunction(Type registerType)
		{
			// Required for ArcGIS Component Category Registrar support
			ArcGISCategoryRegistration(registerType);
		}

		[ComUnregisterFunction]
		[ComVisible(false)]
		static void UnregisterFunction(Type registerType)
		{
			// Required for ArcGIS Component Category Registrar support
			ArcGISCategoryUnregistration(registerType);
		}

		static void ArcGISCategoryRegistration(Type registerType)
		{
			// The triple braces emit literal braces around the GUID, which gives a key such as
			// HKEY_CLASSES_ROOT\CLSID\{5B584E2A-E5E1-4891-BC5C-5BD7966ACDEB} for this class.
			string regKey = string.Format(@"HKEY_CLASSES_ROOT\CLSID\{{{0}}}", registerType.GUID);
			SxDockableWindows.Register(regKey);
		}
		static void ArcGISCategoryUnregistration(Type registerType)
		{
			string regKey = string.Format(@"HKEY_CLASSES_ROOT\CLSID\{{{0}}}", registerType.GUID);
			SxDockableWindows.Unregister(regKey);
		}
		#endregion

		private IndicatorListView _userCntrl;

		public SceneIndicatorListDockWindow()
		{
		}

		string IDockableWindowDef.Caption
		{
			get { 
				if (_userCntrl == null)
					return "";
				return _userCntrl.Text;
			}
		}

		int IDockableWindowDef.ChildHWND
		{
			get
			{
				if (_userCntrl == null)
					return 0;
				// Reading Handle makes Windows Forms create the control's window if it does not
				// exist yet.
				return _userCntrl.Handle.ToInt32();
			}
		}

		string IDockableWindowDef.Name
		{
			get { 
				if (_userCntrl == null)
					return "";
				return _userCntrl.Name;
			}
		}

		void IDockableWindowDef.OnCreate(object hook)
		{
			ICVApplication App = SceneExtension.Instance;
			// Without a running scene extension no control is made, so the caption and name stay
			// empty and the handle stays zero.
			if (App != null) {
				try {
					_userCntrl = new IndicatorListView(App.FormsManager);
					_userCntrl.Activate();
				} catch (Exception ex) {
					RenmeLix.BasicUI.MessageBox.Show(App.FormsManager.AppWindow,
						"Error creating Indicator List Window: " + ex.Message,
						"Startup Error", MessageBoxButtons.OK, MessageBoxIcon.Error, MessageBoxDefaultButton.Button1,
						ex.StackTrace, 400);
				}
			}	
		}

		void IDockableWindowDef.OnDestroy()
		{
			if (_userCntrl != null) {
				// The control is closed, disposed and cleared, so this definition's properties
				// fall back to their empty defaults after destruction.
				_userCntrl.Close();
				_userCntrl.Dispose();
				_userCntrl = null;
			}
		}

		object IDockableWindowDef.UserData
		{
			get { return _userCntrl; }
		}

		/// <summary>
		/// Sets the initial placement: tabbed, 450 wide by 307 high, with no neighbouring window.
		/// </summary>
		public esriDockFlags DockPosition
		{
			get { return esriDockFlags.esriDockTabbed; }
		}

		public int Height
		{
			get { return 307; }
		}

		public UID Neighbor
		{
			get { return null; }
		}

		public int Width
		{
			get { return 450; }
		}
	}

}
