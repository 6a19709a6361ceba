using System;
using System.Drawing;
using ESRI.ArcGIS.Framework;
using ESRI.ArcGIS.SystemUI;
using RenmeLix.Utility;
using RenmeLix.BasicUI;
using RenmeLix.Analysis;
using ESRI.ArcGIS.ADF.CATIDs;
using System.Runtime.InteropServices;
using ESRI.ArcGIS.esriSystem;

namespace RenmeLix.Allocator5
{
	/// <summary>
	/// Base class for all Commands
	/// </summary>
    public abstract class CVBaseCommand : ICommand
	{
	    #region Member Variables

		protected string				_sCaption = "";
		protected string				_sMessage = "";		
		protected string				_sDefaultMessage = "";
		protected string				_sToolTip = "";
		protected string 				_sName = "";
        /// <summary>
        /// Help file name returned to the host through HelpFile.
        /// </summary>
        protected string _sHelpFile = "Scenario_360_WhatsThis.HLP";
        protected bool _bChecked;
        protected Bitmap _Bitmap;
        private IntPtr _hBitmap = IntPtr.Zero;
        protected int _iHelpContextId;
        protected IApplication _Application;

        public const string S360_CATEGORY = "Scenario360";
	    #endregion

	    #region Abstract Methods/properties
	    public abstract void OnClick();
	    public abstract void OnCreate(object hook);
	    public abstract bool Enabled{get;}
	    #endregion

	    #region COM Registration Function(s)
	    /// <summary>
	    /// Registers the command in the ArcMap commands category so the host can list it.
	    /// </summary>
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
	      // The registry key has the form HKEY_CLASSES_ROOT\CLSID\{guid} for the registering type.
	      MxCommands.Register(@"HKEY_CLASSES_ROOT\CLSID\{" + registerType.GUID + @"}");
	    }
    
	    static void ArcGISCategoryUnregistration(Type registerType)
	    {
	      MxCommands.Unregister(@"HKEY_CLASSES_ROOT\CLSID\{" + registerType.GUID + @"}");
	    }
	    #endregion

		#region Constructors
        /// <summary>
        /// Constructor
        /// </summary>
        public CVBaseCommand()
        { }

        /// <summary>
        /// Constructor
        /// </summary>
        /// <param name="sName">The command name</param>
        /// <param name="sCaption">The command caption</param>
        public CVBaseCommand(string sName, string sCaption)
        {
            _sName = sName;
            _sCaption = sCaption;
        }

        public CVBaseCommand(string sName, string sCaption, string sBitmapName)
            : this(sName, sCaption)
        {
            // The bitmap is loaded once, at construction. Commands built without a bitmap name
            // leave it null.
            _Bitmap = RenmeLix.Utility.CVResourceLoader.LoadBitmap(sBitmapName, new Point(0, 0));
        }
        #endregion

        #region properties

        protected IApplication Application
        {
          get
          {
            return _Application;
          }
          set
          {
            _Application = value;
          }
        }

        protected System.Windows.Forms.IWin32Window AppWindow
        {
            get
            {
                // Without a hooked application, handle 0 is used, meaning the dialog has no owner
                // window.
                if (Application == null)
                    return new RenmeLix.BasicUI.Win32Window(0);
                else
                    return new RenmeLix.BasicUI.Win32Window(Application.hWnd);
            }
        }

        protected ICVApplication Extension
        {
            get
            {
                // The extension is looked up by its ProgID string on every access; it is not
                // cached.
                return (ICVApplication)FindMxExtension(Application, @"RenmeLix.MxExtension.MxExtension");
            }
        }
		#endregion

		#region Destructor
		/// <summary>
		/// Drops the application reference when the object is finalized.
		/// </summary>
		~CVBaseCommand()
		{
			_Application = null;
		}
		#endregion

		#region ICommand Members

		public virtual bool Checked
		{
			get{return _bChecked;}
		}

		public virtual string Name
		{
			// The category is prefixed, e.g. "Scenario360" + "Allocator5WizardCmd" gives
			// "Scenario360Allocator5WizardCmd".
			get{return (S360_CATEGORY + _sName);}
		}

		public virtual string Caption
		{
			get{return _sCaption;}
		}

		public virtual string Tooltip
		{
			get{return _sToolTip;}
		}

		public virtual string Message
		{
			get{return _sMessage;}
		}

		public virtual string HelpFile
		{
			get{return _sHelpFile;}
		}

		public virtual int HelpContextID
		{
			get{return _iHelpContextId;}
		}

		public virtual int Bitmap
		{
            // The GDI bitmap handle is created from the loaded image on the first call and reused.
            get
            {
                if (_hBitmap == IntPtr.Zero)
                    _hBitmap = _Bitmap.GetHbitmap();
                return _hBitmap.ToInt32();
            }
		}

        public virtual string Category
		{
            get { return S360_CATEGORY; }
		}

		#endregion

	  #region FindMxExtension functions

        /// <summary>
        /// Centralized method to find the Scenario Analysis Extension, if it's there
        /// </summary>
        /// <param name="App">ESRI ArcGIS application used to get extension</param>
        /// <returns>Scenario M Extension as an IExtension interface</returns>
        public static IExtension FindS360Extension(IApplication App)
        {
            try
            {
                string sUID = "RenmeLix.MxExtension.MxExtension";
                return FindMxExtension(App, sUID);
            }
            catch (Exception ex)
            {
                // Any lookup failure is rethrown as an ArcException at Stop level, with the
                // original as inner exception.
                throw new ArcException("Error finding Scenario 360 Extension: ", ex, ecv_ErrorLevel.Fatal);
            }
        }

        /// <summary>
        /// Centralized method to find and MxExtension, if it's there
        /// </summary>
        /// <param name="App">ESRI ArcGIS application used to get extension</param>
        /// <returns>Scenario MxExtension as an IExtension interface</returns>
        public static IExtension FindMxExtension(IApplication App, string sUID)
        {
            try
            {
                UID uid = new ESRI.ArcGIS.esriSystem.UIDClass();
                uid.Value = sUID;

                IExtension extension = App.FindExtensionByCLSID(uid);

                return extension;
            }
            catch (Exception ex)
            {
                throw new ArcException("Error finding MX Extension: " + sUID, ex, ecv_ErrorLevel.Fatal);
            }
        }

        /// <summary>
        /// Centralized method find an Mx Extension
        /// </summary>
        /// <param name="App">ESRI ArcGIS application used to get extension</param>
        /// <returns>Requested MxExtension as an IExtension interface</returns>
        public static IExtension FindMxExtensionByName(IApplication App, string sName)
        {
            try
            {               
                return App.FindExtensionByName(sName);
            }
            catch (Exception ex)
            {
                throw new ArcException("Error finding MX Extension: " + sName, ex, ecv_ErrorLevel.Fatal);
            }
        }
	#endregion
	}
}
