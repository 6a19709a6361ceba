using System;
using System.Collections;
using System.IO;
using System.Windows.Forms;
using System.Threading;
using System.Xml;
using System.Globalization;
using System.Diagnostics;

using RenmeLix.Utility;
using RenmeLix.BasicUI;
using MessageBoxButtons = RenmeLix.BasicUI.MessageBoxButtons;
using MessageBoxIcon = RenmeLix.BasicUI.MessageBoxIcon;

using ESRI.ArcGIS.Carto;
using ESRI.ArcGIS.SystemUI;
using ESRI.ArcGIS.Geodatabase;
using ESRI.ArcGIS.Output;
using ESRI.ArcGIS.Geometry;
using ESRI.ArcGIS.Framework;
using ESRI.ArcGIS.SpatialAnalyst;
using ESRI.ArcGIS.NetworkAnalyst;
using ESRI.ArcGIS.Display;
using ESRI.ArcGIS.Editor;
using ESRI.ArcGIS.esriSystem;
using System.Collections.Generic;
using MessageBox = RenmeLix.BasicUI.MessageBox;
using ProgressBar = RenmeLix.BasicUI.ProgressBar;
namespace RenmeLix.Analysis
{
	/// <summary>
	/// CVAnalysis is the parent object of the Analysis structure.  It is the center of functionality
	/// of an analysis, defining the fundamental operations which can be performed on the components
	/// of the analysis.
	/// </summary>
	public class CVAnalysis : ICVAnalysis, ICVAnalysisComponent, ICVFormulaEngine
	{
		#region Private Members
		private CVScenarios _Scenarios;
		private CVLayers _Layers;
		private CVElements _Elements;
		private CVCategories _Categories;
		private CVAlerts _Alerts;
		private CVCharts _Charts;
		private UndoRedo _UndoRedo;
		private ArrayList _Functions = new ArrayList();
		private ArrayList _FunctionCategories = new ArrayList();
		private CVViewStates _ViewStates;
		private CVLinks _Links;
		private CVReports _Reports;
		private CVScheduler _Scheduler;
		private CVToolManager _Tools;
		private CVExternalTables _ExternalTables;

		private ICVDocument _Document;
		private ICVEditorEvents _Editor;
		private Hashtable _ExtProps;
		private ecv_DocumentEvents _ActiveEvents;
		private ICVApplication _App;
		private ICVAnalysisEventLog _eventLog;
		private bool _bDeleteOp = false;
		private bool _UsesAccessGDB = true;
		private ArrayList _lstScenarioFeaturesDeleted = null;
		private Guid _ID;
		private string _Name;
		private string _Description;
		private string _Path;
		private string _Creator;
		private DateTime _CreateDate, _AccessDate;
		private bool _DontAskUpgradeToFGDB = false;
		private bool _dontAskCreateIndices = false;
		private bool _IsCurrent;
		private ecv_FormulaExecutionCondition _FormulaConditions;
		private ecv_FormulaErrorStatus _FormulaErrorStatus;
		private string _sActiveMapName;
		private bool _bComputationsSuspended;
		private bool _bAlertsSuspended;
		private bool _bDirty = false;
		private bool _hasAttributesToIndex = true;
		private System.Version _Version;
		private bool _bSaving = false;
		private bool _ignoreRaiseAttributesUpdate = false;
		private Hashtable _ScheduleCache = Hashtable.Synchronized(new Hashtable());
		private RecordEventArgs undoRedoArgs;
		private bool _useDataStatsUpdateMethod = false;
		private bool _bCVEditing=false;
		private bool _bCloseEditSession = false;
		private ecv_AnalysisFeature _Features = ecv_AnalysisFeature.All;
		#endregion

		#region Public Methods
		public CVAnalysis(ICVApplication parent, ICVDocument doc)
			:this(parent, doc, false)
		{}
		public CVAnalysis(ICVApplication parent, ICVDocument doc, bool bCreateCollections)
		{
			// Editor handlers are attached only when an application with editor events is
			// supplied. Without them, edit events are never processed.
			_App = parent;
			if (_App != null)
			{
				_Editor = _App.EditorEvents;
				if (_Editor != null)
					AddEditorEventHandlers();
			}
			_Scheduler = new CVScheduler(this);
			_ExtProps = Hashtable.Synchronized(new Hashtable());
			_ActiveEvents = ecv_DocumentEvents.None;
			_Document = doc;
			AddDocumentEventHandlers();
			InitFunctions();
			// Without bCreateCollections the collections stay null until LoadAnalysis creates
			// them. Members that use them must not run before loading.
			if(bCreateCollections)
			{
				_Scenarios = new CVScenarios(this);
				_Layers = new CVLayers(this);
				_Elements = new CVElements(this);
				_Categories = new CVCategories(this);
				_Alerts = new CVAlerts(this);
				_Charts = new CVCharts(this);
				_ViewStates = new CVViewStates(this);
				_Links = new CVLinks(this);
				_Reports = new CVReports(this);
				_Tools = new CVToolManager(this);
				_ExternalTables = new CVExternalTables(this);
				_eventLog = new AnalysisEventLog(this);
				// Make the config category in CVState, which will make the CVEnvironmentConfigSettings available to read/write.
				CVConfigurationManager.MakeConfigCategory();
			}
			if (_App != null)
			{
				// Subscribed last; Dispose removes it.
				_App.SavingDocument += new SavingDocumentEventHandler(_App_SavingDocument);
			}
		}
		public void Dispose()
		{
			// Can run twice, explicitly and again from the finalizer. Every step checks for null,
			// and removing an event handler that is not attached does nothing.
			ClearAnalysis();
			if(_Editor != null)
			{
				RemoveEditorEventHandlers();
				_Editor = null;
			}
			if (_App != null)
			{
				_App.SavingDocument -= new SavingDocumentEventHandler(_App_SavingDocument);
			}
		}
		~CVAnalysis()
		{
			// Exceptions are swallowed here because one escaping a finalizer terminates the
			// process.
			try
			{
				Dispose();
			}
			catch{}
		}
		private void AddDocumentEventHandlers()
		{
			if(_Document == null) return;
			_Document.BeforeClose += new BeforeCloseEventHandler(_Document_BeforeClose);
			_Document.CloseDocument += new CloseDocumentEventHandler(_Document_CloseDocument);
			_Document.ExtentChanged += new ExtentChangedEventHandler(_Document_ExtentChanged);
		}
		private void RemoveDocumentEventHandlers()
		{
			if(_Document == null) return;
			_Document.BeforeClose -= new BeforeCloseEventHandler(_Document_BeforeClose);
			_Document.CloseDocument -= new CloseDocumentEventHandler(_Document_CloseDocument);
			_Document.ExtentChanged -= new ExtentChangedEventHandler(_Document_ExtentChanged);
		}
		private void AddEditorEventHandlers()
		{
			_Editor.EditingStarted += new EditingStartedEventHandler(StartArcEditing);
			_Editor.OperationStarted += new OperationStartedEventHandler(StartArcOperation);
			_Editor.OperationStopped += new OperationStoppedEventHandler(StopArcOperation);
			_Editor.OperationAborted += new OperationAbortedEventHandler(AbortArcOperation);
			_Editor.OperationUndone += new OperationUndoneEventHandler(UndoArcOperation);
			_Editor.OperationRedone += new OperationRedoneEventHandler(RedoArcOperation);
			_Editor.EditingStopped += new EditingStoppedEventHandler(StopArcEditing);
			_Editor.RecordCreated += new RecordCreatedEventHandler(RecordCreated);
			_Editor.RecordModified += new RecordModifiedEventHandler(RecordModified);
			_Editor.RecordDeleted += new RecordDeletedEventHandler(RecordDeleted);
			_Editor.RecordSetDeleted += new RecordSetDeletedEventHandler(RecordSetDeleted);
			_Editor.BeforeMultipleRecordsCreated += new BeforeMultipleRecordsCreatedEventHandler(BeforeMultipleRecordsCreated);
			_Editor.AfterMultipleRecordsCreated += new AfterMultipleRecordsCreatedEventHandler(AfterMultipleRecordsCreated);
		}
		private void RemoveEditorEventHandlers()
		{
			_Editor.EditingStarted -= new EditingStartedEventHandler(StartArcEditing);
			_Editor.OperationStarted -= new OperationStartedEventHandler(StartArcOperation);
			_Editor.OperationStopped -= new OperationStoppedEventHandler(StopArcOperation);
			_Editor.OperationAborted -= new OperationAbortedEventHandler(AbortArcOperation);
			_Editor.OperationUndone -= new OperationUndoneEventHandler(UndoArcOperation);
			_Editor.OperationRedone -= new OperationRedoneEventHandler(RedoArcOperation);
			_Editor.EditingStopped -= new EditingStoppedEventHandler(StopArcEditing);
			_Editor.RecordCreated -= new RecordCreatedEventHandler(RecordCreated);
			_Editor.RecordModified -= new RecordModifiedEventHandler(RecordModified);
			_Editor.RecordDeleted -= new RecordDeletedEventHandler(RecordDeleted);
			_Editor.RecordSetDeleted -= new RecordSetDeletedEventHandler(RecordSetDeleted);
			_Editor.BeforeMultipleRecordsCreated -= new BeforeMultipleRecordsCreatedEventHandler(BeforeMultipleRecordsCreated);
			_Editor.AfterMultipleRecordsCreated -= new AfterMultipleRecordsCreatedEventHandler(AfterMultipleRecordsCreated);
		}
		/// <summary>
		/// Loads an analysis from a saved xml file.
		/// </summary>
		/// <param name="CVDoc">The document that the Analysis saves to.</param>
		/// <param name="Path">The path to the Analysis</param>
		/// <param name="sName">The initial name of the Analysis</param>
		/// <param name="sCreator">The creator of the Analysis</param>
		public void Load(ICVDocument CVDoc, string Path, string sName, string sCreator)
		{
			LoadAnalysis(CVDoc, Path, sName, sCreator);
		}

		/// <summary>
		/// Loads an analysis from a saved xml file.
		/// </summary>
		/// <param name="CVDoc">The document that the Analysis saves to.</param>
		/// <param name="Path">The path to the Analysis</param>
		/// <param name="sName">The initial name of the Analysis</param>
		/// <param name="sCreator">The creator of the Analysis</param>
		public void LoadAnalysis(ICVDocument CVDoc, string Path, string sName, string sCreator)
		{
			LoadAnalysis(CVDoc, Path, sName, sCreator, "");
		}

		/// <summary>
		/// Loads an analysis from a saved xml file.
		/// </summary>
		/// <param name="CVDoc">The document that the Analysis saves to.</param>
		/// <param name="Path">The path to the Analysis</param>
		/// <param name="sName">The initial name of the Analysis</param>
		public void Load(ICVDocument CVDoc, string Path, string sName)
		{
			LoadAnalysis(CVDoc, Path, sName);
		}

		/// <summary>
		/// Loads an analysis from a saved xml file.
		/// </summary>
		/// <param name="CVDoc">The document that the Analysis saves to.</param>
		/// <param name="Path">The path to the Analysis</param>
		/// <param name="sName">The initial name of the Analysis</param>
		public void LoadAnalysis(ICVDocument CVDoc, string Path, string sName)
		{
			LoadAnalysis(CVDoc, Path, sName, "", "");
		}

		/// <summary>
		/// Loads an analysis from a saved xml file.
		/// </summary>
		/// <param name="CVDoc">The document that the Analysis saves to.</param>
		/// <param name="Path">The path to the Analysis</param>
		public void Load(ICVDocument CVDoc, string Path)
		{
			LoadAnalysis(CVDoc, Path);
		}

		/// <summary>
		/// Loads an analysis from a saved xml file.
		/// </summary>
		/// <param name="CVDoc">The document that the Analysis saves to.</param>
		/// <param name="Path">The path to the Analysis</param>
		public void LoadAnalysis(ICVDocument CVDoc, string Path)
		{
			LoadAnalysis(CVDoc, Path, "", "", "");
		}

		/// <summary>
		/// Loads an analysis from a saved xml file.
		/// </summary>
		/// <param name="CVDoc">The document that the Analysis saves to.</param>
		/// <param name="Path">The path to the Analysis</param>
		/// <param name="sName">The initial name of the Analysis</param>
		/// <param name="sCreator">The creator of the Analysis</param>
		/// <param name="sDescription">The initial description of the Analysis</param>
		public void Load(ICVDocument CVDoc, string Path, string sName, string sCreator, string sDescription)
		{
			LoadAnalysis(CVDoc, Path, sName, sCreator, sDescription);
		}

		/// <summary>
		/// Loads an analysis from a saved xml file.
		/// </summary>
		/// <param name="CVDoc">The document that the Analysis saves to.</param>
		/// <param name="Path">The path to the Analysis</param>
		/// <param name="sName">The initial name of the Analysis</param>
		/// <param name="sCreator">The creator of the Analysis</param>
		/// <param name="sDescription">The initial description of the Analysis</param>
		public void LoadAnalysis(ICVDocument CVDoc, string Path, string sName, string sCreator, string sDescription)
		{
			// Document handlers move from the previous document to CVDoc. The document is given
			// this analysis before anything is read.
			RemoveDocumentEventHandlers();
			_Document = CVDoc;
			AddDocumentEventHandlers();

			if(_Document != null) _Document.Analysis = this;
			string sFile = null;
			// Path may name the info file itself or the folder that holds CVAnalysisInfo.xml. If
			// neither exists, nothing is read and the analysis is set up as new below.
			if(System.IO.File.Exists(Path)) sFile = Path;
			else sFile = System.IO.Path.Combine(Path, "CVAnalysisInfo.xml");
			if(System.IO.File.Exists(sFile))
			{
				XmlDocument doc = new XmlDocument();
				doc.Load(sFile);

				// A root element without a Version attribute is handed to AnalysisUpdater.exe,
				// looked up beside this assembly, and this thread blocks until the updater exits.
				// Exit code 0 continues; -2 and any other non-zero code each throw with a
				// different message.
				if (doc.FirstChild.Attributes["Version"] == null)
				{
					// Could be v2.0
					string AnalUpdaterPath = "AnalysisUpdater.exe";
					Process process = null;
					// look for analysis updater in same folder as executable
					AnalUpdaterPath = System.IO.Path.GetDirectoryName(System.Reflection.Assembly.GetExecutingAssembly().Location);
					AnalUpdaterPath = System.IO.Path.Combine(AnalUpdaterPath, "AnalysisUpdater.exe");
					try
					{
						process = System.Diagnostics.Process.Start(AnalUpdaterPath, "\"" + sFile + "\"");
					}
					catch (Exception)
					{
						throw new AnalysisException("The analysis is the incorrect version, but the update program could not be run automatically.  You should run AnalysisUpdate.exe from the Scenario 360 program directory and manually update this anaysis.", ecv_ErrorLevel.Critical);
					}
					// Int32.MaxValue milliseconds is about 24.8 days (2147483647 / 86400000), so
					// in practice this waits for the updater to finish.
					process.WaitForExit(Int32.MaxValue);  //wait !
					// a non-zero exit code means the analysis was not updated
					if (process.ExitCode != 0)
					{
						if (process.ExitCode == -2)
						{
							throw new AnalysisException("The analysis is the incorrect version, but there was a problem running the update program automatically.  You should run AnalysisUpdate.exe from the Scenario 360 program directory and manually update this anaysis.", ecv_ErrorLevel.Critical);
						}
						else
						{
							throw new AnalysisException("Incorrect analysis version", ecv_ErrorLevel.Critical);
						}
					}
					// sucessful running of AnalysisUpdater so reload
					doc.Load(sFile);
				}
				// Checked again after the update, so a file the updater left without a Version
				// still fails here.
				if (doc.FirstChild.Attributes["Version"] == null)
					{
						throw new AnalysisException("Incorrect analysis version", ecv_ErrorLevel.Critical);
					}
				CultureInfo originalCulture = CultureInfo.CurrentCulture;
				try
				{
					// Version parsing and XML reading run under the invariant culture. The
					// caller's culture is restored in finally, even when reading throws.
					Thread.CurrentThread.CurrentCulture = CultureInfo.InvariantCulture;
					Version analysisVersion = new Version(doc.FirstChild.Attributes["Version"].Value);
					Version lowestLoadVersion = new Version("2.0.8.3");
					if(analysisVersion >= lowestLoadVersion && analysisVersion <= CVState.CVVersion)
					{
						XMLAnalysisReader read = new XMLAnalysisReader();
						// The collections are created empty before Read so the reader fills these
						// fresh instances.
						_Scenarios = new CVScenarios(this);
						_Elements = new CVElements(this);
						_Layers = new CVLayers(this);
						_Charts = new CVCharts(this);
						_Links = new CVLinks(this);
						_Alerts = new CVAlerts(this);
						_Categories = new CVCategories(this);
						_ViewStates = new CVViewStates(this);
						_Reports = new CVReports(this);
						_Tools = new CVToolManager(this);
						_ExternalTables = new CVExternalTables(this);
						// Make the config category in CVState, which will make the CVEnvironmentConfigSettings available to read/write.
						CVConfigurationManager.MakeConfigCategory();

						read.LoadXML(sFile);
						read.Read(this);
						_eventLog = new AnalysisEventLog(this);
					}
					else
					{
						throw new AnalysisException("Invalid analysis version: " + doc.FirstChild.Attributes["Version"].Value, ecv_ErrorLevel.Critical);
					}
				}
				catch (Exception)
				{
					throw;
				}
				finally
				{
					Thread.CurrentThread.CurrentCulture = originalCulture;
				}
			}
			// An empty Name after reading means no file was read, or the file held no name. The
			// caller's values then seed a new analysis with a fresh ID and both dates set to now.
			if(string.IsNullOrEmpty(Name))
			{
				Name = sName;
				this.Path = Path;
				this.Description = sDescription;
				this.Creator = sCreator;
				this.CreateDate = System.DateTime.Now;
				this.AccessDate = System.DateTime.Now;
				this.ID = Guid.NewGuid();
			}
			// After this block every collection is non-null, whichever path was taken above.
			if(_Scenarios == null) _Scenarios = new CVScenarios(this);
			if(_Layers == null) _Layers = new CVLayers(this);
			if(_Categories == null) _Categories = new CVCategories(this);
			if(_Elements == null) _Elements = new CVElements(this);
			if(_Charts == null) _Charts = new CVCharts(this);
			if(_Alerts == null) _Alerts = new CVAlerts(this);
			if(_ViewStates == null) _ViewStates = new CVViewStates(this);
			if(_Links == null) _Links = new CVLinks(this);
			if(_Reports == null) _Reports = new CVReports(this);
			if(_Tools == null) _Tools = new CVToolManager(this);
			if(_ExternalTables == null) _ExternalTables = new CVExternalTables(this);
			if(_eventLog == null) _eventLog = new AnalysisEventLog(this);

			// Make the config category in CVState, which will make the CVEnvironmentConfigSettings available to read/write.
			CVConfigurationManager.MakeConfigCategory();

			// Each load starts with a fresh undo/redo history.
			_UndoRedo = new UndoRedo(this);
			LogFile.Log("Analysis loaded (AnalysisManager::LoadAnalysis)");
			// The property setters above all set Dirty; clearing it last leaves a freshly loaded
			// or created analysis clean.
			Dirty = false;
		}

		public void Start()
		{
			// Start is the same step as FinalizeLoad. Call it after LoadAnalysis, which creates
			// the collections initialized there.
			FinalizeLoad();
		}
		public void FinalizeLoad()
		{
			CultureInfo originalCulture = CultureInfo.CurrentCulture;
			try
			{
				Thread.CurrentThread.CurrentCulture = CultureInfo.InvariantCulture;
				_Document.Start();
				_Scenarios.Initialize();
				_ViewStates.Initialize();
				_Layers.Initialize();
				_Elements.Initialize();
				_Charts.Initialize();
				_Categories.Initialize();
				_Alerts.Initialize();
				_Reports.Initialize();
				// Tools always exist after loading but are initialized only when DecisionTools is
				// enabled. DisableFeature must therefore run before this point to have any effect
				// here.
				if (IsFeatureEnabled(ecv_AnalysisFeature.DecisionTools)) 
				{ 
					_Tools.Initialize(); 
				}
				// Document events have been None since the constructor and are switched on only
				// after every collection is initialized.
				ActiveDocumentEvents = ecv_DocumentEvents.All;
				ActiveEditEvents = ecv_EditEvents.All;

				// Registering object class extensions can mark the document dirty. The flag is put
				// back only if it was clean before, so loading alone does not leave a clean
				// document dirty.
				bool wasDirty = Document.Dirty;
				AnalysisWorkspace.AddObjectClassExtensions(this);
				if (wasDirty == false)
					Document.Dirty = false;

				// Reads the data-stats setting and subscribes to later configuration changes.
				LoadConfiguration();
				_eventLog.Start();
			}
			catch (Exception)
			{
				throw;
			}
			finally
			{
				Thread.CurrentThread.CurrentCulture = originalCulture;
			}
		}

		/// <summary>
		/// Determines whether any attribute or indicator has attributes to index.
		/// </summary>
		private bool CalculateIfHasAttributeToIndex()
		{
			bool hasAttributeToIndex = false;
			foreach(ICVAttribute attribute in this.Attributes)
			{
				if (attribute.AttributesToIndex.Length > 0)
				{
					hasAttributeToIndex = true;
					break;
				}
			}
			if (!hasAttributeToIndex)
			{
				foreach(ICVIndicator indicator in this.Indicators)
				{
					if (indicator.AttributesToIndex.Length > 0)
					{
						hasAttributeToIndex = true;
						break;
					}
				}
			}
			return hasAttributeToIndex;
		}

		private void UpdateIfHasAttributeToIndex(ICVFormulaElement formulaElement)
		{
			// This only ever sets the flag; nothing here clears it.
			if (formulaElement.AttributesToIndex.Length > 0)
			{
				_hasAttributesToIndex = true;
			}
		}


		public void UndoAttributeIndexes()
		{
			// remove attribute indexes created in session
			foreach(ICVAttribute attribute in Attributes.AttributesIndexedThisSession)
			{

				// Each index is removed on its own, so one failing delete does not stop the rest.
				try
				{
					attribute.DeleteIndex();
				}
				catch
				{
				}
			}

		}

		private void ClearAnalysis()
		{
			// Teardown order: undo/redo first, then alerts, elements, charts, layers, categories,
			// view states, scenarios, links, reports, tools and the event log. The document goes
			// last, and its handlers are removed after it is disposed. Every field is nulled, so a
			// repeat call finds nothing left to dispose.
			if(_UndoRedo != null) _UndoRedo.Dispose();
			_UndoRedo = null;
			if(_Alerts != null) _Alerts.Dispose();
			_Alerts = null;
			if(_Elements != null) _Elements.Dispose();
			_Elements = null;
			if(_Charts != null) _Charts.Dispose();
			_Charts = null;
			if(_Layers != null) _Layers.Dispose();
			_Layers = null;
			if(_Categories != null) _Categories.Dispose();
			_Categories = null;
			if(_ViewStates != null) _ViewStates.Dispose();
			_ViewStates = null;
			if(_Scenarios != null) _Scenarios.Dispose();
			_Scenarios = null;
			if(_Links != null) _Links.Dispose();
			_Links = null;
			if(_Reports != null) _Reports.Dispose();
			_Reports = null;
			if (_Tools != null) _Tools.Dispose();
			_Tools = null;
			if(_eventLog != null) _eventLog.Dispose();
			_eventLog = null;
			if (_Document != null) _Document.Dispose();
			RemoveDocumentEventHandlers();
			_Document = null;
		}

		/// <summary>
		/// Saves the analysis members to an xml file.
		/// </summary>
		public void Save(bool SaveDocument)
		{
			SaveAnalysis(SaveDocument);
		}

		/// <summary>
		/// Saves the analysis members to an xml file.
		/// </summary>
		public void SaveAnalysis(bool SaveDocument)
		{
			string sFile = System.IO.Path.Combine(this.Path, "CVAnalysisInfo.xml");
			try
			{
				LogFile.Log("Save Analysis (Analysis::SaveAnalysis)");
				// The forced update runs pending schedules even while computations are suspended,
				// so the file is written after the latest recalculation.
				UpdateAnalysis(true);
				this.AccessDate = System.DateTime.Now;
				// SaveAnalysis(string) shows its own error and returns normally, leaving Dirty set.
				// A failed write therefore skips the log, document save and backup below.
				SaveAnalysis(sFile);
				if(Dirty) return;
				LogEvent("Analysis saved");
				EventLog.Save();
				if(SaveDocument)
				{
					// Saving reports true only across Document.Save.
					_bSaving = true;
					Document.Save();
					_bSaving = false;
				}
				// The analysis folder is backed up after every save, whether or not the document
				// was saved too.
				ProgressBar.ShowProgressBar("Saving Analysis", "Copying data to backup...", 0, 3, true);
				BackupAnalysis.StartBackup(this.Path);
				Dirty = false;
				ProgressBar.HideProgressBar();
				// Lets the window repaint after the progress bar closes. The finally hides the bar
				// again in case an earlier step threw.
				System.Windows.Forms.Application.DoEvents();
			}
			catch(Exception e)
			{
				// The throw-and-catch wraps the failure for CVError.ShowError. It lands in this
				// catch only if CVApplicationException derives from CVException; in that case the
				// caller sees no exception.
				try
				{
					throw new CVApplicationException("Error saving analysis: " + Name, e);
				}
				catch(CVException cve)
				{
					CVError.ShowError(Application.FormsManager.AppWindow, cve);
				}
			}
			finally
			{
				ProgressBar.HideProgressBar();
			}
		}
		/// <summary>
		/// Saves changes to  the Analysis Administration file.
		/// </summary>
		public void Save()
		{
			SaveAnalysis();
		}

		/// <summary>
		/// Saves changes to the Analysis Administration file.
		/// </summary>
		public void SaveAnalysis()
		{
			SaveAnalysis("");
		}
		/// <summary>
		/// Saves changes to the Analysis Administration file.
		/// </summary>
		/// <param name="sFileName">The name of the Analysis Administration file</param>
		public void Save(string sFileName)
		{
			SaveAnalysis(sFileName);
		}

		/// <summary>
		/// Saves changes to the Analysis Administration file.
		/// </summary>
		/// <param name="sFileName">The name of the Analysis Administration file</param>
		public void SaveAnalysis(string sFileName)
		{
			CultureInfo originalCulture = CultureInfo.CurrentCulture;
			try
			{
				Thread.CurrentThread.CurrentCulture = CultureInfo.InvariantCulture;
				XMLAnalysisWriter write = new XMLAnalysisWriter();
				// An empty name means CVAnalysisInfo.xml in the analysis folder.
				if(sFileName == "") sFileName = System.IO.Path.Combine(this.Path, "CVAnalysisInfo.xml");
				write.CreateXML(this);
				write.WriteXML(sFileName);
				// Runs only after the file is written, so a failed write leaves the created-index
				// marks as they were.
				if (Attributes.AttributesIndexedThisSession != null)
				{
					foreach(ICVAttribute attribute in Attributes.AttributesIndexedThisSession)
					{
						attribute.ClearIndexCreated();
					}
				}
				Dirty = false;
			}
			catch(Exception e)
			{
				// Errors are shown and swallowed. Dirty stays set when writing fails, because the
				// reset above is skipped.
				MessageBox.Show(Application.FormsManager.AppWindow, "Error saving Analysis: " + e.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Exclamation, MessageBoxDefaultButton.Button1, e.StackTrace, 400, true);
			}
			finally
			{
				Thread.CurrentThread.CurrentCulture = originalCulture;
			}
		}

		/// <summary>
		/// Saves changes to the Analysis Administration file.
		/// </summary>
		/// <param name="stm">The stream to save Analysis Administration file.</param>
		public void Save(Stream stm)
		{
			// Writes under the caller's current culture and leaves Dirty unchanged. Errors are
			// shown, not thrown.
			try
			{
				XMLAnalysisWriter write = new XMLAnalysisWriter();
				write.CreateXML(this);
				write.WriteXML(stm);
			}
			catch(Exception e)
			{
				MessageBox.Show(Application.FormsManager.AppWindow, "Error saving Analysis: " + e.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error, MessageBoxDefaultButton.Button1, e.ToString(), 400, true);
			}
		}
		/// <summary>
		/// Saves changes to the Analysis Administration file.  This is used during a rename so that
		/// the rename does not affect the underlying stream.
		/// </summary>
		/// <param name="obj">Specifies the object to save in the Analysis Administration file.</param>
		public void PartialSave(ecv_SaveObject obj)
		{
			PartialSave(obj, "");
		}
		/// <summary>
		/// Saves changes to the Analysis Administration file.  This is used during a rename so that
		/// the rename does not affect the underlying stream.
		/// </summary>
		/// <param name="obj">Specifies the object to save in the Analysis Administration file.</param>
		/// <param name="FileName">Specifies the name of the Analysis Administration file.</param>
		public void PartialSave(ecv_SaveObject obj, string FileName)
		{
			try
			{
				XMLAnalysisWriter write = new XMLAnalysisWriter();
				// The existing file is always read from the analysis folder, even when FileName
				// names another destination. It is updated for obj and then written to FileName.
				write.LoadXML(System.IO.Path.Combine(this.Path, "CVAnalysisInfo.xml"));
				if(FileName == "") FileName = System.IO.Path.Combine(this.Path, "CVAnalysisInfo.xml");
				write.UpdateXML(this, obj);
				write.WriteXML(FileName);
			}
			catch(Exception e)
			{
				MessageBox.Show(Application.FormsManager.AppWindow, "Error saving Analysis: " + e.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error, MessageBoxDefaultButton.Button1, e.ToString(), 400, true);
			}
		}
		private void RelinkAllFormulas()
		{
			// Indicators are relinked before attributes. A failure on one formula does not stop
			// the rest.
			foreach(ICVIndicator indicator in _Elements.Indicators)
			{
				try
				{
					indicator.LinkFormula();
				}
				catch(Exception)
				{
				}
			}
			foreach(ICVAttribute attribute in _Elements.Attributes)
			{
				try
				{
					attribute.LinkFormula();
				}
				catch(Exception)
				{
				}
			}
		}
		/// <summary>
		/// Tries to repair simple serialization errors.
		/// </summary>
		private void RepairAnalysis()
		{
			try
			{
				// Links are cleared before relinking. Any failure here is ignored.
				Links.Clear();
				RelinkAllFormulas();		
			}
			catch(Exception)
			{
			}
		}
		/// <summary>
		/// Exports the Assumption and Indicator elements in the specified collection into a delimited text stream.
		/// </summary>
		/// <param name="out">The output stream</param>
		/// <param name="elements">The collection of elements</param>
		public void ExportDelimited(TextWriter @out, ICollection elements)
		{
			ExportDelimited(@out, elements, ",");
		}

		/// <summary>
		/// Exports the Assumption and Indicator elements in the specified collection into a delimited text stream.
		/// </summary>
		/// <param name="out">The output stream</param>
		/// <param name="elements">The collection of elements</param>
		/// <param name="sDelim">The delimeter between fields.</param>
		public void ExportDelimited(TextWriter @out, ICollection elements, string sDelim)
		{
			ICVAssumption assumption = null;
			ICVIndicator indicator = null;
			// Layout: a header row of "Name" followed by each scenario name, then one row per
			// assumption or indicator with its value in each scenario, every field quoted. Example
			// with scenarios Base and Alt and the default comma: "Name","Base","Alt". The writer
			// is flushed but not closed.
			@out.Write("\"Name\"");
			foreach(ICVScenario scenario in this.Scenarios)
			{
				@out.Write(sDelim + "\"" + scenario.Name.Replace("\"", "\"\"") + "\"");
			}
			@out.Write(Environment.NewLine);
			foreach(ICVElement element in elements)
			{
				if(element is ICVAssumption || element is ICVIndicator)
					@out.Write("\"" + element.Name.Replace("\"", "\"\"") + "\"");
				if(element is ICVAssumption)
				{
					assumption = (ICVAssumption)element;
					foreach(ICVScenario scenario in this.Scenarios)
					{
						@out.Write(sDelim + "\"" + (assumption.GetValue(scenario).AsString() ?? "").Replace("\"", "\"\"") + "\"");
					}
					@out.Write(Environment.NewLine);
				}else if(element is ICVIndicator)
				{
					indicator = (ICVIndicator)element;
					foreach(ICVScenario scenario in this.Scenarios)
					{
						@out.Write(sDelim + "\"" + (indicator.GetValue(scenario).AsString() ?? "").Replace("\"", "\"\"") + "\"");
					}
					@out.Write(Environment.NewLine);
				}
			}
			@out.Flush();
		}
		/// <summary>
		/// Exports the Assumption and Indicators to a delimited text stream.
		/// </summary>
		/// <param name="out">The output stream</param>
		/// <param name="type">The element type specifier</param>
		public void ExportDelimited(TextWriter @out, ecv_ComponentType type)
		{
			ExportDelimited(@out, type, ",");
		}

		/// <summary>
		/// Exports the Assumption and Indicators to a delimited text stream.
		/// </summary>
		/// <param name="out">The output stream</param>
		/// <param name="type">The element type specifier</param>
		/// <param name="sDelim">The delimeter between fields.</param>
		public void ExportDelimited(TextWriter @out, ecv_ComponentType type, string sDelim)
		{
			ExportDelimited(@out, _Elements.GetElements(type), sDelim);
		}

		#endregion

		#region Private Methods
		private CVDependencyList OperationDelaySchedule(ICVLayer layer, ICVScenario scenario)
		{
			Hashtable layerHash = null;
			CVDependencyList delaysList = null;

			// Delay schedules are cached by layer and then by scenario, so repeated record events
			// within one edit operation schedule a layer for a scenario only once. Example:
			// deleting 200 rows of one shared layer with 3 scenarios calls DelayScheduleElements 3
			// times, not 600. StartArcOperation empties the cache.
			layerHash = (Hashtable)_ScheduleCache[layer];
			if (layerHash == null)
			{
				layerHash = new Hashtable();
				_ScheduleCache[layer] = layerHash;
			}

			delaysList = (CVDependencyList)layerHash[scenario];
			if (delaysList == null)
			{
				// The scenario's pending schedule goes in through the ref argument and is stored
				// back afterwards. The returned list is what the row updates run against.
				CVDependencyList schedule = scenario.DelayedSchedule;
				delaysList = Scheduler.DelayScheduleElements(layer.Attributes, new CVScenarioList(scenario), layer, ref schedule);
				scenario.DelayedSchedule = schedule;

				layerHash[scenario] = delaysList;
			}

			return delaysList;
		}

		/// <summary>
		/// This update does a delayed schedule and then a row update, updating one row at a time.
		/// </summary>
		/// <param name="Scenario">Scenario being edited</param>
		/// <param name="Attribute">Attribute column being edited</param>
		/// <param name="ArcRows">ArcObjects rows being edited</param>
		public void UserAttributeEdit(ICVScenario Scenario, ICVAttribute Attribute, ArrayList ArcRows)
		{
			// No rows, no work: this returns before anything is scheduled or an edit session is
			// opened.
			if(ArcRows.Count == 0) return;

			ArrayList elements = new ArrayList();
			elements.Add(Attribute);
			CVDependencyList schedule = null;
			//We want to clear schedule schedule created by the PutValue call from our
			//OpVariable
			CVDependencyList tempBaseSchedule = Scenario.DelayedSchedule;
			schedule = Scheduler.DelayScheduleElements(elements, new CVScenarioList(Scenario), Attribute.Layer, ref tempBaseSchedule);
			Scenario.DelayedSchedule = tempBaseSchedule;

			// Rows are rewritten under Forced execution with errors ignored. After the rows,
			// Automatic applies for the scenario-wide update, and None at the end.
			CurrentExecutionConditions = ecv_FormulaExecutionCondition.Forced;
			_FormulaErrorStatus = ecv_FormulaErrorStatus.Ignore;
			try
			{
				// Opens an analysis-workspace edit session if none is open. The finally closes it
				// only if it was opened here.
				StartCVEditing();
				InitUserAttributes(); //reads the attribute's value and sets its state
				foreach(IRow row in ArcRows)
				{
					Scheduler.RowUpdate(schedule, row);
					// Each row is stored right after its update, inside the edit session.
					row.Store();
				}
			}
			catch(Exception e)
			{
				string message = "?Cannot complete row updates for: " + Attribute.ToString();
				// On failure the conditions go back to None and the error is rethrown wrapped, so
				// the scenario-wide update below does not run.
				CurrentExecutionConditions = ecv_FormulaExecutionCondition.None;
				throw new AnalysisException(message, e, ecv_ErrorLevel.Critical);
			}
			finally
			{
				StopCVEditing();
				// Attribute state is reset again after the rows, whether or not they succeeded.
				InitUserAttributes();
			}

			CurrentExecutionConditions = ecv_FormulaExecutionCondition.Automatic;
			UpdateAnalysis(Scenario);
			CurrentExecutionConditions = ecv_FormulaExecutionCondition.None;

		}

		/// <summary>
		/// Recomputes an element in every scenario after its formula changes. If the element's
		/// conditions include FormulaChanged, it runs as AlwaysExecute for this one update, and its
		/// own conditions are restored afterwards.
		/// </summary>
		private void OnFormulaChanged(ICVElement Element)
		{
			ArrayList elements = new ArrayList();
			ecv_FormulaExecutionCondition FormulaConditions = ecv_FormulaExecutionCondition.None;
			elements.Add(Element);
			if(Element.ComponentType == ecv_ComponentType.Attribute)
				FormulaConditions = ((ICVAttribute)Element).FormulaConditions;
			else if(Element.ComponentType == ecv_ComponentType.Indicator)
				FormulaConditions = ((ICVIndicator)Element).FormulaConditions;
			
			//Force update of the element
			if((FormulaConditions & ecv_FormulaExecutionCondition.FormulaChanged) == ecv_FormulaExecutionCondition.FormulaChanged)
			{
				if(Element.ComponentType == ecv_ComponentType.Attribute)
					((ICVAttribute)Element).FormulaConditions = ecv_FormulaExecutionCondition.AlwaysExecute;
				else if(Element.ComponentType == ecv_ComponentType.Indicator)
					((ICVIndicator)Element).FormulaConditions = ecv_FormulaExecutionCondition.AlwaysExecute;
			}
			_FormulaErrorStatus = ecv_FormulaErrorStatus.Ignore;
			UpdateElements((ICollection)elements, ecv_FormulaExecutionCondition.Automatic, false);

			//Return to old update conditions
			if(Element.ComponentType == ecv_ComponentType.Attribute)
				((ICVAttribute)Element).FormulaConditions = FormulaConditions;
			else if(Element.ComponentType == ecv_ComponentType.Indicator)
				((ICVIndicator)Element).FormulaConditions = FormulaConditions;
		}

		private void StartArcEditing(object sender, EditingStartedEventArgs e)
		{
			try
			{
				// Undo/redo recording starts for the map being edited.
				_UndoRedo.StartEditing(e.MapName);
				_FormulaErrorStatus = ecv_FormulaErrorStatus.Ignore;
				// IsScenario tells the caller whether the edited map is one of this analysis's
				// scenarios.
				if(_Scenarios.Contains(e.MapName)) e.IsScenario = true;
				else
				{
					e.IsScenario = false;
					return;
				}
				string mapName = e.MapName;
				foreach(ICVLayer l in _Scenarios[mapName].Analysis.Layers)
				{
					object arcLayer = l.GetArcLayer(mapName);
					// Only dynamic, unlinked layers get a per-scenario filter here. Linked and
					// static layers keep their definition query.
					if (l.IsDynamic && !l.IsLinked)
					{
						// modify definition query to exclude records that don't belong in this scenario
						ITableDefinition tableDef = (ITableDefinition) arcLayer;
						string scenarioWhereClause = "";
						// An empty map name gets no filter.
						if (mapName != "")
						{
							scenarioWhereClause = AnalysisWorkspace.GetScenarioDefinition(mapName);
							if (tableDef is IDataset)
							{
								IDataset analWsTable = (IDataset) tableDef;
								try 
								{
									// The scenario clause is prefixed with the table's browse name
									// so the field reference names this table.
									scenarioWhereClause = analWsTable.BrowseName + "." + scenarioWhereClause;
									// if FGDB, add parentheses around left side of expression
									if (l.SourceProps.WorkspaceProperties.Type == ecv_WorkspaceType.FileGDB)
									{
										// For a File geodatabase, the qualified name left of '='
										// is double-quoted. Example: browse name T and clause F=2
										// give "T.F" = 2. Only the first two pieces of the split
										// are used.
										string[] splitExpression = scenarioWhereClause.Split('=');
										scenarioWhereClause = '"' + splitExpression[0] + '"' + " = " + splitExpression[1];
									}
									tableDef.DefinitionExpression = scenarioWhereClause;
								}
									// if problem determine complete table name via workspace, ignore it
									// w/o exception
								catch(Exception) {}
							}
						}
					}
				}
			}
			catch(Exception e2)
			{
				// Any failure while preparing the filters marks the map as not a scenario.
				e.IsScenario = false;
				MessageBox.Show(Application.FormsManager.AppWindow, "Error during event: EditingStarted", "Analysis Error", MessageBoxButtons.OK, MessageBoxIcon.Error, MessageBoxDefaultButton.Button1, e2.Message + Environment.NewLine + e2.StackTrace);
			}
		}
		private void StartArcOperation(object sender, OperationStartedEventArgs e)
		{
			try
			{
				// Each operation starts with fresh attribute state and an empty delay-schedule
				// cache.
				InitUserAttributes();
				// Emptied at the start of every edit operation so cached delay schedules never
				// carry over into the next one.
				_ScheduleCache.Clear();
				_UndoRedo.StartOperation();
				_FormulaErrorStatus = ecv_FormulaErrorStatus.Ignore;
			}
			catch(Exception e2)
			{
				MessageBox.Show(Application.FormsManager.AppWindow, "Error during event: OperationStarted", "Analysis Error", MessageBoxButtons.OK, MessageBoxIcon.Error, MessageBoxDefaultButton.Button1, e2.Message + Environment.NewLine + e2.StackTrace);
			}
		}
		private void StopArcOperation(object sender, System.EventArgs e)
		{
			ecv_FormulaExecutionCondition executionConditions = CurrentExecutionConditions;
			try
			{
				// Pending schedules run under Automatic when the operation stops. The caller's
				// conditions come back in the finally.
				CurrentExecutionConditions = ecv_FormulaExecutionCondition.Automatic;
				_UndoRedo.StopOperation();
				UpdateAnalysis();
			}
			catch(Exception e2)
			{
				MessageBox.Show(Application.FormsManager.AppWindow, "Error during event: OperationBeforeStop", "Analysis Error", MessageBoxButtons.OK, MessageBoxIcon.Error, MessageBoxDefaultButton.Button1, e2.Message + Environment.NewLine + e2.StackTrace);
			}
			finally
			{
				CurrentExecutionConditions = executionConditions;
			}
				
			try
			{
				// Clears the bulk-insert flag so the AfterAttributeUpdates raised below are not
				// suppressed.
				_ignoreRaiseAttributesUpdate = false;
				InitUserAttributes();
				_FormulaErrorStatus = ecv_FormulaErrorStatus.Ignore;
				
				// Deletes are reported here once per operation and once per touched scenario, not
				// per record. The delete state is reset in the finally so a failed raise cannot
				// carry into the next operation.
				if (_bDeleteOp)
				{
					try 
					{
						foreach(string scName in _lstScenarioFeaturesDeleted)
						{
							if(scName != "")
							{
								RaiseAfterAttributeUpdates(_Scenarios[scName]);
							}
						}
					}
					catch(Exception) {}
					finally
					{
						_bDeleteOp=false;
						_lstScenarioFeaturesDeleted = null;
					}
				}
			}
			catch(Exception e2)
			{
				MessageBox.Show(Application.FormsManager.AppWindow, "Error during event: OperationStopped", "Analysis Error", MessageBoxButtons.OK, MessageBoxIcon.Error, MessageBoxDefaultButton.Button1, e2.Message + Environment.NewLine + e2.StackTrace);
			}
		}
		private void AbortArcOperation(object sender, System.EventArgs e)
		{
			try
			{
				InitUserAttributes();
				_UndoRedo.AbortOperation();
				_FormulaErrorStatus = ecv_FormulaErrorStatus.Ignore;
			}
			catch(Exception e2)
			{
				MessageBox.Show(Application.FormsManager.AppWindow, "Error during event: AbortArcOperation", "Analysis Error", MessageBoxButtons.OK, MessageBoxIcon.Error, MessageBoxDefaultButton.Button1, e2.Message + Environment.NewLine + e2.StackTrace);
			}
		}
		private void UndoArcOperation(object sender, System.EventArgs e)
		{
			try
			{
				// The current scenario is read from the active map before undoing.
				ICVScenario currentScenario = this._Scenarios[ActiveMapName];

				InitUserAttributes();
				_UndoRedo.UndoOperation();
				_FormulaErrorStatus = ecv_FormulaErrorStatus.Ignore;
				ecv_FormulaExecutionCondition Conditions = CurrentExecutionConditions;
				CurrentExecutionConditions = ecv_FormulaExecutionCondition.Automatic;

				// undoRedoArgs holds the source and map of the last record event; with none,
				// nothing is rescheduled. A shared layer is rescheduled for every scenario,
				// otherwise only for the current scenario.
				if (undoRedoArgs != null)
				{
					ICVLayer layer = _Layers.GetSourceLayer(undoRedoArgs.SourceProps);

					if (undoRedoArgs.MapName == "" || !layer.IsDynamic || layer.IsLinked)
					{

						foreach( ICVScenario scenario in _Scenarios)
						{
							OperationDelaySchedule(layer, scenario);
						}
					}
					else
					{
						ICVScenario scenario = _Scenarios[undoRedoArgs.MapName];
						OperationDelaySchedule(layer, currentScenario);
					}
				}
				// Listeners hear about the undone edit before the pending schedules run.
				RaiseAfterAttributeUpdates(currentScenario);
				UpdateAnalysis();
			}
			catch(AnalysisException)
			{
			}
			catch(Exception e2)
			{
				MessageBox.Show(Application.FormsManager.AppWindow, "Error during event: UndoArcOperation", "Analysis Error", MessageBoxButtons.OK, MessageBoxIcon.Error, MessageBoxDefaultButton.Button1, e2.Message + Environment.NewLine + e2.StackTrace);
			}
		}
		private void RedoArcOperation(object sender, System.EventArgs e)
		{
			try
			{
				// Mirrors UndoArcOperation step for step.
				ICVScenario currentScenario = this._Scenarios[ActiveMapName];
				
				InitUserAttributes();
				_UndoRedo.RedoOperation();
				_FormulaErrorStatus = ecv_FormulaErrorStatus.Ignore;
				ecv_FormulaExecutionCondition Conditions = CurrentExecutionConditions;
				CurrentExecutionConditions = ecv_FormulaExecutionCondition.Automatic;

				if (undoRedoArgs != null)
				{
					ICVLayer layer = _Layers.GetSourceLayer(undoRedoArgs.SourceProps);

					if (undoRedoArgs.MapName == "" || !layer.IsDynamic || layer.IsLinked)
					{
						foreach( ICVScenario scenario in _Scenarios)
						{
							OperationDelaySchedule(layer, scenario);
						}
					}
					else
					{
						ICVScenario scenario = _Scenarios[undoRedoArgs.MapName];
						OperationDelaySchedule(layer, currentScenario);
					}
				}
				RaiseAfterAttributeUpdates(currentScenario);
				UpdateAnalysis();
			}
			catch(Exception e2)
			{
				MessageBox.Show(Application.FormsManager.AppWindow, "Error during event: RedoArcOperation", "Analysis Error", MessageBoxButtons.OK, MessageBoxIcon.Error, MessageBoxDefaultButton.Button1, e2.Message + Environment.NewLine + e2.StackTrace);
			}
		}
		private void StopArcEditing(object sender, EditingStoppedEventArgs e)
		{
			try
			{
				_ignoreRaiseAttributesUpdate = false;
				// Record events from a closed session must not steer later undo/redo scheduling.
				undoRedoArgs = null;
				ICVScenario scenario = _Scenarios[ActiveMapName];
				// Discarded edits roll back the recorded changes and notify listeners. No pending
				// schedule is run on this path.
				if(!e.SaveEdits)
				{
					_UndoRedo.Rollback();
					RaiseAfterAttributeUpdates(scenario);
				}
				else
				{
					// The component list is captured before UpdateAnalysis runs, because that call
					// clears the schedule it reads. UpdatesComplete then reports what was pending
					// when editing stopped, even if computations are suspended and nothing ran.
					ICVAnalysisComponentCollection	updatedComponents = new CVAnalysisComponentsCollection(scenario.DelayedSchedule.GetComponentList(), true);
					UpdateAnalysis(scenario, false);
				
					RaiseUpdatesComplete(updatedComponents);

				}
				// The undo history never outlives the edit session, whether edits were saved or
				// not.
				_UndoRedo.ClearAll();
				_FormulaErrorStatus = ecv_FormulaErrorStatus.Ignore;
				
			}
			catch(Exception e2)
			{
				MessageBox.Show(Application.FormsManager.AppWindow, "Error during event: StopArcEditing", "Analysis Error", MessageBoxButtons.OK, MessageBoxIcon.Error, MessageBoxDefaultButton.Button1, e2.Message + Environment.NewLine + e2.StackTrace);
			}
		}
		private void RecordCreated(object sender, RecordEventArgs e)
		{
			ICVLayer layer = null;
			ICVScenario currentScenario = null;
			ecv_FormulaExecutionCondition originalExecutionConditions = CurrentExecutionConditions;
			try
			{
				CurrentExecutionConditions = ecv_FormulaExecutionCondition.Automatic;
				layer = _Layers.GetSourceLayer(e.SourceProps);
			
				// Each record event replaces the undo/redo context with this event's source and
				// map.
				undoRedoArgs = null;
				undoRedoArgs = new RecordEventArgs(e.SourceProps, e.MapName, null);

				int i = 0;
				string columnName;
				ICVAttribute attribute;
				CVRowChanges rowChanges = null;
				// Row-level change tracking is skipped while computations are suspended or while
				// InsertMultipleRows is adding records. In those cases the plain row update below
				// runs instead.
				bool bRaiseAttributesUpdate = (!ComputationsSuspended && !_ignoreRaiseAttributesUpdate);
				if (bRaiseAttributesUpdate)
				{
					rowChanges = new CVRowChanges(e.Row, layer);
				}   
				// Every field is recorded with DBNull as the original and the new row value as the
				// current value, so a created row reads as a change from nothing.
				for(i = 0; i < e.Row.Fields.FieldCount; i++)
				{
					columnName = e.Row.Fields.get_Field(i).Name;
					attribute = layer.Attributes.GetByFieldName(columnName);
					if (rowChanges != null)
					{
						CVRowValue val = rowChanges.Add(attribute.Name, layer.Name, attribute.ID);
						val.OriginalValue = DBNull.Value;
						val.Value = e.Row.get_Value(i);
					}
				}
				// A shared source affects every scenario: an edit outside a scenario map (empty
				// map name), on a non-dynamic layer, or on a linked layer is scheduled for all of
				// them. Only a dynamic, unlinked layer edited in a scenario map affects that one
				// scenario alone.
				if(e.MapName == "" | !layer.IsDynamic || layer.IsLinked)
				{
					CVDependencyList delaysList;
					foreach( ICVScenario scenario in this._Scenarios)
					{
						currentScenario = scenario;//remembers which scenario we have updated for raising event
						delaysList = OperationDelaySchedule(layer, scenario);
						CVDependencyList newDeps = currentScenario.DelayedSchedule;

						if (bRaiseAttributesUpdate)
						{
							Scheduler.RowUpdate(delaysList, rowChanges, ref newDeps);
							// The trimmed schedule from the row-level update replaces the
							// scenario's pending list only when it is shorter, so this step never
							// grows the pending work.
							if (newDeps.Count < currentScenario.DelayedSchedule.Count)
							{
								currentScenario.DelayedSchedule = newDeps;
							}
						}
						else
						{
							// Without row-level tracking, the row is evaluated directly against
							// the delay schedule.
							Scheduler.RowUpdate(delaysList, e.Row);
						}
					}
				}
				else
				{
					CVDependencyList delaysList;
					currentScenario = _Scenarios[e.MapName];
					delaysList = OperationDelaySchedule(layer, currentScenario);
					CVDependencyList newDeps = currentScenario.DelayedSchedule;
					if (bRaiseAttributesUpdate)
					{
						Scheduler.RowUpdate(delaysList, rowChanges, ref newDeps);
						if (newDeps.Count < currentScenario.DelayedSchedule.Count)
						{
							currentScenario.DelayedSchedule = newDeps;
						}
					}
					else
					{
						Scheduler.RowUpdate(delaysList, e.Row);
					}
				}
			}
			catch(Exception e2)
			{
				string message = "Error in RecordCreated: " + layer.Name;
				MessageBox.Show(Application.FormsManager.AppWindow, message,
					"Analysis Error", MessageBoxButtons.OK, MessageBoxIcon.Error, MessageBoxDefaultButton.Button1,
					e2.Message + Environment.NewLine + e2.StackTrace);
			}
			finally
			{
				// The caller's conditions come back whatever happened.
				CurrentExecutionConditions = originalExecutionConditions;
			}
		}
		private void RecordModified(object sender, RecordEventArgs e)
		{
			ICVLayer layer = null;
			ICVScenario currentScenario = null;
			ecv_FormulaExecutionCondition originalExecutionConditions = CurrentExecutionConditions;
			
			try
			{
				undoRedoArgs = null;
				undoRedoArgs = new RecordEventArgs(e.SourceProps, e.MapName, null);
				CurrentExecutionConditions = ecv_FormulaExecutionCondition.Automatic;
				IRowChanges rowChanges = (IRowChanges)e.Row;
				layer = _Layers.GetSourceLayer(e.SourceProps);
				ArrayList updatedAttributes = new ArrayList();
				ICVAttribute attribute = null;
				string columnName = null;
				int i = 0;
				CVRowChanges newRowChanges = null;
				// Same conditions as RecordCreated, plus tracking is skipped when more than one
				// feature is selected. A multi-feature edit therefore takes the plain row update
				// path.
				bool bRaiseAttributesUpdate = ((!ComputationsSuspended) && !this._ignoreRaiseAttributesUpdate && (Application.EditorEvents.SelectionCount <= 1));
				if (bRaiseAttributesUpdate)
				{
					newRowChanges = new CVRowChanges(e.Row, layer);
				}
				for(i = 0;i < e.Row.Fields.FieldCount;i++)
				{
					// Only fields the edit changed are taken, together with their values from
					// before the edit.
					if(rowChanges.get_ValueChanged(i))
					{
						columnName = e.Row.Fields.get_Field(i).Name;
						attribute = layer.Attributes.GetByFieldName(columnName);
						updatedAttributes.Add(attribute);
						if (newRowChanges != null)
						{
							CVRowValue val = newRowChanges.Add(attribute.Name, layer.Name, attribute.ID);
							val.OriginalValue = rowChanges.get_OriginalValue(i);
							val.Value = e.Row.get_Value(i);
						}
					}
				}
				CVDependencyList schedule = null;
				// Same sharing rule as RecordCreated. Here the changed attributes are scheduled
				// afresh on every event rather than through the per-operation cache, and the ref
				// schedule is always written back.
				if(e.MapName == "" | !layer.IsDynamic || layer.IsLinked)
				{
					//Update all scenarios
					foreach( ICVScenario scenario in this._Scenarios)
					{
						currentScenario = scenario;
						CVDependencyList tempSchedule = scenario.DelayedSchedule;
						// Only attributes whose field value changed are scheduled. If no field
						// changed, the list passed here is empty.
						schedule = Scheduler.DelayScheduleElements(updatedAttributes, new CVScenarioList(scenario), layer, ref tempSchedule);
						if (bRaiseAttributesUpdate)
						{
							Scheduler.RowUpdate(schedule, newRowChanges, ref tempSchedule);
						}
						else
						{
							Scheduler.RowUpdate(schedule, e.Row);
						}
						scenario.DelayedSchedule = tempSchedule;
					}
				}
				else
				{
					currentScenario = _Scenarios[e.MapName];
					CVDependencyList tempSchedule = currentScenario.DelayedSchedule;
					schedule = Scheduler.DelayScheduleElements(updatedAttributes, new CVScenarioList(currentScenario), layer, ref tempSchedule);
					if (bRaiseAttributesUpdate)
					{
						Scheduler.RowUpdate(schedule, newRowChanges, ref tempSchedule);
					}
					else
					{
						Scheduler.RowUpdate(schedule, e.Row);
					}
					currentScenario.DelayedSchedule = tempSchedule;
				}
			}
			catch(Exception e2)
			{
				string message = "Error in RecordModified in: " + layer.Name;
				MessageBox.Show(Application.FormsManager.AppWindow, message,
					"Analysis Error", MessageBoxButtons.OK, MessageBoxIcon.Error, MessageBoxDefaultButton.Button1,
					e2.Message + Environment.NewLine + e2.StackTrace);
			}
			finally
			{
				CurrentExecutionConditions = originalExecutionConditions;
			}
		}
		private void RecordDeleted(object sender, RecordEventArgs e)
		{
			ICVLayer layer = null;
			ICVScenario currentScenario = null;
			ecv_FormulaExecutionCondition originalExecutionConditions = CurrentExecutionConditions;

			try
			{
				CurrentExecutionConditions = ecv_FormulaExecutionCondition.Automatic;
				undoRedoArgs = null;

				undoRedoArgs = new RecordEventArgs(e.SourceProps, e.MapName, null);
				// Marks the operation as a delete, so StopArcOperation raises
				// AfterAttributeUpdates for the scenarios collected here.
				_bDeleteOp = true;
				if(_lstScenarioFeaturesDeleted == null)
					_lstScenarioFeaturesDeleted = new ArrayList();
				layer = _Layers.GetSourceLayer(e.SourceProps);
				int i = 0;
				string columnName;
				ICVAttribute attribute;
				CVRowChanges rowChanges = null;
				// Row-level changes are tracked only while no scenario has been recorded yet for
				// this operation, which in practice means the first deleted record. Later deletes
				// in the same operation only schedule. StopArcOperation resets the list.
				bool bRaiseAttributesUpdate = ((!ComputationsSuspended) && !this._ignoreRaiseAttributesUpdate && (Application.EditorEvents.SelectionCount <= 1) && _lstScenarioFeaturesDeleted.Count==0);

				if (bRaiseAttributesUpdate)
				{
					rowChanges = new CVRowChanges(e.Row, layer);
				}
				// Deletion is recorded the other way round from creation: the stored value is the
				// original and DBNull is the new value.
				for(i = 0; i < e.Row.Fields.FieldCount; i++)
				{
					columnName = e.Row.Fields.get_Field(i).Name;
					attribute = layer.Attributes.GetByFieldName(columnName);
					if (rowChanges != null)
					{
						CVRowValue val = rowChanges.Add(attribute.Name, layer.Name, attribute.ID);
						val.OriginalValue = e.Row.get_Value(i);
						val.Value = DBNull.Value;
					}
				}
				if(e.MapName == "" | !layer.IsDynamic || layer.IsLinked)
				{
					foreach( ICVScenario scenario in this._Scenarios)
					{
						currentScenario = scenario;
						OperationDelaySchedule(layer, scenario);
						// Each scenario name is collected only once.
						if(!_lstScenarioFeaturesDeleted.Contains(scenario.Name))
							_lstScenarioFeaturesDeleted.Add(scenario.Name);

						CVDependencyList newDeps = currentScenario.DelayedSchedule;
						if (bRaiseAttributesUpdate)
						{
							// Deleted rows pass no schedule, only their recorded changes.
							Scheduler.RowUpdate(null, rowChanges, ref newDeps);
							if (newDeps.Count < currentScenario.DelayedSchedule.Count)
							{
								currentScenario.DelayedSchedule = newDeps;
							}
						}
					}
				}
				else
				{
					currentScenario = _Scenarios[e.MapName];
					OperationDelaySchedule(layer, currentScenario);
					if(!_lstScenarioFeaturesDeleted.Contains(currentScenario.Name))
						_lstScenarioFeaturesDeleted.Add(e.MapName);

					CVDependencyList newDeps = currentScenario.DelayedSchedule;
					if (bRaiseAttributesUpdate)
					{
						Scheduler.RowUpdate(null, rowChanges, ref newDeps);
						if (newDeps.Count < currentScenario.DelayedSchedule.Count)
						{
							currentScenario.DelayedSchedule = newDeps;
						}
					}
				}
				undoRedoArgs.ClearRow();
			}
			catch(Exception e2)
			{
				string message = "Error in RecordDeleted in: " + layer.Name;
				MessageBox.Show(Application.FormsManager.AppWindow, message,
					"Analysis Error", MessageBoxButtons.OK, MessageBoxIcon.Error, MessageBoxDefaultButton.Button1,
					e2.Message + Environment.NewLine + e2.StackTrace);
			}
			finally
			{
				CurrentExecutionConditions = originalExecutionConditions;
			}
		}
		
		// Before and AfterMultipleRecordsCreated events capture edit sessions
		// that route through InsertMultipleRows in CVLayer so that after edits we can
		// handle more than one scenario getting updated.
		private void BeforeMultipleRecordsCreated(object sender, MultipleRecordsEventArgs e)
		{
			// When InsertMultipleRows is creating records we want to delay the updating of
			// attributes until the insertion is done.
			_ignoreRaiseAttributesUpdate = true;
		}

		private void AfterMultipleRecordsCreated(object sender, MultipleRecordsEventArgs e)
		{
			if (_ignoreRaiseAttributesUpdate)
			{
				// in the event that a StopArcEditing hasn't occurred
				// (which would have set this variable to false)
				_ignoreRaiseAttributesUpdate = false;
				// When the map name resolves to no scenario, every scenario is notified instead.
				ICVScenario scenario = this._Scenarios[e.MapName];
				if (scenario != null)
				{
					RaiseAfterAttributeUpdates(scenario);
				}
				else
				{
					foreach(ICVScenario sc in this._Scenarios)
					{
						RaiseAfterAttributeUpdates(sc);
					}
				}
			}
		}

		private void RecordSetDeleted(object sender, MultipleRecordsEventArgs e)
		{
			ICVLayer layer = null;
			ICVScenario currentScenario = null;
			ecv_FormulaExecutionCondition originalExecutionConditions = CurrentExecutionConditions;
			try
			{
				CurrentExecutionConditions = ecv_FormulaExecutionCondition.Automatic;

				// A set deletion records only scheduling and scenario names; no per-row changes
				// are tracked.
				_bDeleteOp = true;
				if (_lstScenarioFeaturesDeleted == null)
					_lstScenarioFeaturesDeleted = new ArrayList();
				layer = _Layers.GetSourceLayer(e.SourceProps);
				if(e.MapName == "" | !layer.IsDynamic || layer.IsLinked)
				{
					foreach( ICVScenario scenario in this._Scenarios)
					{
						currentScenario = scenario;
						OperationDelaySchedule(layer, scenario);
						if(!_lstScenarioFeaturesDeleted.Contains(scenario.Name))
							_lstScenarioFeaturesDeleted.Add(scenario.Name);
					}
				}
				else
				{
					currentScenario = _Scenarios[e.MapName];
					OperationDelaySchedule(layer, currentScenario);
					if(!_lstScenarioFeaturesDeleted.Contains(currentScenario.Name))
						_lstScenarioFeaturesDeleted.Add(e.MapName);
				}
			}
			catch(Exception e2)
			{
				string message = "Error in RecordDeleted in: " + layer.Name;
				MessageBox.Show(Application.FormsManager.AppWindow, message,
					"Analysis Error", MessageBoxButtons.OK, MessageBoxIcon.Error, MessageBoxDefaultButton.Button1,
					e2.Message + Environment.NewLine + e2.StackTrace);
			}
			finally
			{
				CurrentExecutionConditions = originalExecutionConditions;
			}
		}

		private void SuspendAlerts(bool Suspend)
		{
			_bAlertsSuspended = Suspend;
		}
		/// <summary>
		/// Calls BeforeUpdate on every attribute of each dynamic layer. This runs around edits and
		/// operations so each one starts from fresh attribute state.
		/// </summary>
		private void InitUserAttributes()
		{
			foreach(ICVLayer layer in this.Layers)
			{
				if(layer.IsDynamic)
				{
					ICollection attributes = layer.GetDynamicAttributes();
					foreach(ICVAttribute attribute in attributes)
					{
						attribute.BeforeUpdate();
					}
				}
			}
		}

		#endregion

		#region CVAnalysis Members

		#region Properties

		/// <summary>
		/// Gets or sets the ID of the analysis, which is a GUID that uniquely
		/// identifies the analysis.
		/// </summary>
		public Guid ID
		{
			get{return _ID;}
			set
			{
				_ID=value;
				Dirty=true;
			}
		}

		/// <summary>
		/// Gets or sets the path of the analysis.
		/// </summary>
		public string Path
		{
			get{return _Path;}
			set
			{
				_Path=value;
				Dirty=true;
			}
		}

		/// <summary>
		/// Gets or sets the author of the analysis.
		/// </summary>
		public string Author
		{
			get{return Creator;}
			set{Creator = value;}
		}

		/// <summary>
		/// Gets or sets the creator (author) of the analysis.
		/// </summary>
		public string Creator
		{
			get
			{
				// The document's Author property wins when non-empty and overwrites the cached
				// value. If reading it fails, the cached value is returned.
				string docAuthor = "";
				try
				{
					docAuthor = _Document.GetDocumentProperty(ecv_DocumentProperty.Author);
				}
				catch { }
				if (!string.IsNullOrEmpty(docAuthor))
					_Creator = docAuthor;
				return _Creator;
			}
			set
			{
				_Creator=value;
				// Written both to the cache and to the document's Author property. A document
				// error is ignored, but Dirty is still set.
				try
				{
					_Document.SetDocumentProperty(ecv_DocumentProperty.Author, value);
				}
				catch { }
				Dirty=true;
			}
		}

		/// <summary>
		/// Gets or sets the date the analysis was created.
		/// </summary>
		public DateTime DateCreated
		{
			get{return CreateDate;}
			set{CreateDate = value;}
		}

		/// <summary>
		/// Gets or sets the creation date of the analysis.
		/// </summary>
		public DateTime CreateDate
		{
			get{return _CreateDate;}
			set
			{
				_CreateDate = value;
				Dirty = true;
			}
		}

		/// <summary>
		/// Gets or sets the date the analysis was modified.
		/// </summary>
		public DateTime DateModified
		{
			get{return AccessDate;}
			set{AccessDate = value;}
		}

		/// <summary>
		/// Gets or sets the access date of the analysis.
		/// </summary>
		public DateTime AccessDate
		{
			get{return _AccessDate;}
			set
			{
				_AccessDate = value;
				Dirty = true;
			}
		}

		/// <summary>
		/// Specifies whether the analysis uses an Access Geodatabase (true) or uses a File Geodatabase (false). Defaults to true.
		/// </summary>
		public bool UsesAccessGDB 
		{
			get
			{
				return _UsesAccessGDB;
			}
			set 
			{
				_UsesAccessGDB = value;
				Dirty = true;
			}
		}

		/// <summary>
		/// Gets or sets whether or not the analysis should ask to update the Access Geodatabase to a File Geodatabase.
		/// </summary>
		public bool DontAskUpgradeToFGDB 
		{
			get
			{
				return _DontAskUpgradeToFGDB;
			}
			set
			{
				_DontAskUpgradeToFGDB = value;
				Dirty = true;
			}
		}

		/// <summary>
		/// Gets or sets whether or not the analysis should ask to create indices
		/// </summary>
		public bool DontAskCreateIndices 
		{
			get
			{
				return _dontAskCreateIndices;
			}
			set
			{
				_dontAskCreateIndices = value;
				Dirty = true;
			}
		}
		
		/// <summary>
		/// Gets or sets the name of the analysis.
		/// </summary>
		public string Name
		{
			get{return _Name;}
			set
			{
				// Names longer than 50 characters are cut to their first 50. Example: a
				// 64-character name keeps characters 0 to 49.
				if(value.Length>50) value = value.Substring(0, 50);
				_Name=value;
				Dirty=true;
			}
		}

		/// <summary>
		/// Gets or sets the description of the analysis.
		/// </summary>
		public string Description
		{
			get
			{
				// Same rule as Creator, using the document's Description property.
				string docDesc = "";
				try
				{
					docDesc = _Document.GetDocumentProperty(ecv_DocumentProperty.Description);
				}
				catch { }
				if (!string.IsNullOrEmpty(docDesc))
					_Description = docDesc;
				return _Description;
			}
			set
			{
				_Description=value;
				try
				{
					_Document.SetDocumentProperty(ecv_DocumentProperty.Description, value);
				}
				catch { }
				Dirty=true;
			}
		}

		/// <summary>
		/// Gets the owner of this object.
		/// </summary>
		public ICVAnalysis Analysis
		{
			get{return AnalysisComp_Analysis;}
			set{AnalysisComp_Analysis = value;}
		}

		/// <summary>
		/// Provides the owning analysis of an analysis -- itself
		/// </summary>
		public ICVAnalysis AnalysisComp_Analysis
		{
			get{return this;}
			// An analysis is always its own owner, so this setter, and the Analysis setter that
			// forwards to it, throw NotSupportedException.
			set{throw new NotSupportedException();}
		}

		/// <summary>
		/// Specifies the Analysis component type
		/// </summary>
		public ecv_ComponentType ComponentType{get{return ecv_ComponentType.Analysis;}}

		/// <summary>
		/// Provides a collection of components dependent on this analysis -- none
		/// </summary>
		public CVDependencyList Dependents
		{
			get
			{
				// A new empty list on each call; adding to it changes nothing.
				return new CVDependencyList();
			}
		}

		/// <summary>
		/// Provides a collection of components precedent to this analysis -- none
		/// </summary>
		public CVDependencyList Precedents
		{
			get
			{
				return new CVDependencyList();
			}
		}

		/// <summary>
		/// Provides a displayable path/name of the analysis.
		/// </summary>
		public string FullName{get{return "Analysis:" + Name;}}

		/// <summary>
		/// Gets the application object.
		/// </summary>
		public ICVApplication Application
		{
			get
			{
				return _App;
			}
		}

		/// <summary>
		/// Provides access to the analysis alert collection.
		/// </summary>
		public ICVAlertCollection Alerts{[DebuggerStepThrough]get{return _Alerts;}}

		/// <summary>
		/// Specifies whether the alerts should be suspended.  A componentChanged event
		/// will not cause alert updates if set to true.
		/// </summary>
		public bool AlertsSuspended{[DebuggerStepThrough]get{return _bAlertsSuspended;}[DebuggerStepThrough]set{SuspendAlerts(value);}}

		/// <summary>
		/// Provides access to the chart collection.
		/// </summary>
		public ICVChartCollection Charts{[DebuggerStepThrough]get{return _Charts;}}
		/// <summary>
		/// Specifies whether all scenarios should be updated after the change.  If true
		/// all scenarios will not be updated automatically.
		/// </summary>
		public bool ComputationsSuspended{[DebuggerStepThrough]get{return _bComputationsSuspended;}[DebuggerStepThrough]set{_bComputationsSuspended = value;}}
		/// <summary>
		/// Specifies whether an analysis needs to be saved.
		/// </summary>
		public bool Dirty{[DebuggerStepThrough]get{return _bDirty;}[DebuggerStepThrough]set{_bDirty = value;}}
		/// <summary>
		/// Specifies whether an analysis is in the process of saving.
		/// </summary>
		public bool Saving{[DebuggerStepThrough]get{return _bSaving;}}
		/// <summary>
		/// Provides access to the analysis datasets collection.
		/// </summary>
		public ICVDatasetCollection Datasets
		{
			get
			{
				// A new helper over the layer sources on every access.
				return new CVDatasetHelper(_Layers.LayerSources);
			}
		}
		/// <summary>
		/// Provides access to the analysis indicators collection.
		/// </summary>
		public ICVIndicatorCollection Indicators{[DebuggerStepThrough]get{return _Elements.Indicators;}}
		/// <summary>
		/// Provides access to the analysis indicators collection.
		/// </summary>
		public ICVIndicator360Collection Indicators360{[DebuggerStepThrough]get{return _Elements.Indicators360;}}
		/// <summary>
		/// Provides access to the analysis attributes collection.
		/// </summary>
		public ICVAttributeCollection Attributes{[DebuggerStepThrough]get{return new CVAttributesHelper(this);}}
		/// <summary>
		/// Provides access to the analysis assumption collection.
		/// </summary>
		public ICVAssumptionCollection Assumptions{[DebuggerStepThrough]get{return _Elements.Assumptions;}}
		/// <summary>
		/// Provides access to the analysis layers collection.
		/// </summary>
		public ICVLayerCollection Layers{[DebuggerStepThrough]get{return _Layers;}}
		/// <summary>
		/// Provides access to the analysis scenarios collection.
		/// </summary>
		public ICVScenarioCollection Scenarios{[DebuggerStepThrough]get{return _Scenarios;}}
		/// <summary>
		/// Provides access to the analysis views collection.
		/// </summary>
		public ICVViewStateCollection ViewStates{[DebuggerStepThrough]get{return _ViewStates;}}
		/// <summary>
		/// Provides access to the analysis categories collection.
		/// </summary>
		public ICVCategoryCollection Categories{[DebuggerStepThrough]get{return _Categories;}}
		/// <summary>
		/// Provides access to the analysis links collection.
		/// </summary>
		public ICVLinker Links{[DebuggerStepThrough]get{return _Links;}}
		/// <summary>
		/// Provides access to the analysis reports collection.  Reports are no longer supported,
		/// however the collection is still maintained for backwards compatibility.
		/// </summary>
		public ICVReportCollection Reports{[DebuggerStepThrough]get{return _Reports;}}
		/// <summary>
		/// Provides access to the analysis scheduler.
		/// </summary>
		public ICVScheduler Scheduler{[DebuggerStepThrough]get{return _Scheduler;}}

		/// <summary>
		/// Provides access to the Tool Manager.
		/// </summary>
		public ICVToolManager Tools { [DebuggerStepThrough]get { return _Tools; } }

		/// <summary>
		/// Provides access to the Analysis external tables.
		/// </summary>
		public ICVExternalTableCollection ExternalTables { get { return _ExternalTables; } }

		/// <summary>
		/// Specifies the document events the analysis should capture and process.
		/// </summary>
		public ecv_DocumentEvents ActiveDocumentEvents
		{
			[DebuggerStepThrough]
			get{return _ActiveEvents;}
			[DebuggerStepThrough]
			set{_ActiveEvents = value;}
		}
		/// <summary>
		/// Specifies the edit events the analysis should capture and process.
		/// </summary>
		public ecv_EditEvents ActiveEditEvents
		{
			[DebuggerStepThrough]
			get
			{
				// Without an editor, reads return None and writes are dropped.
				if(_Editor == null) return ecv_EditEvents.None;
				return _Editor.EditEvents;
			}
			[DebuggerStepThrough]
			set
			{
				if(_Editor != null) _Editor.EditEvents = value;
			}
		}
		#endregion

		/// <summary>
		/// Returns the specified component
		/// </summary>
		/// <param name="ID">Component ID</param>
		/// <returns></returns>
		public ICVAnalysisComponent FindComponent(Guid ID)
		{
			return FindComponent(ID, ecv_ComponentType.All);
		}
		/// <summary>
		/// Returns the specified component by searching a specific component type.
		/// </summary>
		/// <param name="ID">Component ID</param>
		/// <param name="ComponentType">Component type.</param>
		/// <returns></returns>
		public ICVAnalysisComponent FindComponent(Guid ID, ecv_ComponentType ComponentType)
		{
			// Attributes, assumptions and indicators share the element lookup. Unknown types fall
			// through to null.
			switch(ComponentType)
			{
				case ecv_ComponentType.Attribute:
				case ecv_ComponentType.Assumption:
				case ecv_ComponentType.Indicator:
					return _Elements.GetElement(ID, ComponentType);
				case ecv_ComponentType.Alert:
					return _Alerts[ID];
				case ecv_ComponentType.Analysis:
					return this;
				case ecv_ComponentType.Category:
					return _Categories[ID];
				case ecv_ComponentType.Chart:
					return _Charts[ID];
				case ecv_ComponentType.Dataset:
					return Datasets.FindDataset(ID);
				case ecv_ComponentType.Layer:
					return _Layers[ID];
				case ecv_ComponentType.Report:
					return _Reports[ID];
				case ecv_ComponentType.Scenario:
					return _Scenarios[ID];
				case ecv_ComponentType.ViewState:
					return _ViewStates[ID];
				case ecv_ComponentType.All:
					ICVAnalysisComponent returnVal = null;

					// Search order for All: elements, alerts, categories, charts, datasets,
					// layers, reports, scenarios, view states. The first non-null match wins. Each
					// lookup must return null rather than throw for an ID it lacks, or the later
					// collections are never reached.
					returnVal = _Elements.GetElement(ID, ComponentType);
					if (returnVal != null) return returnVal;

					returnVal = _Alerts[ID];
					if (returnVal != null) return returnVal;

					returnVal = _Categories[ID];
					if (returnVal != null) return returnVal;

					returnVal = _Charts[ID];
					if (returnVal != null) return returnVal;

					returnVal = Datasets.FindDataset(ID);
					if (returnVal != null) return returnVal;

					returnVal = _Layers[ID];
					if (returnVal != null) return returnVal;

					returnVal = _Reports[ID];
					if (returnVal != null) return returnVal;

					returnVal = _Scenarios[ID];
					if (returnVal != null) return returnVal;

					returnVal = _ViewStates[ID];
					if (returnVal != null) return returnVal;
					break;
			}
			return null;
		}

		/// <summary>
		/// Returns the specified component
		/// </summary>
		/// <param name="name">Component name</param>
		/// <param name="ComponentType">Component type.</param>
		/// <returns></returns>
		public ICVAnalysisComponent FindComponentByName(string name, ecv_ComponentType ComponentType)
		{
			switch(ComponentType)
			{
				case ecv_ComponentType.Assumption:
					return Assumptions[name];
				case ecv_ComponentType.Indicator:
					return Indicators[name];
				case ecv_ComponentType.Attribute:
					//should not use search by name for attributes since their name is ambiguous
					return null;
				case ecv_ComponentType.Alert:
					return _Alerts[name];
				case ecv_ComponentType.Analysis:
					return this;
				case ecv_ComponentType.Category:
					return _Categories[name];
				case ecv_ComponentType.Chart:
					return _Charts[name];
				case ecv_ComponentType.Dataset:
					return Datasets.FindDataset(name);
				case ecv_ComponentType.Report:
					return _Reports[name];
				case ecv_ComponentType.Scenario:
					return _Scenarios[name];
				case ecv_ComponentType.Layer:
					return _Layers[name];
				case ecv_ComponentType.ViewState:
					return _ViewStates[name];
				case ecv_ComponentType.All:
					ICVAnalysisComponent returnVal = null;

					// Searching by name under All does not look at assumptions or indicators. The
					// first-match rule is the same as in FindComponent.
					returnVal = _Alerts[name];
					if (returnVal != null) return returnVal;

					returnVal = _Categories[name];
					if (returnVal != null) return returnVal;

					returnVal = _Charts[name];
					if (returnVal != null) return returnVal;

					returnVal = Datasets.FindDataset(name);
					if (returnVal != null) return returnVal;

					returnVal = _Layers[name];
					if (returnVal != null) return returnVal;

					returnVal = _Reports[name];
					if (returnVal != null) return returnVal;

					returnVal = _Scenarios[name];
					if (returnVal != null) return returnVal;

					returnVal = _ViewStates[name];
					if (returnVal != null) return returnVal;
					break;
			}
			return null;
		}

		/// <summary>
		/// Returns a collection of elements in the analysis.
		/// </summary>
		/// <returns></returns>
		public ICollection GetAllElements()
		{
			return _Elements.GetElements(ecv_ComponentType.All);
		}

		/// <summary>
		/// Gets the units collection.
		/// </summary>
		public ICVUnitCollection Units{[DebuggerStepThrough]get{return CVUnits.Instance;}}

		/// <summary>
		/// Gets a formula manager interface.
		/// </summary>
		public ICVFormulaEngine FormulaEngine{[DebuggerStepThrough]get{return this;}}

		/// <summary>
		/// Calculates whether performance can be improved (by creating indices,
		/// for instance) when updating indicators.  Calling this function is
		/// very often costly.
		/// </summary>
		public bool CanImproveUpdatePerformance
		{
			get
			{
				// Scans every attribute, then every indicator, stopping at the first with fields
				// to index. The result is not cached.
				return CalculateIfHasAttributeToIndex();
			}
		}
		/// <summary>
		/// Imports a coma, tab or XML delimited assumption file to the current scenario.
		/// </summary>
		/// <param name="FileName"></param>
		public void ImportAssumptions(string FileName)
		{
			// The importer is disposed whether or not the import succeeds.
			AssumptionImporter import = new AssumptionImporter(this);
			try
			{
				import.Import(FileName);
			}
			catch(Exception wrappedE)
			{
				throw wrappedE;
			}
			finally
			{
				import.Dispose();
			}
			}
		/// <summary>
		/// Makes the layer dynamic allowing formula for its attributes and allowing edits for all scenarios
		/// to be stored as rows in the attribute.
		/// </summary>
		/// <param name="Layer"></param>
		/// <returns></returns>
		public bool MakeLayerDynamic(ICVLayer Layer)
		{
			return MakeLayerDynamic(Layer, false);
		}
		/// <summary>
		/// Makes the layer dynamic allowing formula for its attributes and allowing edits for all scenarios
		/// to be stored as rows in the attribute.
		/// </summary>
		/// <param name="Layer">Layer to convert</param>
		/// <param name="Silent">Specifies whether to show a dialog</param>
		/// <returns></returns>
		public bool MakeLayerDynamic(ICVLayer Layer, bool Silent)
		{
			return MakeLayerDynamic(Layer, Silent, false);
		}
		/// <summary>
		/// Makes the layer dynamic allowing formula for its attributes and allowing edits for all scenarios
		/// to be stored as rows in the attribute.
		/// </summary>
		/// <param name="Layer">Layer to convert</param>
		/// <param name="Silent">Specifies whether to show a dialog</param>
		/// <param name="linkScenarios">Specifies whether or not to link scenarios</param>
		/// <returns></returns>
		public bool MakeLayerDynamic(ICVLayer Layer, bool Silent, bool linkScenarios)
		{
			NameValidationErrors OutErrorInfo = null;
			bool RetVal = false;
			bool CopyToGDB = false;
			IDataLayer dataLayer = null;

			// CopyToGDB ends up true in every case except a remote-database source where the user
			// chooses otherwise in the dialog.
			CopyToGDB = true;

			// if needed, conform base to be sure to have complete source structure for new tables
			if (ActiveMapName != Scenarios.BaseScenario.Name && ActiveMapIsScenario)
			{
				if (Layer.GeometryType == ecv_GeometryType.Null)
					ArcHelper.ConformTables(this, Scenarios.BaseScenario.Map, Scenarios[ActiveMapName].Map);
				else {
					List<int> layersToZoomTo = new List<int>();
					// change source for this layer in the base only
					layersToZoomTo.Add(ArcHelper.GetLayerId((ILayer)Layer.GetArcLayer(ActiveMapName)));
					ArcHelper.ConformLayers(this, (IMap)Scenarios[ActiveMapName].Map, layersToZoomTo, (IMap)Scenarios.BaseScenario.Map);
				}
			}

			// The base scenario's layer is always the one converted.
			dataLayer = (IDataLayer)Layer.GetArcLayer(Scenarios.BaseScenario.Name);

			if (((IDataset)dataLayer).Workspace.Type == esriWorkspaceType.esriRemoteDatabaseWorkspace)
			{
				if (Silent == true)
				{
					CopyToGDB = true;
				}
				else
				{
					MakeDynamicDialog transformDlg = new MakeDynamicDialog(Layer.Name);

					if (transformDlg.ShowDialog() == DialogResult.OK)
					{
						CopyToGDB = transformDlg.CopyToGDB;
					}
					else
					{
						// Cancelling returns false with the layer unchanged, though any conforming
						// above has already run.
						return false;
					}
				}
			}

			RetVal = false;
			// link the scenarios or just the active one
			ICollection scenariosList;
			// Scenario choice: an external table uses its own scenario, or else the active map's.
			// Linking uses only the active map's scenario. Otherwise every scenario is used.
			ICVExternalTable table = _ExternalTables.GetTable(Layer);
			if (table != null)
			{
				scenariosList = new ArrayList();
				if (table.Scenario != null)
				{
					((ArrayList)scenariosList).Add(table.Scenario);
				}
				else
				{
					((ArrayList)scenariosList).Add(_Scenarios[_Document.ActiveMap.Name]);
				}
			}
			else if (linkScenarios)
			{
				scenariosList = new ArrayList();
				((ArrayList)scenariosList).Add(_Scenarios[_Document.ActiveMap.Name]);
			}
			else
			{
				scenariosList = _Scenarios;
			}

			if (CopyToGDB)
			{
                RetVal = ArcHelper.TransferLayer(this, dataLayer, ref OutErrorInfo, scenariosList, Silent);
			}
			else
			{
				AnalysisWorkspace tgtWksp = new AnalysisWorkspace(this);
				// Without copying, the dataset is made dynamic in place. The active layer is
				// filtered to its scenario unless linking, and each other scenario's datasets are
				// conformed to the active one.
				if (tgtWksp.MakeDynamicDataset(dataLayer as ITable, scenariosList))
				{
					ICVScenario activeScenario = null;
					activeScenario = ArcHelper.FindScenario(this, dataLayer);

					if (!linkScenarios)
						ArcHelper.SetDefinitionExpression(dataLayer as ITableDefinition, activeScenario.Name);

					foreach(ICVScenario s in this.Scenarios)
					{
						if (s != activeScenario)
							ArcHelper.ConformDatasets(this, s.Map, activeScenario.Map, true);
					}

					RetVal = true;
				}
			}
			// The steps below run only after a successful conversion.
			if (RetVal)
			{
				Layer.IsDynamic = true;
				Layer.SetIsLinked(linkScenarios, _Document.ActiveMap.Name);
				Layers.UpdateFormulasForLinkedLayer(Layer, linkScenarios);
				
				if(linkScenarios)
				{
					// A linked layer gets no scenario filter in any map, so every scenario's
					// definition expression is removed.
					foreach(ICVScenario s in this.Scenarios)
						ArcHelper.RemoveDefinitionExpression((IDataLayer) Layer.GetArcLayer(s.Name));
				}

				// An external table with no scenario is tied to the active map's scenario once an
				// unlinked layer is made dynamic.
				if (table != null && table.Scenario == null && !Layer.IsLinked)
				{
					table.Scenario = _Scenarios[_Document.ActiveMap.Name];
				}

				if (OutErrorInfo != null && OutErrorInfo.ErrorCount > 0)
				{
					if (Silent == false)
					{
						string errors = OutErrorInfo.ErrorReport;
						string msg = "Some of the attribute names are illegal in the geodatabase workspace." 
							+ Environment.NewLine + "These names have been modified.";
						CVError.ShowError(Application.FormsManager.AppWindow, msg, "Attribute Modifications:"
							+ Environment.NewLine + Environment.NewLine + errors, MessageBoxIcon.Information);
					}

					ICVAttribute attrib = null;
					// Fields renamed to legal geodatabase names are repointed on their attributes.
					// Each field's alias is set to the attribute's name.
					for (int i = 0; i < OutErrorInfo.ErrorCount; i++)
					{
						attrib = Layer.Attributes.GetByFieldName(OutErrorInfo.GetInvalidName(i));
						attrib.FieldName = OutErrorInfo.GetValidName(i);
						ArcHelper.ChangeFieldAlias(dataLayer, attrib.FieldName, attrib.Name);
					}
				}

				// Fields are aligned against the base scenario last, after any renames.
				Layer.AlignFields(Scenarios.BaseScenario.Name);
			}
			return RetVal;
		}

		public bool MakeAnalysisWkspLayerDynamic(ICVLayer Layer)
		{
			bool RetVal = ArcHelper.TransferLayer(this, (IDataLayer)Layer.GetArcLayer(Scenarios.BaseScenario.Name));
			if (RetVal)
			{
				Layer.IsDynamic = true;
                // Listeners hear about the change before the fields are aligned.
                this.RaiseComponentChanged(new ComponentEventArgs(Layer));
				Layer.AlignFields(Scenarios.BaseScenario.Name);
			}

			return RetVal;
		}
		/// <summary>
		/// Returns a clean name (replaces space with _ and removes all other special characters).
		/// </summary>
		/// <param name="Name">The name to clean.</param>
		/// <returns></returns>
		public string GetCleanName(string Name)
		{
			return CVElements.GetCleanName(Name);
		}
		/// <summary>
		/// Specifies the settings to override with user choices.
		/// </summary>
		public ecv_FormulaExecutionCondition CurrentExecutionConditions
		{
			[DebuggerStepThrough]
			get
			{
				return _FormulaConditions;
			}
			[DebuggerStepThrough]
			set
			{
				_FormulaConditions = value;
			}
		}

		/// <summary>
		/// Specifies the settings to override when there is an error doing updates.
		/// </summary>
		public ecv_FormulaErrorStatus FormulaErrorStatus
		{
			[DebuggerStepThrough]
			get
			{
				return _FormulaErrorStatus;
			}
			[DebuggerStepThrough]
			set
			{
				_FormulaErrorStatus = value;
			}
		}

		/// <summary>
		/// The ArcObjects document the analysis is attached to.
		/// </summary>
		public ICVDocument Document  
		{
			[DebuggerStepThrough]
			get
			{
				return _Document;
			}
		}

		/// <summary>
		/// Returns the scenario name of the active map in the Document.
		/// </summary>
		public string ActiveMapName
		{
			get
			{
				// With no live document, the stored name is used. Only an empty stored name falls
				// back to the base scenario, and "" is returned when there is no base.
				if (_Document == null || _Document.Document == null)
				{
					if (_sActiveMapName == "")
					{
						if(Scenarios.BaseScenario == null) return "";
						return Scenarios.BaseScenario.Name;
					}
					else
					{
						return _sActiveMapName;
					}
				}
				else
				{
					// With a live document, the document's active map always wins and the stored
					// name is ignored.
					return _Document.ActiveMap.Name;
				}
			}
			set
			{
				// Setting updates only the stored name and raises ActiveMapChanged, even when the
				// name is unchanged. It does not switch the document's map.
				string oldName = _sActiveMapName;
				_sActiveMapName = value;
				RaiseActiveMapChanged(_sActiveMapName, oldName);
			}
		}
		/// <summary>
		/// Returns a boolean value specifying whether the active map is actually a scenario.
		/// This can be false during the loading process of the analysis.
		/// </summary>
		public bool ActiveMapIsScenario
		{
			get
			{
				return _Scenarios.Contains(this.ActiveMapName);
			}
		}
		/// <summary>
		/// Specifies the Analysis version currently loaded.
		/// </summary>
		public System.Version Version
		{
			[DebuggerStepThrough]
			get
			{
				return _Version;
			}
			[DebuggerStepThrough]
			set
			{
				_Version = value;
			}
		}
		/// <summary>
		/// Calls the timer tick event on the document and refreshes external tables
		/// whose source files have changed.
		/// </summary>
		public void Tick()
		{
			Document.Tick();
			foreach (ICVExternalTable table in _ExternalTables)
			{
				if (table.SourceFileHasChanged())
				{
					table.UpdateFromSource();
				}
			}
		}
		/// <summary>
		/// Returns the a dictionary of Extended properties for a specific category.  This
		/// allows others to store and retrieve their own externded properties.
		/// </summary>
		/// <param name="PropertyCategory"></param>
		/// <returns></returns>
		public IDictionary GetExtendedProperties(string PropertyCategory)
		{
			// A missing category yields a new empty Hashtable that is not stored. Changes to it
			// are lost unless passed to SetExtendedProperties.
			if (_ExtProps[PropertyCategory] == null)
				return new Hashtable();
			else
				return ((IDictionary)(_ExtProps[PropertyCategory]));
		}
		/// <summary>
		/// Sets an extended property dictionary to be used for storing information.
		/// </summary>
		/// <param name="PropertyCategory"></param>
		/// <param name="Value"></param>
		public void SetExtendedProperties(string PropertyCategory, IDictionary Value)
		{
			// Replaces the whole dictionary for the category; the caller's instance itself is
			// stored.
			_ExtProps[PropertyCategory] = Value;
		}
		/// <summary>
		/// Returns the current list of extended property categories.
		/// </summary>
		public ICollection ExtendedPropertyCategories
		{
			get
			{
				// A live view of the keys of the synchronized table.
				return _ExtProps.Keys;
			}
		}

		/// <summary>
		/// Gets the analysis's event log.
		/// </summary>
		public ICVAnalysisEventLog EventLog
		{
			get
			{
				return _eventLog;
			}
		}
	
		/// <summary>
		/// Logs an event (e.g. AnalysisState event) in the event database.
		/// </summary>
		/// <param name="message"></param>
		public void LogEvent(string message)
		{
			// Logging needs the event log, which exists only after loading or after construction
			// with collections.
			_eventLog.Log(message, ecv_EventType.AnalysisState);
		}
		/// <summary>
		/// Logs a descriptive message related to component updates in the event database.
		/// Use LogEvent to log other general purpose events. 
		/// </summary>
		/// <param name="message"></param>
		public void LogUpdateEvent(string message)
		{
			_eventLog.Log(message, ecv_EventType.ComponentUpdated);
		}
		
		/// <summary>
		/// Logs an error event in the event database.
		/// </summary>
		/// <param name="message"></param>
		public void LogError(string message)
		{
			_eventLog.LogError(message);
		}
		
		/// <summary>
		/// Logs a decision tool start event in the analysis event log.
		/// </summary>
		/// <param name="toolName">The decision tool class name</param>
		public void DecisionToolStart(string toolName)
		{
			_eventLog.LogDecisionToolStart(toolName);
		}

		/// <summary>
		/// Logs a decision tool finish event in the analysis event log.
		/// </summary>
		/// <param name="toolName">The decision tool class name</param>
		/// <param name="runComplete">Boolean value identifying if the decision tool succesfully completed</param>
		public void DecisionToolFinish(string toolName, bool runComplete)
		{
			_eventLog.LogDecisionToolFinish(toolName, runComplete);
		}

		/// <summary>
		/// Updates the analysis with any recent changes. Useful for scheduled updates.
		/// </summary>
		public void UpdateAnalysis()
		{
			UpdateAnalysis(false);
		}

		/// <summary>
		/// Updates the analysis with any recent changes. Useful for scheduled updates.
		/// </summary>
		/// <param name="ForceUpdate">Specifies whether the update should happen even if they are currently suspended.</param>
		public void UpdateAnalysis(bool ForceUpdate)
		{
			ICVAnalysisComponentCollection updatedComponents = new CVAnalysisComponentsCollection();
			foreach ( ICVScenario scenario in this._Scenarios)
			{
				// Each scenario's list is taken before UpdateAnalysis(scenario, ...) clears the
				// schedule it reads. That way the single UpdatesComplete below lists every
				// scenario's pending components.
				var currComponents = new CVAnalysisComponentsCollection(scenario.DelayedSchedule.GetComponentList(), true);
				updatedComponents.AddRange(currComponents);
				UpdateAnalysis(scenario, ForceUpdate);
			}
			RaiseUpdatesComplete(updatedComponents);
		}

		/// <summary>
		/// Updates the current scenario or a specified scenario.
		/// </summary>
		/// <param name="Scenario">The scenario to update</param>
		public void UpdateAnalysis(ICVScenario Scenario)
		{
			ICVAnalysisComponentCollection	updatedComponents = new CVAnalysisComponentsCollection(Scenario.DelayedSchedule.GetComponentList(), true);
			UpdateAnalysis(Scenario, false);
			RaiseUpdatesComplete(updatedComponents);
		}
		/// <summary>
		/// Updates the current scenario or a specified scenario.
		/// </summary>
		/// <param name="Scenario">The scenario to update</param>
		/// <param name="ForceUpdate">Specifies whether the update should be done even if
		/// the computations are currently suspended.</param>
		public void UpdateAnalysis(ICVScenario Scenario, bool ForceUpdate)
		{
			// Suspension blocks the update unless it is forced. An empty schedule is a no-op.
			if(ForceUpdate || !ComputationsSuspended)
			{
				CVDependencyList schedule = Scenario.DelayedSchedule;
				if(schedule.Count > 0)
				{
					Scheduler.Update(schedule);
					// Cleared after Update so the same pending work does not run twice.
					schedule.Clear();
				}
			}
		}
		/// <summary>
		/// Forces full updates of indicators and attributes for all scenarios.
		/// </summary>
		public void ForceFullUpdate()
		{
			_FormulaErrorStatus = ecv_FormulaErrorStatus.Ignore;
			ICVAnalysisComponentCollection updatedComponents = new CVAnalysisComponentsCollection();
			ICVAnalysisComponentCollection currComponents = null;
			foreach(ICVScenario scenario in this._Scenarios)
			{
				// The event lists each scenario's pending delayed components, captured before the
				// full update.
				currComponents = new CVAnalysisComponentsCollection(scenario.DelayedSchedule.GetComponentList(), true);
				updatedComponents.AddRange(currComponents);
				MyForceFullUpdate(scenario);
			}
			RaiseUpdatesComplete(updatedComponents);
		}
		/// <summary>
		/// Forces full updates of indicators and attributes for a specific scenario.
		/// </summary>
		/// <param name="Scenario">The scenario to update.</param>
		public void ForceFullUpdate(ICVScenario Scenario)
		{
			_FormulaErrorStatus = ecv_FormulaErrorStatus.Ignore;
			ICVAnalysisComponentCollection	updatedComponents = new CVAnalysisComponentsCollection(Scenario.DelayedSchedule.GetComponentList(), true);
			MyForceFullUpdate(Scenario);
			RaiseUpdatesComplete(updatedComponents);
		}
		private void MyForceFullUpdate(ICVScenario Scenario)
		{
			ArrayList elements = new ArrayList();
			CVDependencyList schedule = null;
			// The full update runs under Forced. Afterwards the conditions are set to None, not
			// back to their earlier value.
			CurrentExecutionConditions = ecv_FormulaExecutionCondition.Forced;
			foreach(ICVLayer layer in this.Layers)
			{
				if(layer.IsDynamic)
				{
					// Dynamic attributes of dynamic layers are scheduled, plus every indicator.
					elements.AddRange(layer.GetDynamicAttributes());
				}
			}
			elements.AddRange(this.Indicators);
			schedule = Scheduler.ScheduleElements(elements, new CVScenarioList(Scenario));

			// Attributes with HasUserFormula are removed from the forced schedule, so a full
			// update leaves them alone. Removal happens in a second pass so the schedule is not
			// changed while it is being enumerated.
			ArrayList removedDependencies = new ArrayList();
			foreach(CVDependency someDep in schedule)
			{
				if (someDep.Component.ComponentType == ecv_ComponentType.Attribute && ((ICVAttribute)someDep.Component).HasUserFormula)
				{
					removedDependencies.Add(someDep);
				}
			}
			foreach (CVDependency removedDependency in removedDependencies)
			{
				schedule.Remove(removedDependency);
			}

			ICVAnalysisComponentCollection	updatedComponents = new CVAnalysisComponentsCollection(schedule.GetComponentList(), true);
			Scheduler.Update(schedule);
			CurrentExecutionConditions = ecv_FormulaExecutionCondition.None;
		}
		/// <summary>
		/// Forces a full update on all attributes and indicators in all scenarios.
		/// </summary>
		/// <param name="Layer"></param>
		public void ForceFullUpdate(ICVLayer Layer)
		{
			_FormulaErrorStatus = ecv_FormulaErrorStatus.Ignore;
			MyForceFullUpdate(Layer);
		}
		private void MyForceFullUpdate(ICVLayer Layer)
		{
			foreach(ICVScenario scenario in this._Scenarios)
			{
				MyForceFullUpdate(Layer, scenario);
			}
		}
		/// <summary>
		/// Forces a full update on all attributes and indicators for a particular scenario.
		/// </summary>
		/// <param name="Layer">Layer to update.</param>
		/// <param name="Scenario">Scenario to update.</param>
		public void ForceFullUpdate(ICVLayer Layer, ICVScenario Scenario)
		{
			_FormulaErrorStatus = ecv_FormulaErrorStatus.Ignore;
			MyForceFullUpdate(Layer, Scenario);
		}
		private void MyForceFullUpdate(ICVLayer Layer, ICVScenario Scenario)
		{
			ArrayList elements = new ArrayList();
			CVDependencyList schedule = null;
			CurrentExecutionConditions = ecv_FormulaExecutionCondition.Forced;
			// Every attribute of the layer is scheduled here, dynamic or not. User-formula
			// attributes are then removed, as in the scenario-wide overload.
			elements.AddRange(Layer.Attributes);
			schedule = Scheduler.ScheduleElements(elements, new CVScenarioList(Scenario));

			ArrayList removedDependencies = new ArrayList();
			foreach(CVDependency someDep in schedule)
			{
				if (someDep.Component.ComponentType == ecv_ComponentType.Attribute && ((ICVAttribute)someDep.Component).HasUserFormula)
				{
					removedDependencies.Add(someDep);
				}
			}
			foreach (CVDependency removedDependency in removedDependencies)
			{
				schedule.Remove(removedDependency);
			}

			ICVAnalysisComponentCollection	updatedComponents = new CVAnalysisComponentsCollection(schedule.GetComponentList(), true);
			Scheduler.Update(schedule);
			CurrentExecutionConditions = ecv_FormulaExecutionCondition.None;
			// Raised per scenario, so ForceFullUpdate(layer) raises UpdatesComplete once for each
			// scenario.
			RaiseUpdatesComplete(updatedComponents);
		}
		/// <summary>
		/// Updates a particular element in the analysis or only within the specified scenarios.
		/// </summary>
		/// <param name="elements">The elements to update.</param>
		/// <param name="analysisExecuteConditions">The analysis conditions to act under.</param>
		/// <param name="forceUpdates">Specifies whether the updates should be done while they are suspended.</param>
		public void UpdateElements(ICollection elements, ecv_FormulaExecutionCondition analysisExecuteConditions, bool forceUpdates)
		{
			UpdateElements(elements, analysisExecuteConditions, this._Scenarios, forceUpdates);
		}

		/// <summary>
		/// Updates a particular element in the analysis or only within the specified scenarios.
		/// </summary>
		/// <param name="elements">The elements to update.</param>
		/// <param name="analysisExecuteConditions">The analysis conditions to act under.</param>
		/// <param name="scenarios">The scenarios to update the elements for.</param>
		/// <param name="forceUpdates">Specifies whether the updates should be done while they are suspended.</param>
		public void UpdateElements(ICollection elements, ecv_FormulaExecutionCondition analysisExecuteConditions, ICollection scenarios, bool forceUpdates)
		{
			// The given conditions apply only for this call; the earlier value is put back at the
			// end.
			ecv_FormulaExecutionCondition originalExecutionConditions = _FormulaConditions;
			_FormulaConditions = analysisExecuteConditions;
			ICVAttribute attribute;
			ICVAnalysisComponentCollection updatedComponents = new CVAnalysisComponentsCollection();
			ICVAnalysisComponentCollection currComponents;
			bool isFirst = true;
			foreach(ICVScenario scenario in scenarios)
			{
				CVDependencyList schedule = scenario.DelayedSchedule;
				// Elements are added to each scenario's pending schedule, and that scenario is
				// updated right away, subject to forceUpdates.
				Scheduler.DelayScheduleElements(elements, new CVScenarioList(scenario), null, ref schedule);
				// Linked-layer attributes stay only in the first scenario's schedule. Every later
				// scenario drops them, including any that were already pending there.
				if (!isFirst)
				{
					// filter out the attributes of linked layers
					foreach (ICVAnalysisComponent component in schedule.GetComponentList())
					{
						attribute = component as ICVAttribute;
						if (attribute != null && attribute.Layer.IsLinked)
						{
							schedule.RemoveComponent(component, new CVScenarioList(scenario));
						}
					}
				}
				else
				{
					isFirst = false;
				}

				currComponents = new CVAnalysisComponentsCollection(schedule.GetComponentList(), true);
				updatedComponents.AddRange(currComponents);
				scenario.DelayedSchedule = schedule;
				UpdateAnalysis(scenario, forceUpdates);
			}
			RaiseUpdatesComplete(updatedComponents);
			_FormulaConditions = originalExecutionConditions;
		}

		/// <summary>
		/// This performs an automatic update for the specified component in all or a specific scenario.
		/// </summary>
		/// <param name="source">The component to update.</param>
		/// <param name="scenario">The scenario to update.</param>
		public void AutomaticUpdate(ICVAnalysisComponent source, ICVScenario scenario)
		{
			// Elements are updated on their own and layers through all their attributes. Any other
			// component is ignored.
			if(source is ICVElement)
				AutomaticUpdate((new object[]{source}), scenario);
			else if(source is ICVLayer)
				AutomaticUpdate(((ICVLayer)source).Attributes, scenario);
		}

		/// <summary>
		/// Performs an automatic update for the specified components in all or a specific scenario.
		/// </summary>
		/// <param name="elements">The components to update.</param>
		/// <param name="scenario">The scenario to update.</param>
		public void AutomaticUpdate(ICollection elements, ICVScenario scenario)
		{
			CVDependencyList schedule = null;
			// While computations are suspended this does nothing at all; the elements are not
			// queued for later.
			if(!ComputationsSuspended)
			{
				_FormulaConditions = ecv_FormulaExecutionCondition.Automatic;
				schedule = Scheduler.ScheduleElements(elements, new CVScenarioList(scenario));
				Scheduler.Update(schedule);
				// Conditions end at None, not at their earlier value.
				_FormulaConditions = ecv_FormulaExecutionCondition.None;
			}
		}

		/// <summary>
		/// Evaluates a row that has been created or modified by an ArcObjects edit (except those coming from RenmeLix).
		/// </summary>
		/// <param name="row">The updated row.</param>
		/// <param name="attributes">The changed attributes</param>
		public void RowUpdate(IRow row, ICollection attributes)
		{
			CVDependencyList schedule = null;
			ICVLayer layer = null;
			if(attributes.Count > 0 && !ComputationsSuspended)
			{
				ICVScenario updatingScenario=null;
				_FormulaConditions = ecv_FormulaExecutionCondition.Automatic;
				foreach(ICVAttribute attrib in attributes)
				{
					// The layer comes from the first attribute, so all attributes are expected to
					// share it.
					layer = attrib.Layer;
					break;
				}
				// A row that carries the scenario field is tied to that scenario and evaluated at
				// once. Otherwise the attributes are only queued for every scenario, and the row
				// itself is not evaluated.
				int scenarioFieldIndex = row.Fields.FindField(AnalysisWorkspace.ScenarioFieldName);
				if (scenarioFieldIndex >= 0)
				{
					string id = System.Convert.ToString(row.get_Value(scenarioFieldIndex));
					updatingScenario = layer.Analysis.Scenarios[id];
				}
				if(updatingScenario == null)
				{
					foreach( ICVScenario scenario in this._Scenarios)
					{
						updatingScenario = scenario;
						CVDependencyList tempSchedule = scenario.DelayedSchedule;
						Scheduler.DelayScheduleElements(attributes, new CVScenarioList(scenario), layer, ref tempSchedule);
						scenario.DelayedSchedule = tempSchedule;
					}
				}
				else
				{
					CVDependencyList tempSchedule = updatingScenario.DelayedSchedule;
					schedule = Scheduler.DelayScheduleElements(attributes, new CVScenarioList(updatingScenario), layer, ref tempSchedule);
					updatingScenario.DelayedSchedule = tempSchedule;
					Scheduler.RowUpdate(schedule, row);
				}
				_FormulaConditions = ecv_FormulaExecutionCondition.None;
			}
		}
		/// <summary>
		/// Performs an update when the specified assumption is modified.
		/// </summary>
		/// <param name="Assumption">The assumption.</param>
		/// <param name="Scenario">The scenario being updated.</param>
		public void AssumptionChanged(ICVAssumption Assumption, ICVScenario Scenario)
		{
			ArrayList assumptions = new ArrayList(1);
			assumptions.Add(Assumption);
			AssumptionsChanged(assumptions, Scenario);
		}

		/// <summary>
		/// Performs an update when a collection of assumptions have been modified.
		/// </summary>
		/// <param name="Assumptions">The assumptions.</param>
		/// <param name="Scenario">The scenario being updated.</param>
		public void AssumptionsChanged(ICollection Assumptions, ICVScenario Scenario)
		{
			_FormulaErrorStatus = ecv_FormulaErrorStatus.Ignore;
			// Assumption changes update even while computations are suspended.
			bool bForceUpdates = true;
			try
			{
				// A null scenario means every scenario.
				if(Scenario == null)
				{
					UpdateElements(Assumptions, ecv_FormulaExecutionCondition.Automatic, this._Scenarios, bForceUpdates);
				}
				else
				{
					UpdateElements(Assumptions, ecv_FormulaExecutionCondition.Automatic, new CVScenarioList(Scenario), bForceUpdates);
				}
			}
			catch (Exception e)
			{
				throw new AnalysisException("Cannot complete assumption update for: " + Scenario.Name, e, ecv_ErrorLevel.Critical);
			}
			finally
			{
				// Conditions are reset to None whether or not the update succeeded.
				CurrentExecutionConditions = ecv_FormulaExecutionCondition.None;
			}
		}
		#endregion

		#region CVAnalysis Event Handling

		#region Event Declarations
		/// <summary>
		/// Event that is surfaced after an attribute is updated.
		/// </summary>
		public event AfterAttributeUpdatesEventHandler AfterAttributeUpdates;
		/// <summary>
		/// Event that is surfaced after a an analysis scenario is updated.
		/// </summary>
		public event AfterUpdatesEventHandler AfterUpdates;
		/// <summary>
		/// Event that is surfaced before a scenario is updated.
		/// </summary>
		public event BeforeUpdatesEventHandler BeforeUpdates;
		/// <summary>
		/// Event that is surfaced after all scenarios are updated.
		/// </summary>
		public event AnalysisUpdatesCompleteEventHandler UpdatesComplete;
		/// <summary>
		/// Event that is surfaces after alerts are activated.
		/// </summary>
		public event AlertsActivatedEventHandler AlertsActivated;
		/// <summary>
		/// Event that is surfaced after alerts are cleared.
		/// </summary>
		public event AlertsClearedEventHandler AlertsCleared;
		/// <summary>
		/// Event that is surfaced after a the analysis has been renamed.
		/// </summary>
		public event AnalysisRenamedEventHandler AnalysisRenamed;
		/// <summary>
		/// Event that is surfaced after an element has been updated.
		/// </summary>
		public event ElementUpdatedEventHandler ElementUpdated;
		/// <summary>
		/// Event that is surfaced after an element value has changed.
		/// </summary>
		public event ElementValueChangedEventHandler ElementValueChanged;
		/// <summary>
		/// Event that is surfaced after a formula has been changed.
		/// </summary>
		public event FormulaChangedEventHandler FormulaChanged;
		/// <summary>
		/// Event that is surfaced after layer alerts are activated.
		/// </summary>
		public event LayerAlertsActivatedEventHandler LayerAlertsActivated;
		/// <summary>
		/// Event that is surfaced after the analysis is closed.
		/// </summary>
		public event AnalysisClosedEventHandler AnalysisClosed;
		/// <summary>
		/// Event that is surfaced before the analysis is closed.
		/// </summary>
		public event AnalysisClosingEventHandler AnalysisClosing;
		/// <summary>
		/// Event that is surfaced before the analysis is queried to be closed
		/// </summary>
		public event QueryAnalysisCloseEventHandler QueryAnalysisClose;

		/// <summary>
		/// Event that is surfaced after a scenario is added.
		/// </summary>
		public event MapFrameAddedEventHandler MapFrameAdded;
		/// <summary>
		/// Event that is surfaces after a scenario is removed
		/// </summary>
		public event MapFrameDeletedEventHandler MapFrameDeleted;

		/// <summary>
		/// Event that is surfaced after layers are added or removed from the active map item.
		/// </summary>
		public event MapContentsChangedEventHandler MapContentsChanged;
		/// <summary>
		/// Event that is surfaced after the active map is changed.
		/// </summary>
		public event ActiveMapChangedEventHandler ActiveMapChanged;
		/// <summary>
		/// Event that is surfaced after a map extent is changed.
		/// </summary>
		public event MapExtentChangedEventHandler MapExtentChanged;

		/// <summary>
		/// Event that is surfaced after a UserEvent.
		/// </summary>
		public event UserEventEventHandler UserEvent;


		/// <summary>
		/// Raises the UserEvent event. This event is wired to the
		/// IHookEvents.UserEvent method in the hook manager.
		/// </summary>
		/// <param name="e"></param>
		public void RaiseUserEvent(EventArgs e)
		{
			if(UserEvent != null)
			{
				UserEvent(this, e);
			}
		}


		/// <summary>
		/// Raises the AfterAttributeUpdates event.
		/// </summary>
		/// <param name="Scenario"></param>
		public void RaiseAfterAttributeUpdates(ICVScenario Scenario)
		{
			// Suppressed while a bulk insert is running. AfterMultipleRecordsCreated or
			// StopArcOperation raises it afterwards.
			if(_ignoreRaiseAttributesUpdate == false)
			{
				if(AfterAttributeUpdates != null)
				{
					AfterAttributeUpdates(Scenario);
				}
			}
		}

		/// <summary>
		/// Raises the AfterUpdates event.
		/// </summary>
		/// <param name="Scenario"></param>
		public void RaiseAfterUpdates(ICVScenario Scenario)
		{
			if(AfterUpdates != null)
			{
				AfterUpdates(Scenario);
			}
		}

		/// <summary>
		/// Raises the UpdatesCompleted event.
		/// </summary>
		public void RaiseUpdatesComplete(ICVAnalysisComponentCollection updatedComponents)
		{
			if (UpdatesComplete != null)
			{
				UpdatesComplete(updatedComponents);
			}
		}

		/// <summary>
		/// Raises the AlertsActivated event.
		/// </summary>
		/// <param name="ActiveAlerts"></param>
		/// <param name="InactiveAlerts"></param>
		/// <param name="Scenario"></param>
		public void RaiseAlertsActivated(ArrayList ActiveAlerts, ArrayList InactiveAlerts, ICVScenario Scenario)
		{
			if(AlertsActivated != null)
			{
				AlertsActivated(ActiveAlerts, InactiveAlerts, Scenario);
			}
		}

		/// <summary>
		/// Raises the AlertsCleared event.
		/// </summary>
		/// <param name="Scenario"></param>
		public void RaiseAlertsCleared(ICVScenario Scenario)
		{
			if(AlertsCleared != null)
			{
				AlertsCleared(Scenario);
			}
		}

		/// <summary>
		/// Raises the AnalysisRenamed event.
		/// </summary>
		/// <param name="NewName"></param>
		public void RaiseAnalysisRenamed(string NewName)
		{
			if(AnalysisRenamed != null)
			{
				AnalysisRenamed(NewName);
			}
		}

		/// <summary>
		/// Raises the BeforeUpdates event.
		/// </summary>
		/// <param name="Scenario"></param>
		public void RaiseBeforeUpdates(ICVScenario Scenario)
		{
			if(BeforeUpdates != null)
			{
				BeforeUpdates(Scenario);
			}
		}

		/// <summary>
		/// Raises the ElementUpdated event.
		/// </summary>
		/// <param name="Element"></param>
		/// <param name="Scenario"></param>
		public void RaiseElementUpdated(ICVElement Element, ICVScenario Scenario)
		{
			if(ElementUpdated != null)
			{
				ElementUpdated(Element, Scenario);
			}
		}
		
		/// <summary>
		/// Raises the ElementValueChanged event.
		/// </summary>
		/// <param name="Element"></param>
		/// <param name="Scenario"></param>
		public void RaiseElementValueChanged(ICVElement Element, ICVScenario Scenario)
		{
			if(ElementValueChanged != null)
			{
				ElementValueChanged(Element, Scenario);
			}
		}

		/// <summary>
		/// Raises the FormulaChanged event.
		/// </summary>
		/// <param name="Element"></param>
		public void RaiseFormulaChanged(ICVElement Element)
		{
			// Subscribers hear first, then the element is recomputed through OnFormulaChanged.
			if(FormulaChanged != null)
			{
				FormulaChanged(Element);
			}
			OnFormulaChanged(Element);
		}

		/// <summary>
		/// Raises the LayerAlertsActivated event.
		/// </summary>
		/// <param name="LayerID"></param>
		/// <param name="AlertQueries"></param>
		/// <param name="AlertColors"></param>
		/// <param name="Scenario"></param>
		public void RaiseLayerAlertsActivated(
			int LayerID,
			ArrayList AlertQueries,
			ArrayList AlertColors,
			ICVScenario Scenario)
		{
			if(LayerAlertsActivated != null)
			{
				// Listeners receive the scenario's name, so Scenario must not be null.
				LayerAlertsActivated(LayerID, AlertQueries, AlertColors, Scenario.Name);
			}
		}

		/// <summary>
		/// Raises the AnalysisClosed event.
		/// </summary>
		public void RaiseAnalysisClosed()
		{
			if(AnalysisClosed != null)
			{
				AnalysisClosed(this);
			}
		}
		/// <summary>
		/// Raises the AnalysisClosing event.
		/// </summary>
		public void RaiseAnalysisClosing()
		{
			if(AnalysisClosing != null)
			{
				AnalysisClosing(this);
			}
		
		}
		/// <summary>
		/// Raises the MapFrameAdded event.
		/// </summary>
		public void RaiseMapFrameAdded(string DataFrameName, string TemplateDataFrameName)
		{
			if(MapFrameAdded != null)
			{
				MapFrameAdded(DataFrameName, TemplateDataFrameName);
			}
		}

        /// <summary>
        /// Raises the MapFrameDeleted event.
        /// </summary>
        public void RaiseMapFrameDeleted(string DataFrameName)
        {
            if (MapFrameDeleted != null)
            {
                MapFrameDeleted(DataFrameName);
            }
        }

		/// <summary>
		/// Raises the MapContentsChanged event.
		/// </summary>
		public void RaiseMapContentsChanged()
		{
			if(MapContentsChanged != null)
			{
				MapContentsChanged();
			}
		}

		/// <summary>
		/// Raises the ActiveMapChanged event.
		/// </summary>
		public void RaiseActiveMapChanged(string CurrentMapName, string OldMapName)
		{
			if(ActiveMapChanged != null)
			{
				ActiveMapChanged(CurrentMapName, OldMapName);
			}
		}
		/// <summary>
		/// Raises the MapExtentChanged event.
		/// </summary>
		/// <param name="Extent">The extent of the map</param>
		public void RaiseCurrentExtentChanged(ICVExtent Extent)
		{
			if(MapExtentChanged != null)
			{
				MapExtentChanged(Extent);
			}
		}

		/// <summary>
		/// Raises the QueryAnalysisClose event.
		/// </summary>
		public void RaiseQueryAnalysisClose(QueryAnalysisCloseEventArgs e)
		{
			if(QueryAnalysisClose != null)
			{
				QueryAnalysisClose(this, e);
			}
		}

		#endregion

		#region Event Declarations
		/// <summary>
		/// Raised when a component is added to the analysis.
		/// </summary>
		public event ComponentAddedEventHandler ComponentAdded;
		/// <summary>
		/// Raises the Component Added event, which is raised after a component has been added.
		/// </summary>
		/// <param name="e"></param>
		public void RaiseComponentAdded(ComponentEventArgs e)
		{
			// Index tracking applies only while ItemAdded events are active. Subscribers are
			// notified regardless.
			if ((_ActiveEvents & ecv_DocumentEvents.ItemAdded) == ecv_DocumentEvents.ItemAdded)
			{
				ICVFormulaElement component = e.Component as ICVFormulaElement;
				if (component != null)
					this.UpdateIfHasAttributeToIndex(component);

			}
			if(ComponentAdded != null)
			{
				ComponentAdded(this, e);
			}
		}

		/// <summary>
		/// Raised when a component of the analysis has changed.
		/// </summary>
		public event ComponentChangedEventHandler ComponentChanged;
		/// <summary>
		/// Raises the event.  This event can also be raised external to the analysis, in which
		/// the name of the sender passed in the event is "External"
		/// </summary>
		/// <param name="e"></param>
		public void RaiseComponentChanged(ComponentEventArgs e)
		{
			if(ComponentChanged != null)
			{
				ComponentChanged(this, e);
			}
		}

		/// <summary>
		/// Raised when a component is removed from the analysis.
		/// </summary>
		public event ComponentRemovedEventHandler ComponentRemoved;
		/// <summary>
		/// Raises the event.
		/// </summary>
		/// <param name="e">The component being removed.</param>
		public void RaiseComponentRemoved(ComponentEventArgs e)
		{
			// A removed layer's external table is dropped before subscribers are told.
			if (e.ComponentType == ecv_ComponentType.Layer)
			{
				// remove any references to the layer
				ICVExternalTable table = _ExternalTables.GetTable(e.Layer);
				if (table != null)
					_ExternalTables.Remove(table);
			}
			if(ComponentRemoved != null)
			{
				ComponentRemoved(this, e);
			}
		}

		/// <summary>
		/// Raised when a component of the analysis is renamed.
		/// </summary>
		public event ComponentRenamedEventHandler ComponentRenamed;
		/// <summary>
		/// Raises the event.
		/// </summary>
		/// <param name="e">The component being renamed.</param>
		public void RaiseComponentRenamed(ComponentRenamedEventArgs e)
		{
			if (e.ComponentType == ecv_ComponentType.Scenario && e.OldName == _sActiveMapName)
			{
				// catch up if scenario.Name changed
				_sActiveMapName = e.Component.Name;
			}
			if(ComponentRenamed != null)
			{
				ComponentRenamed(this, e);
			}
		}
		

		/// <summary>
		/// Raised when a map layer has been successfully added to the analysis.
		/// </summary>
		public event ComponentAddedEventHandler AfterLayerAdded;
		/// <summary>
		/// Raises the event.
		/// </summary>
		/// <param name="e">The newly-added layer.</param>
		public void RaiseAfterLayerAdded(ComponentEventArgs e)
		{
			if(AfterLayerAdded != null)
			{
				AfterLayerAdded(this, e);
			}
		}


		/// <summary>
		/// Raised before a map layer is to be deleted from the analysis.
		/// </summary>
		public event ComponentRemovedEventHandler BeforeLayerDeleted;
		/// <summary>
		/// Raises the event.
		/// </summary>
		/// <param name="e">The layer being deleted.</param>
		public void RaiseBeforeLayerDeleted(ComponentEventArgs e)
		{
			if(BeforeLayerDeleted != null)
			{
				BeforeLayerDeleted(this, e);
			}
		}
		#endregion
		#endregion

		#region CVFormulaEngine Members

		/// <summary>
		/// Initializes the analaysis available functions collections.
		/// </summary>
		private void InitFunctions()
		{
			// Categories are kept sorted and unique as they are added, so their order here does
			// not matter. Functions keep registration order, which decides GetFunction's first
			// match.
			AddCategory("Spatial Lookup");
			AddCategory("Spatial Numeric");
			AddCategory("Lookup");
			AddCategory("Field Lookup");
			AddCategory("Field Numeric");
			AddCategory("Conditional");
			AddCategory("User Input");
			AddCategory("Statistical");
			AddCategory("Math and Trigonometry");
            AddCategory("Random Numbers");
            AddCategory("Custom Scripts");
            AddCategory("Common Indicator Functions");
            AddCategory("Common Attribute Functions");
            AddCategory("Recent");
            AddCategory("Spatial Boolean");
            AddCategory("Grid");
            AddCategory("Network");
            AddCategory("Text");

			//Operators
			#region Spatial Lookup
			AddFunction(new CVOpMinDistance(this));
			AddFunction(new CVOpMaxDistance(this));
			AddFunction(new CVOpAvgDistance(this));
			AddFunction(new CVOpContains(this));
			AddFunction(new CVOpIntersects(this));
			AddFunction(new CVOpIsContainedIn(this));
			AddFunction(new CVOpCenterContains(this));
			AddFunction(new CVOpIsCenterContainedIn(this));
			AddFunction(new CVOpOverlapArea(this));
			AddFunction(new CVOpOverlapLength(this));
			AddFunction(new CVOpOverlapMost(this));
			AddFunction(new CVOpOverlapSum(this));
			AddFunction(new CVOpOverlapWeightedAvg(this));
			AddFunction(new CVOpGet(this));
			AddFunction(new CVOpGetFromClosest(this));
			AddFunction(new CVOpAngleTo(this));
			AddFunction(new CVOpProximitySum(this));
			AddFunction(new CVOpProximityWeightedSum(this));
			AddFunction(new CVOpProximityAvg(this));
			AddFunction(new CVOpProximityWeightedAvg(this));
			AddFunction(new CVOpProximityCount(this));
			AddFunction(new CVOpIsSelected(this));
			#endregion
			#region Spatial Numeric
			AddFunction(new CVOpArea(this));
			AddFunction(new CVOpLength(this));
			AddFunction(new CVOpAzimuth(this));
			#endregion
			#region Grid
			AddFunction(new CVOpGridMax(this));
			AddFunction(new CVOpGridMin(this));
			AddFunction(new CVOpGridMean(this));
			AddFunction(new CVOpGridMost(this));
			AddFunction(new CVOpGridOverlap(this));
			#endregion
			#region Conditional
			AddFunction(new CVOpThen(this));
			AddFunction(new CVOpWhere(this));
			AddFunction(new CVOpElse(this));
			#endregion
			#region Text
			AddFunction(new CVOpConcat(this));
            AddFunction(new CVOpToString(this));
            AddFunction(new CVOpTrim(this));
			AddFunction(new CVOpToNumber(this));
			AddFunction(new CVOpLeft(this));
			AddFunction(new CVOpRight(this));
			AddFunction(new CVOpMiddle(this));
			#endregion
			#region Math and Trigonometry
            AddFunction(new CVOpSqrt(this));
            AddFunction(new CVOpExp(this));
            AddFunction(new CVOpLog(this));
            AddFunction(new CVOpLog10(this));
            AddFunction(new CVOpLn(this));
            AddFunction(new CVOpFloor(this));
            AddFunction(new CVOpCeiling(this));
            AddFunction(new CVOpTruncate(this));
            AddFunction(new CVOpRound(this));
            AddFunction(new CVOpAbs(this));
            AddFunction(new CVOpIsNull(this));
            AddFunction(new CVOpIsInfinity(this));
            AddFunction(new CVOpSin(this));
            AddFunction(new CVOpCos(this));
            AddFunction(new CVOpTan(this));
            AddFunction(new CVOpSinh(this));
            AddFunction(new CVOpCosh(this));
            AddFunction(new CVOpTanh(this));
            AddFunction(new CVOpAsin(this));
            AddFunction(new CVOpAcos(this));
            AddFunction(new CVOpAtan(this));
			#endregion
			#region Field Lookup
			AddFunction(new CVOpCount(this));
			#endregion
			#region Field Numeric
			AddFunction(new CVOpIf(this));
			AddFunction(new CVOpIIf(this));
			AddFunction(new CVOpT1F0(this));
			AddFunction(new CVOpIfError(this));
			#endregion
			#region Statistical
			AddFunction(new CVOpSum(this));
			AddFunction(new CVOpMean(this));
			AddFunction(new CVOpMedian(this));
			AddFunction(new CVOpMin(this));
			AddFunction(new CVOpMax(this));
			AddFunction(new CVOpRand(this));
			AddFunction(new CVOpRandI(this));
			AddFunction(new CVOpRandG(this));
			AddFunction(new CVOpVariance(this));
			AddFunction(new CVOpStdDev(this));
			AddFunction(new CVOpWeightedMedian(this));
            AddFunction(new CVOpNorm(this));
			#endregion
			#region User Input
			AddFunction(new CVOpUserChoice(this));
			AddFunction(new CVOpUserChoiceGet(this));
			AddFunction(new CVOpUserInput(this));
			AddFunction(new CVOpUserInputS(this));
			AddFunction(new CVOpUserInputB(this));
            #endregion
            #region Custom Scripts
            AddFunction(new CVOpCustomScript(this));
            AddFunction(new CVOpCustomScriptS(this));
            AddFunction(new CVOpCustomScriptB(this));
            #endregion
            #region Network
            AddFunction(new CVOpNetworkMinDistance(this));
            AddFunction(new CVOpNetworkGetFromClosest(this));

            #endregion
		}


		/// <summary>
		/// Returns a temporary lookup object representing a spatial lookup string for the specified host layer.
		/// </summary>
		/// <param name="Tokens"></param>
		/// <param name="StartToken"></param>
		/// <param name="HostLayerName"></param>
		/// <returns></returns>
		public ICVLookup GetLookup(ArrayList Tokens, int StartToken, string HostLayerName)
		{
			CVFormulaToken token = null;
			ICVLookup returnVal = null;
			// Scans from StartToken. A comma or closing parenthesis before the lookup closes ends
			// the search with null. If several lookup tokens appear before the close, the last one
			// parsed wins.
			for (int i = StartToken; i < Tokens.Count; i++)
			{
				token = (CVFormulaToken)Tokens[i];
				if (token.Type == ecv_FormulaTokenType.Comma || token.Type == ecv_FormulaTokenType.CloseParen)
					return null;
				if (token.Type == ecv_FormulaTokenType.Lookup)
					returnVal = CVFormulaHelper.ParseLookup(this, token.Text, HostLayerName);
				if (token.Type == ecv_FormulaTokenType.CloseLookup && returnVal != null)
					return returnVal;
			}
			return null;
		}

		/// <summary>
		/// Gets the Units of a Formula Object.
		/// </summary>
		/// <param name="Formula">The formula</param>
		/// <returns></returns>
		public ICVFormulaUnits GetUnits(ICVFormula Formula)
		{
			return GetUnits(Formula, null);
		}

		/// <summary>
		/// Gets the Units of a Formula Object.
		/// </summary>
		/// <param name="Formula">The formula.</param>
		/// <param name="HostLayerName">The name of the layer that the hosting attribute belongs to.</param>
		/// <returns></returns>
		public ICVFormulaUnits GetUnits(ICVFormula Formula, string HostLayerName)
		{
			ICVFormulaUnits returnVal = null;
			if(HostLayerName == null || HostLayerName == "")
			{
				returnVal = Formula.Units;
			}
			else
			{
				// The formula temporarily becomes the operand of a wrapper that carries the host
				// layer as "__layer", so layer-relative references resolve. Setting Parent back to
				// null afterwards detaches it from the throwaway wrapper.
				CVOpParen paren = new CVOpParen(this);
				paren.SetLocalVariable("__layer", Layers[HostLayerName]);
				paren.SetOperand(0, Formula);
				returnVal = paren.Units;
				Formula.Parent = null;
			}
			return returnVal;
		}

		/// <summary>
		/// Gets the English representation of a Formula Object.
		/// </summary>
		/// <param name="Formula">The formula.</param>
		/// <returns></returns>
		public string GetEnglishString(ICVFormula Formula)
		{
			return GetEnglishString(Formula, null);
		}

		/// <summary>
		/// Gets the English representation of a Formula Object.
		/// </summary>
		/// <param name="Formula">The formula.</param>
		/// <param name="HostLayerName">The name of the layer that the hosting attribute belongs to.</param>
		/// <returns></returns>
		public string GetEnglishString(ICVFormula Formula, string HostLayerName)
		{
			string returnVal = null;
			if(HostLayerName == null || HostLayerName == "")
			{
				returnVal = Formula.EnglishString;
			}
			else
			{
				CVOpNoOp noop = new CVOpNoOp(this);
				// Unlike GetUnits, the wrapper here receives the whole layer collection as
				// "__layer", not the layer named by HostLayerName.
				noop.SetLocalVariable("__layer", (ICVLayerCollection)Layers);
				noop.SetOperand(0, Formula);
				returnVal = noop.EnglishString;
				Formula.Parent = null;
			}
			return returnVal;
		}

		/// <summary>
		/// Gets the return type of a Formula Object.
		/// </summary>
		/// <param name="Formula">The formula.</param>
		/// <returns></returns>
		public ecv_FormulaReturnType GetReturnType(ICVFormula Formula)
		{
			return GetReturnType(Formula, null);
		}
		/// <summary>
		/// Gets the return type of a Formula Object.
		/// </summary>
		/// <param name="Formula">The formula.</param>
		/// <param name="HostLayerName">The name of the layer that the hosting attribute belongs to.</param>
		/// <returns></returns>
		public ecv_FormulaReturnType GetReturnType(ICVFormula Formula, string HostLayerName)
		{
			CVOpParen paren = new CVOpParen(this);
			if (HostLayerName != null && HostLayerName.Length != 0)
			{
				try
				{
                    ICVLayer layer = Layers[HostLayerName];
                    paren.SetLocalVariable("__layer", layer);
				}
				catch (Exception)
				{
					// ignore layer if layer trouble - OpVariable handles empty
				}
			}
			paren.SetOperand(0, Formula);

			ecv_FormulaReturnType returnVal = paren.ReturnType;
			// Detaches the formula from the temporary wrapper whether or not a layer was set.
			Formula.Parent = null;
			return returnVal;
		}
		/// <summary>
		/// Creates a compiled formula object from an entire formula string.
		/// </summary>
		/// <param name="Formula">The formula to compile.</param>
		/// <returns></returns>
		public ICVFormula CreateFormula(string Formula)
		{
			return CVFormulaParser.ParseFormula(this, Formula);
		}
		/// <summary>
		/// Creates an instance of a formula parser object, which parses an analysis formula string.
		/// </summary>
		/// <returns></returns>
		public ICVFormulaParser CreateFormulaParser()
		{
			return CreateFormulaParser(null);
		}
		/// <summary>
		/// Creates an instance of a formula parser object, which parses an analysis formula string
		/// from an initial string.
		/// </summary>
		/// <param name="Formula">The initial formula string.</param>
		/// <returns></returns>
		public ICVFormulaParser CreateFormulaParser(string Formula)
		{
			// Null and "" both give an empty parser.
			if(Formula == null || Formula == "")
				return new CVFormulaParser(this);
			else
				return new CVFormulaParser(this, Formula);
		}
		/// <summary>
		/// Creates an instance of a formula operator with the specified name.
		/// </summary>
		/// <param name="Name"></param>
		/// <returns></returns>
		public ICVFormula CreateOperator(string Name)
		{
			ICVFormula returnVal = null;
			// "empty" and "noop" are matched without regard to case and built directly. Any other
			// name is cloned from the parser's operator, so the caller gets its own instance.
			switch(Name.ToLower())
			{
				case "empty":
					returnVal = new CVOpEmpty(this);
					break;
				case "noop":
					returnVal = new CVOpNoOp(this);
					break;
				default:
					CVFormulaParser parser = new CVFormulaParser(this);
					returnVal = parser.GetOperator(Name.ToLower()).Clone();
					break;
			}
			return returnVal;
		}

		/// <summary>
		/// Determines if the specified formula is a User Input formula.
		/// </summary>
		/// <param name="Formula"></param>
		/// <returns></returns>
		public bool IsUserInput(ICVFormula Formula)
		{
			return CVFormulaInfo.IsFormulaUserInput(Formula);
		}

		/// <summary>
		/// Creates an instance of the Variable operator.
		/// </summary>
		/// <param name="Name"></param>
		/// <returns></returns>
		public ICVFormula CreateVariable(string Name)
		{
			return new CVOpVariable(this, Name);
		}

		/// <summary>
		/// Creates a constant operator with the specified name and value.
		/// </summary>
		/// <param name="Name">The name with which to create the constant.</param>
		/// <param name="Value">The value with which to initialize the constant.</param>
		/// <param name="ReturnType">The return type of the value given.</param>
		/// <returns></returns>
		public ICVFormula CreateConstant(string Name, object Value, ecv_FormulaReturnType ReturnType)
		{
			return new CVOpConstant(this, Name, Value, ReturnType);
		}

		/// <summary>
		/// Gets a list of all operators instantiated to a specific operator category.
		/// </summary>
		/// <param name="OperatorType"></param>
		/// <returns></returns>
		public ArrayList GetOperators(ecv_OperatorType OperatorType)
		{
			CVFormulaParser parser = new CVFormulaParser(this);
			return parser.GetOperators(OperatorType);
		}
		/// <summary>
		/// Creates an error collector instance to record formula errors.
		/// </summary>
		/// <returns></returns>
		public ICVFormulaErrorCollector CreateErrorCollector()
		{
			return new CVFormulaErrorCollector();
		}

		/// <summary>
		/// Returns a list of string lookup names for a specific lookup formula and host layer.
		/// </summary>
		/// <param name="Lookup"></param>
		/// <param name="HostLayerName"></param>
		/// <returns></returns>
		public ArrayList GetLookupStrings(string Lookup, string HostLayerName)
		{
			ArrayList returnVal = new ArrayList();
			string[] returnVals = CVFormulaHelper.GetLookupStrings(this, Lookup, HostLayerName).ToArray();
			foreach(string retVal in returnVals)
				returnVal.Add(retVal);
			return returnVal;
		}
		/// <summary>
		/// Parses a compiled lookup object from a string according to the specified host layer.
		/// </summary>
		/// <param name="Lookup"></param>
		/// <param name="HostLayerName"></param>
		public ICVLookup ParseLookup(string Lookup, string HostLayerName)
		{
			return CVFormulaHelper.ParseLookup(this, Lookup, HostLayerName);
		}

		/// <summary>
		/// Adds a function to the collection of available functions.
		/// </summary>
		/// <param name="Func"></param>
		public void AddFunction(ICVFormula Func)
		{
			_Functions.Add(Func);
			//In case somebody added an operator directly to the collection,
			//we need to clear the keyword dictionary
			CVFormulaParser.ClearKeys();
		}

		/// <summary>
		/// Removes a function with the specified name from the collection of available functions.
		/// </summary>
		/// <param name="Name"></param>
		public void RemoveFunction(string Name)
		{
			// Matching ignores case and removes every function with that name. Matches are
			// collected first because removing from an ArrayList while enumerating it throws.
			ArrayList RemoveList = new ArrayList();
			Name = Name.ToLower();
			foreach(ICVFormula formula in _Functions)
			{
				if(formula.OperatorName.ToLower() == Name)
				{
					RemoveList.Add(formula);
				}
			}
			foreach(ICVFormula formula in RemoveList)
			{
				_Functions.Remove(formula);
			}
			//In case somebody removed an operator directly from the collection,
			//we need to clear the keyword dictionary
			CVFormulaParser.ClearKeys();
		}
		/// <summary>
		/// Gets the available functions in the analysis.
		/// </summary>
		public ICollection Functions
		{
			get{return _Functions;}
		}

		/// <summary>
		/// Adds a function category with the specified name.
		/// </summary>
		/// <param name="Name"></param>
		public void AddFunctionCategory(string Name)
		{
			AddCategory(Name);
		}
		/// <summary>
		/// Adds a function category with the specified name.
		/// </summary>
		/// <param name="Name"></param>
		public void AddCategory(string Name)
		{
			// The duplicate check is case-sensitive, so "Text" and "text" would both be kept. The
			// list is re-sorted after every insert.
			if(!_FunctionCategories.Contains(Name))
			{
				_FunctionCategories.Add(Name);
				_FunctionCategories.Sort();
			}
		}
		/// <summary>
		/// Gets the function categories in the analysis.
		/// </summary>
		public ICollection FunctionCategories
		{
			get { return this.FormulaCategories; }
		}

		/// <summary>
		/// Gets the function categories in the analysis.
		/// </summary>
		public ICollection FormulaCategories
		{
			get{return _FunctionCategories;}
		}

		/// <summary>
		/// Removes the specified function category from the available categories.
		/// </summary>
		/// <param name="Name"></param>
		public void RemoveFunctionCategory(string Name)
		{
			RemoveCategory(Name);
		}
		/// <summary>
		/// Removes the specified function category from the available categories.
		/// </summary>
		/// <param name="Name"></param>
		public void RemoveCategory(string Name)
		{
			_FunctionCategories.Remove(Name);
		}

		/// <summary>
		/// Gets a list of functions belonging to a specified category.
		/// </summary>
		/// <param name="Category"></param>
		/// <returns></returns>
		public ICollection GetFunctions(string Category)
		{
			ArrayList RetVal = new ArrayList();
			// The category is lower-cased before matching; for example, "Statistical" is looked up
			// as "statistical".
			Category = Category.ToLower();
			foreach(ICVFormula formula in _Functions)
			{
				if(formula.Categories.Contains(Category))
				{
					RetVal.Add(formula);
				}
			}
			return RetVal;
		}

		/// <summary>
		/// Gets the formula function that matches the specified name from the function collection.
		/// </summary>
		/// <param name="Name">The name of the function.</param>
		/// <returns>a reference to the formula.</returns>
		public ICVFormula GetFunction(string Name)
		{
			// The first registered function with the name wins, compared without regard to case.
			Name = Name.ToLower();
			foreach(ICVFormula formula in _Functions)
			{
				if(formula.OperatorName.ToLower() == Name)
				{
					return formula;
				}
			}
			return null;
		}

		#endregion

		public bool UseDataStatsUpdateMethod
		{
			get
			{
				return _useDataStatsUpdateMethod;
			}
			set
			{
				_useDataStatsUpdateMethod = value;
			}
		}


		#region Private Methods
		private void LoadConfiguration()
		{
			EnvironmentConfigSettings envConfig = GetEnvironmentConfiguration(true);
			// Starts from the built-in default; a configured value is parsed only when present.
			bool useDataStats = EnvironmentConfigSettings.DefaultUseDataStatsKey;
			if (envConfig != null)
			{
				string configUseDataStats = envConfig.UseDataStatsUpdateMethod;
				if (!String.IsNullOrEmpty(configUseDataStats))
				{
					// ignore parse error; it will continue using the default value
					Boolean.TryParse(configUseDataStats, out useDataStats);
				}

				// Later configuration changes update the flag. RemoveConfigurationHandler detaches
				// this when the document closes.
				envConfig.ConfigurationModified += new ConfigurationModifiedEventHandler(envConfig_ConfigurationModified);
			}
			_useDataStatsUpdateMethod = useDataStats;
		}

		private EnvironmentConfigSettings GetEnvironmentConfiguration(bool createIfMissing)
		{
			try
			{
				EnvironmentConfigSettings envConfig = null;

				ICVConfigCollection configCollection = this.Application.ConfigurationSettingsCollection;
				if (configCollection != null)
				{
					// note: GetItem with createIfMissing = true will always return a non-null value
					envConfig = (EnvironmentConfigSettings)configCollection.GetItem(typeof(EnvironmentConfigSettings), createIfMissing);
				}

				return envConfig;
			}
			catch (Exception)
			{
				// in this case suppress the error
				return null;
			}
		}

		private void RemoveConfigurationHandler()
		{
			// createIfMissing is false, so removing the handler never creates a configuration
			// entry.
			EnvironmentConfigSettings envConfig = GetEnvironmentConfiguration(false);
			if (envConfig != null)
			{
				envConfig.ConfigurationModified -= new ConfigurationModifiedEventHandler(envConfig_ConfigurationModified);
			}
		}

		void envConfig_ConfigurationModified(object sender, CVConfigurationSettings configurationSettings)
		{
			EnvironmentConfigSettings envConfig = configurationSettings as EnvironmentConfigSettings;
			bool useDataStatsValue;
			// A value that does not parse leaves the current setting unchanged.
			if (envConfig != null
				&& Boolean.TryParse(envConfig.UseDataStatsUpdateMethod, out useDataStatsValue))
			{
				_useDataStatsUpdateMethod = useDataStatsValue;
			}
		}

		private void UnwireDocEvents(IDocument doc)
		{
			this.ActiveDocumentEvents = ecv_DocumentEvents.None;
		}
		private void _Document_BeforeClose(object sender, System.ComponentModel.CancelEventArgs e)
		{
			// Listeners may cancel, and the result is passed back to the document.
			QueryAnalysisCloseEventArgs evtArgs = new QueryAnalysisCloseEventArgs();

			RaiseQueryAnalysisClose(evtArgs);

			if (!evtArgs.Cancel)
			{

				RaiseAnalysisClosing();

				try
				{
					// track and preserve map's Dirty status

					bool wasDirty = Document.Dirty;
					// Removing the extensions can dirty the document; a document that was clean is
					// left clean.
					AnalysisWorkspace.RemoveObjectClassExtensions(this);
					if (wasDirty == false)
						Document.Dirty = false;

				}
				catch
				{
				}
			}

			this.RemoveConfigurationHandler();

			e.Cancel = evtArgs.Cancel;
		}
		private void _Document_CloseDocument(object sender, EventArgs e)
		{
			LogFile.Log("Document Closed (" + this.Name + ")");
			// Close order: events off, state notified, AnalysisClosed raised, then everything
			// disposed.
			this.UnwireDocEvents(this.Document.Document);
			if (CVState.Instance() != null)
			{
				CVState.Instance().AnalysisClosed();
			}
			this.ActiveDocumentEvents = ecv_DocumentEvents.None;
			this.RaiseAnalysisClosed();
			this.Dispose();
			// Two collect-and-finalize rounds: objects released by finalizers in the first round
			// can be reclaimed only in the second. DoEvents lets pending window messages run
			// between the rounds.
			GC.Collect();
			GC.WaitForPendingFinalizers();
			System.Windows.Forms.Application.DoEvents();
			GC.Collect();
			GC.WaitForPendingFinalizers();
			System.Windows.Forms.Application.DoEvents();
		}

		private void _Document_ExtentChanged(object sender, EventArgs e)
		{
			RaiseCurrentExtentChanged(_Document.Extent);
		}
		private void SaveAllLayerProps()
		{
			if(this.Scenarios != null)
			{
				foreach(ICVScenario scenario in this.Scenarios)
				{
					SaveLayerProps(scenario.Map);
				}
			}
		}

		private void SaveLayerProps(IBasicMap aMap)
		{
			if (aMap == null)
				return;

			try
			{
				IEnumLayer layers = null;
				UIDClass pclassID = new UIDClass();
				pclassID.Value = "{BB6A78CA-9C28-4F75-899F-DFF65174082C}";
				try
				{
					// Layers matching the class ID above, searched recursively into group layers.
					// An enumeration failure leaves layers null, and the method does nothing.
					layers = aMap.get_Layers((UID)pclassID, true);
				}
				catch (Exception){}
				if (layers != null)
				{
					layers.Reset();
					ILayer layer = layers.Next();
					while (layer != null)
					{
						ILayerPropertiesExtension cvLayer = ArcHelper.GetCVLayerExtension(layer);
						if (cvLayer != null)
						{
							((IPropertySet)cvLayer).SetProperty("ANALYSIS_ID", this.ID.ToString("B"));
							cvLayer.AllowSave = true;
						}
						layer = layers.Next();
					}
				}
			}
			catch (Exception wrappedEx)
			{
				throw new ArcException("Error Enabling Save for LayerPropertiesExtension", wrappedEx);
			}
		}

		void _App_SavingDocument(object sender, EventArgs e)
		{
			// Stamps the layers of every scenario map when the application raises SavingDocument.
			SaveAllLayerProps();
		}



		#endregion

		#region Editor Events Handling
		/// <summary>
		/// Specifies whether the analysis is currently editing.
		/// </summary>
		public bool IsEditing
        {
            get
            {
                if (this.Application.EditorEvents == null)
                    return false;

                return this.Application.EditorEvents.IsEditing;
            }

        }

		/// <summary>
		/// Specifies whether the analysis is currently editing on CV editing.
		/// </summary>
		public bool EditingAnalysisWorkspace
		{
			get
			{
				return this.CVEditing;
			}
		}
		/// <summary>
		/// Specifies whether the analysis is currently editing on CV editing.
		/// </summary>
		public bool CVEditing
		{
			get
			{
				// When this analysis has not opened an edit itself, the editor is asked whether
				// the analysis workspace is being edited.
				if (!_bCVEditing && this.Application.EditorEvents != null)
				{
					// editing is occurring without us editing, check CVMDB
					return this.Application.EditorEvents.IsEditingCVWksp;
				}
				return _bCVEditing;
			}
		}

		private void StartCVEditing()
		{
			// The flag is set before the session opens. If opening fails, StopCVEditing in
			// UserAttributeEdit's finally still resets it.
			_bCVEditing = true;
			AnalysisWorkspace wksp = null;
			try
			{
				wksp = new AnalysisWorkspace(this);
				// A session that is already open is reused, and _bCloseEditSession stays false, so
				// StopCVEditing leaves that session open.
				if(!wksp.IsBeingEdited)
				{
					wksp.StartEditing(false);
					wksp.StartOperation();
					_bCloseEditSession = true;
				}
			}
			catch(Exception e)
			{
			throw new ArcException("Error setting up for CVDynamic edits", e);	
			}
            finally
            {
                if (wksp != null)
                {
                    wksp.Dispose();
                    wksp = null;
                }
            }
		}
		private void StopCVEditing()
		{
			_bCVEditing = false;
			// Only a session opened by StartCVEditing is closed here, with edits saved. Compacting
			// follows when CVState asks for it.
			if(_bCloseEditSession)
			{
				AnalysisWorkspace wksp = null;
                try
                {
                    wksp = new AnalysisWorkspace(this);
                    wksp.StopOperation();
                    wksp.StopEditing(true);
                    if (CVState.Instance().CompactMDBAfterCVEdit)
                    {
                        wksp.Compact();
                    }
                }
                catch (Exception wrappedEx)
                {
                    throw new ArcException("Error stopping CVDynamic edits", wrappedEx);
                }
                finally
                {
                    if (wksp != null)
                    {
                        wksp.Dispose();
                        wksp = null;
                    }
                    // Cleared even when stopping fails.
                    _bCloseEditSession = false;
                }
			}
			// The view is refreshed every time, whether or not a session was closed here.
			this.Document.RefreshView(null);
		}

		#endregion

		#region IAnalysis Members

		public void DisableFeature(ecv_AnalysisFeature feature)
		{
			// Bits are cleared only when every bit of feature is currently set; XOR with All then
			// removes exactly those bits. Example: with All enabled, disabling DecisionTools
			// leaves All minus DecisionTools.
			if ((_Features & feature) == feature)
			{
				_Features = _Features & (ecv_AnalysisFeature.All ^ feature);
			}
		}

		public bool IsFeatureEnabled(ecv_AnalysisFeature feature)
		{
			// A combined flag counts as enabled only when all of its bits are set.
			return (_Features & feature) == feature;
		}

		public void EnableFeature(ecv_AnalysisFeature feature)
		{
			_Features = _Features | feature;
		}

		#endregion
    }
}
