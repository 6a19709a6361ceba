using System;
using System.Runtime.InteropServices;
using System.Windows.Forms;
using System.Drawing;
using ESRI.ArcGIS.SystemUI;
using ESRI.ArcGIS.Framework;
using ESRI.ArcGIS.esriSystem;
using ESRI.ArcGIS.ADF.CATIDs;
using RenmeLix.Analysis;
using RenmeLix.Utility;
using RenmeLix.BasicUI;

namespace RenmeLix.Indicators360
{
    /// <summary>
    /// The abstract base class for accessing commonly repeated functionality for the MxExtension, MxExtension
    /// button-bars and menus. Provides common implementation and APIs for Commands, Menu objects 
    /// and MenuButton-bars for various buttons and menus in the Scenario application.  As a rule
    /// if a new ICommand interface is implemented in this MxExtension application, the wrapper class
    /// is derived from this abstract base class.  
    /// </summary>
    public abstract class CVBaseCommand : ICommand
    {
        /// <summary>
        /// Prefix for command names and the category under which all of these commands are listed;
        /// changing it renames every command.
        /// </summary>
        public const string S360_CATEGORY = "Scenario360";

        #region Protected Members
        protected string _sCaption = "";
        protected string _sMessage = "";
        protected string _sDefaultMessage = "";
        protected string _sToolTip = "";
        protected string _sName = "";
        /// <summary>
        /// Default help file for every command; derived classes can override HelpFile.
        /// </summary>
        protected string _sHelpFile = "Scenario_360_WhatsThis.HLP";
        protected bool _bChecked = false;
        protected System.Drawing.Bitmap _Bitmap = null;
        private IntPtr _hBitmap = IntPtr.Zero;
        protected int _iHelpContextId = 0;
        protected IApplication _Application = null;

        #endregion

        #region Static Registration Methods
        /// <summary>
        /// Runs during COM registration (regasm) and adds the command's CLSID key to the ArcMap
        /// command category.
        /// </summary>
        [ComRegisterFunction]
        [ComVisible(false)]
        private static void RegisterFunction(System.Type registerType)
        {
            //Category Registration
            ArcGISCategoryRegistration(registerType);
        }

        [ComUnregisterFunction]
        [ComVisible(false)]
        private static void UnregisterFunction(System.Type registerType)
        {
            ArcGISCategoryUnregistration(registerType);
        }
        /// <summary>
        /// Required ArcGIS Category registration code for any class implementing ICommand interface.
        /// ArcGIS Category registration for Commands.
        /// 
        /// WARNING: In order to guarantee a clean uninstall in the ArcGIS category registry, each name
        /// for a Command class must always be unique.
        /// </summary>
        /// <param name="registerType">The type being registered for category.</param>
        private static void ArcGISCategoryRegistration(Type registerType)
        {
            // Braces are doubled in the format string, so the GUID is written as "{guid}" inside
            // the registry path.
            MxCommands.Register(string.Format(@"HKEY_CLASSES_ROOT\CLSID\{{{0}}}", registerType.GUID));
        }
        /// <summary>
        /// Required ArcGIS Category registration code for any class implementing ICommand interface.
        /// ArcGIS Category registration for Commands.
        /// 
        /// WARNING: In order to guarantee a clean uninstall in the ArcGIS category registry, each name
        /// for a Command class must always be unique.
        /// </summary>
        /// <param name="registerType">The type being uninstalled from category.</param>
        private static void ArcGISCategoryUnregistration(Type registerType)
        {
            MxCommands.Unregister(string.Format(@"HKEY_CLASSES_ROOT\CLSID\{{{0}}}", registerType.GUID));
        }
        #endregion

        #region Constructors
        public CVBaseCommand()
        {
        }

        public CVBaseCommand(string sName, string sCaption)
        {
            _sName = sName;
            _sCaption = sCaption;
        }

        public CVBaseCommand(string sName, string sCaption, string sBitmapName)
            : this(sName,sCaption)
        {
            // Loads the image at construction time; if loading leaves _Bitmap null, the Bitmap
            // property will throw.
            _Bitmap = CVResourceLoader.LoadBitmap(sBitmapName, new Point(0, 0));
        }
        #endregion
      
        #region Protected Properties
        protected IApplication Application
        {
            get { return _Application; }
            set { _Application = value; }
        }

        protected IWin32Window AppWindow
        {
            get
            {
                // Falls back to a zero handle when OnCreate has not yet set Application, so error
                // dialogs can still be given an owner.
                return (Application == null) ? new RenmeLix.BasicUI.Win32Window(0) : new RenmeLix.BasicUI.Win32Window(Application.hWnd);
            }
        }

        protected ICVApplication Extension
        {
            get
            {
                // Uses the same CLSID string as FindS360Extension but does not wrap failures in
                // ArcException.
                return (ICVApplication)FindMxExtension(Application, "RenmeLix.MxExtension.MxExtension");
            }
        }
        #endregion

        #region Destructor
        ~CVBaseCommand()
        {
            _Application = null;
        }
        #endregion

        #region ICommand Members

        /// <summary>
        /// Executes when a CVCommand is clicked on.  Each derived class must override this method.
        /// </summary>
        public abstract void OnClick();
        /// <summary>
        /// Required: Called when an ICommand is created.  Each derived class must override this method.
        /// </summary>
        /// <param name="hook"></param>
        public abstract void OnCreate(object hook);

        public virtual bool Checked
        {
            get { return _bChecked; }
        }
        /// <summary>
        /// Returns this command name as given in the constructor, prefixed with the command category
        /// </summary>
        public virtual string Name
        {
            // Example: with _sName "Indicators360WizardCmd" the name becomes
            // "Scenario360Indicators360WizardCmd".
            get { return S360_CATEGORY + _sName; }
        }

        /// <summary>
        /// Returns this command caption as given in the constructor 
        /// </summary>
        public virtual string Caption
        {
            get { return _sCaption; }
        }

        /// <summary>
        /// Returns this commmand's tooltip, if available.
        /// </summary>
        public virtual string Tooltip
        {
            get { return _sToolTip; }
        }
        /// <summary>
        /// Returns the current status message.
        /// </summary>
        public virtual string Message
        {
            get { return _sMessage; }
        }
        /// <summary>
        /// The HelpFile to use for this command, or the default.
        /// </summary>
        public virtual string HelpFile
        {
            get { return _sHelpFile; }
        }

        /// <summary>
        /// The help topic in the help file for an ICommand.
        /// </summary>
        public virtual int HelpContextID
        {
            get { return _iHelpContextId; }
        }

        /// <summary>
        /// Returns the Bitmap handle for this command.
        /// </summary>
        public virtual int Bitmap
        {
            // The GDI bitmap handle is created on the first call and reused afterwards.
            get
            {
                if (_hBitmap == IntPtr.Zero)
                    _hBitmap = _Bitmap.GetHbitmap();
                return _hBitmap.ToInt32();
            }
        }

        public abstract bool Enabled
        {
            get;
        }

        public virtual string Category
        {
            get
            {
                return S360_CATEGORY;
            }
        }
        #endregion

        /// <summary>
        /// This function finds the IMxExtension and returns it.
        /// </summary>
        public static IExtension FindS360Extension(IApplication App)
        {
            try
            {
                String sUID = "RenmeLix.MxExtension.MxExtension";
                return FindMxExtension(App, sUID);
            }
            catch (Exception ex)
            {
                throw new ArcException("Error finding Scenario 360 Extension: ", ex, ecv_ErrorLevel.Critical);
            }
        }

        /// <summary>
        /// sUID may be a ProgID or a GUID string, because UID.Value accepts either.
        /// </summary>
        public static IExtension FindMxExtension(IApplication App, string sUID)
        {
            try
            {
                UID uid = new UIDClass();
                uid.Value = sUID;
                return App.FindExtensionByCLSID(uid);
            }
            catch (Exception ex)
            {
                throw new ArcException("Error finding MX Extension: " + sUID, ex, ecv_ErrorLevel.Critical);
            }
        }

        public static IExtension FindMxExtensionByName(IApplication App, String sName)
        {
            try
            {
                return App.FindExtensionByName(sName);
            }
            catch (Exception ex)
            {
                throw new ArcException("Error finding MX Extension: " + sName, ex, ecv_ErrorLevel.Critical);
            }
        }

    }
}
