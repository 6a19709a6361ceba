/*
 * Base class for ArcMap toolbar commands. It implements ICommand by returning caption, tooltip,
 * status message, help and bitmap values from protected fields that subclass constructors and
 * Enabled checks fill in; subclasses must supply OnClick, OnCreate and Enabled. COM registration
 * adds each registered command class to the ArcMap commands category. Application is expected to
 * be assigned, usually in OnCreate, before Extension is read, since extension lookup goes through
 * it. The static helpers find ArcMap extensions by ProgID/CLSID or by name and rethrow any lookup
 * failure as a fatal ArcException.
 */
using System;
using System.Runtime.InteropServices;
using System.Drawing;
using System.Windows.Forms;
using ESRI.ArcGIS;
using ESRI.ArcGIS.SystemUI;
using ESRI.ArcGIS.Display;
using ESRI.ArcGIS.Geodatabase;
using ESRI.ArcGIS.Framework;
using ESRI.ArcGIS.esriSystem;
using ESRI.ArcGIS.Carto;
using ESRI.ArcGIS.ArcMapUI;
using ESRI.ArcGIS.ADF.CATIDs;
using RenmeLix.Utility;
using RenmeLix.BasicUI;
using RenmeLix.Analysis;

namespace RenmeLix.BuildOut 
{
    public abstract class CVBaseCommand : ESRI.ArcGIS.SystemUI.ICommand
    {
        #region class protected members
        /// <summary>
        /// Returned by Checked; subclasses set it to show the command as pressed.
        /// </summary>
        protected bool _bChecked = false;
        /// <summary>
        /// Cached GDI handle built from _Bitmap on the first read of Bitmap, so repeated reads
        /// return the same handle instead of creating new ones.
        /// </summary>
        private IntPtr _hBitmap = IntPtr.Zero;
        protected Bitmap _Bitmap;													// the image/icon for the tool
        protected int _iHelpContextId = 0;											// help context id for contecxt sensitive What's This help object
        protected IApplication _Application;										// the ArcMap application object
        #endregion

        #region class public constants
        /// <summary>
        /// Serves both as the Category and as the prefix of Name, e.g. a _sName of "LaunchBOWizard"
        /// gives the Name "Scenario360LaunchBOWizard".
        /// </summary>
        public const String S360_CATEGORY = "Scenario360";
        #endregion

        #region class method overrides
        // this method handles the clicking of the control's associated tool
        // ALL COMMANDS MUST OVERRIDE THIS METHOD!!!
        public abstract void OnClick();

        // this method occurs when the command is created
        // ALL COMMANDS MUST OVERRIDE THIS METHOD!!!
        public abstract void OnCreate(object hook);

        // this method occurs whenever the enablement state for the control needs to be determined
        // ALL COMMANDS MUST OVERRIDE THIS METHOD!!!
        public abstract bool Enabled { get; }
        #endregion

        #region COM Register Functions

        /// <summary>
        /// Called with the type being registered when the assembly is registered for COM, which
        /// lets ArcMap list that command in its commands category.
        /// </summary>
        [System.Runtime.InteropServices.ComRegisterFunction()]
        [System.Runtime.InteropServices.ComVisible(false)]
        static void RegisterFunction(Type registerType)
        {
            // Required for ArcGIS Component Category Registrar support
            ArcGISCategoryRegistration(registerType);
        }

        [System.Runtime.InteropServices.ComUnregisterFunction()]
        [System.Runtime.InteropServices.ComVisible(false)]
        static void UnregisterFunction(Type registerType)
        {
            // Required for ArcGIS Component Category Registrar support
            ArcGISCategoryUnregistration(registerType);
        }

        private static void ArcGISCategoryRegistration(Type registerType)
        {
            // The doubled braces emit literal braces, so the key reads
            // HKEY_CLASSES_ROOT\CLSID\{guid} for the registered type.
            string regKey = string.Format("HKEY_CLASSES_ROOT\\CLSID\\{{{0}}}", registerType.GUID);
            ESRI.ArcGIS.ADF.CATIDs.MxCommands.Register(regKey);

        }
        private static void ArcGISCategoryUnregistration(Type registerType)
        {
            // Builds the same key as registration so the category entry written there is the one
            // removed.
            string regKey = string.Format("HKEY_CLASSES_ROOT\\CLSID\\{{{0}}}", registerType.GUID);
            ESRI.ArcGIS.ADF.CATIDs.MxCommands.Unregister(regKey);

        }

        #endregion

        #region class protected members
        /// <summary>
        /// Returned by Caption and used by subclasses as the prefix of their disabled-state status
        /// messages.
        /// </summary>
        protected string _sCaption = "";
		/// <summary>
		/// Returned by Message; subclasses rewrite it in Enabled to explain the current enabled or
		/// disabled state.
		/// </summary>
		protected string _sMessage = "";
		protected string _sDefaultMessage = "";
		protected string _sToolTip = "";
		protected string _sName = "";
		/// <summary>
		/// Default What's This help file, paired with _iHelpContextId to select a help topic.
		/// </summary>
		protected string _sHelpFile = "Scenario_360_WhatsThis.HLP";
        #endregion

        #region class constructor
        public CVBaseCommand()
        {
        }
        public CVBaseCommand(String sName, string sCaption)
		{
			_sName			= sName;
			_sCaption		= sCaption;
		}
        public CVBaseCommand(String sName, string sCaption, string sBitmapName)
            : this(sName, sCaption)
        {
            // Runs after the two-argument constructor, so name and caption are already set when
            // the bitmap is loaded.
            _Bitmap = RenmeLix.Utility.CVResourceLoader.LoadBitmap(sBitmapName, new Point(0,0));
        }
        #endregion

        #region class protected methods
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
        protected IWin32Window AppWindow
        {
            get
            {
                // Falls back to a zero handle when no application is set, so callers always
                // receive a window object to parent dialogs to.
                return (Application == null ? new Win32Window(0) : new Win32Window(Application.hWnd));
            }
        }
        protected RenmeLix.Analysis.ICVApplication Extension
        {
            get
            {
                // Goes through FindMxExtension, so a failed lookup surfaces as a fatal
                // ArcException rather than an error from the cast.
                return (RenmeLix.Analysis.ICVApplication)FindMxExtension(Application, "RenmeLix.MxExtension.MxExtension");
            }
        }
        ~CVBaseCommand()
        {
            // Drops the reference to the ArcMap application when the command is finalized.
            _Application = null;
        }
        #endregion

        #region class public method overrides
        public virtual bool Checked
        {
            get
            {
                return _bChecked;
            }
        }
        public virtual string Name
        {
            get
            {
                return CVBaseCommand.S360_CATEGORY + _sName;
            }
        }
        public virtual string Caption
        {
            get
            {
                return _sCaption;
            }
        }
        public virtual string Tooltip
        {
            get
            {
                return _sToolTip;
            }
        }
        public virtual string Message
        {
            get
            {
                return _sMessage;
            }
        }
        public virtual string HelpFile
        {
            get
            {
                return _sHelpFile;
            }
        }
        public virtual int HelpContextID
        {
            get
            {
                return _iHelpContextId;
            }
        }
        public virtual int Bitmap
        {
            get
            {
                // The GDI bitmap handle is created on the first call and reused afterwards, and
                // _Bitmap must be non-null.
                if (_hBitmap == IntPtr.Zero)
                    _hBitmap = _Bitmap.GetHbitmap();
                // ICommand exposes the bitmap as an int handle, so the cached pointer is
                // converted.
                return _hBitmap.ToInt32();
            }
        }
        public virtual string Category
        {
            get
            {
                return S360_CATEGORY;
            }
        }
        #endregion

        #region class public static methods

        /// <summary>
        /// Wraps FindMxExtension, so a failure there arrives as an ArcException nested inside a
        /// second ArcException with a message naming the extension.
        /// </summary>
        public static ESRI.ArcGIS.esriSystem.IExtension FindS360Extension(IApplication App)
        {
            try
            {
                String SD3DExtID = "RenmeLix.MxExtension.MxExtension";
                return FindMxExtension(App, SD3DExtID);
            }
            catch (Exception ex)
            {
                throw new Utility.ArcException("Error finding Scenario 360 Extension: ", ex, ecv_ErrorLevel.Fatal);
            }
        }
        public static ESRI.ArcGIS.esriSystem.IExtension FindMxExtension(IApplication App, String sUID)
        {
            try
            {
                // The UID is filled from the given identifier string and passed to the
                // application's CLSID lookup.
                UID extensionUid = new UIDClass();
                extensionUid.Value = (sUID);
                return App.FindExtensionByCLSID(extensionUid);
            }
            catch (Exception ex)
            {
                throw new Utility.ArcException("Error finding MX Extension: " + sUID, ex, ecv_ErrorLevel.Fatal);
            }
        }
        /// <summary>
        /// Looks the extension up by its registered name instead of its class identifier, with the
        /// same fatal wrapping of errors.
        /// </summary>
        public static ESRI.ArcGIS.esriSystem.IExtension FindMxExtensionByName(IApplication App, String sName)
        {
            try
            {
                return App.FindExtensionByName(sName);
            }
            catch (Exception ex)
            {
                throw new Utility.ArcException("Error finding MX Extension: " + sName, ex, ecv_ErrorLevel.Fatal);
            }
        }
        #endregion

    }
}
