using System;
using System.Collections;
using System.Runtime.InteropServices;
using System.Windows.Forms;
using ESRI.ArcGIS.ArcMapUI;
using ESRI.ArcGIS.ArcScene;
using ESRI.ArcGIS.Carto;
using ESRI.ArcGIS.esriSystem;
using ESRI.ArcGIS.Framework;
using RenmeLix.Analysis;
using RenmeLix.AnalysisUI;
using RenmeLix.Utility;

namespace RenmeLix.Scene
{
	/// <summary>
	/// The ArcScene extension. It owns the analysis shown in the scene: the active analysis with
	/// its SceneDocument, the forms manager of the scene's windows and the licence provider.
	/// Commands find it by its ProgID (or Instance) and work through ICVApplication; enabling it
	/// (IExtensionConfig.State) asks for the product licence as the ArcMap extension does.
	/// </summary>
	[ComVisible(true), Guid(SceneExtension.ClassId), ProgId(SceneExtension.ProgId)]
	public class SceneExtension : IExtension, IExtensionConfig, ICVApplication
	{
		public const string ClassId = "8C41D0E2-5B7A-4F93-A1D6-3E2F9B7C4A15";
		public const string ProgId = "RenmeLix.Scene.Extension";
		/// <summary>Product code asked of the licence provider when the extension is enabled.</summary>
		private const int ProductCode = 0;

		#region COM Registration Function(s)
		[ComRegisterFunction(), ComVisible(false)]
		public static void OnRegister(string regKey)
		{
			ESRI.ArcGIS.ADF.CATIDs.SxExtension.Register(regKey);
		}

		[ComUnregisterFunction(), ComVisible(false)]
		public static void OnUnRegister(string regKey)
		{
			ESRI.ArcGIS.ADF.CATIDs.SxExtension.Unregister(regKey);
		}
		#endregion

		private static SceneExtension _Instance;
		private IApplication _App;
		private esriExtensionState _State = esriExtensionState.esriESDisabled;
		private SceneFormsManager _FormsMgr;
		private ICVLicenseProvider _License;
		private CVConfigSettingsCollection _Config;
		private ICVAnalysis _ActiveAnalysis;
		private bool _CatchSave;

		public event AnalysisLoadedEventHandler AnalysisLoaded;
		public event SavingDocumentEventHandler SavingDocument;

		/// <summary>The extension of the running ArcScene; null before it starts.</summary>
		public static SceneExtension Instance
		{
			get { return _Instance; }
		}

		#region IExtension
		public string Name
		{
			get { return "RenmeLix.Scene"; }
		}

		public void Startup(ref object initializationData)
		{
			_App = (IApplication)initializationData;
			_Instance = this;
			_License = new RenmeLix.License.CVLicense();
			_Config = new CVConfigSettingsCollection(this);
			_FormsMgr = new SceneFormsManager(this);
			IDocumentEvents_Event events = _App.Document as IDocumentEvents_Event;
			if (events != null) events.NewDocument += App_NewDocument;
		}

		public void Shutdown()
		{
			IDocumentEvents_Event events = _App == null ? null : _App.Document as IDocumentEvents_Event;
			if (events != null) events.NewDocument -= App_NewDocument;
			CloseActiveAnalysis();
			if (_Instance == this) _Instance = null;
			_FormsMgr = null;
			_App = null;
		}
		#endregion

		#region IExtensionConfig
		public string ProductName
		{
			get { return CVResourceLoader.LoadString("str_ExtensionProductName"); }
		}

		public string Description
		{
			get { return CVResourceLoader.LoadString("str_ExtensionDescription"); }
		}

		/// <summary>
		/// Enabling asks the licence provider for the product licence; a refusal raises
		/// ExtensionStateException and the state stays as it was. Disabling closes the analysis
		/// and releases the licence.
		/// </summary>
		public esriExtensionState State
		{
			get { return _State; }
			set
			{
				if (value == _State) return;
				if (value == esriExtensionState.esriESEnabled)
				{
					ICVLicenseStatus status = _License == null ? null : _License.RequestLicense(ProductCode);
					if (status == null || !status.IsValid)
					{
						string sMsg = CVResourceLoader.LoadString("str_ExtensionNoLicense");
						if (status != null && !string.IsNullOrEmpty(status.UserMessage)) sMsg += Environment.NewLine + status.UserMessage;
						throw new RenmeLix.MxExtension.ExtensionStateException(sMsg, ecv_ErrorLevel.Warning);
					}
					_State = esriExtensionState.esriESEnabled;
				}
				else
				{
					CloseActiveAnalysis();
					if (_State == esriExtensionState.esriESEnabled && _License != null) _License.ReleaseLicense(ProductCode);
					_State = value;
				}
			}
		}
		#endregion

		#region ICVApplication
		public object Application { get { return _App; } }
		public ICVFormsManager FormsManager { get { return _FormsMgr; } }
		public ICVLicenseProvider LicenseProvider { get { return _License; } }
		/// <summary>ArcScene has no editor: null.</summary>
		public ICVEditorEvents EditorEvents { get { return null; } }
		/// <summary>The scene keeps no saved-views browser: null.</summary>
		public ICVViewBrowser ViewBrowser { get { return null; } }
		public ICVConfigCollection ConfigurationSettingsCollection { get { return _Config; } }
		/// <summary>Null: ArcScene holds one analysis at a time, the ActiveAnalysis.</summary>
		public ICVAnalysisCollection AnalysisCollection { get { return null; } }

		public ICVAnalysis ActiveAnalysis
		{
			get { return _ActiveAnalysis; }
			set { _ActiveAnalysis = value; }
		}

		public bool CatchSave
		{
			get { return _CatchSave; }
			set { _CatchSave = value; }
		}

		/// <summary>Analyses are made in ArcMap; the scene only shows them.</summary>
		public ICVAnalysis NewAnalysis(ecv_NewAnalysisMethod Method, string AnalysisPath, string Name, string Description, string BaseScenarioName, string BaseDescript, bool FileGDB, ESRI.ArcGIS.Geometry.ISpatialReference CoordinateSystem, string FromPath, ecv_SaveAnalysis CurrentAnalysisAction)
		{
			throw new NotSupportedException("New analyses are made in ArcMap.");
		}

		public ICVAnalysis OpenAnalysis(string Path)
		{
			return OpenAnalysis(Path, true);
		}

		/// <summary>
		/// In the application: the analysis is read into the scene document and becomes the active
		/// one; the layers of its base scenario are copied into the scene from the ArcMap that has
		/// the same analysis open (Refresh Analysis copies them again later). Otherwise the
		/// analysis is read on its own, with no document.
		/// </summary>
		public ICVAnalysis OpenAnalysis(string Path, bool InApplication)
		{
			string sFolder = Path.TrimEnd('\\', '/');
			if (!InApplication)
			{
				CVAnalysis other = new CVAnalysis(this, null);
				other.Load(null, sFolder);
				return other;
			}
			if (System.IO.File.Exists(sFolder)) sFolder = System.IO.Path.GetDirectoryName(sFolder);
			// A folder holding no analysis is refused as the New Analysis wizard refuses one, before the open analysis is touched.
			string sMsg = null;
			if (!CVFolder.IsAnalysisFolder(sFolder, ref sMsg))
			{
				RenmeLix.BasicUI.MessageBox.Show(_FormsMgr.AppWindow, "Not a valid Scenario 360 analysis path." + Environment.NewLine + sMsg, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error);
				return null;
			}

			CloseActiveAnalysis();
			SceneDocument doc = new SceneDocument((ISxDocument)_App.Document);
			CVAnalysis analysis = new CVAnalysis(this, doc);
			analysis.Load(doc, sFolder);
			analysis.Path = sFolder;
			doc.Analysis = analysis;
			IApplication arcMap = ArcHelper.FindArcMap(analysis);
			if (arcMap != null)
			{
				ICVApplication mapExt = (ICVApplication)RenmeLix.Analysis.ArcHelper.FindMxExtension(arcMap, "RenmeLix.MxExtension.MxExtension");
				ArcHelper.ConformLayers(mapExt.ActiveAnalysis.Scenarios.BaseScenario.Map, (IBasicMap)((ISxDocument)_App.Document).Scene, analysis);
			}
			_ActiveAnalysis = analysis;
			analysis.Start();
			if (AnalysisLoaded != null) AnalysisLoaded(this, new AnalysisEventArgs(analysis));
			// An analysis with no scene settings saved yet (shown in a scene for the first time,
			// or set up with neither surface nor layer): Scene Setup opens as its initial setup,
			// which offers the Build-Out buildings' models for symbology.
			if (analysis.GetExtendedProperties("3DScene").Count == 0)
				using (SceneSetup setup = new SceneSetup(analysis, true))
					setup.ShowDialog(new Win32Window(new IntPtr(_App.hWnd)));
			return analysis;
		}

		public ArrayList ReadAnalysisHistory()
		{
			return CVAnalysisHistories.ReadHistory();
		}

		public ICVAnalysis CreateEmptyAnalysis()
		{
			return new CVAnalysis(this, null, true);
		}

		public ICVAnalysisComponentLoader CreateAnalysisComponentLoader()
		{
			return new AnalysisComponentLoader();
		}

		/// <summary>A window of this library named by its class; null when there is none.</summary>
		public Form CreateAppForm(string FormName)
		{
			Type t = typeof(SceneExtension).Assembly.GetType(typeof(SceneExtension).Namespace + "." + FormName, false);
			if (t == null || !typeof(Form).IsAssignableFrom(t) || t.GetConstructor(Type.EmptyTypes) == null) return null;
			return (Form)Activator.CreateInstance(t);
		}

		/// <summary>The scene saves no analysis: ArcMap holds its changes.</summary>
		public ecv_SaveAnalysis ResolveChanges()
		{
			return ecv_SaveAnalysis.NoAction;
		}

		public ecv_SaveAnalysis ResolveEdits()
		{
			return ecv_SaveAnalysis.NoAction;
		}
		#endregion

		/// <summary>
		/// ArcScene started from ArcMap (View in ArcScene) opens the analysis ArcMap named in the
		/// user's settings, as its open-analysis command reads it.
		/// </summary>
		private void App_NewDocument()
		{
			CVOpenRegistryAnalysisCmd cmd = new CVOpenRegistryAnalysisCmd();
			cmd.OnCreate(_App);
			cmd.OnClick();
		}

		/// <summary>Closes the active analysis, if any; the scene keeps its layers.</summary>
		private void CloseActiveAnalysis()
		{
			if (_ActiveAnalysis == null) return;
			ICVAnalysis analysis = _ActiveAnalysis;
			if (_FormsMgr != null) _FormsMgr.OnCloseAnalysis();
			analysis.RaiseAnalysisClosing();
			_ActiveAnalysis = null;
			analysis.RaiseAnalysisClosed();
			analysis.Dispose();
		}

		/// <summary>The windows of the scene: the three dockable windows by the ProgIDs ArcScene knows them by.</summary>
		private sealed class SceneFormsManager : CVFormsManagerBase
		{
			public SceneFormsManager(ICVApplication ext) : base(ext)
			{
				_dockableForms.Add(ecv_Form.AssumptionControl, "RenmeLix.Scene.SceneAssumptionListDockWindow");
				_dockableForms.Add(ecv_Form.Charts, SceneChartsWindow.ProgId);
				_dockableForms.Add(ecv_Form.Indicators, "RenmeLix.Scene.SceneIndicatorListDockWindow");
			}

			public override IntPtr AppWindowHandle
			{
				get { return new IntPtr(((IApplication)Extension.Application).hWnd); }
			}

			public override IDockableWindow GetDockableForm(ecv_Form form)
			{
				if (!_dockableForms.ContainsKey(form)) return null;
				return RenmeLix.Analysis.ArcHelper.GetDockableWindow((IApplication)Extension.Application, _dockableForms[form]);
			}
		}
	}
}
