using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Linq;
using System.IO;
using System.Xml;
using System.Xml.Linq;
using System.Collections;
using System.Reflection;

using RenmeLix.Utility;
using RenmeLix.BasicUI;

namespace RenmeLix.Analysis
{
    /// <summary>
    /// EventArgs for the AnalysisEventLog.ListChanged event.
    /// </summary>
    public class CVListEventArgs : ListChangedEventArgs
    {
        /// <summary>
        /// Holds the changed or moved item; null when the two-argument constructor is used.
        /// </summary>
        object _object;

        #region Constructors
        /// <summary>
        /// Constructor for this EventArgs.
        /// </summary>
        /// <param name="listChangedType">type of change to list</param>
        /// <param name="newIndex">new index in list</param>
        public CVListEventArgs(ListChangedType listChangedType, int newIndex) : base(listChangedType, newIndex)
        {
            _object = null;
        }

        /// <summary>
        /// Overloaded constructor for this EventArgs.
        /// </summary>
        /// <param name="listChangedType">type of change to list</param>
        /// <param name="newIndex">new index in list</param>
        /// <param name="item">object that was changed or moved</param>
        public CVListEventArgs(ListChangedType listChangedType, int newIndex, Object item)
            : this(listChangedType, newIndex)
        {
            _object = item;
        }
        #endregion

        #region Properties

        /// <summary>
        /// Item (object) that was changed or moved, if applicable.
        /// </summary>
        public Object Item
        {
            get { return _object; }
            set { _object = value; }
        }
        #endregion
    }


    /// <summary>
    /// Represents a log of analysis events.
    /// </summary>
    public class AnalysisEventLog : List<AnalysisEvent>,  ICVAnalysisEventLog, IList<AnalysisEvent>
    {
        #region Fields
        private const String propertyName = "AnalysisLogSettings";
        private const String logName = "AnalysisLog";
        private const String eventsName = "Events";
        private const String eventName = "Event";
        private const String messageName = "Message";
        private const String notesName = "UserNotes";
        private const String userName = "User";
        private const String timeName = "Time";
        private const String typeName = "Type";
        private const String logID = "ID";
        private const String logAnalysis = "Name";

        private String _logFile;
        private ICVAnalysis _analysis;
        private bool _verbose;
        private bool _loggingOn;

        private int _maxNumEvents;
        private int _defaultMaxNumEvents;

        /// <summary>
        /// True between LogDecisionToolStart and LogDecisionToolFinish. While set, change and
        /// rename events are not logged, and add and remove events are logged only in verbose mode.
        /// </summary>
        private bool _decisionToolRunning = false;
        /// <summary>
        /// ID of a layer whose creation has just been logged. Attribute-added events for this layer
        /// are suppressed until AfterLayerAdded clears it.
        /// </summary>
        private Guid _addingLayerId = Guid.Empty;
        /// <summary>
        /// ID of a layer about to be deleted. Attribute-removed events for this layer are
        /// suppressed until the layer's own removal is logged.
        /// </summary>
        private Guid _deletingLayerId = Guid.Empty;
        private List<String> _runningTools;

        /// <summary>
        /// Number of leading events in the archive file that came from this session's last overflow
        /// or from LoadArchive. The next Save removes that many from the front of the archive
        /// before prepending the new overflow, so the same events are not archived twice.
        /// </summary>
        int _archiveIndex = 0;

        private String _user;

        /// <summary>
        /// Component types never logged by the add, remove, change and rename handlers.
        /// </summary>
        List<ecv_ComponentType> _ignoreTypes;
        /// <summary>
        /// Set after edits are saved. It suppresses the next "Editing started" and any "Editing
        /// stopped" message until an EditingStarted event clears it.
        /// </summary>
        private bool _ignore;
        #endregion

        #region Events

        /// <summary>
        /// Event is raised when this list has changed
        /// </summary>
        public event CVListChangedEventHandler ListChanged;

        #endregion

        #region Constructors

        /// <summary>
        /// Constructor
        /// </summary>
        /// <param name="analysis">parent analysis</param>
        public AnalysisEventLog(ICVAnalysis analysis)
        {
            _analysis = analysis;

            // Must run before _runningTools is created. SetPropertiesToDefaults checks that field
            // for null.
            SetPropertiesToDefaults();

            _runningTools = new List<string>();

            _ignoreTypes = new List<ecv_ComponentType>();
            _ignoreTypes.Add(ecv_ComponentType.Report);
            _ignoreTypes.Add(ecv_ComponentType.ViewState);
        }

        #endregion

        #region ICVAnalysisEventLog members 

        /// <summary>
        /// Add event handlers and load log from file, if one exists.
        /// </summary>
        public void Start()
        {
            // The log lives beside the analysis as CVAnalysisLog.xml. ArchiveFileName derives the
            // archive name from this path, so Start must run before Save, Export or LoadArchive.
            this._logFile = System.IO.Path.Combine(_analysis.Path, "CVAnalysisLog.xml");
            _user = System.Environment.UserName;
            // Load runs before the handlers are attached, so nothing is logged while the file is
            // being read in.
            Load();
            AddHandlers();
        }

        /// <summary>
        /// Dispose the log
        /// </summary>
        public void Dispose()
        {
            RemoveHandlers();
            Clear();

            _analysis = null;
        }
        #endregion

        #region Analysis events helper methods
        /// <summary>
        /// Add event handlers.
        /// </summary>
        private void AddHandlers()
        {
            if (_analysis != null)
            {
                _analysis.ComponentAdded += new ComponentAddedEventHandler(_analysis_ComponentAdded);
                _analysis.ComponentChanged += new ComponentChangedEventHandler(_analysis_ComponentChanged);
                _analysis.ComponentRemoved += new ComponentRemovedEventHandler(_analysis_ComponentRemoved);
                _analysis.ComponentRenamed += new ComponentRenamedEventHandler(_analysis_ComponentRenamed);
                _analysis.AfterLayerAdded +=new ComponentAddedEventHandler(_analysis_AfterLayerAdded);
                _analysis.BeforeLayerDeleted += new ComponentRemovedEventHandler(_analysis_BeforeLayerDeleted);

                if (_analysis.Application != null)
                {
                    _analysis.Application.AnalysisLoaded +=new AnalysisLoadedEventHandler(Application_AnalysisLoaded);

                    if (_analysis.Application.EditorEvents != null)
                    {
                        _analysis.Application.EditorEvents.EditingStarted +=new EditingStartedEventHandler(EditorEvents_EditingStarted);
                        _analysis.Application.EditorEvents.EditingStopped +=new EditingStoppedEventHandler(EditorEvents_EditingStopped);
                        _analysis.Application.EditorEvents.EditsSaved +=new EditsSavedEventHandler(EditorEvents_EditsSaved);
                    }
                }
                _analysis.AnalysisClosed += new AnalysisClosedEventHandler(_analysis_AnalysisClosed);
            }

            // This is a static event and is subscribed even when there is no analysis.
            // RemoveHandlers unsubscribes it last, inside the same try block.
            RenmeLix.BasicUI.MessageBox.ErrorShown +=new RenmeLix.BasicUI.MessageBox.ErrorShownEventHandler(MsgBox_ErrorShown);
        }

        /// <summary>
        /// Remove event handlers.
        /// </summary>
        private void RemoveHandlers()
        {
            // Any exception, such as a null _analysis, is swallowed. If it is thrown before the
            // last line, the MessageBox.ErrorShown handler stays attached.
            try
            {
                _analysis.ComponentAdded -= new ComponentAddedEventHandler(_analysis_ComponentAdded);
                _analysis.ComponentChanged -= new ComponentChangedEventHandler(_analysis_ComponentChanged);
                _analysis.ComponentRemoved -= new ComponentRemovedEventHandler(_analysis_ComponentRemoved);
                _analysis.ComponentRenamed -= new ComponentRenamedEventHandler(_analysis_ComponentRenamed);
                _analysis.AfterLayerAdded -= new ComponentAddedEventHandler(_analysis_AfterLayerAdded);
                _analysis.BeforeLayerDeleted -= new ComponentRemovedEventHandler(_analysis_BeforeLayerDeleted);

                if (_analysis.Application != null)
                {
                    _analysis.Application.AnalysisLoaded -= new AnalysisLoadedEventHandler(Application_AnalysisLoaded);

                    if (_analysis.Application.EditorEvents != null)
                    {
                        _analysis.Application.EditorEvents.EditingStarted -= new EditingStartedEventHandler(EditorEvents_EditingStarted);
                        _analysis.Application.EditorEvents.EditingStopped -= new EditingStoppedEventHandler(EditorEvents_EditingStopped);
                        _analysis.Application.EditorEvents.EditsSaved -= new EditsSavedEventHandler(EditorEvents_EditsSaved);
                    }
                }
                _analysis.AnalysisClosed -= new AnalysisClosedEventHandler(_analysis_AnalysisClosed);
                RenmeLix.BasicUI.MessageBox.ErrorShown -= new RenmeLix.BasicUI.MessageBox.ErrorShownEventHandler(MsgBox_ErrorShown);
            }
            catch (Exception) { }
        }

        /// <summary>
        /// Logs analysis load event.
        /// </summary>
        /// <param name="sender"> Analysis</param>
        /// <param name="e">AnalysisEventArgs</param>
        void Application_AnalysisLoaded(object sender, AnalysisEventArgs e)
        {
            Log("Analysis loaded", ecv_EventType.AnalysisState);
        }

        /// <summary>
        /// Reset some things if an analysis is closed.
        /// </summary>
        /// <param name="sender">Analysis</param>
        void _analysis_AnalysisClosed(object sender)
        {
            Log("Analysis closed", ecv_EventType.AnalysisState);

            // Clears the suppression state so flags left by a tool or a layer operation do not
            // carry into the next analysis.
            _decisionToolRunning = false;
            _addingLayerId = Guid.Empty;
            _deletingLayerId = Guid.Empty;
        }

        /// <summary>
        /// Logs edits saved for a map (for edit start, end and save).
        /// </summary>
        /// <param name="sender">Analysis</param>
        /// <param name="e">EditingStartedEventArgs</param>
        void EditorEvents_EditsSaved(object sender, EditingStartedEventArgs e)
        {
            if (_verbose)
            {
                Log("Edits saved: map " + e.MapName, ecv_EventType.EditState);
            }
            // Set even when verbose is off, so the start and stop events that accompany a save are
            // not logged.
            _ignore = true;
        }

        /// <summary>
        /// Logs edit start event (for edit start, end and save).
        /// </summary>
        /// <param name="sender">Analysis</param>
        /// <param name="e">EditingStartedEventArgs</param>
        void EditorEvents_EditingStarted(object sender, EditingStartedEventArgs e)
        {
            if (_verbose && !_ignore)
            {
                Log("Editing started: map " + e.MapName, ecv_EventType.EditState);
            }
            // Only a new editing session clears the flag. EditingStopped leaves it unchanged.
            _ignore = false;
        }

        /// <summary>
        /// Logs edit end event (for edit start, stop and save).
        /// </summary>
        /// <param name="sender">Analysis</param>
        /// <param name="e">EditingStoppedEventArgs</param>
        void EditorEvents_EditingStopped(object sender, EditingStoppedEventArgs e)
        {
            if (_verbose && !_ignore)
            {
                String msg = "Editing stopped; edits";

                if (e.SaveEdits)
                    msg += " saved.";
                else
                    msg += " not saved.";

                Log(msg, ecv_EventType.EditState);
            }
        }

        /// <summary>
        /// Track layer delete in order to ignore events due to deleting related attributes.
        /// </summary>
        /// <param name="sender">Analysis</param>
        /// <param name="e">ComponentEventArgs</param>
        void _analysis_BeforeLayerDeleted(object sender, ComponentEventArgs e)
        {
            if (e.ComponentType == ecv_ComponentType.Layer)
            {
                // Remembered so the attribute removals cascading from this layer delete are
                // skipped in _analysis_ComponentRemoved.
                _deletingLayerId = e.Layer.ID;
            }
        }

        /// <summary>
        /// Don't ignore component add events after a layer is added.
        /// </summary>
        /// <param name="sender">Analysis</param>
        /// <param name="e">ComponentEventArgs</param>
        void _analysis_AfterLayerAdded(object sender, ComponentEventArgs e)
        {
            // The layer and its initial attributes are now in place. Later attribute additions to
            // the same layer are logged again.
            _addingLayerId = Guid.Empty;
        }

        /// <summary>
        /// Handle component added event for analysis.
        /// </summary>
        /// <param name="sender">Analysis</param>
        /// <param name="e">ComponentEventArgs</param>
        void _analysis_ComponentAdded(object sender, ComponentEventArgs e)
        {
            if (_ignoreTypes.Contains(e.ComponentType))
                return;

            // Only components of this analysis are logged. While a decision tool runs, additions
            // are logged only in verbose mode.
            bool include = e.Component.Analysis == _analysis && (!_decisionToolRunning || _verbose);

            // Attributes created together with a just-added layer are skipped so one layer
            // creation yields one entry. This check does not apply while a tool runs.
            if (include && !_decisionToolRunning && e.ComponentType == ecv_ComponentType.Attribute)
            {
                include = !e.Attribute.Layer.ID.Equals(_addingLayerId);
            }

            if (include)
            {
                String msg = "Created " + e.ComponentType.ToString() + ": ";
                msg += GetComponentDisplayName(e.Component);
                Log(msg, ecv_EventType.ComponentAdded);

                // Set after logging the layer itself, so the layer's own event is never suppressed
                // by this check.
                if (e.ComponentType == ecv_ComponentType.Layer)
                    _addingLayerId = e.Layer.ID;
            }
        }

        /// <summary>
        /// Handle component removed event for analysis.
        /// </summary>
        /// <param name="sender">Analysis</param>
        /// <param name="e">ComponentEventArgs</param>
        void _analysis_ComponentRemoved(object sender, ComponentEventArgs e)
        {
            if (_ignoreTypes.Contains(e.ComponentType))
                return;

            bool include = e.Component.Analysis == _analysis && (!_decisionToolRunning || _verbose);

            // Attributes removed as part of deleting their layer are skipped. Only the layer
            // deletion is recorded.
            if (include && !_decisionToolRunning && e.ComponentType == ecv_ComponentType.Attribute)
            {
                include = !e.Attribute.Layer.ID.Equals(_deletingLayerId);
            }

            if (include)
            {
                String msg = "Deleted " + e.ComponentType.ToString() + " " + GetComponentDisplayName(e.Component);
                Log(msg, ecv_EventType.ComponentRemoved);

                // The layer's own removal ends the suppression window started in
                // _analysis_BeforeLayerDeleted.
                if (e.ComponentType == ecv_ComponentType.Layer)
                    _deletingLayerId = Guid.Empty;
            }
        }

        /// <summary>
        /// Handle component changed event for analysis.
        /// </summary>
        /// <param name="sender">Analysis</param>
        /// <param name="e">ComponentEventArgs</param>
        void _analysis_ComponentChanged(object sender, ComponentEventArgs e)
        {
            // Changes are never logged while a decision tool runs, even in verbose mode.
            if (_decisionToolRunning || _ignoreTypes.Contains(e.ComponentType))
                return;

            // Only events flagged IsModified are logged, and only in verbose mode.
            if (_verbose && e.IsModified && e.Component.Analysis == _analysis)
            {
                String msg = "Modified " + e.ComponentType.ToString() + " " + GetComponentDisplayName(e.Component);
                Log(msg, ecv_EventType.ComponentChanged);
            }
        }

        /// <summary>
        /// Handle component renamed event for analysis.
        /// </summary>
        /// <param name="sender">Analysis</param>
        /// <param name="e">ComponentEventArgs</param>
        void _analysis_ComponentRenamed(object sender, ComponentRenamedEventArgs e)
        {
            if (_decisionToolRunning || _ignoreTypes.Contains(e.ComponentType))
                return;

            if (_verbose && e.Component.Analysis == _analysis)
            {
                String msg = "Renamed " + e.ComponentType.ToString();
                ICVAttribute attribute = e.Component as ICVAttribute;
                // Attributes get their layer name in the message, for example "Renamed Attribute
                // in layer Parcels from 'A' to 'B'".
                if (attribute != null && attribute.Layer != null)
                    msg += " in layer " +attribute.Layer.Name;

                msg += " from '" + e.OldName + "' to '" + e.Component.Name + "'";
                Log(msg, ecv_EventType.ComponentRenamed);
            }
        }

        /// <summary>
        /// Records message box errors in the log.
        /// </summary>
        void MsgBox_ErrorShown(System.Windows.Forms.IWin32Window owner, string message)
        {
            // Errors owned by a Form are logged only in verbose mode. Errors with no owner or a
            // non-Form owner are always logged.
            if (_verbose || !(owner is System.Windows.Forms.Form))
            {
                LogError(message);
            }
        }
        #endregion


        #region Helper methods
        /// <summary>
        /// get some display name that includes the name and type of component.
        /// </summary>
        /// <param name="component"></param>
        /// <returns></returns>
        String GetComponentDisplayName(ICVAnalysisComponent component)
        {
            // An empty name keeps the message concatenation in the callers from failing on a null
            // component.
            if (component == null)
                return "";

            // Attributes are shown as "Layer:Attribute" so that attributes with the same name in
            // different layers can be told apart.
            ICVAttribute attribute = component as ICVAttribute;
            if (attribute != null)
            {
                if (attribute.Layer != null)
                    return attribute.Layer.Name + ":" + attribute.Name;
                return "<Unknown Layer>:" + attribute.Name;
            }
            return component.Name;
        }
        #endregion
        #region ICVAnalysisLog members

        /// <summary>
        /// Gets/sets whether the logging is on or off. When off, events will not be logged.
        /// </summary>
        public bool LoggingOn
        {
            get { return _loggingOn; }
            // Each property setter persists the settings only when the value changes.
            set
            {
                if (_loggingOn != value)
                {
                    _loggingOn = value;
                    SaveSettings();
                }
            }
        }

        /// <summary>
        /// Gets/sets the maximum number of event entries to hold in the log.
        /// When this maximum has been exceeded, the oldest events are saved 
        /// in ArchiveFileName (CVAnalysisLogArchive.xml). The events in
        /// the archive can be added to the log by calling LoadArchive().
        /// </summary>
        public int MaxNumberEvents
        {
            get { return _maxNumEvents; }
            // There is no range check. With a value of 0 or less, Save keeps only the newest event
            // in the log file and sends all others to the archive.
            set
            {
                if (_maxNumEvents != value)
                {
                    _maxNumEvents = value;
                    SaveSettings();
                }
            }
        }

        /// <summary>
        /// Gets/sets whether the table should list all of the possible analysis events.
        /// </summary>
        public bool Verbose
        {
            get { return _verbose; }
            set
            {
                if (_verbose != value)
                {
                    _verbose = value;
                    SaveSettings();
                }
            }
        }
        /// <summary>
        /// Gets the Maximum number of log events to save before transferring events to the Archive xml. This is the
        /// value that is defaulted to when a new analysis is loaded.
        /// </summary>
        public int DefaultMaxNumberEvents
        {
            get { return _defaultMaxNumEvents; }
        }

        /// <summary>
        /// Determines whether the AnalysisLogArchive file exists. 
        /// </summary>
        public bool HasArchive
        {
            // Depends on _logFile, which is set in Start.
            get { return System.IO.File.Exists(ArchiveFileName); }
        }

        /// <summary>
        /// Adds an event to log.
        /// </summary>
        /// <param name="message">message to be saved</param>
        /// <param name="type">event type</param>
        public void Log(String message, ecv_EventType type)
        {
            // Does nothing when logging is off, including errors passed through LogError.
            if (!_loggingOn)
                return;

            AnalysisEvent item = new AnalysisEvent(_user, message, type);

            // Drops an event equal to the newest one (same type, message and user within 2
            // seconds). Only index 0 is compared, so an older duplicate is still added.
            if (this.Count == 0 || !base[0].Equals(item))
            {
                // Inserted at index 0 to keep the list newest first. Save and Export write entries
                // in this order.
                this.Insert(0, item);

                if (ListChanged != null)
                    ListChanged(this, new CVListEventArgs(ListChangedType.ItemAdded, 0, item));
            }
        }

        /// <summary>
        /// Adds an error msg event.
        /// </summary>
        /// <param name="message">error message</param>
        public void LogError(String message)
        {
            Log(message, ecv_EventType.Error);
        }

        /// <summary>
        /// Adds decision tool start event.
        /// </summary>
        /// <param name="toolName">name of decision tool</param>
        public void LogDecisionToolStart(String toolName)
        {
            // The flag is a single bool. Finishing any tool clears it, even if other tools are
            // still in _runningTools.
            _decisionToolRunning = true;

            if (!_runningTools.Contains(toolName))
                _runningTools.Add(toolName);

            Log(toolName +" started.", ecv_EventType.DecisionTool);
        }

        /// <summary>
        /// Adds decision tool complete/finish event.
        /// </summary>
        /// <param name="toolName">name of decision tool</param>
        /// <param name="runComplete">false if tool didn't complete (ended prematurely)</param>
        public void LogDecisionToolFinish(String toolName, bool runComplete)
        {
            // Cleared even when toolName was never started. In that case no message is logged.
            _decisionToolRunning = false;
            
            if (_runningTools.Contains(toolName))
            {
                _runningTools.Remove(toolName);
                String terms = runComplete? " complete." : " finished, but incomplete.";
                Log(toolName + terms, ecv_EventType.DecisionTool);
            }
        }

        #endregion
        #region event log utilities
        /// <summary>
        /// Load settings and an existing log file, if it exists.
        /// </summary>
        void Load()
        {
            // Defaults are applied first so values missing from the extended properties keep their
            // configured defaults. The file is then read after the settings.
            SetPropertiesToDefaults();
            LoadSettings();
            ReadLogFile(_logFile);

            // A freshly loaded log has not written anything to the archive yet, so the next
            // overflow does not trim it.
            _archiveIndex = 0;
        }

        /// <summary>
        /// Load log settings from the Analysis Extended Properties.
        /// </summary>
        internal void LoadSettings()
        {
            // A cast failure on any entry skips that entry and the ones after it. Values already
            // read are kept.
            try
            {
                IDictionary properties = _analysis.GetExtendedProperties(propertyName);

                if (properties != null)
                {
                    if (properties.Contains("LoggingOn"))
                        _loggingOn = (bool)properties["LoggingOn"];

                    if (properties.Contains("VerboseLoggingOn"))
                        _verbose = (bool)properties["VerboseLoggingOn"];

                    if (properties.Contains("MaxNumEvents"))
                        _maxNumEvents = (int)properties["MaxNumEvents"];
                }
            }
            catch (Exception) { }
        }

        /// <summary>
        /// Appends the events from logFile to this list in file order (newest first, as Save writes
        /// them). Returns true only when the file exists, parses, and has an AnalysisLog root.
        /// Events added before a parse failure stay in the list.
        /// </summary>
        internal bool ReadLogFile(String logFile)
        {
            bool readFile = false;

            if (System.IO.File.Exists(logFile))
            {
                try
                {
                    XDocument doc;
                    using (XmlReader reader = XmlReader.Create(logFile, CreateReaderSettings()))
                    {
                        doc = XDocument.Load(reader);
                    }
                    XElement element = doc.Element(logName);
                    if (element != null)
                    {
                        String str;
                        XElement events = element.Element(eventsName);
                        if (events != null)
                        {
                            AnalysisEvent item;
                            foreach (XElement eventElement in events.Elements(eventName))
                            {
                                item = new AnalysisEvent();
                                item.Message = ReadChildElementValue(eventElement, messageName);
                                item.UserNotes = ReadChildElementValue(eventElement, notesName);
                                item.User = ReadChildElementValue(eventElement, userName);
                                
                                str = ReadChildElementValue(eventElement, timeName);
                                DateTime time;
                                // An unreadable or missing time becomes DateTime.MinValue, so the
                                // event still loads.
                                if (DateTime.TryParse(str, out time))
                                    item.TimeStamp = time;
                                else
                                    item.TimeStamp = DateTime.MinValue;
 
                                str = ReadChildElementValue(eventElement, typeName);
                                // An unknown or empty type name leaves the event type at its
                                // constructor default of Other.
                                if (Enum.IsDefined(typeof(ecv_EventType), str))
                                {
                                    item.EventType = (ecv_EventType)Enum.Parse(typeof(ecv_EventType), str);
                                }
                                this.Add(item);
                            }
                        }
                        readFile = true;
                    }
                }
                catch (Exception e)
                {
                    // The error goes through Log, so it is recorded only when logging is on.
                    LogError("Error loading events: " + e.Message);
                    readFile = false;
                }
            }
            return readFile;
        }

        /// <summary>
        /// Reader settings that neither process DTDs nor resolve external entities.
        /// </summary>
        /// <returns>the reader settings</returns>
        static XmlReaderSettings CreateReaderSettings()
        {
            XmlReaderSettings settings = new XmlReaderSettings();
            settings.DtdProcessing = DtdProcessing.Ignore;
            settings.XmlResolver = null;
            return settings;
        }

        /// <summary>
        /// Helper method to find a child element with a given childname and return the element's value.
        /// </summary>
        /// <param name="element">parent element</param>
        /// <param name="childName">name of child for which to look.</param>
        /// <returns>child element's value</returns>
        String ReadChildElementValue(XElement element, String childName)
        {
            // A missing child yields "" rather than null, so loaded events never have null text
            // fields.
            XElement child = element.Element(childName);
            if (child != null)
                return child.Value;
            else
                return "";
        }
        /// <summary>
        /// Save log settings to the Analysis Extended Properties.
        /// </summary>
        void SaveSettings()
        {
            IDictionary dict = new Hashtable();
            dict["LoggingOn"] = _loggingOn;
            dict["VerboseLoggingOn"] = _verbose;
            dict["MaxNumEvents"] = _maxNumEvents;

            // The whole settings dictionary is replaced on every save.
            _analysis.SetExtendedProperties(propertyName, dict);
        }

        /// <summary>
        /// Save log and index to files
        /// </summary>
        public void Save()
        {
            // Writes the first MaxNumberEvents events to the log file and prepends the rest to the
            // archive. For example, with a maximum of 100 and 130 events, the log file gets the
            // newest 100 and the archive gets the other 30 at its front. _archiveIndex then
            // becomes 30, so the next Save replaces those 30 instead of adding them again.
            SaveSettings();

            XDocument doc = new XDocument();
            XElement element = new XElement(logName);

            element.Add(new XAttribute(logID, _analysis.ID.ToString()));
            element.Add(new XAttribute(logAnalysis, _analysis.Name));

            XElement events = new XElement(eventsName);

            int count = 0;
            XElement eventElement;

            bool initialFile = true;
            String logFile = this._logFile;

            events= new XElement(eventsName);
            foreach (AnalysisEvent item in this)
            {
                eventElement = CreateEventXElement(item);
                events.Add(eventElement);

                count++;
                // The log file is written as soon as the limit is reached. The remaining events
                // collect in a fresh Events element bound for the archive.
                if (initialFile && count >= _maxNumEvents)
                {
                    // start the archive file
                    element.Add(events);
                    doc.Add(element);
                    doc.Save(logFile);

                    events = new XElement(eventsName);

                    initialFile = false;
                    count = 0;
                }
            }
 
            // If the event count equals the limit exactly, count is 0 here and the archive file is
            // left untouched.
            if (count > 0 && !initialFile)
            {
                logFile = ArchiveFileName;

                if (System.IO.File.Exists(logFile))
                {
                    using (XmlReader reader = XmlReader.Create(logFile, CreateReaderSettings()))
                    {
                        doc = XDocument.Load(reader);
                    }
                    element = doc.Element(logName);

                    if (element != null)
                    {
                        XElement existingEvents = element.Element(eventsName);

                        // Removes the archive entries written by the previous save or pulled in by
                        // LoadArchive. Those events are still in this list and are about to be
                        // written again.
                        for (int i = 0; i < this._archiveIndex; i++)
                        {
                            if (existingEvents.Elements(eventName).Count() == 0)
                                break;

                            existingEvents.Elements(eventName).ElementAt(0).Remove();
                        }

                        // Overflow events are older than the log file's events but newer than the
                        // rest of the archive, so they go at its front.
                        existingEvents.AddFirst(events.Elements(eventName));
                    }
                }
                else
                {
                    doc = new XDocument();
                    element = new XElement(logName);
                    element.Add(new XAttribute(logID, _analysis.ID.ToString()));
                    element.Add(new XAttribute(logAnalysis, _analysis.Name));
                    element.Add(events);
                    doc.Add(element);
                }
                doc.Save(logFile);

                this._archiveIndex = count;
            }
            else if (initialFile)
            {
                // The limit was not reached, so everything goes into the log file and the archive
                // is not touched.
                element.Add(events);
                doc.Add(element);
                doc.Save(logFile);
            }
        }

        /// <summary>
        /// Creates an event element from the AnalysisEvent
        /// </summary>
        ///<param name="item">AnalysisEvent for which to create an event element</param>
        /// <returns>The new event element.</returns>
        XElement CreateEventXElement(AnalysisEvent item)
        {
            XElement eventElement = new XElement(eventName);

            eventElement.Add(NewElement(timeName, item.TimeStamp.ToString()));
            eventElement.Add(NewElement(userName, item.User));
            eventElement.Add(NewElement(typeName, item.EventType.ToString()));
            eventElement.Add(NewElement(messageName, item.Message));
            eventElement.Add(NewElement(notesName, item.UserNotes));

            return eventElement;
        }

        /// <summary>
        /// Create a new element, with a name and value
        /// </summary>
        ///<param name="name">name of new element</param>
        ///<param name="value">text value of new element</param>
        /// <returns>The new element.</returns>
        XElement NewElement(String name, String value)
        {
            return new XElement(name, value);
        }

        /// <summary>
        /// For a log named folder\CVAnalysisLog.xml this gives folder\CVAnalysisLogArchive.xml. An
        /// empty _logFile yields a bare file name relative to the working directory.
        /// </summary>
        string ArchiveFileName
        {
            get 
            {
                String fileBase = Path.GetFileNameWithoutExtension(_logFile);
                String ext = Path.GetExtension(_logFile);
                String folder = String.IsNullOrEmpty(_logFile) ? null : Path.GetDirectoryName(_logFile);
                return Path.Combine(folder ?? "", fileBase + "Archive" + ext);
            }
        }

        /// <summary>
        /// Exports the log to a comma delimited text file.
        /// </summary>
        /// <param name="fileName">name and path of new comma delimited file</param>
        /// <param name="exportAll">flag if should export archive, as well as log</param>
        public void Export(String fileName, bool exportAll)
        {
            String delimiter = ",";

            StreamWriter writer = null;
            // FileMode.Create overwrites an existing file. The writer is closed only at the end of
            // the method, so an exception leaves it open.
            writer = new StreamWriter(new FileStream(fileName, FileMode.Create));

            writer.Write("\"Time\"" + delimiter);
            writer.Write("\"User\"" + delimiter);
            writer.Write("\"EventType\"" + delimiter);
            writer.Write("\"Message\"" + delimiter);
            writer.Write("\"Notes\"");
            writer.Write(Environment.NewLine);

            foreach (AnalysisEvent item in this)
            {
                WriteEvent(writer, item, delimiter);
            }

            // Archive rows follow the log rows, continuing in newest-first order.
            if (exportAll && File.Exists(ArchiveFileName))
            {
                AnalysisEventLog archiveEvents = new AnalysisEventLog(_analysis);
                // Logging is turned off on the temporary log so its own read errors are not
                // recorded.
                archiveEvents._loggingOn = false;
                if (archiveEvents.ReadLogFile(ArchiveFileName))
                {
                    foreach (AnalysisEvent item in archiveEvents)
                    {
                        WriteEvent(writer, item, delimiter);
                    }
                }
            }

            writer.Flush();
            writer.Close();
        }

        /// <summary>
        /// Saves an event to the csv file.
        /// </summary>
        void WriteEvent(StreamWriter writer, AnalysisEvent item, String delimiter)
        {
            // Only the message and notes are quoted. The time, user and type are written as they
            // are.
            writer.Write(item.TimeStamp.ToString() + delimiter);
            writer.Write(item.User + delimiter);
            writer.Write(item.EventTypeString + delimiter);
            writer.Write("\"" + item.Message + "\"" + delimiter);

            // An empty notes value leaves the last column blank.
            if (!String.IsNullOrEmpty(item.UserNotes))
                writer.Write("\"" + item.UserNotes + "\"");

            writer.Write(Environment.NewLine);
        }


        /// <summary>
        /// Loads all of the event objects in the LogArchive file, and appends them onto the log.
        /// </summary>
        public bool LoadArchive()
        {
            // The temporary log reads with logging off so read errors do not add entries.
            AnalysisEventLog archive = new AnalysisEventLog(_analysis);
            archive._loggingOn = false;
            if (archive.ReadLogFile(ArchiveFileName))
            {
                if (archive.Count > 0)
                {
                    // Marks these archive events as already present in the list. The next Save
                    // then removes them from the archive's front before rewriting the overflow, so
                    // they are not duplicated.
                    int alreadyPresent = this._archiveIndex;
                    this._archiveIndex = archive.Count;

                    // Archive events are older, so they are appended after the current events to
                    // keep the list newest first. Leading archive events already in the list are
                    // not added again.
                    this.AddRange(archive.Skip(alreadyPresent));

                    if (ListChanged != null)
                        ListChanged(this, new CVListEventArgs(ListChangedType.Reset, -1));
                }
                return true;
            }
            else
            {
                // Also returned when the archive file does not exist.
                return false;
            }
        }
        #endregion
        #region private methods
        /// <summary>
        /// Sets the value of _loggingOn, _verbose and _maxNumEvents based on user's environment configuration settings
        /// </summary>
        private void SetPropertiesToDefaults()
        {
            // Static defaults are applied first. Parseable config strings then override them, and
            // empty or invalid strings keep the defaults.
            _loggingOn = EnvironmentConfigSettings.DefaultAnalysisLog_LogEvents;
            _verbose = EnvironmentConfigSettings.DefaultAnalysisLog_Verbose;
            _maxNumEvents = EnvironmentConfigSettings.DefaultAnalysisLog_MaxNumEvents;

            EnvironmentConfigSettings config = GetEnvironmentConfiguration(true);
            if (config != null)
            {
                String str = config.LogAnalysisEvents;
                bool val = true;
                if (!String.IsNullOrEmpty(str))
                {
                    if (bool.TryParse(str, out val))
                        _loggingOn = val;
                }

                str = config.LogAnalysisEvents_Verbose;
                if (!String.IsNullOrEmpty(str))
                {
                    if (bool.TryParse(str, out val))
                        _verbose = val;
                }

                str = config.MaxNumAnalysisEvents;
                int iVal;
                if (!String.IsNullOrEmpty(str))
                {
                    if (int.TryParse(str, out iVal))
                    {
                        this._maxNumEvents = iVal;
                        // _defaultMaxNumEvents changes only here. Without a parseable config value
                        // it keeps its previous value (0 on a new instance).
                        this._defaultMaxNumEvents = iVal;
                    }
                }
            }

            _decisionToolRunning = false;
            // This method runs from the constructor before the list exists, hence the null check.
            if (_runningTools != null)
                _runningTools.Clear();
            _addingLayerId = Guid.Empty;
            _deletingLayerId = Guid.Empty;
            _ignore = false;
        }

        /// <summary>
        /// Returns null when there is no analysis or collection, or when the lookup or cast throws.
        /// </summary>
        private EnvironmentConfigSettings GetEnvironmentConfiguration(bool createIfMissing)
        {

            try
            {
                EnvironmentConfigSettings settings = null;
                if (_analysis != null)
                {
                    ICVConfigCollection collection = _analysis.Application.ConfigurationSettingsCollection;
                    if (collection != null)
                    {
                        settings = (EnvironmentConfigSettings)collection.GetItem(typeof(EnvironmentConfigSettings), createIfMissing);
                    }
                }
                return settings;
            }
            catch (Exception)
            {
                return null;
            }
        }
        #endregion
    }
}
