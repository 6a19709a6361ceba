/*
 * Abstract base for ArcMap commands. It handles COM registration in the ArcMap command category,
 * stores the IApplication passed to OnCreate, and backs the ICommand properties with protected
 * fields that subclasses set. Subclasses supply OnClick and Enabled and may use FindMxExtension
 * and AppWindow, both of which depend on OnCreate having stored the application.
 */
using System;
using System.Runtime.InteropServices;
using System.Drawing;
using System.Windows.Forms;

using ESRI.ArcGIS.esriSystem;
using ESRI.ArcGIS.SystemUI;
using ESRI.ArcGIS.Framework;

using RenmeLix.BasicUI;
using RenmeLix.Utility;

namespace RenmeLix.Analysis
{
  public abstract class BaseCommand : ICommand
  {
    /// <summary>
    /// Runs during COM registration of the assembly and adds the type's CLSID key to the ArcMap
    /// commands component category so that ArcMap can list the command.
    /// </summary>
    [ComRegisterFunction]
    [ComVisible(false)]
    private static void RegisterFunction(Type registerType)
    {
      ArcGISCategoryRegistration(registerType);
    }

    [ComUnregisterFunction]
    [ComVisible(false)]
    private static void UnregisterFunction(Type registerType)
    {
      ArcGISCategoryUnregistration(registerType);
    }

    private static void ArcGISCategoryRegistration(Type registerType)
    {
      ESRI.ArcGIS.ADF.CATIDs.MxCommands.Register("HKEY_CLASSES_ROOT\\CLSID\\{" + registerType.GUID + "}");
    }

    private static void ArcGISCategoryUnregistration(Type registerType)
    {
      ESRI.ArcGIS.ADF.CATIDs.MxCommands.Unregister("HKEY_CLASSES_ROOT\\CLSID\\{" + registerType.GUID + "}");
    }

    protected        bool              _bChecked = false;
    protected Bitmap                   _Bitmap = null;
    private          IntPtr            _hBitmap = IntPtr.Zero;
    protected        int               _iHelpContextId = 0;
    protected        string            _sCaption = "";
    protected        string            _sCategory = "";
    protected        string            _sMessage = "";
    protected        string            _sDefaultMessage = "";
    protected        string            _sToolTip = "";
    protected        string            _sName = "";
    protected        string            _sHelpFile = "Scenario_360_WhatsThis.HLP";
    protected IApplication             _Application;

  public const string S360_CATEGORY = "Scenario360";

    /// <summary>
    /// Every constructor chains here, so every command starts in the Scenario360 category.
    /// </summary>
    public BaseCommand()
    {
      _sCategory = S360_CATEGORY;
    }

    public BaseCommand ( string sName, string sCaption ) : this()
    {
      _sName    = sName;
      _sCaption = sCaption;
    }

    public BaseCommand ( string sName, string sCaption, Bitmap bmp ) : this( sName, sCaption )
    {
      _Bitmap   = bmp;
    }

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

    ~BaseCommand()
    {
      _Application = null;
    }

    #region ICommand Members
    /// <summary>
    /// A hook that is not an IApplication leaves _Application null. In that case FindMxExtension
    /// fails and AppWindow wraps a zero handle.
    /// </summary>
    virtual public void OnCreate(object hook)
    {
      if ( hook is ESRI.ArcGIS.Framework.IApplication )
      {
        _Application = (ESRI.ArcGIS.Framework.IApplication) hook;
      }
    }

    virtual public bool Checked
    {
      get
      {
        return _bChecked;
      }
    }
    /// <summary>
    /// Category and name are joined with no separator; for example, category Scenario360 and name
    /// Import give Scenario360Import.
    /// </summary>
    virtual public string Name
    {
      get
      {
        return (  _sCategory + _sName );
      }
    }
    virtual public string Caption
    {
      get
      {
        return _sCaption;
      }
    }
    virtual public string Tooltip
    {
      get
      {
        return _sToolTip;
      }
    }
    virtual public  string Message
    {
      get
      {
        return _sMessage;
      }
    }
    virtual public string HelpFile
    {
      get
      {
        return _sHelpFile;
      }
    }
    virtual public int HelpContextID
    {
      get
      {
        return _iHelpContextId;
      }
    }
    virtual public int Bitmap
    {
      get
      {
        // No bitmap gives 0, meaning no image; otherwise the GDI bitmap handle is created on
        // the first call and reused afterwards.
        if ( _Bitmap == null )
        {
          return 0;
        }
        else
        {
          if ( _hBitmap == IntPtr.Zero )
            _hBitmap = _Bitmap.GetHbitmap();
          return _hBitmap.ToInt32();
        }
      }
    }
    virtual public string Category
    {
      get
      {
        return _sCategory;
      }
    }
    public abstract void OnClick();
    public abstract bool Enabled
    {
      get;
    }
    #endregion

    /// <summary>
    /// Looks up an extension by its CLSID string. Any failure, including a null application, is
    /// rethrown as an ArcException that carries the CLSID.
    /// </summary>
    protected IExtension FindMxExtension(String sUID)
    {
      try
      {
        ESRI.ArcGIS.esriSystem.UID uidMx;
        uidMx = new ESRI.ArcGIS.esriSystem.UIDClass();
        uidMx.Value = (object) sUID;
        return _Application.FindExtensionByCLSID(uidMx);
      }
      catch (Exception ex)
      {
        throw new ArcException("Error finding MX Extension: " + sUID, ex);
      }
    }

    /// <summary>
    /// Wraps the application's window handle so it can serve as a dialog owner; before OnCreate has
    /// stored an application, it wraps handle 0.
    /// </summary>
    protected IWin32Window AppWindow
    {
      get
      {
        if (_Application == null)
          return new Win32Window(0);

        return new Win32Window(_Application.hWnd);
      }
    }
  }
}
