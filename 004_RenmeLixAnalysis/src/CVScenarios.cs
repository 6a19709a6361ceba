/*
 * Keeps the analysis's scenarios as a collection and keeps them in step with the data frames of
 * the map document. Initialize subscribes to the document's data-frame added, renamed and removed
 * events and copies group-layer settings from the base scenario to the other scenarios. The
 * user-facing methods (CreateNewScenario, RenameScenario, DeleteScenario) work through the
 * document, and its events come back into the handlers below. During CreateNewScenario the
 * _bMyEvent flag and the _sNewScenario* fields carry the user's choices into DataFrameAdded, which
 * builds the scenario and leaves it in _AddedScenario for CreateNewScenario to return. Renames
 * also rewrite scenario references inside indicator and attribute formulas, and the first item in
 * the collection serves as the base scenario.
 */
using System;
using System.Windows.Forms;
using System.Collections;

using RenmeLix.Utility;

using ESRI.ArcGIS.Geodatabase;
using ESRI.ArcGIS.Carto;
using ESRI.ArcGIS.esriSystem;

using IWorkspace = ESRI.ArcGIS.Geodatabase.IWorkspace;
using IFeatureWorkspace = ESRI.ArcGIS.Geodatabase.IFeatureWorkspace;
using IWorkspaceFactory = ESRI.ArcGIS.Geodatabase.IWorkspaceFactory;
using ESRI.ArcGIS.Display;

using RenmeLix.BasicUI;
using MessageBox = RenmeLix.BasicUI.MessageBox;
using ProgressBar = RenmeLix.BasicUI.ProgressBar;
using MessageBoxButtons = RenmeLix.BasicUI.MessageBoxButtons;
using MessageBoxIcon = RenmeLix.BasicUI.MessageBoxIcon;


namespace RenmeLix.Analysis
{
    /// <summary>
    /// Scenario collection for one analysis. An int key is read as an ArcMap frame ID; any other
    /// key goes to the base collection, which the code also searches by scenario name.
    /// </summary>
    internal class CVScenarios : CVComponentCollectionBase, ICVScenarioCollection
    {
        /// <summary>
        /// Only stores the analysis; the document events are not hooked until Initialize runs.
        /// </summary>
        public CVScenarios(ICVAnalysis Analysis)
        {
            _Analysis = Analysis;
        }

        /// <summary>
        /// Disposes each child scenario, unhooks the document events, drops both references and
        /// empties the collection. A second call, such as the one from the finalizer, loops over an
        /// empty collection and finds _Document already null.
        /// </summary>
        public void Dispose()
        {
            // clean up my children
            foreach (ICVScenario _scenario in this)
            {
                _scenario.Dispose();
            }
            // Must run before _Document is nulled, because RemoveDocumentHandlers returns early
            // when _Document is null and would then leave the handlers attached.
            RemoveDocumentHandlers();
            _Document = null;
            _Analysis = null;

            Clear();
        }
        /// <summary>
        /// Finalizer; it runs the same teardown as an explicit Dispose.
        /// </summary>
        ~CVScenarios()
        {
            Dispose();
        }


        /// <summary>
        /// Owning analysis. Document, Application, Indicators, Attributes and the event-raising
        /// methods are all reached through it.
        /// </summary>
        private ICVAnalysis _Analysis = null;

        /// <summary>
        /// Document whose data-frame events are currently hooked. It is kept so the same instance
        /// can be unhooked later.
        /// </summary>
        private ICVDocument _Document = null;

        /// <summary>
        /// Name of the scenario being created. It is set either by CreateNewScenario or by the
        /// dialog in DataFrameAdded, and DataFrameAdded reads it when it builds the scenario.
        /// </summary>
        private string _sNewScenarioName = null;
        /// <summary>
        /// Description of the scenario being created; the non-dialog path leaves it empty.
        /// </summary>
        private string _sNewScenarioDescript = null;
        /// <summary>
        /// Name of the scenario to use as the template. Its values seed the new scenario, and the
        /// new map is conformed to it.
        /// </summary>
        private string _sNewScenarioTemplate = null;

        /// <summary>
        /// Scenario built by DataFrameAdded during the current CreateNewScenario call. It stays
        /// null when the dialog is cancelled or creation fails, so the caller receives null.
        /// </summary>
        private ICVScenario _AddedScenario = null;

        /// <summary>
        /// True only while CreateNewScenario is running. It tells DataFrameAdded that the frame was
        /// requested here, so the confirmation prompt and the second dialog are skipped.
        /// </summary>
        private bool _bMyEvent = false;

        /// <summary>
        /// Does nothing when no document has been assigned yet.
        /// </summary>
        private void AddDocumentHandlers()
        {
            if (_Document == null) return;
            _Document.DataFrameAdded += new DataFrameAddedEventHandler(_Document_DataFrameAdded);
            _Document.DataFrameRenamed += new DataFrameRenamedEventHandler(_Document_DataFrameRenamed);
            _Document.DataFrameRemoved += new DataFrameRemovedEventHandler(_Document_DataFrameRemoved);
        }
        /// <summary>
        /// Unhooking with new delegate instances works because C# delegate removal matches on
        /// target and method, not on the delegate instance.
        /// </summary>
        private void RemoveDocumentHandlers()
        {
            if (_Document == null) return;
            _Document.DataFrameAdded -= new DataFrameAddedEventHandler(_Document_DataFrameAdded);
            _Document.DataFrameRenamed -= new DataFrameRenamedEventHandler(_Document_DataFrameRenamed);
            _Document.DataFrameRemoved -= new DataFrameRemovedEventHandler(_Document_DataFrameRemoved);
        }

        /// <summary>
        /// Unhooks from any previous document first, so repeated calls or a change of document
        /// never leave the handlers attached twice.
        /// </summary>
        public void Initialize()
        {
            RemoveDocumentHandlers();
            _Document = Analysis.Document;
            AddDocumentHandlers();

            // The handlers stay attached even when this early return is taken, so frame events are
            // still handled before the later Initialize call.
            if (Analysis.Document.Document == null) return; // ArcMap not running, during load, e.g.  Initialize will be called later

            // turn off everything and initialize
            ValidateGroupLayers();
            // Each scenario is initialised only after the group layers have been validated.
            foreach (ICVScenario _scenario in this)
            {
                _scenario.Init();
            }
        }

        private ICVAnalysis Analysis
        {
            get
            {
                return _Analysis;
            }
        }

        /// <summary>
        /// Removes a scenario by name with no prompt; an unknown name does nothing. The scenario's
        /// values are deleted before the scenario leaves the collection, and listeners receive the
        /// removed scenario object.
        /// </summary>
        private void DeleteScenarioWrapper(string Name)
        {
            ICVScenario _scenario = this[Name];
            if (_scenario != null)
            {
                LogFile.Log("Delete scenario (CVScenarios::DeleteScenario) : " + Name);
                // delete all values related to this scenario
                CVValues.DeleteValues(_scenario);
                // delete the scenario
                base.Remove(_scenario);
                Analysis.RaiseComponentRemoved(new ComponentEventArgs(_scenario));

                Analysis.Dirty = true;
            }
        }

        /// <summary>
        /// Renames by current name and throws a critical AnalysisException when the name is not
        /// found. Returns the name that was actually applied.
        /// </summary>
        private string RenameScenarioWrapper(string Name, string NewName)
        {
            ICVScenario _target = this[Name];
            if (_target == null)
            {
                throw new AnalysisException("Cannot find scenario with name: " + Name, ecv_ErrorLevel.Critical);
            }

            // GetValidName is used only when the names differ ignoring case. A case-only change
            // such as "Alt" to "ALT" is therefore applied exactly as given.
            if (Name.ToLower() != NewName.ToLower())
            {
                NewName = GetValidName(NewName);
            }
            LogFile.Log("Rename scenario (CVScenarios::RenameScenario) : " + Name + " -> " + NewName);
            _target.Name = NewName;

            // Runs after the Name assignment because RepairFormulaReferences reads the new name
            // from scenario.Name.
            RepairFormulaReferences(_target, Name);

            Analysis.RaiseComponentRenamed(new ComponentRenamedEventArgs(Name, _target));
            Analysis.Dirty = true;

            return NewName;
        }
        /// <summary>
        /// Renames by ID and always passes the new name through GetValidName, so the applied name
        /// may differ from the one requested.
        /// </summary>
        private string RenameScenarioWrapper(System.Guid ID, string NewName)
        {
            ICVScenario _target = this[ID];
            if (_target == null)
            {
                throw new AnalysisException("Cannot find scenario with ID: " + ID.ToString(), ecv_ErrorLevel.Critical);
            }
            string oldName = _target.Name;

            // don't bother checking if the new name is different, because renaming a data frame should not happen otherwise
            NewName = GetValidName(NewName);
            _target.Name = NewName;

            RepairFormulaReferences(_target, oldName);

            Analysis.RaiseComponentRenamed(new ComponentRenamedEventArgs(oldName, _target));
            Analysis.Dirty = true;

            return NewName;
        }
        /// <summary>
        /// Rewrites scenario lookups in every indicator formula and every attribute formula from
        /// oldName to the scenario's current name. A ComponentChanged event is raised only for
        /// components whose formula RenameLookup reported as changed.
        /// </summary>
        private void RepairFormulaReferences(ICVScenario scenario, string oldName)
        {
            // Repair formula references to a scenario by name. Can't do this in CVIndicator or CVAttribute because those guys don't
            // know how to repair formulas - only CVFormulaInfo knows that

            string newName = scenario.Name;
            ICVFormula formula = null;

            ICVCollection indicators = Analysis.Indicators;
            foreach (ICVIndicator indicator in indicators)
            {
                // This ordinal substring test is only a quick filter. A formula that mentions
                // "Base2" passes it for an old name of "Base", and RenameLookup then decides
                // whether a scenario lookup really matches.
                if (indicator.FormulaString.IndexOf(oldName) >= 0)
                {
                    formula = indicator.Formula;
                    // Empty or missing formulas are skipped.
                    if (formula != null && !formula.IsEmpty &&
                        CVFormulaInfo.RenameLookup(formula, "scenario", oldName, "", newName, ""))
                    {
                        // Only call unlocked SetFormulaString if the indicator FormulaConditions include FormulaChanged
                        if ( indicator.IsLinked ||
                            (indicator.FormulaConditions & ecv_FormulaExecutionCondition.FormulaChanged) != ecv_FormulaExecutionCondition.FormulaChanged )
                        {
                            indicator.SetFormulaString(formula.FormattedString, false); // performs type checking
                            formula = indicator.Formula; // indicator's CVFormula was changed, so re-assign
                        }
                        else
                        {
                            // Taken when the indicator is not linked and its conditions include
                            // FormulaChanged.
                            indicator.SetFormulaString(formula.FormattedString, true);
                        }
                        Analysis.RaiseComponentChanged(new ComponentEventArgs(indicator));
                    }
                }
            }

            // Same pass over attributes. Here the second branch assigns the FormulaString property
            // instead of calling SetFormulaString.
            ICVCollection attributes = Analysis.Attributes;
            foreach (ICVAttribute attribute in attributes)
            {
                if (attribute.FormulaString.IndexOf(oldName) >= 0)
                {
                    formula = attribute.Formula;
                    if (formula != null && !formula.IsEmpty &&
                        CVFormulaInfo.RenameLookup(formula, "scenario", oldName, "", newName, ""))
                    {
                        // Only call unlocked SetFormulaString if the attribute FormulaConditions include FormulaChanged
                        if ( attribute.IsLinked  ||
                            (attribute.FormulaConditions & ecv_FormulaExecutionCondition.FormulaChanged) != ecv_FormulaExecutionCondition.FormulaChanged )
                        {
                            attribute.SetFormulaString(formula.FormattedString); // performs type checking
                            formula = attribute.Formula; // attribute's CVFormula was changed, so re-assign
                        }
                        else
                        {
                            attribute.FormulaString = formula.FormattedString;
                        }
                        Analysis.RaiseComponentChanged(new ComponentEventArgs(attribute));
                    }
                }
            }
        }

        /// <summary>
        /// Empties the collection without disposing the scenarios or unhooking the document events.
        /// </summary>
        internal void ClearScenarios()
        {
            Clear();
        }


        /// <summary>
        /// An int key is treated as a frame ID: it is resolved to a scenario through the indexer,
        /// and that scenario's position is then looked up. Any other key goes straight to the base
        /// implementation.
        /// </summary>
        public override int IndexOf(object Key)
        {
            if (Key is int)
            {
                ICVScenario _find = null;
                _find = this[Key];
                return base.IndexOf(_find);
            }
            return base.IndexOf(Key);
		}

        /// <summary>
        /// For each group layer in the base scenario's map that has a layer ID, finds the matching
        /// group layer in every other scenario's map. It tags that layer's properties extension
        /// with the base layer ID, DYNAMIC false and the analysis ID. Nothing happens when there is
        /// no base scenario or it has no map.
        /// </summary>
        private void ValidateGroupLayers()
        {
            // group layers from the "base" scenario (the first scenario that was created in this analysis - or Scenario 0)
            // will have their important attribtues replicated in all group layers with the same name in sub scenarios - this allows
            // group layers to work similarly across scenarios even when modified within scenarios
            if (this.BaseScenario != null && this.BaseScenario.Map != null)
            {
                ILayer _pBaseLayer;
                ILayer _pCurLayer;
                ICompositeLayer _pBaseGroup;
                ICompositeLayer _pGrpTest;
                ILayerExtensions _pLyrExtensions;
                ILayerPropertiesExtension _pPropertiesExt;

                bool findLayer = false;

                // Only layers of the type identified by this string are returned; the same
                // identifier is used for the per-scenario search below.
                IEnumLayer _baseGroups = ArcHelper.GetLayers(this.BaseScenario.Map, "{EDAD6644-1810-11D1-86AE-0000F8751720}");
                if (_baseGroups != null)
                {
                    _baseGroups.Reset();
                    while ((_pBaseLayer = _baseGroups.Next()) != null)
                    {
                        // found a group layer
                        _pBaseGroup = _pBaseLayer as ICompositeLayer;
                        if (_pBaseGroup != null)
                        {
                            int id = ArcHelper.GetLayerId(_pBaseLayer);
                            // Group layers without a layer ID (-1) are not replicated.
                            if (id != -1)
                            {
                                foreach (CVScenario _scenario in this)
                                {
                                    // skip the base scenario
                                    if (_scenario != this.BaseScenario)
                                    {
                                        findLayer = false;

                                        // get the group layer to replicate the base scenario with the same ID and if not found, with the same name
                                        _pCurLayer = ArcHelper.GetLayer(_scenario.Map, id, "{BB6A78CA-9C28-4F75-899F-DFF65174082C}");
                                        _pGrpTest = _pCurLayer as ICompositeLayer;

                                        // it might be wrong if has the wrong name or number of layers, so check that
                                        if ((_pGrpTest == null && _pCurLayer == null) || ((ILayer)_pGrpTest).Name != _pBaseLayer.Name || _pGrpTest.Count != _pBaseGroup.Count)
                                        {
                                            IEnumLayer _curLayers = ArcHelper.GetLayers(_scenario.Map, "{EDAD6644-1810-11D1-86AE-0000F8751720}");
                                            // Fallback search: takes the first group layer whose
                                            // name and child count both equal the base group's.
                                            while ((_pCurLayer = _curLayers.Next()) != null)
                                            {
                                                if (_pCurLayer.Name == _pBaseLayer.Name && ((ICompositeLayer)_pCurLayer).Count == _pBaseGroup.Count)
                                                {
                                                    _pGrpTest = (ICompositeLayer)_pCurLayer;
                                                    break;
                                                }
                                            }
                                            // Marks that the name-and-count search ran; the
                                            // properties below are written only when this is true
                                            // and a composite layer is in hand.
                                            findLayer = true;
                                        }

                                        if (findLayer && null != _pGrpTest)
                                        {   // found the right group layer
                                            _pLyrExtensions = _pGrpTest as ILayerExtensions;
                                            _pPropertiesExt = ArcHelper.GetLayerPropertyExtension(_pLyrExtensions);
                                            if (_pPropertiesExt == null)
                                            {
                                                // A group with no properties extension gets a new
                                                // one attached, so there is somewhere to store the
                                                // ID and properties.
                                                _pPropertiesExt = new LayerPropertiesExtension();
                                                _pLyrExtensions.AddExtension(_pPropertiesExt);
                                            }
                                            _pPropertiesExt.LayerID = id;
                                            IPropertySet _pPSet = (IPropertySet)_pPropertiesExt;
                                            _pPSet.SetProperty("DYNAMIC", false);
                                            // The "B" format writes the GUID as hyphenated hex
                                            // digits inside braces.
                                            _pPSet.SetProperty("ANALYSIS_ID", Analysis.ID.ToString("B"));
                                        }
                                    }
                                }
                            }

                        }
                    }
                }
            }
        }

        /// <summary>
        /// Yes/No prompt whose default button is No (Button2). Any result other than Yes returns
        /// false.
        /// </summary>
        private bool ConfirmDeleteScenario(string ScenarioName)
        {
            string sPrompt = CVResourceLoader.CreateString("msg_confirmscenariodelete", ScenarioName);
            string sTitle = CVResourceLoader.LoadString("title_confirmdelete", true);

            DialogResult result = DialogResult.None;
            bool bRet = false;

            result = RenmeLix.BasicUI.MessageBox.Show(Analysis.Application.FormsManager.AppWindow,
                                                            sPrompt, sTitle,
                                                            MessageBoxButtons.YesNo, MessageBoxIcon.Question,
                                                            MessageBoxDefaultButton.Button2);

            switch (result)
            {
                case DialogResult.Yes:
                    bRet = true;
                    break;
                case DialogResult.No:
                    bRet = false;
                    break;
            }
            return bRet;
        }

        /// <summary>
        /// This is a public method called by user to delete a scenario, as opposed to undo or
        /// other events that call DeleteScenario
        /// </summary>
        /// <returns>whether or not the user clicked YES to delete the scenario.</returns>
        public bool DeleteScenario(object Key, bool DeleteDataFrame)
        {
            // Returns false without a prompt when the key matches no scenario. Failures are
            // wrapped with the key and shown to the user instead of propagating, and the result
            // then stays false.
            bool _bRet = false;

            try
            {
                RenmeLix.Utility.LogFile.Log("Delete Scenario (ApplicationManager::DeleteScenario)");

                // At least one scenario must always remain. With a count of 1 the user is warned
                // and nothing is deleted.
                if (this.Count <= 1)
                {
                    string sPrompt = CVResourceLoader.CreateString("msg_DeleteScenario");
                    string sTitle = CVResourceLoader.CreateString("title_DeleteScenario");
                    RenmeLix.BasicUI.MessageBox.Show(Analysis.Application.FormsManager.AppWindow, sPrompt, sTitle,
                                                            MessageBoxButtons.OK, MessageBoxIcon.Exclamation,
                                                            MessageBoxDefaultButton.Button1);
                    _bRet = false;
                }
                else
                {
                    ICVScenario _delete = null;
                    // The key may be a scenario name or an int frame ID.
                    _delete = this[Key];
                    if (_delete != null)
                    {
                        // confirm with user that it's ok to delete
                        bool bConfirmed = ConfirmDeleteScenario(_delete.Name);
                        if (bConfirmed)
                        {
                            // The scenario is removed by name before its map is deleted.
                            // DataFrameDeleted passes false for DeleteDataFrame because there the
                            // document is already removing the frame.
                            DeleteScenarioWrapper(_delete.Name);

                            if (DeleteDataFrame)
                            {
                                Analysis.Document.DeleteMap(_delete.Name);
                            }
                            // make sure the name is no longer in the list of fields that can be assigned a value in ScenarioLayers
                            ArcHelper.DeleteScenarioFromDynamicLayers(Analysis, _delete.Name);
                        }
                        // DataFrameDeleted inverts this value to decide whether the document
                        // cancels the frame removal.
                        _bRet = bConfirmed;
                    }

                }
            }
            catch (System.Exception e)
            {
                try
                {
                    throw new CVApplicationException("Error deleting scenario: " + Key.ToString(), e, ecv_ErrorLevel.Critical);
                }
                catch (CVException _gmerr)
                {
                    RenmeLix.BasicUI.CVError.ShowError(Analysis.Application.FormsManager.AppWindow, _gmerr);
                }
            }

            return _bRet;
        }

        /// <summary>
        /// Same as CreateNewScenario(Name, ShowDialog).
        /// </summary>
        public ICVScenario NewScenario(string Name, bool ShowDialog)
        {
            return CreateNewScenario(Name, ShowDialog);
        }

        /// <summary>
        /// Passes no base scenario, so this overload only works with ShowDialog true; the
        /// non-dialog path reads the base scenario's name.
        /// </summary>
        public ICVScenario CreateNewScenario(string Name, bool ShowDialog)
        {
            return CreateNewScenario(Name, ShowDialog, null);
        }
        /// <summary>
        /// Same as CreateNewScenario with an explicit base scenario.
        /// </summary>
        public ICVScenario NewScenario(string Name, bool ShowDialog, ICVScenario BaseScenario)
        {
            return CreateNewScenario(Name, ShowDialog, BaseScenario);
        }

        /// <summary>
        /// Create New Scenario in RenmeLix.
        /// </summary>
        public ICVScenario CreateNewScenario(string Name, bool ShowDialog, ICVScenario BaseScenario)
        {
            // Does not build the scenario itself. It gathers the name, description and template,
            // then asks the document for a new map; the DataFrameAdded handler builds the scenario
            // from those fields into _AddedScenario, which is returned here. Returns null on
            // cancel or error.
            LogFile.Log("Create new scenario - CV GUI (AppMgr::NewScenario)");

            // Cleared first so that a cancelled dialog or a failure never returns a scenario left
            // over from an earlier call.
            _AddedScenario = null;
            try
            {
                _bMyEvent = true;

                if (ShowDialog)
                {
                    ArrayList arrFrames = new ArrayList();

                    //Copies data frames to the array
                    int dataFrameIndex = 0;
                    // The dialog receives every map in the document, by index.
                    for (dataFrameIndex = 0; dataFrameIndex < Analysis.Document.MapCount; dataFrameIndex++)
                    {
                        arrFrames.Add(Analysis.Document.GetMap(dataFrameIndex));
                    }

                    NewScenario dNewScenario = new NewScenario(arrFrames);

                    ArrayList lstBase = new ArrayList();
                    // Base-scenario choices are the existing scenario names in collection order,
                    // so the base scenario comes first.
                    foreach (ICVScenario scenario in this)
                    {
                        lstBase.Add(scenario.Name);
                    }

                    dNewScenario.Mode = ecv_NewScenarioMode.NewScenario;
                    dNewScenario.ComboItems = lstBase;
                    dNewScenario.Scenarios = ArcHelper.GetDataFrames(Analysis);
                    dNewScenario.ScenarioName = Name;

                    if (dNewScenario.ShowDialog(Analysis.Application.FormsManager.AppWindow) == DialogResult.OK)
                    {
                        // NewMap must use the name chosen in the dialog rather than the one passed
                        // in.
                        Name = dNewScenario.ScenarioName;
                        _sNewScenarioName = dNewScenario.ScenarioName;
                        _sNewScenarioDescript = dNewScenario.Description;
                        _sNewScenarioTemplate = dNewScenario.ComboChoice;

                        // will call DataFrameAdded if successful
                        Analysis.Document.NewMap(Name);
                    }
                }
                else
                {
                    _sNewScenarioName = Name;
                    _sNewScenarioDescript = "";
                    // BaseScenario must be non-null here, because its name becomes the template.
                    _sNewScenarioTemplate = BaseScenario.Name;

                    Analysis.Document.NewMap(Name);
                }
            }
            catch (System.Exception e)
            {
                string msg = "Error creating new scenario: " + Name;
                RenmeLix.BasicUI.CVError.ShowError(Analysis.Application.FormsManager.AppWindow,
                        new CVApplicationException(msg, e, ecv_ErrorLevel.Critical));
            }
            finally
            {
                // Cleared in finally so that frames added later from ArcMap itself go through the
                // confirmation prompt again.
                _bMyEvent = false;
            }

            return _AddedScenario;
        }


        /// <summary>
        ///  This is a public method called by the user to rename a scenario, as opposed to undo or
        ///  other events that call RenameScenario
        /// </summary>
        public string RenameScenario(object Key, string NewName, bool RenameDataFrame)
        {
            // Returns an empty string when the key, a name or an int frame ID, matches no
            // scenario. On success it returns the name actually applied; after a failure it
            // returns whatever NewName held when the failure happened.
            try
            {
                string sOldName = null;
                ICVScenario _rename = null;
                _rename = this[Key];
                if (_rename != null)
                {
                    sOldName = _rename.Name;
                    LogFile.Log("Rename Scenario (ApplicationManager::RenameScenario)");

                    // The current flags are saved so that only the UpdateMapName bit is cleared
                    // and then put back exactly as it was.
                    ecv_DocumentEvents _save = Analysis.ActiveDocumentEvents;
                    Analysis.ActiveDocumentEvents &= ~ecv_DocumentEvents.UpdateMapName; // we'll do this ourselves

                    // May adjust the name through GetValidName, so the returned name is the one
                    // used from here on.
                    NewName = RenameScenarioWrapper(sOldName, NewName);

                    if (RenameDataFrame)
                    {
                        // The scenario is found again by its new name, because the rename has just
                        // taken effect.
                        ArcHelper.RenameDataFrame(Analysis, this[NewName].Map, NewName, false); // don't verify name, it's already valid
                        Analysis.Document.RefreshTOC(this[NewName].Map);
                    }

                    Analysis.ActiveDocumentEvents = _save;
                    // Runs after the document event flags are restored.
                    ArcHelper.UpdateScenarioName(Analysis, sOldName, NewName);
                }
                else
                {
                    return "";
                }
            }
            catch (System.Exception e)
            {
                try
                {
                    throw new CVApplicationException("Error renaming scenario: " + Key.ToString(), e, ecv_ErrorLevel.Critical);
                }
                catch (CVException _gmerr)
                {
                    RenmeLix.BasicUI.CVError.ShowError(Analysis.Application.FormsManager.AppWindow, _gmerr);
                }
            }
            return NewName;
        }

        /// <summary>
        /// An int key is matched against ArcFrameID, never against position: this[3] returns the
        /// scenario whose frame ID is 3, or null when there is none. Any other key is passed to the
        /// base indexer.
        /// </summary>
        public ICVScenario this[object Key]
        {
            get
            {
                if (Key is int)
                {
                    int iFrameID = System.Convert.ToInt32(Key);
                    // The scan runs under the collection's SyncRoot lock.
                    lock (SyncRoot)
                    {
                        foreach (ICVScenario _scenario in this)
                        {
                            if (_scenario.ArcFrameID == iFrameID)
                            {
                                return _scenario;
                            }
                        }
                    }
                    return null;
                }
                return (ICVScenario)base[Key];
            }
        }

        private void _Document_DataFrameAdded(object sender, DataFrameAddedEventArgs e)
        {
            // The result is written back to the event args so the document learns whether the new
            // frame became a scenario.
            e.IsScenario = DataFrameAdded(e.MapName, e.Index);
        }

        /// <summary>
        /// Asks whether a frame added outside CreateNewScenario should become a scenario. No is the
        /// default button, and any answer other than Yes returns false.
        /// </summary>
        private bool MakeFrameScenario()
        {
            string sMsg = CVResourceLoader.LoadString("msg_MakeFrameScenario");
            string sTitle = CVResourceLoader.LoadString("title_MakeFrameScenario", true);

            DialogResult result = DialogResult.None;
            bool bRet = false;

            result = RenmeLix.BasicUI.MessageBox.Show(Analysis.Application.FormsManager.AppWindow,
                                                            sMsg, sTitle,
                                                            MessageBoxButtons.YesNo, MessageBoxIcon.Question,
                                                            MessageBoxDefaultButton.Button2);

            switch (result)
            {
                case DialogResult.Yes:
                    bRet = true;
                    break;
                case DialogResult.No:
                    bRet = false;
                    break;
            }

            return bRet;
        }

        /// <summary>
        /// Stops any edit session, then decides whether the frame becomes a scenario: automatically
        /// during CreateNewScenario, otherwise by prompt and dialog. If it does, it renames the
        /// frame when needed, registers the name with dynamic layers, conforms the map to the
        /// template and builds and initialises the scenario. MapFrameAdded is raised unless an
        /// error occurs.
        /// </summary>
        private bool DataFrameAdded(string DataFrameName, int Index)
        {
            bool retVal = false;
            string sBaseScenario = "";

            try
            {
                if(Analysis.IsEditing)
                    Analysis.Document.StopEditing();

                if (_bMyEvent)
                {
                    retVal = true;
                }
                else
                {
                    // A frame added from outside this class needs the user's consent before it
                    // becomes a scenario.
                    retVal = MakeFrameScenario();
                    if (retVal)
                    {
                        LogFile.Log("Create New Scenario - ArcMap Insert Dataframe [AppMgr::DataFrameAdded]");
                    }
                }

                if (retVal)
                {
                    ArrayList lstBase = new ArrayList();
                    // Names of all current data frames, including the one just added.
                    ArrayList lstFrames = ArcHelper.GetDataFrames(Analysis);

                    foreach (ICVScenario _scenario in this)
                    {
                        lstBase.Add(_scenario.Name);
                    }

                    if (!_bMyEvent)
                    {
                        ArrayList arrFrames = new ArrayList();

                        //Copies data frames to the array
                        int dataFrameIndex = 0;
                        for (dataFrameIndex = 0; dataFrameIndex < Analysis.Document.MapCount; dataFrameIndex++)
                        {
                            arrFrames.Add(Analysis.Document.GetMap(dataFrameIndex));
                        }

                        NewScenario dNewScenario = new NewScenario(arrFrames);        // get the name, description, and base scenario from the user
                        dNewScenario.Mode = ecv_NewScenarioMode.NewScenario;
                        dNewScenario.Scenarios = lstFrames;
                        dNewScenario.ComboItems = lstBase;
                        dNewScenario.ScenarioName = DataFrameName;
                        // The new frame already exists under DataFrameName, so that name is passed
                        // as IgnoreDuplicateName.
                        dNewScenario.IgnoreDuplicateName = DataFrameName;
                        dNewScenario.ShowDialog(Analysis.Application.FormsManager.AppWindow);

                        // Only Cancel rejects the frame; any other dialog result counts as
                        // acceptance and stores the user's choices.
                        if (dNewScenario.DialogResult == DialogResult.Cancel)
                        {
                            retVal = false;
                        }
                        else
                        {
                            retVal = true;
                            _sNewScenarioName = dNewScenario.ScenarioName;
                            _sNewScenarioDescript = dNewScenario.Description;
                            _sNewScenarioTemplate = dNewScenario.ComboChoice;
                        }
                    }

                    // The template is reported to MapFrameAdded listeners. It stays empty when the
                    // user declined at the first prompt.
                    sBaseScenario = _sNewScenarioTemplate;
                    if (retVal)
                    {
                        try
                        {
                            // The frame is renamed only when the chosen name differs ignoring
                            // case.
                            if (_sNewScenarioName.ToLower() != DataFrameName.ToLower())
                            {
                                IBasicMap _found = Analysis.Document.FindMap(DataFrameName);
                                ArcHelper.RenameDataFrame(Analysis, _found, _sNewScenarioName, false);
                            }
                            ArcHelper.AddScenarioToDynamicLayers(Analysis, _sNewScenarioName, _sNewScenarioTemplate);
                            Analysis.Document.ConformMaps(_sNewScenarioName, _sNewScenarioTemplate);
                            // NewScenarioWrapper may adjust the name again; the scenario it
                            // returns is what CreateNewScenario hands back.
                            _AddedScenario = NewScenarioWrapper(_sNewScenarioName, _sNewScenarioDescript, _sNewScenarioTemplate);
                            _AddedScenario.Init();
                        }
                        catch (System.Exception e)
                        {
                            throw new CVApplicationException("Error creating scenario from dataframe", e, ecv_ErrorLevel.Critical);
                        }
                    }
                }

                // notify listening tools that a map frame has been added to the document.
                Analysis.RaiseMapFrameAdded(DataFrameName, sBaseScenario);
            }
            catch (Exception e)
            {
                string msg = "Error on data frame added";
                RenmeLix.BasicUI.CVError.ShowError(
                    Analysis.Application.FormsManager.AppWindow,
                    new CVApplicationException(msg, e, ecv_ErrorLevel.Critical));
            }

            return retVal;
        }

        private void _Document_DataFrameRenamed(object sender, DataFrameRenamedEventArgs e)
        {
            // Also attached to each scenario's NameChanged event in Add, so scenario renames and
            // frame renames share this path. The validated name is written back to the event args.
            e.NewName = DataFrameRenamed(e.IsScenario, e.OldName, e.NewName);
        }
        /// <summary>
        /// Makes the new frame name unique among data frames and, for a scenario frame, renames the
        /// scenario to match. Returns the final name, or null after an error is shown.
        /// </summary>
        private string DataFrameRenamed(bool IsScenario, string OldDataFrameName, string NewDataFrameName)
        {
            ArrayList lstFrames = ArcHelper.GetDataFrames(Analysis);
            try
            {
                // Removes one occurrence, taken to be the renamed frame itself, so the name
                // clashes only when another frame also has it.
                lstFrames.Remove(NewDataFrameName);

                // make sure the name is valid
                while (lstFrames.Contains(NewDataFrameName))
                {
                    // AppendNumber is applied repeatedly until no other frame has the name.
                    NewDataFrameName = StringMod.AppendNumber(NewDataFrameName);
                }
                if (IsScenario)
                {
                    // Non-scenario frames only have their name made unique.
                    RenameScenarioWrapper(OldDataFrameName, NewDataFrameName);
                }
                return NewDataFrameName;
            }
            catch (System.Exception e)
            {
                try
                {
                    throw new CVApplicationException("Error on rename data frame", e, ecv_ErrorLevel.Critical);
                }
                catch (CVException _gmerr)
                {
                    RenmeLix.BasicUI.CVError.ShowError(Analysis.Application.FormsManager.AppWindow, _gmerr);
                }
            }
            return null;
        }

        private void _Document_DataFrameRemoved(object sender, DataFrameRemovedEventArgs e)
        {
            // The removal is cancelled only when DataFrameDeleted returns true.
            e.Cancel = DataFrameDeleted(e.IsScenario, e.Name);
        }

        /// <summary>
        /// Non-scenario frames are never blocked. For a scenario frame, a declined prompt or an
        /// attempt to delete the last scenario returns true and keeps the frame.
        /// </summary>
        private bool DataFrameDeleted(bool IsScenario, string DataFrameName)
        {

            bool retVal = false;
            try
            {
                if (IsScenario)
                {
                    // DeleteDataFrame is false because the document is already removing this
                    // frame.
                    retVal = !DeleteScenario(DataFrameName, false);
                }
            }
            catch (System.Exception e)
            {
                try
                {
                    throw new CVApplicationException("Error on delete data frame", e, ecv_ErrorLevel.Critical);
                }
                catch (CVException _gmerr)
                {
                    RenmeLix.BasicUI.CVError.ShowError(Analysis.Application.FormsManager.AppWindow, _gmerr);
                }
            }
            return retVal;
        }


        /// <summary>
        /// The base scenario is the first item in the collection, or null when it is empty. The
        /// setter moves an existing scenario to index 0 and marks the analysis dirty; a value not
        /// in the collection is ignored.
        /// </summary>
        public ICVScenario BaseScenario
        {
            get
            {
                if (Count == 0)
                    return null;
                else
                {
                    foreach (ICVScenario scenarioT in this)
                    {
                        return scenarioT;
                    }
                    return null;
                }
            }
            set
            {
				if (this.Contains(value))
                {
                    // Removed first, so the scenario is not listed twice once it is reinserted at
                    // the front.
                    Remove(value);
                    base.Insert(0, value);
                    Analysis.Dirty = true;
                }
            }
        }

        /// <summary>
        /// Creates a scenario with no base scenario, so its values are added without a template.
        /// </summary>
        public ICVScenario NewScenarioWrapper(string Name, string Description)
        {
            return NewScenarioWrapper(Name, Description, "");
        }
        /// <summary>
        /// Validates the name, creates the scenario with a placeholder frame ID, adds it, seeds its
        /// values from the named base scenario, raises ComponentAdded and marks the analysis dirty.
        /// </summary>
        public ICVScenario NewScenarioWrapper(string Name, string Description, string BaseScenarioName)
        {
            Name = GetValidName(Name);
            RenmeLix.Utility.LogFile.Log("New scenario (CVScenarios::NewScenario) : " + Name);

            int iFrameID = 99; // InvalidID
            CVScenario _new_Scenario = new CVScenario(Analysis, Name, iFrameID, Description);
            // base.Add calls the base implementation directly, so the override below and its
            // NameChanged hookup are not used here.
            base.Add(_new_Scenario);

            ICVScenario _baseScenario = null;
            // An empty or unknown base name gives a null base, so AddValues receives no template.
            if (base.Contains(BaseScenarioName))
            {
                _baseScenario = this[BaseScenarioName];
            }
            CVValues.AddValues(_new_Scenario, _baseScenario);

            Analysis.RaiseComponentAdded(new ComponentEventArgs(_new_Scenario));
            Analysis.Dirty = true;
            return _new_Scenario;
        }

        /// <summary>
        /// Accepts only ICVScenario items and throws ArgumentException for anything else. A
        /// scenario already in the collection is ignored, so its NameChanged handler is never
        /// attached twice.
        /// </summary>
        public override void Add(ICVAnalysisComponent Item)
        {
            if (Item is ICVScenario)
            {
                ICVScenario _scenario = (ICVScenario)Item;
                if (!Contains(_scenario))
                {
                    // Routes a scenario's name change through the same handler as a data-frame
                    // rename, which makes the name unique and renames the scenario.
                    _scenario.NameChanged += new NameChangedEventHandler(_Document_DataFrameRenamed);
                    base.Add(_scenario);
                }
            }
            else
            {
                throw (new System.ArgumentException());
            }
        }
    }
}
