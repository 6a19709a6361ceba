/*
 * Provides a dockable window definition that hosts a ChartsWindow form and identifies its content
 * as the Charts form type. Registration passes the key it receives straight to SxDockableWindows.
 * OnCreate builds the form from the scene extension's forms manager and shows its charts. The
 * IDockableWindowDef properties read from that form, and OnDestroy closes, disposes and clears it.
 */
#region
using System;


using System.Runtime.InteropServices;
using System.Windows.Forms;

using RenmeLix.Analysis;
using RenmeLix.AnalysisUI;
using RenmeLix.BasicUI;
using MessageBoxButtons = RenmeLix.BasicUI.MessageBoxButtons;
using MessageBoxIcon = RenmeLix.BasicUI.MessageBoxIcon;

using ESRI.ArcGIS;
using ESRI.ArcGIS.ADF.CATIDs;
using ESRI.ArcGIS.Framework;
using ESRI.ArcGIS.SystemUI;

using MessageBox = RenmeLix.BasicUI.MessageBox;
#endregion


namespace RenmeLix.Scene
{
	[Guid("6B0DEF65-D361-48F2-9E29-68EF78C0C76D")]
	[ProgId("RenmeLix.Scene.ChartsWindow")]
	[ComVisible(true)]
	public class SceneChartsWindow : IDockableWindowDef, ICVDockableWindowContent
	{
		#region GUID
		public const string ClassId = "6B0DEF65-D361-48F2-9E29-68EF78C0C76D";
		public const string InterfaceId = "BF51081E-3D8B-435A-926B-529037E6B015";
		public const string EventsId = "85312EF8-5DCE-48E9-9AF8-D71D49C82E8E";
		public const string ProgId = "RenmeLix.Scene.ChartsWindow";

		[ComRegisterFunction(), ComVisible(false)]
		public static void OnRegister(string regKey)
		{
			SxDockableWindows.Register(regKey);
		}

		[ComUnregisterFunction(), ComVisible(false)]
		public static void OnUnRegister(string regKey)
		{
			SxDockableWindows.Unregister(regKey);
		}
		#endregion

		#region Member Variables
		/// <summary>
		/// Null before OnCreate, after a failed construction and after OnDestroy.
		/// </summary>
		private ChartsWindow _Window;
		#endregion

		#region Constructors
		public SceneChartsWindow()
		{
		}
		#endregion

		#region IDockableWindowDef Members

		public string Caption
		{
			get
			{
				return _Window != null ? _Window.Text : string.Empty;
			}
		}

		public int ChildHWND
		{
			get
			{
				return _Window != null ? _Window.Handle.ToInt32() : 0;
			}
		}

		public string Name
		{
			get
			{
				return _Window != null ? _Window.Name : string.Empty;
			}
		}

		public void OnCreate(object hook)
		{
			ICVApplication cvApp = SceneExtension.Instance;
			if (cvApp != null)
			{
				try
				{
					// If construction throws, _Window stays null, so Caption, ChildHWND and Name
					// then return empty values.
					_Window = new ChartsWindow(cvApp.FormsManager);
					if (_Window != null)
					{
						_Window.ShowCharts();
					}
				}
				catch (Exception ex)
				{
					// The dialog shows the message, with the stack trace as detail, instead of
					// letting the exception reach the caller.
					MessageBox.Show(cvApp.FormsManager.AppWindow, "Error creating Charts Window: " + ex.Message, "Startup Error", MessageBoxButtons.OK, MessageBoxIcon.Error, MessageBoxDefaultButton.Button1, ex.StackTrace, 400);
				}
			}
		}

		public void OnDestroy()
		{
			if(_Window != null)
			{
				_Window.Close();
				_Window.Dispose();
				_Window = null;
			}

			// Blocks the calling thread until finalizers that are already queued have run, after
			// the form has been disposed.
			GC.WaitForPendingFinalizers();
		}

		public object UserData
		{
			get
			{
				return _Window;
			}
		}

		#endregion

		#region ICVDockableWindowContent Members

		public ecv_Form CVFormType
		{
			get
			{
				// Always reports Charts, whatever state _Window is in.
				return ecv_Form.Charts;
			}
		}

		/// <summary>
		/// Changes in the parent's visibility are ignored, and the form is left as it is.
		/// </summary>
		public void ParentVisibilityChanged(bool visible) { }

		#endregion
	}
}
