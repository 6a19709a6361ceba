using System;
using System.Windows.Forms;
using System.Drawing;
using System.Runtime.InteropServices;
using ESRI.ArcGIS.Framework;
using ESRI.ArcGIS.SystemUI;
using ESRI.ArcGIS.ArcScene;
using ESRI.ArcGIS.esriSystem;
using ESRI.ArcGIS.Analyst3D;
using RenmeLix.BasicUI;
using RenmeLix.Analysis;

namespace RenmeLix.Scene
{
	/// <summary>
	/// BaseCommand:  Command base class for RenmeLix Scene extensions
	/// Supply name, caption and bitmap (file name, stored as resource) for derived commands
	/// </summary>
	public abstract class BaseCommand : ICommand
	{
		protected string _sCaption = "";
	
		private const string COMMAND_CATEGORY = "Scenario 360";

		protected string _sCategory = COMMAND_CATEGORY;
		protected bool _bChecked = false;
		protected string _sMessage = "";
		protected string _sToolTip = "";
		protected System.Drawing.Bitmap _Bitmap = null;
		private IntPtr _hBitmap = IntPtr.Zero;
		protected string _sName = "";
		protected string _sHelpFile = "Scenario_360_WhatsThis.HLP";

		//The identity for the Help Context ID properties is set in the ctor
		protected int _iHelpContextId;
		protected IApplication _App = null;
		protected bool _bRequireAnalysis = true;
		protected bool _bRequireExtensionEnabled = true;

		public BaseCommand() 
		{
		}

		public BaseCommand(string sName, string sCaption)
		{
			_sName = sName;
			_sCaption = sCaption;			
		}
		
		public BaseCommand(string sName, string sCaption, string sBitmap) : 
			this(sName, sCaption, sBitmap, new System.Drawing.Point(0,0))
		{
		}

		public BaseCommand(string sName, string sCaption, string sBitmap, Point aTransparentPix )
		{
			_sName = sName;
			_sCaption = sCaption;
			// A bitmap that fails to load leaves _Bitmap null, and the Bitmap property then returns 0
			// when the host asks for it.
			_Bitmap = LoadBitmap(sBitmap, aTransparentPix);
		}

		public IApplication Application
		{
			get { return _App;	}
			set { _App = value;	}
		}

		#region "COM Registration Function(s)"

		/// <summary>
		/// Exceptions are swallowed so that a failed category registration does not abort COM
		/// registration of the assembly.
		/// </summary>
		[ComRegisterFunction()]
		[ComVisible(false)]
		public static void OnRegister(string regKey)
		{
			//Register this command to your this category.
			try
			{
				ESRI.ArcGIS.ADF.CATIDs.SxCommands.Register(regKey);
			}
			catch (Exception)
			{
			}
		}


		[ComUnregisterFunction()]
		[ComVisible(false)]
		public static void OnUnRegister(string regKey)
		{			
			//Un-Register this command to your this category.
			try
			{
				ESRI.ArcGIS.ADF.CATIDs.SxCommands.Unregister(regKey);
			}
			catch (Exception)
			{
			}
		}
		#endregion

		#region Base implementation of ICommand
		
		public virtual void OnCreate(object hook)
		{
			// The hook is expected to be the host application. Any other object throws an
			// InvalidCastException, and every later use of _App depends on this cast.
			_App = (IApplication) hook;
		}
		
		public abstract void OnClick();
		
		public virtual bool Enabled
		{
			get 
			{	
				// Checks run in order: first the extension state, then the active analysis.
				// Derived commands can clear either flag to stay enabled without an analysis.
				if (_bRequireExtensionEnabled &&
					SceneExtension.State != esriExtensionState.esriESEnabled)
				{
					return false;
				}

				if (_bRequireAnalysis && SceneExtension.ActiveAnalysis == null)
				{
					return false;
				}

				return true;
			}
		}
		
		public virtual bool Checked
		{
			get { return _bChecked;	}
		}
		
		public virtual string Name
		{
			// Prefixes the category, for example "Scenario 360_RunAllAlerts".
			get { return (_sCategory + "_" + _sName); }
		}
		
		public virtual string Caption
		{
			get { return _sCaption; }
		}
		
		public virtual string Tooltip
		{
			get 
			{ 
				// Falls back to the caption when no tooltip is set.
				return (_sToolTip == "") ? _sCaption : _sToolTip;
			}
		}
		
		public virtual string Message
		{
			get {return _sMessage;}
		}

		public virtual string HelpFile
		{
			get {return _sHelpFile;}
		}

		public virtual int HelpContextID
		{
			get {return _iHelpContextId;}
		}

		public virtual int Bitmap
		{
			// Creates the GDI bitmap handle on the first call and reuses it. The handle is truncated to 32 bits.
			get
			{
				if (_Bitmap == null) return 0;
				if (_hBitmap == IntPtr.Zero) _hBitmap = _Bitmap.GetHbitmap();
				return _hBitmap.ToInt32();
			}
		}

		public virtual string Category
		{
			get {return _sCategory;}
		}

		#endregion

		public static System.Drawing.Bitmap LoadBitmap(string sName, System.Drawing.Point TransparentPixel)
		{
			try
			{
				return Resources.LoadBitmap(sName, TransparentPixel);
			}
			catch (Exception)
			{
			}
			return null;
		}

		protected RenmeLix.Scene.SceneExtension SceneExtension
		{
			get
			{
				// Looks up the extension by its ProgId each time, so it returns null if the
				// extension is not loaded.
				UID uid = new UIDClass();
				uid.Value = "RenmeLix.Scene.Extension";
				RenmeLix.Scene.SceneExtension ctxExtension = 
					(RenmeLix.Scene.SceneExtension) _App.FindExtensionByCLSID(uid);
				uid = null;
				return ctxExtension;
			}
		}

		protected IScene Scene
		{
			// Assumes the document is a scene document. Any other type throws an
			// InvalidCastException.
			get { return ((ISxDocument) _App.Document).Scene;	}
		}

		protected IWin32Window AppWindow
		{
			get { return new BasicUI.Win32Window(_App.hWnd); }
		}

		/// <summary>
		/// Only clears the reference. It releases no COM object.
		/// </summary>
		~BaseCommand() 
		{
			_App = null;
		}

	}
}
