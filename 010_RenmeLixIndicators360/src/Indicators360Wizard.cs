/*
 * Runs a modal wizard that creates, modifies or deletes a named set of 360 indicators on an
 * analysis. The constructor reads the catalogue and proposes a set. Every page change calls
 * LoadPage. Checking indicators adds their required data. Combo edits in the data-source,
 * attribute and land-use grids record the user's layer, field and land-use choices in shared
 * dictionaries, and flag each data-source row ready or not. Finish rejects any set with missing
 * inputs, otherwise it builds, runs and saves the set. Delete finish gathers the affected
 * components and hands them to Delete360Components, and closing the form drops a proposed set that
 * has no selected indicators.
 */
using System;
using System.Collections.Generic;
using System.Windows.Forms;
using ESRI.ArcGIS.Framework;
using ESRI.ArcGIS.Geometry;
using ESRI.ArcGIS.Geodatabase;
using RenmeLix.Analysis;
using RenmeLix.BasicUI;
using RenmeLix.Utility;

namespace RenmeLix.Indicators360
{
    /// <summary>Indicators360 is a step-by-step wizard that parcel-level scenario sketches and existing neighborhoods,
    /// and provides target linkages to the neighborhood walk/bike/transit scores based upon the published research of
    /// the Urban Land Institute, Columbia University, and Fregonese Associates
    /// </summary>
    public partial class Indicators360Wizard : Form
    {
        #region Fields

        /// <summary>
        /// The analysis being edited. Its Indicators360, Indicators, Charts, Assumptions and
        /// Attributes collections are read here and have items added or removed.
        /// </summary>
        private ICVAnalysis _analysis;
        private ESRI.ArcGIS.Carto.IMap _map;
        private ESRI.ArcGIS.ArcMapUI.IMxDocument _mxDoc;
        private string _scenarioName;

        // the catalogue (Resources/Indicators360.xml)
        private List<Indicators360Data> _allIndicators;
        /// <summary>
        /// The following fields hold parts of the catalogue. The handlers below only read them.
        /// </summary>
        private List<string> _all360LandUseCategories;
        private Dictionary<string, string> _allRequiredLayerDescriptions;
        private List<string> _allFilterCategories;
        /// <summary>
        /// Catalogue assumptions keyed by name. Delete-all removes every analysis assumption whose
        /// component name appears as a key here.
        /// </summary>
        private Dictionary<string, Assumption> _allAssumptions;
        /// <summary>
        /// Help text keyed by a data-needed or attribute name. It is indexed directly, so a name
        /// with no entry throws KeyNotFoundException, which the calling handler's catch reports as
        /// an error.
        /// </summary>
        private Dictionary<string, string> _allHelpMessages;
        private Dictionary<string, List<string>> _allRequiredLayers;

        // the user's choices
        private ICVIndicator360 _newInd;
        private List<string> _indicatorsList;
        /// <summary>
        /// Names of the indicators the user has checked. A single click adds a name, and select-all
        /// adds only names not already present.
        /// </summary>
        private List<string> _checkedIndicatorList;
        /// <summary>
        /// One text row per required layer, parsed by splitting at the first colon and the first
        /// "(". The part before the colon is an indicator name and the part between them is a layer
        /// name, for example "Ind:Parks (...)".
        /// </summary>
        private List<string> _dgRequiredLayersRowList;
        /// <summary>
        /// Data-needed name mapped to the layer the user chose for it. A row set back to "Not
        /// Selected" has its key removed.
        /// </summary>
        private Dictionary<string, string> _userDataSources;
        /// <summary>
        /// Attribute choices keyed by the chosen layer name with its trailing colon plus the
        /// data-needed name, for example "L1:Land Use". The value is the full combo text, such as
        /// "L1:FIELD".
        /// </summary>
        private Dictionary<string, string> _userAttributeValues;
        /// <summary>
        /// Land use from the LandUseColumn mapped to the value picked for it. It is emptied
        /// whenever a new Land Use field is chosen, because the old mapping belonged to a different
        /// field.
        /// </summary>
        private Dictionary<string, string> _landUseMap;
        private Dictionary<string, string> _luDesignerFields;
        /// <summary>
        /// Layers for which CheckSpatialReference returned false when they were picked as a data
        /// source.
        /// </summary>
        private List<string> _geographicCoordLayers;
        /// <summary>
        /// Either "english", "metric" or empty. It is set together with _assignedUnits by
        /// rdUnits_CheckedChanged.
        /// </summary>
        private string _outputUnits = string.Empty;
        private string _assignedUnits;
        /// <summary>
        /// Set to the layer most recently chosen for the Parcels or TAZs data source.
        /// </summary>
        private string _landUseLayer;
        /// <summary>
        /// The field most recently chosen for the "Land Use" attribute.
        /// </summary>
        private string _landUseFieldName;
        private string _currentLandUseFieldName;
        /// <summary>
        /// Index of the data-source row that the attribute grid currently belongs to. Attribute
        /// edits write their ready or not-ready state into this row's confirmation cell.
        /// </summary>
        private int _currentSelectedDataSourceNeeded;
        /// <summary>
        /// Row of the last qualifying data-source cell click. It is stored before the row index is
        /// checked, so a header click stores -1.
        /// </summary>
        private int _selectedDataSourceRow;
        /// <summary>
        /// Until this is true, filter changes do not rebuild the indicator grid.
        /// </summary>
        private bool _isLoaded;
        /// <summary>
        /// Raised when indicators are checked or unchecked while the modify option is selected.
        /// </summary>
        private bool _runModified;
        private bool _naEnabled;
        /// <summary>
        /// True only while the network option is checked and the network dataset row was added.
        /// </summary>
        private bool _useNetworkDistance;
        /// <summary>
        /// Decides whether checking the network option adds the "Network Dataset (NA)"
        /// required-data row and enables the search controls.
        /// </summary>
        private bool _displayNetworkDatasetRequiredLayer;

        // what a delete takes away
        private List<ICVIndicator360> _indicators360ToDelete = new List<ICVIndicator360>();
        /// <summary>
        /// Delete-all rebuilds these lists from scratch before Delete360Components is called. When
        /// delete-all is not chosen, the finish handler leaves their contents as they are.
        /// </summary>
        private List<ICVIndicator> _indicatorsToDelete = new List<ICVIndicator>();
        private List<ICVChart> _chartsToDelete = new List<ICVChart>();
        private List<ICVAssumption> _assumptionsToDelete = new List<ICVAssumption>();
        private List<ICVAttribute> _attributesToDelete = new List<ICVAttribute>();

        #endregion

        /// <summary>The wizard on the active analysis: the catalogue read, a new set proposed.</summary>
        public Indicators360Wizard(ICVAnalysis analysis)
        {
            // The designer controls are created first. LoadXml then runs ahead of Initialize, so
            // the catalogue fields are already filled when Initialize runs.
            InitializeComponent();
            _analysis = analysis;
            LoadXml();
            Initialize();
        }

        #region Wizard pages

        /// <summary>
        /// Every page change, forwards or back, calls LoadPage again for the newly selected page.
        /// </summary>
        private void wzdIndicators360_AfterPageSelect(object sender, EventArgs e)
        {
            LoadPage();
        }

        /// <summary>
        /// Each welcome radio enables only its own input. Next is switched on unconditionally here,
        /// and the two combo handlers narrow it again once their selection changes.
        /// </summary>
        private void rdWelcomeChoice_CheckedChanged(object sender, EventArgs e)
        {
            // Only the input matching the checked radio stays enabled.
            this.txtNew360Indicator.Enabled = rdCreateNewIndicator.Checked;
            this.cmbModifyIndicator.Enabled = rdModifyIndicator.Checked;
            this.cmbDeleteIndicator.Enabled = rdDeleteIndicator.Checked;
            this.wzdIndicators360.NextButtonEnabled = true;
            LoadPage();
        }

        /// <summary>
        /// Has an effect only while modify is chosen. Next then needs a selected set, and
        /// SelectedIndex -1 means nothing is picked.
        /// </summary>
        private void cmbModifyIndicator_SelectedValueChanged(object sender, EventArgs e)
        {
            if (this.rdModifyIndicator.Checked)
                this.wzdIndicators360.NextButtonEnabled = this.cmbModifyIndicator.SelectedIndex > -1;
        }

        /// <summary>
        /// Same rule for the delete combo: Next is enabled only when a set is picked, and only
        /// while delete is the chosen action.
        /// </summary>
        private void cmbDeleteIndicator_SelectedValueChanged(object sender, EventArgs e)
        {
            if (this.rdDeleteIndicator.Checked)
                this.wzdIndicators360.NextButtonEnabled = this.cmbDeleteIndicator.SelectedIndex > -1;
        }

        /// <summary>A delete goes from the welcome page straight to its own finish page.</summary>
        private void wzdWelcomePage_NextButtonClick(object sender, ActiproSoftware.Wizard.WizardPageCancelEventArgs e)
        {
            // Cancelling the normal step stops the wizard from moving to the next page in order,
            // so the explicit jump to the delete finish page takes its place.
            if (this.rdDeleteIndicator.Checked)
            {
                e.Cancel = true;
                this.wzdIndicators360.SelectedPage = this.wzdDeleteFinishPage;
            }
        }

        /// <summary>
        /// Back from the delete finish page is also cancelled and redirected. Otherwise it would
        /// step to whichever page precedes it in the page order rather than to the welcome page.
        /// </summary>
        private void wzdDeleteFinishPage_BackButtonClick(object sender, ActiproSoftware.Wizard.WizardPageCancelEventArgs e)
        {
            e.Cancel = true;
            this.wzdIndicators360.SelectedPage = this.wzdWelcomePage;
        }

        /// <summary>
        /// If neither the English nor the metric radio is checked, both unit fields become empty.
        /// </summary>
        private void rdUnits_CheckedChanged(object sender, EventArgs e)
        {
            _outputUnits = rdEnglish.Checked ? "english" : rdMetric.Checked ? "metric" : string.Empty;
            _assignedUnits = _outputUnits;
        }

        /// <summary>
        /// Ignored until loading has finished, so filling the filter combo during setup does not
        /// rebuild the grid.
        /// </summary>
        private void cmbFilters_SelectedIndexChanged(object sender, EventArgs e)
        {
            if (!_isLoaded)
                return;
            // Rows are cleared before repopulating so the grid shows only the indicators for the
            // new filter.
            this.dgIndicators.Rows.Clear();
            PopulateIndicatorsDataGrid();
        }

        /// <summary>Finish: every checked indicator needs its data; then the set is built and saved.</summary>
        private void wzdFinishPage_FinishButtonClick(object sender, EventArgs e)
        {
            // CreateIndicatorList returns the indicators whose layers or attributes are still
            // unassigned. If any come back, the finish stops, the dialog stays open, and their
            // names are listed one per line.
            List<string> missing = CreateIndicatorList();
            if (missing.Count > 0)
            {
                RenmeLix.BasicUI.MessageBox.Show(this, "These indicators still need layers or attributes:\n" + string.Join("\n", missing.ToArray()), "360 Indicators");
                return;
            }
            // The set name comes from the modify combo when modifying, otherwise from the new-name
            // text box.
            string name = this.rdModifyIndicator.Checked ? this.cmbModifyIndicator.Text : this.txtNew360Indicator.Text;
            try
            {
                // The set is looked up by name in the analysis for saving. If running or saving
                // throws, the error is shown and DialogResult is never set, so the modal wizard
                // stays open.
                Indicators360Manager i360 = NewManager(name);
                i360.RunIndicators360();
                i360.Save(this._analysis.Indicators360[name]);
                this.DialogResult = DialogResult.OK;
            }
            catch (Exception ex)
            {
                CVError.ShowError(this, "Error while running 360 Indicators: " + ex.Message, ex.StackTrace);
            }
        }

        /// <summary>Finish of a delete: all sets with what they share, or the chosen set.</summary>
        private void wzdDeleteFinishPage_FinishButtonClick(object sender, EventArgs e)
        {
            // Delete-all gathers every set in the analysis together with the indicators, charts,
            // assumptions and attributes tied to them.
            if (this.rdDeleteAllYes.Checked)
            {
                this._indicators360ToDelete = new List<ICVIndicator360>();
                this._indicatorsToDelete = new List<ICVIndicator>();
                this._chartsToDelete = new List<ICVChart>();
                foreach (ICVIndicator360 ind360 in this._analysis.Indicators360)
                    this._indicators360ToDelete.Add(ind360);
                foreach (ICVIndicator ind in this._analysis.Indicators)
                {
                    // An indicator belongs to 360 when its category is "360 Indicators Base" or
                    // equals the name of any set being deleted. A chart titled with that
                    // indicator's name, if the chart collection contains it, is removed along with
                    // it.
                    if (ind.Category == "360 Indicators Base" || this._indicators360ToDelete.Exists(s => s.Name == ind.Category))
                    {
                        this._indicatorsToDelete.Add(ind);
                        // The value returned by GetChartByTitle is used both for the Contains test
                        // and as the indexer into Charts.
                        if (this._analysis.Charts.Contains(this._analysis.Charts.GetChartByTitle(ind.Name)))
                            this._chartsToDelete.Add(this._analysis.Charts[this._analysis.Charts.GetChartByTitle(ind.Name)]);
                    }
                }
                // Called after the per-indicator charts are collected and before assumptions and
                // attributes are gathered.
                this.DeleteSummaryCharts();
                this._assumptionsToDelete = new List<ICVAssumption>();
                // Only analysis assumptions whose name is a catalogue assumption key are deleted.
                // Other assumptions remain.
                foreach (ICVAssumption assumption in this._analysis.Assumptions)
                    if (this._allAssumptions.ContainsKey(((ICVAnalysisComponent)assumption).Name))
                        this._assumptionsToDelete.Add(assumption);
                this._attributesToDelete = new List<ICVAttribute>();
                // Only attributes in the "360 Indicators Base" category are queued for deletion.
                foreach (ICVAttribute att in this._analysis.Attributes)
                    if (att.Category == "360 Indicators Base")
                        this._attributesToDelete.Add(att);
            }
            // Runs in both the delete-all case and the single-set case. DialogResult OK then
            // closes the modal form.
            this.Delete360Components();
            this.DialogResult = DialogResult.OK;
        }

        private void wzdIndicators360_CancelButtonClick(object sender, EventArgs e)
        {
            this.DialogResult = DialogResult.Cancel;
        }

        /// <summary>The proposed new set leaves the analysis unless it was built.</summary>
        protected override void OnFormClosed(FormClosedEventArgs e)
        {
            // A proposed set is removed from the analysis only if it is still there and has no
            // selected indicators. A set saved by Finish with at least one selection remains.
            if (_newInd != null && _analysis.Indicators360.Contains(_newInd) &&
                (_newInd.SelectedIndicators == null || _newInd.SelectedIndicators.Count == 0))
            {
                _analysis.Indicators360.Remove(_newInd);
            }
            base.OnFormClosed(e);
        }

        #endregion

        #region Private methods (general)

        #region ui events

        /// <summary>Only data sources slected in the datasource column are evaluated</summary>
        /// <param name="sender">Datasource DataGrid</param>
        /// <param name="e">Cell selected evemt args</param>
        private void dgDataSources_CellClick(object sender, DataGridViewCellEventArgs e)
        {
            // Any exception in this handler is caught and shown rather than leaving the grid in a
            // broken event.
            try
            {
                if (dgDataSources.RowCount > 0)
                {
                    // Only clicks in columns 0, 1 and 3 refresh the attribute grid and help;
                    // clicks in other columns do nothing.
                    if (e.ColumnIndex == 0 || e.ColumnIndex == 1 || e.ColumnIndex == 3)
                    {
                        int colIndex = e.ColumnIndex;
                        int rowIndex = e.RowIndex;
                        _selectedDataSourceRow = e.RowIndex;
                        if (rowIndex > -1 && colIndex > -1)
                        {
                            // The attribute grid and every help element are reset first, then only
                            // the ones that fit the clicked data need are shown again.
                            dgAttributes.Rows.Clear();
                            List<String> layersWithSameName = new List<string>();
                            string dataNeeded = dgDataSources.Rows[rowIndex].Cells["DataNeededColumn"].Value.ToString();
                            lnk01Values.Visible = false;
                            lnkAboutParcelAttributes.Visible = false;
                            txtHelpMessage.Visible = false;
                            lnkPba.Visible = false;
                            // "Parcels Bounding Area" always shows its help text and link.
                            // "Parcels" shows the parcel-attributes link only once a layer has
                            // been chosen for it.
                            if (dataNeeded == "Parcels Bounding Area")
                            {
                                txtHelpMessage.Visible = true;
                                txtHelpMessage.Text = _allHelpMessages[dataNeeded];
                                lnkPba.Visible = true;

                            }
                            else if (dataNeeded == "Parcels")
                            {
                                if (dgDataSources.Rows[rowIndex].Cells["DataSourceColumn"].Value.ToString() != "Not Selected")
                                {
                                    lnkAboutParcelAttributes.Visible = true;
                                }
                            }
                            else
                            {
                                txtHelpMessage.Visible = false;
                                lnkPba.Visible = false;
                                lnkAboutParcelAttributes.Visible = false;
                            }


                            // When a layer is already chosen, every indicator whose required-layer
                            // row text contains this data-needed name is collected once. The
                            // attribute grid is then filled for all of them together.
                            if (dgDataSources.Rows[rowIndex].Cells["DataSourceColumn"].Value.ToString() != "Not Selected")
                            //This allows for setting the attributes for all source layers if they have the same name
                            {
                                foreach (string layerRow in _dgRequiredLayersRowList)
                                {
                                    // Each row must contain a colon. Without one, Substring is
                                    // given a length of -1, throws, and the catch reports the
                                    // error.
                                    int colonIndex = layerRow.IndexOf(":");
                                    string indicatorName = layerRow.Substring(0, colonIndex);
                                    // This is a substring test, so any row whose text contains the
                                    // data-needed name anywhere counts as a match.
                                    if (layerRow.IndexOf(dataNeeded) > -1)
                                    {
                                        if (!layersWithSameName.Contains(indicatorName))
                                        {
                                            layersWithSameName.Add(indicatorName);
                                        }
                                    }
                                }
                                PopulateAttributesDataGrid(dgDataSources.Rows[rowIndex].Cells["DataNeededColumn"].Value.ToString(),
                                                           dgDataSources.Rows[rowIndex].Cells["DataSourceColumn"].Value.ToString(), layersWithSameName);
                            }
                            // Remembering the row lets later attribute edits update this row's
                            // confirmation icon.
                            _currentSelectedDataSourceNeeded = rowIndex;

                            if (dgDataSources.Rows[rowIndex].Cells["DataSourceColumn"].Value.ToString() != "Not Selected")
                            {
                                // Readiness is rechecked only for rows that have a layer chosen.
                                CheckLayerReady();
                            }
                        }
                        if (rowIndex > -1)
                        {
                            // The per-layer help link follows the clicked row even when no layer
                            // is chosen.
                            SetLayerHelpLink(dgDataSources.Rows[rowIndex].Cells["DataNeededColumn"].Value.ToString());
                        }
                    }

                }
            }
            catch (Exception ex)
            {
                CVError.ShowError(this, "Error in Data Sources Data Grid cell click: " + ex.Message, ex.StackTrace);
            }
        }

        /// <summary>
        /// The grid reuses its editing ComboBox across cells. Removing the handler before adding it
        /// keeps exactly one subscription however many times editing starts.
        /// </summary>
        private void dgDataSources_EditingControlShowing(object sender, DataGridViewEditingControlShowingEventArgs e)
        {
            try
            {
                ComboBox cb = e.Control as ComboBox;
                if (cb != null)
                {
                    // first remove event handler to keep from attaching multiple
                    cb.SelectedIndexChanged -= new EventHandler(dgDataSources_SelectedIndexChanged);
                    // now attach the event handler
                    cb.SelectedIndexChanged += new EventHandler(dgDataSources_SelectedIndexChanged);
                }
            }
            catch (Exception ex)
            {
                CVError.ShowError(this, "Error in setting Data Sources Data Grid selected index changed event handler: " + ex.Message, ex.StackTrace);
            }
        }

        /// <summary>
        /// Handles a pick in a data-source combo. "Not Selected" clears the row's layer and the
        /// attribute choices made for that layer. Any other choice replaces the old layer, sets the
        /// row's ready icon from the catalogue and refills the attribute grid.
        /// </summary>
        private void dgDataSources_SelectedIndexChanged(object sender, EventArgs e)
        {
            try
            {
                DataGridViewComboBoxEditingControl dg = sender as DataGridViewComboBoxEditingControl;
                // Acts only while the editing combo has focus, so value changes the grid makes
                // when it sets up the editor are ignored.
                if (dg.Focused)
                {
                    if (dg.EditingControlFormattedValue.ToString() == "Not Selected")//This seems to be what gets set when a user sets the index to blank
                    {
                        // Clearing a required layer marks the row critical with ReadyToExecute
                        // "false". The optional Parcels Bounding Area gets a yellow icon instead,
                        // and its ReadyToExecute value is left unchanged.
                        if (dgDataSources.Rows[dg.EditingControlRowIndex].Cells["DataNeededColumn"].Value.ToString() != "Parcels Bounding Area")
                        {
                            dgDataSources.Rows[dg.EditingControlRowIndex].Cells["ConfirmationColumn"].Value = CVResourceLoader.LoadBitmap("Critical-16.gif");
                            dgDataSources.Rows[dg.EditingControlRowIndex].Cells["ReadyToExecute"].Value = "false";
                            dgDataSources.Rows[dg.EditingControlRowIndex].Cells["ConfirmationColumn"].ToolTipText =
                                "This input still needs layer or attribute assignments.";
                        }
                        else//PBA is an optional layer.  Also the "Not Selected" finishes without a problem.
                        {
                            dgDataSources.Rows[dg.EditingControlRowIndex].Cells["ConfirmationColumn"].Value = CVResourceLoader.LoadBitmap("YellowCircle-16.png");
                        }
                        //if user changes from a layer that (is named the same as other layers) to a null layer, make sure
                        //and remove all the other layers that have the wrong attributes
                        //For example if "Parks" is changed from blank to an actual layer and then back to blank, "Floodplain"
                        //drops out because it uses a parks attribute for its required field name.
                        if (_userDataSources.ContainsKey(dgDataSources.Rows[dg.EditingControlRowIndex].Cells["DataNeededColumn"].Value.ToString()))
                        {
                            // Keys are collected first and removed afterwards, because removing
                            // from a Dictionary while enumerating it throws
                            // InvalidOperationException.
                            List<string> keysToRemove = new List<string>();
                            foreach (KeyValuePair<string, string> kvp in _userAttributeValues)
                            {
                                string key = kvp.Key;
                                int colonIndex = key.IndexOf(":");
                                string indicatorName = key.Substring(0, colonIndex);
                                foreach (KeyValuePair<string, string> kvp2 in _userDataSources)
                                {
                                    if (kvp2.Key == dgDataSources.Rows[dg.EditingControlRowIndex].Cells["DataNeededColumn"].Value.ToString()
                                         && kvp2.Value == indicatorName)
                                    {
                                        keysToRemove.Add(kvp.Key);
                                    }

                                }
                            }
                            foreach (string key in keysToRemove)
                            {
                                _userAttributeValues.Remove(key);
                            }

                        }
                        // The row's layer choice is dropped only after its attributes are purged,
                        // since the purge looks the old layer up in this dictionary.
                        if (_userDataSources.ContainsKey(dgDataSources.Rows[dg.EditingControlRowIndex].Cells["DataNeededColumn"].Value.ToString()))
                        {
                            _userDataSources.Remove(dgDataSources.Rows[dg.EditingControlRowIndex].Cells["DataNeededColumn"].Value.ToString());
                        }

                        dgAttributes.Rows.Clear();
                    }
                    else
                    {

                        // The layer chosen for Parcels or TAZs becomes the land-use layer used for
                        // the land-use mapping.
                        if (dgDataSources.Rows[dg.EditingControlRowIndex].Cells["DataNeededColumn"].Value.ToString() == "Parcels" ||
                            dgDataSources.Rows[dg.EditingControlRowIndex].Cells["DataNeededColumn"].Value.ToString() == "TAZs")
                        {

                            _landUseLayer = dg.EditingControlFormattedValue.ToString();
                        }

                        _currentSelectedDataSourceNeeded = dg.EditingControlRowIndex;

                        // Replacing an existing choice purges the old layer's attribute entries,
                        // the same way as the clear branch. The old key is then removed so the Add
                        // below cannot throw on a duplicate key.
                        if (_userDataSources.ContainsKey(dgDataSources.Rows[dg.EditingControlRowIndex].Cells["DataNeededColumn"].Value.ToString()))
                        {
                            List<string> keysToRemove = new List<string>();
                            foreach (KeyValuePair<string, string> kvp in _userAttributeValues)
                            {
                                string key = kvp.Key;
                                int colonIndex = key.IndexOf(":");
                                string indicatorName = key.Substring(0, colonIndex);
                                foreach (KeyValuePair<string, string> kvp2 in _userDataSources)
                                {
                                    if (kvp2.Key == dgDataSources.Rows[dg.EditingControlRowIndex].Cells["DataNeededColumn"].Value.ToString()
                                         && kvp2.Value == indicatorName)
                                    {
                                        keysToRemove.Add(kvp.Key);
                                    }
                                }
                            }
                            foreach (string key in keysToRemove)
                            {
                                _userAttributeValues.Remove(key);
                            }
                            _userDataSources.Remove(dgDataSources.Rows[dg.EditingControlRowIndex].Cells["DataNeededColumn"].Value.ToString());
                        }
                        _userDataSources.Add(dgDataSources.Rows[dg.EditingControlRowIndex].Cells["DataNeededColumn"].Value.ToString(), dg.EditingControlFormattedValue.ToString());
                        string dataNeeded = dgDataSources.Rows[dg.EditingControlRowIndex].Cells["DataNeededColumn"].Value.ToString();
                        string indName = "";
                        string rlName = "";
                        List<string> layersWithSameName = new List<string>();

                        // Each required-layer row is parsed into an indicator name and a layer
                        // name and matched against the catalogue. Only matches whose layer equals
                        // this row's data-needed name change the confirmation icon.
                        foreach (string layerRow in _dgRequiredLayersRowList)
                        {
                            int colonIndex = layerRow.IndexOf(":");
                            int parenthIndex = layerRow.IndexOf("(");
                            // The length p-2-c drops the colon, the "(" and the character just
                            // before it. For example, in "A:Parks (x)" the colon is at index 1 and
                            // the paren at 8, so Substring(2, 5) gives "Parks".
                            rlName = layerRow.Substring(colonIndex + 1, parenthIndex - 2 - colonIndex);
                            indName = layerRow.Substring(0, colonIndex);
                            foreach (Indicators360Data indData in _allIndicators)
                            {
                                if (indData.Name == indName)
                                {
                                    foreach (RequiredLayer rLayer in indData.RequiredLayers)
                                    {
                                        if (rlName == rLayer.Name)
                                        {
                                            // Every indicator that has a catalogue layer with the
                                            // parsed name is collected, whether or not it matches
                                            // this row. The list is passed to
                                            // PopulateAttributesDataGrid.
                                            if (!layersWithSameName.Contains(indName))
                                            {
                                                layersWithSameName.Add(indName);
                                            }
                                            DataGridViewCell layerConfirmCell = dgDataSources.Rows[dg.EditingControlRowIndex].Cells["ConfirmationColumn"];
                                            if (rlName == dgDataSources.Rows[dg.EditingControlRowIndex].Cells["DataNeededColumn"].Value.ToString())
                                            {
                                                // A layer with no required attributes is marked
                                                // ready as soon as it is chosen, unless
                                                // OtherLayerExistsWithRequiredAttributes reports
                                                // otherwise. In that case the icon is left as it
                                                // was.
                                                if (rLayer.RequiredAttributes.Count == 0)
                                                {

                                                    if (dg.EditingControlFormattedValue.ToString() == "Not Selected")
                                                    {
                                                        dgDataSources.Rows[dg.EditingControlRowIndex].Cells["ConfirmationColumn"].Value
                                                            = CVResourceLoader.LoadBitmap("Critical-16.gif");
                                                        dgDataSources.Rows[dg.EditingControlRowIndex].Cells["ReadyToExecute"].Value = "false";
                                                        layerConfirmCell.ToolTipText = "This input still needs layer or attribute assignments.";

                                                    }
                                                    else if (!OtherLayerExistsWithRequiredAttributes(rlName))
                                                    {
                                                        dgDataSources.Rows[dg.EditingControlRowIndex].Cells["ConfirmationColumn"].Value = CVResourceLoader.LoadBitmap("Check-16.gif");
                                                        dgDataSources.Rows[dg.EditingControlRowIndex].Cells["ReadyToExecute"].Value = "true";
                                                        layerConfirmCell.ToolTipText = "This input is ready!";
                                                    }
                                                }

                                                // These five layer names are marked ready as soon as
                                                // a layer is chosen, even if the catalogue lists
                                                // attributes for them. This overrides the result of
                                                // the check above.
                                                if (rlName == "Streets" || rlName == "Intersections" || rlName == "Floodplain" ||
                                                    rlName == "Additional Constraints" || rlName == "Slopes")
                                                {
                                                    dgDataSources.Rows[dg.EditingControlRowIndex].Cells["ConfirmationColumn"].Value =
                                                        CVResourceLoader.LoadBitmap("Check-16.gif");
                                                    dgDataSources.Rows[dg.EditingControlRowIndex].Cells["ReadyToExecute"].Value = "true";
                                                    layerConfirmCell.ToolTipText = "This input is ready!";
                                                }

                                                // The help panel and links follow the layer name in
                                                // the same way as in the cell-click handler.
                                                if (rlName == "Parcels Bounding Area")
                                                {
                                                    txtHelpMessage.Visible = true;
                                                    txtHelpMessage.Text = _allHelpMessages[rlName];
                                                    lnkPba.Visible = true;
                                                    lnkAboutParcelAttributes.Visible = false;
                                                }
                                                else if (rlName == "Parcels")
                                                {
                                                    txtHelpMessage.Visible = false;
                                                    lnkPba.Visible = false;
                                                    lnkAboutParcelAttributes.Visible = true;
                                                }
                                                else
                                                {
                                                    lnkAboutParcelAttributes.Visible = false;
                                                    lnkPba.Visible = false;
                                                }
                                            }
                                        }
                                    }
                                }
                            }
                        }
                        // A layer that fails CheckSpatialReference is added to
                        // _geographicCoordLayers. The list is not checked for the name first.
                        if (!CheckSpatialReference(dg.EditingControlFormattedValue.ToString()))
                        {
                            _geographicCoordLayers.Add(dg.EditingControlFormattedValue.ToString());
                        }
                        // The attribute grid is rebuilt for the newly chosen layer and all
                        // indicators that share its layer name.
                        PopulateAttributesDataGrid(dgDataSources.Rows[dg.EditingControlRowIndex].Cells["DataNeededColumn"].Value.ToString(),
                                                   dg.EditingControlFormattedValue.ToString(), layersWithSameName);

                    }
                }
                // Runs even when the combo was not focused, using the row last remembered in
                // _currentSelectedDataSourceNeeded.
                SetLayerHelpLink(dgDataSources.Rows[_currentSelectedDataSourceNeeded].Cells["DataNeededColumn"].Value.ToString());
            }
            catch (Exception ex)
            {
                CVError.ShowError(this, "Error in selected new Data Sources index: " + ex.Message, ex.StackTrace);
            }

        }

        /// <summary>
        /// Same single-subscription pattern for the land-use grid's reused combo editor.
        /// </summary>
        private void dgLandUses_EditingControlShowing(object sender, DataGridViewEditingControlShowingEventArgs e)
        {
            try
            {
                ComboBox cb = e.Control as ComboBox;
                if (cb != null)
                {
                    // first remove event handler to keep from attaching multiple
                    cb.SelectedIndexChanged -= new EventHandler(dgLandUses_SelectedIndexChanged);
                    // now attach the event handler
                    cb.SelectedIndexChanged += new EventHandler(dgLandUses_SelectedIndexChanged);
                }
            }
            catch (Exception ex)
            {
                CVError.ShowError(this, "Error in setting Land Uses Data Grid selected index changed event handler: " + ex.Message, ex.StackTrace);
            }
        }
        /// <summary>
        /// Keeps _landUseMap in step with the land-use combos. A real value replaces any earlier
        /// one, and "Not Selected" removes the entry. Unlike the other combo handlers, this one
        /// does not check for focus.
        /// </summary>
        private void dgLandUses_SelectedIndexChanged(object sender, EventArgs e)
        {
            try
            {
                DataGridViewComboBoxEditingControl dg = sender as DataGridViewComboBoxEditingControl;
                // The key is the land use shown in the edited row's LandUseColumn, not the chosen
                // value.
                string landUse = dgLandUses.Rows[dg.EditingControlRowIndex].Cells["LandUseColumn"].Value.ToString();
                {
                    if (dg.EditingControlFormattedValue.ToString() != "Not Selected")
                    {
                        if (_landUseMap.ContainsKey(landUse))
                        {
                            // Remove followed by Add replaces the value without an
                            // ArgumentException for a duplicate key.
                            _landUseMap.Remove(landUse);
                            _landUseMap.Add(landUse, dg.EditingControlFormattedValue.ToString());
                        }
                        else
                        {
                            _landUseMap.Add(landUse, dg.EditingControlFormattedValue.ToString());
                        }
                    }
                    else
                    {
                        if (_landUseMap.ContainsKey(landUse))
                        {
                            _landUseMap.Remove(landUse);
                        }
                    }
                }
            }
            catch (Exception ex)
            {
                CVError.ShowError(this, "Error in changing selected Land Uses index: " + ex.Message, ex.StackTrace);
            }

        }

        /// <summary>
        /// Same single-subscription pattern for the attribute grid's reused combo editor.
        /// </summary>
        private void dgAttributes_EditingControlShowing(object sender, DataGridViewEditingControlShowingEventArgs e)
        {
            try
            {
                ComboBox cb = e.Control as ComboBox;
                if (cb != null)
                {
                    // first remove event handler to keep from attaching multiple
                    cb.SelectedIndexChanged -= new EventHandler(dgAttributes_SelectedIndexChanged);
                    // now attach the event handler
                    cb.SelectedIndexChanged += new EventHandler(dgAttributes_SelectedIndexChanged);
                }
            }
            catch (Exception ex)
            {
                CVError.ShowError(this, "Error in setting Attributes Data Grid selected index changed event handler: " + ex.Message, ex.StackTrace);
            }
        }

        /// <summary>
        /// Handles a pick in an attribute combo. It stores or clears the choice in
        /// _userAttributeValues, decides whether the current data-source row is ready, and shows
        /// help for the attribute.
        /// </summary>
        private void dgAttributes_SelectedIndexChanged(object sender, EventArgs e)
        {
            try
            {
                DataGridViewComboBoxEditingControl dg = sender as DataGridViewComboBoxEditingControl;
                if (dg.Focused)
                {
                    string attrDataNeeded = dgAttributes.Rows[dg.EditingControlRowIndex].Cells["AttributeDataNeededColumn"].Value.ToString();
                    // A new Land Use field empties the land-use map, because mappings made against
                    // the previous field no longer apply.
                    if (dg.EditingControlFormattedValue.ToString().Length > 0 && attrDataNeeded == "Land Use")
                    {
                        _landUseFieldName = dg.EditingControlFormattedValue.ToString();
                        _landUseMap = new Dictionary<string, string>();//remove all key/value pairs and add first selected (again) below
                    }
                    bool readyForExec = true;
                    string layerWithAttribute = dg.EditingControlFormattedValue.ToString();

                    string layerName = "";
                    // The layer prefix keeps its colon. For "L1:FIELD" the prefix is "L1:", so
                    // choosing it for "Land Use" stores the key "L1:Land Use". Text without a
                    // colon gives an empty prefix.
                    int colonIndex = layerWithAttribute.IndexOf(":");
                    if (colonIndex > -1)
                    {
                        layerName = layerWithAttribute.Substring(0, colonIndex + 1);
                    }
                    // Combo text containing "Attributes" is treated as an unassigned placeholder.
                    // It is never stored and it makes the row not ready.
                    if (layerWithAttribute.IndexOf("Attributes") > -1)
                    {
                        readyForExec = false;//will also be false when none of the attribute combo boxes have been populated at all as default
                    }
                    // The old value for this key is always removed, so picking a placeholder or
                    // empty text clears an earlier choice.
                    if (_userAttributeValues.ContainsKey(layerName + attrDataNeeded))
                    {
                        _userAttributeValues.Remove(layerName + attrDataNeeded);
                    }
                    if (layerWithAttribute != string.Empty)
                    {
                        if (readyForExec)
                        {
                            _userAttributeValues.Add(layerName + attrDataNeeded, layerWithAttribute);
                        }
                    }
                    // Any other row that still shows a placeholder also keeps the data-source row
                    // not ready.
                    foreach (DataGridViewRow dgr in dgAttributes.Rows)
                    {
                        string indicatorAttributeCell = dgr.Cells["AttributeDataSourceColumn"].Value.ToString();


                        if (dg.EditingControlRowIndex != dgr.Index)//no need to do with same row we just clicked in it
                        {
                            if (indicatorAttributeCell.IndexOf("Attributes") > -1)
                            {
                                readyForExec = false;
                            }
                        }
                    }

                    // Each of these four attributes is paired with row 0 or row 1. A real choice
                    // locks that row's source cell read-only with its drop-down hidden and forces
                    // ready, whatever the other rows show. A placeholder unlocks the cell and
                    // forces not ready.
                    if (attrDataNeeded == "Floodplain 0/1")
                    {
                        DataGridViewComboBoxCell cbDataNeeded = dgAttributes.Rows[0].Cells["AttributeDataSourceColumn"] as DataGridViewComboBoxCell;
                        if (layerWithAttribute.IndexOf("Attributes") == -1)
                        {
                            cbDataNeeded.ReadOnly = true;
                            cbDataNeeded.DisplayStyle = DataGridViewComboBoxDisplayStyle.Nothing;
                            readyForExec = true;
                        }
                        else
                        {
                            cbDataNeeded.ReadOnly = false;
                            cbDataNeeded.DisplayStyle = DataGridViewComboBoxDisplayStyle.ComboBox;
                            readyForExec = false;
                        }
                    }
                    else if (attrDataNeeded == "FEMA Codes")
                    {
                        DataGridViewComboBoxCell cbDataNeeded = dgAttributes.Rows[1].Cells["AttributeDataSourceColumn"] as DataGridViewComboBoxCell;
                        if (layerWithAttribute.IndexOf("Attributes") == -1)
                        {
                            cbDataNeeded.ReadOnly = true;
                            cbDataNeeded.DisplayStyle = DataGridViewComboBoxDisplayStyle.Nothing;
                            readyForExec = true;
                        }
                        else
                        {
                            cbDataNeeded.ReadOnly = false;
                            cbDataNeeded.DisplayStyle = DataGridViewComboBoxDisplayStyle.ComboBox;
                            readyForExec = false;
                        }
                    }

                    // This check is separate from the floodplain checks above. The Steep Slope 0/1
                    // / Slope Percentage pair uses rows 0 and 1 the same way.
                    if (attrDataNeeded == "Steep Slope 0/1")
                    {
                        DataGridViewComboBoxCell cbDataNeeded = dgAttributes.Rows[0].Cells["AttributeDataSourceColumn"] as DataGridViewComboBoxCell;
                        if (layerWithAttribute.IndexOf("Attributes") == -1)
                        {
                            cbDataNeeded.ReadOnly = true;
                            cbDataNeeded.DisplayStyle = DataGridViewComboBoxDisplayStyle.Nothing;
                            readyForExec = true;
                        }
                        else
                        {
                            cbDataNeeded.ReadOnly = false;
                            cbDataNeeded.DisplayStyle = DataGridViewComboBoxDisplayStyle.ComboBox;
                            readyForExec = false;
                        }

                    }
                    else if (attrDataNeeded == "Slope Percentage")
                    {
                        DataGridViewComboBoxCell cbDataNeeded = dgAttributes.Rows[1].Cells["AttributeDataSourceColumn"] as DataGridViewComboBoxCell;
                        if (layerWithAttribute.IndexOf("Attributes") == -1)
                        {
                            cbDataNeeded.ReadOnly = true;
                            cbDataNeeded.DisplayStyle = DataGridViewComboBoxDisplayStyle.Nothing;
                            readyForExec = true;
                        }
                        else
                        {
                            cbDataNeeded.ReadOnly = false;
                            cbDataNeeded.DisplayStyle = DataGridViewComboBoxDisplayStyle.ComboBox;
                            readyForExec = false;
                        }
                    }

                    // The result is written to the remembered data-source row, not to a row of the
                    // attribute grid.
                    DataGridViewCell confirmCell = dgDataSources.Rows[_currentSelectedDataSourceNeeded].Cells["ConfirmationColumn"];
                    if (readyForExec)
                    {
                        dgDataSources.Rows[_currentSelectedDataSourceNeeded].Cells["ConfirmationColumn"].Value = CVResourceLoader.LoadBitmap("Check-16.gif");
                        dgDataSources.Rows[_currentSelectedDataSourceNeeded].Cells["ReadyToExecute"].Value = "true";
                        confirmCell.ToolTipText = "This input is ready!";
                    }

                    else if (attrDataNeeded.IndexOf("0/1") <= -1 && attrDataNeeded.IndexOf("FEMA") <= -1)
                    {
                        dgDataSources.Rows[_currentSelectedDataSourceNeeded].Cells["ConfirmationColumn"].Value = CVResourceLoader.LoadBitmap("Critical-16.gif");
                        dgDataSources.Rows[_currentSelectedDataSourceNeeded].Cells["ReadyToExecute"].Value = "false";
                        confirmCell.ToolTipText = "This input still needs layer or attribute assignments.";
                    }

                    // The cell's tooltip repeats the full text that was chosen.
                    dgAttributes.Rows[dg.EditingControlRowIndex].Cells["AttributeDataSourceColumn"].ToolTipText =
                        dg.EditingControlFormattedValue.ToString();

                    // Help text is shown for these eight attribute names only. Any other name
                    // leaves the help panel as it was.
                    switch (attrDataNeeded)
                    {
                        case "Non-Residential Floor Area":
                            txtHelpMessage.Visible = true;
                            txtHelpMessage.Text = _allHelpMessages[attrDataNeeded];
                            lnk01Values.Visible = false;
                            break;
                        case "Base Dwelling Units":
                            txtHelpMessage.Visible = true;
                            txtHelpMessage.Text = _allHelpMessages[attrDataNeeded];
                            lnk01Values.Visible = false;
                            break;
                        case "Base Employees":
                            txtHelpMessage.Visible = true;
                            txtHelpMessage.Text = _allHelpMessages[attrDataNeeded];
                            lnk01Values.Visible = false;
                            break;
                        case "Dwelling Unit Type":
                            txtHelpMessage.Visible = true;
                            txtHelpMessage.Text = _allHelpMessages[attrDataNeeded];
                            lnk01Values.Visible = false;
                            break;
                        case "Dwelling Units":
                            txtHelpMessage.Visible = true;
                            txtHelpMessage.Text = _allHelpMessages[attrDataNeeded];
                            lnk01Values.Visible = false;
                            break;
                        case "Employees":
                            txtHelpMessage.Visible = true;
                            txtHelpMessage.Text = _allHelpMessages[attrDataNeeded];
                            lnk01Values.Visible = false;
                            break;
                        case "Land Use":
                            txtHelpMessage.Visible = true;
                            txtHelpMessage.Text = _allHelpMessages[attrDataNeeded];
                            lnk01Values.Visible = false;
                            break;
                        case "Population":
                            txtHelpMessage.Visible = true;
                            txtHelpMessage.Text = _allHelpMessages[attrDataNeeded];
                            lnk01Values.Visible = false;
                            break;
                    }
                }
            }
            catch (Exception ex)
            {
                CVError.ShowError(this, "Error in selecting new Attributes Data Grid index: " + ex.Message, ex.StackTrace);
            }
        }

        /// <summary>
        /// Clicking the name column shows the same help as choosing a value. Unlike the combo
        /// handler, it does not touch lnk01Values.
        /// </summary>
        private void dgAttributes_CellClick(object sender, DataGridViewCellEventArgs e)
        {
            try
            {
                if (e.ColumnIndex == 0)
                {
                    int colIndex = e.ColumnIndex;
                    int rowIndex = e.RowIndex;

                    if (rowIndex > -1 && colIndex > -1)
                    {
                        string attrDataNeeded = dgAttributes.Rows[rowIndex].Cells["AttributeDataNeededColumn"].Value.ToString();
                        switch (attrDataNeeded)
                        {
                            case "Non-Residential Floor Area":
                                txtHelpMessage.Visible = true;
                                txtHelpMessage.Text = _allHelpMessages[attrDataNeeded];
                                break;
                            case "Base Dwelling Units":
                                txtHelpMessage.Visible = true;
                                txtHelpMessage.Text = _allHelpMessages[attrDataNeeded];
                                break;
                            case "Base Employees":
                                txtHelpMessage.Visible = true;
                                txtHelpMessage.Text = _allHelpMessages[attrDataNeeded];
                                break;
                            case "Dwelling Unit Type":
                                txtHelpMessage.Visible = true;
                                txtHelpMessage.Text = _allHelpMessages[attrDataNeeded];
                                break;
                            case "Dwelling Units":
                                txtHelpMessage.Visible = true;
                                txtHelpMessage.Text = _allHelpMessages[attrDataNeeded];
                                break;
                            case "Employees":
                                txtHelpMessage.Visible = true;
                                txtHelpMessage.Text = _allHelpMessages[attrDataNeeded];
                                break;
                            case "Land Use":
                                txtHelpMessage.Visible = true;
                                txtHelpMessage.Text = _allHelpMessages[attrDataNeeded];
                                break;
                            case "Population":
                                txtHelpMessage.Visible = true;
                                txtHelpMessage.Text = _allHelpMessages[attrDataNeeded];
                                break;
                        }
                    }
                }
            }
            catch (Exception ex)
            {
                CVError.ShowError(this, "Error in selecting attributes Data Grid: " + ex.Message, ex.StackTrace);
            }
        }

        /// <summary>
        /// Handles a click on an indicator's checkbox. Checking adds the indicator's required data,
        /// unchecking removes it and clears both downstream grids, and either way the distance
        /// controls are re-evaluated.
        /// </summary>
        private void dgIndicators_CellContentClick(object sender, DataGridViewCellEventArgs e)
        {
            try
            {
                // CellContentClick fires for the checkbox itself. Column 0 is the checkbox column.
                if (dgIndicators.RowCount > 0 && e.ColumnIndex == 0) //0 is the checkbox on the CellClick event
                {
                    int colIndex = e.ColumnIndex;
                    int rowIndex = e.RowIndex;

                    if (rowIndex > -1 && colIndex > -1)
                    {
                        // EditedFormattedValue gives the box's new state before the edit is
                        // committed, so it tells whether this click checked or unchecked it.
                        if (dgIndicators.Rows[rowIndex].Cells[colIndex].ValueType == typeof(bool))
                        {
                            if ((bool)dgIndicators.Rows[rowIndex].Cells[colIndex].EditedFormattedValue)
                            {
                                _checkedIndicatorList.Add(dgIndicators.Rows[rowIndex].Cells["IndicatorNameColumn"].Value.ToString());
                                AddRequiredData(dgIndicators.Rows[rowIndex].Cells["IndicatorNameColumn"].Value.ToString());
                            }
                            else
                            {
                                // Unchecking also clears the data-source and attribute grids, so
                                // rows for a dropped indicator cannot linger.
                                _checkedIndicatorList.Remove(dgIndicators.Rows[rowIndex].Cells["IndicatorNameColumn"].Value.ToString());
                                RemoveRequiredData(dgIndicators.Rows[rowIndex].Cells["IndicatorNameColumn"].Value.ToString());
                                dgDataSources.Rows.Clear();
                                dgAttributes.Rows.Clear();
                            }

                            // In modify mode any change to the selection marks the set to be run
                            // again.
                            if (rdModifyIndicator.Checked)
                            {
                                _runModified = true;
                            }
                            EnableDistanceControls();
                        }
                        dgRequiredData.Columns[0].AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill;
                    }
                }
            }
            catch (Exception ex)
            {
                CVError.ShowError(this, "Error in Indicators Data Grid cell click: " + ex.Message, ex.StackTrace);
            }
        }
        /// <summary>
        /// Check-all sets every box, adds each name once and calls AddRequiredData for every row.
        /// Uncheck-all clears the boxes and empties the required-data grid, the row list and the
        /// checked list in one go, without calling RemoveRequiredData.
        /// </summary>
        private void chkSelectAll_CheckedChanged(object sender, EventArgs e)
        {
            try
            {
                foreach (DataGridViewRow row in dgIndicators.Rows)
                {
                    if (chkSelectAll.Checked)
                    {
                        // Setting a cell value in code does not raise CellContentClick, so the
                        // lists are updated here directly.
                        row.Cells["CheckboxColumn"].Value = true;
                        string indicatorName = row.Cells["IndicatorNameColumn"].Value.ToString();
                        if (!_checkedIndicatorList.Contains(indicatorName))
                        {
                            _checkedIndicatorList.Add(indicatorName);
                        }
                        AddRequiredData(indicatorName);
                    }
                    else
                    {
                        row.Cells["CheckboxColumn"].Value = false;
                    }

                }
                if (!chkSelectAll.Checked)
                {
                    dgRequiredData.Rows.Clear();
                    _dgRequiredLayersRowList.Clear();
                    _checkedIndicatorList.Clear();
                }
                EnableDistanceControls();
            }
            catch (Exception ex)
            {
                CVError.ShowError(this, "Error in selecting Select All Checkbox: " + ex.Message, ex.StackTrace);
            }

        }

        /// <summary>
        /// Checking the network option adds the "Network Dataset (NA)" row and enables the search
        /// fields, but only when _displayNetworkDatasetRequiredLayer is true. Otherwise nothing
        /// changes.
        /// </summary>
        private void rdNetwork_CheckedChanged(object sender, EventArgs e)
        {
            if (rdNetwork.Checked)
            {
                if (_displayNetworkDatasetRequiredLayer)
                {
                    int newRow = dgRequiredData.Rows.Add();
                    dgRequiredData.Rows[newRow].Cells[0].Value = "Network Dataset (NA)";
                    txtNetworkSearchDistance.Enabled = true;
                    txtNetworkSearchTolerance.Enabled = true;
                    lblNetworkSearchDistance.Enabled = true;
                    lblNetworkSearchTolerance.Enabled = true;
                    _useNetworkDistance = true;
                }

            }
            else
            {
                // Any required-data row labelled "Network Dataset (NA)" is removed when the option
                // is unchecked. This turns off the search fields and network distance.
                foreach (DataGridViewRow row in dgRequiredData.Rows)
                {
                    if (row.Cells[0].Value.ToString() == "Network Dataset (NA)")
                    {
                        dgRequiredData.Rows.Remove(row);
                    }
                }
                txtNetworkSearchDistance.Enabled = false;
                txtNetworkSearchTolerance.Enabled = false;
                lblNetworkSearchDistance.Enabled = false;
                lblNetworkSearchTolerance.Enabled = false;
                _useNetworkDistance = false;
            }
        }

        #region help events
        private void btnHelp_Click(object sender, EventArgs e)
        {
            // Topic 1 is the fallback when the selected page matches none of the pages listed
            // below.
            int helpTopicId = 1;
            if (wzdIndicators360.SelectedPage == wzdWelcomePage)
            {
                helpTopicId = Indicators360Help.Create_Modify_360_Indicators;
            }
            else if (wzdIndicators360.SelectedPage == wzdSelectIndicatorsPage)
            {
                helpTopicId = Indicators360Help.Selecting_360_Indicators;
            }
            else if (wzdIndicators360.SelectedPage == wzdDataSourcesPage)
            {
                helpTopicId = Indicators360Help.Selecting_Data_Sources;
            }
            else if (wzdIndicators360.SelectedPage == wzdFinishPage)
            {
                // The finish page uses the land-use help topic.
                helpTopicId = Indicators360Help.Selecting_360_Indicators_Land_Uses;
            }
            else if (wzdIndicators360.SelectedPage == wzdDeleteFinishPage)
            {
                helpTopicId = Indicators360Help.Create_Modify_360_Indicators;
            }
            OnHelp(helpTopicId);
        }

        /// <summary>
        /// Both diagram buttons open the same summary-table topic.
        /// </summary>
        private void btnDiagramSm_Click(object sender, EventArgs e)
        {
            OnHelp(Indicators360Help.Indicators_Summary_Table);
        }

        private void btnDiagramLg_Click(object sender, EventArgs e)
        {
            OnHelp(Indicators360Help.Indicators_Summary_Table);
        }

        /// <summary>
        /// Each link handler from here on passes one fixed Indicators360Help topic to OnHelp.
        /// </summary>
        private void lnkWhatAre360Indicators_LinkClicked(object sender, LinkLabelLinkClickedEventArgs e)
        {
            OnHelp(Indicators360Help.What_Are_360_Indicators);
        }

        private void lnk360LandUses_LinkClicked(object sender, LinkLabelLinkClickedEventArgs e)
        {
            OnHelp(Indicators360Help.About_360_Indicators_Land_Uses);
        }

        private void lnkWhichIndicators_LinkClicked(object sender, LinkLabelLinkClickedEventArgs e)
        {
            OnHelp(Indicators360Help.Which_Indicators_Should_I_Choose);
        }

        private void lnkStraightLineNetwork_LinkClicked(object sender, LinkLabelLinkClickedEventArgs e)
        {
            OnHelp(Indicators360Help.Distance_Calculations);
        }

        private void lnkAboutAttributes_LinkClicked(object sender, LinkLabelLinkClickedEventArgs e)
        {
            OnHelp(Indicators360Help.About_Attributes);
        }

        private void lnk01Values_LinkClicked(object sender, LinkLabelLinkClickedEventArgs e)
        {
            OnHelp(Indicators360Help.Optional_Attributes);
        }

        private void lnkPba_LinkClicked(object sender, LinkLabelLinkClickedEventArgs e)
        {
            OnHelp(Indicators360Help.What_Is_The_Parcels_Bounding_Area);
        }
        /// <summary>
        /// The delete link shares the topic that the welcome page's help button uses.
        /// </summary>
        private void lnkDeleteIndicators_LinkClicked(object sender, LinkLabelLinkClickedEventArgs e)
        {
            OnHelp(Indicators360Help.Create_Modify_360_Indicators);
        }
        private void lnkAboutParcelAttributes_LinkClicked(object sender, LinkLabelLinkClickedEventArgs e)
        {
            OnHelp(Indicators360Help.About_Parcel_Attributes);
        }
        private void lnkTransitStops_LinkClicked(object sender, LinkLabelLinkClickedEventArgs e)
        {
            OnHelp(Indicators360Help.Transit_Stops);
        }
        private void lnkStreets_LinkClicked(object sender, LinkLabelLinkClickedEventArgs e)
        {
            OnHelp(Indicators360Help.Streets);
        }
        private void lnkSlopes_LinkClicked(object sender, LinkLabelLinkClickedEventArgs e)
        {
            OnHelp(Indicators360Help.Slopes);
        }
        private void lnkSidewalks_LinkClicked(object sender, LinkLabelLinkClickedEventArgs e)
        {
            OnHelp(Indicators360Help.Sidewalks);
        }
        private void lnkSchools_LinkClicked(object sender, LinkLabelLinkClickedEventArgs e)
        {
            OnHelp(Indicators360Help.Schools);
        }
        private void lnkPoi_LinkClicked(object sender, LinkLabelLinkClickedEventArgs e)
        {
            OnHelp(Indicators360Help.Points_of_Interest);
        }
        private void lnkParks_LinkClicked(object sender, LinkLabelLinkClickedEventArgs e)
        {
            OnHelp(Indicators360Help.Parks);
        }
        private void lnkParkingLots_LinkClicked(object sender, LinkLabelLinkClickedEventArgs e)
        {
            OnHelp(Indicators360Help.Parking_Lots);
        }
        private void lnkParcelsBoundingArea_LinkClicked(object sender, LinkLabelLinkClickedEventArgs e)
        {
            OnHelp(Indicators360Help.Parcels_Bounding_Area);
        }
        private void lnkParcels_LinkClicked(object sender, LinkLabelLinkClickedEventArgs e)
        {
            OnHelp(Indicators360Help.Parcels);
        }
        private void lnkOpenSpace_LinkClicked(object sender, LinkLabelLinkClickedEventArgs e)
        {
            OnHelp(Indicators360Help.Open_Space);
        }
        private void lnkNetworkDataset_LinkClicked(object sender, LinkLabelLinkClickedEventArgs e)
        {
            OnHelp(Indicators360Help.Network_Dataset);
        }
        private void lnkIntersections_LinkClicked(object sender, LinkLabelLinkClickedEventArgs e)
        {
            OnHelp(Indicators360Help.Intersections);
        }
        #endregion

        #endregion //ui events

        #endregion //Methods

    }
}
