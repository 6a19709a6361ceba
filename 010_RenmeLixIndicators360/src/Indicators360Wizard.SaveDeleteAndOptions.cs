/*
 * Handles the save, delete, load and option-setting steps of a wizard that configures sets of 360
 * indicators on an analysis. Initialize fills the set pickers, creates a provisional new set,
 * resets the wizard's working lists and dictionaries, picks the active scenario's map and records
 * whether the Network Analyst extension is enabled. Other methods then read those shared fields:
 * CheckLayerReady and CreateIndicatorList judge which inputs are complete, SetOutputUnits and
 * EnableDistanceControls adjust controls, and btnSave_Click hands everything to an
 * Indicators360Manager. Delete360Components removes sets, indicators, charts, assumptions and
 * attributes, and reports progress through the shared progress form.
 */
using System;
using System.Collections;
using System.Windows.Forms;
using System.Collections.Generic;
using System.Diagnostics;
using ESRI.ArcGIS.Carto;
using ESRI.ArcGIS.Geodatabase;
using ESRI.ArcGIS.Geometry;
using ESRI.ArcGIS.ArcMapUI;
using ESRI.ArcGIS.esriSystem;
using RenmeLix.ProgressMonitor;
using RenmeLix.Analysis;
using RenmeLix.Utility;
using RenmeLix.BasicUI;

namespace RenmeLix.Indicators360
{
    public partial class Indicators360Wizard : Form
    {
        #region Help button event handlers

        /// <summary>
        /// Each link opens its own help topic through OnHelp; SetLayerHelpLink decides which of
        /// these links is visible for the layer being edited.
        /// </summary>
        private void lnkFloodplain_LinkClicked(object sender, System.Windows.Forms.LinkLabelLinkClickedEventArgs e)
        {
            OnHelp(Indicators360Help.Floodplain);
        }

        private void lnkCityCenter_LinkClicked(object sender, System.Windows.Forms.LinkLabelLinkClickedEventArgs e)
        {
            OnHelp(Indicators360Help.City_Center);
        }

        private void lnkBicycleRoutes_LinkClicked(object sender, System.Windows.Forms.LinkLabelLinkClickedEventArgs e)
        {
            OnHelp(Indicators360Help.Bicycle_Routes);
        }

        private void lnkAmenities_LinkClicked(object sender, System.Windows.Forms.LinkLabelLinkClickedEventArgs e)
        {
            OnHelp(Indicators360Help.Amenities);
        }

        private void lnkAdditionalConstraints_LinkClicked(object sender, System.Windows.Forms.LinkLabelLinkClickedEventArgs e)
        {
            OnHelp(Indicators360Help.Additional_Constraints);
        }

        private void lnkHazards_LinkClicked(object sender, System.Windows.Forms.LinkLabelLinkClickedEventArgs e)
        {
            OnHelp(Indicators360Help.Hazards_Risks);
        }

        private void lnkGettingStarted_LinkClicked(object sender, System.Windows.Forms.LinkLabelLinkClickedEventArgs e)
        {
            OnHelp(Indicators360Help.Getting_Started);
        }
        #endregion

        private void btnSave_Click(object sender, System.EventArgs e)
        {
            try
            {
                // The name comes from whichever mode radio is checked; if neither the create nor
                // the modify option is checked, it stays empty and that empty name is used for the
                // lookup below.
                string name = "";

                if (rdCreateNewIndicator.Checked)
                {
                    name = txtNew360Indicator.Text;
                }
                else if (rdModifyIndicator.Checked)
                {
                    name = cmbModifyIndicator.Text;
                }
               
                // The manager is given the set name plus the wizard's current lists, dictionaries
                // and option values, so every page's choices must be final before Save is pressed.
                Indicators360Manager i360 = NewManager(name);

                // The set is fetched from the analysis by the same name, so for a new set the name
                // in the text box must match a set already held in Indicators360 (Initialize
                // creates one).
                i360.Save(this._analysis.Indicators360[name]);

                // The wizard is hidden rather than closed, so the form object and its fields stay
                // alive after saving; on an error it stays on screen so the user can correct the
                // inputs.
                this.Hide();
            }
            catch (Exception ex)
            {
                CVError.ShowError(this, "Error while saving 360 Indicators run: " + ex.Message, ex.StackTrace);
            }
        }

        /// <summary>The manager of the set named name, with the wizard's choices.</summary>
        private Indicators360Manager NewManager(string name)
        {
            // The two network text boxes are passed as raw strings; no parsing or range check is
            // done here.
            return new Indicators360Manager(this._analysis, name,
                    this._checkedIndicatorList, this._userDataSources, this._userAttributeValues,
                    this._allIndicators, this._landUseMap, this._outputUnits, this.chAddCharts.Checked,
                    this.chResetAssumptions.Checked, this._useNetworkDistance, this.txtNetworkSearchDistance.Text,
                    this.txtNetworkSearchTolerance.Text, this._allAssumptions);
        }

        protected override void OnLoad(System.EventArgs e)
        {
            base.OnLoad(e);

            // The flag is set before LoadPage runs, so anything LoadPage calls already sees the
            // form as loaded.
            this._isLoaded = true;

            this.LoadPage();
        }

        /// <summary>
        /// Prepares the wizard state in a fixed order; each guarded step reports its own error
        /// through CVError and the remaining steps still run.
        /// </summary>
        private void Initialize()
        {
            try
            {
                // Modify and delete are enabled only when the analysis already holds sets;
                // otherwise both radios and pickers stay in their designer state.
                if (this._analysis.Indicators360.Count > 0)
                {
                    this.rdModifyIndicator.Enabled = true;
                    this.rdDeleteIndicator.Enabled = true;

                    foreach (ICVIndicator360 ind360 in this._analysis.Indicators360)
                    {
                        this.cmbModifyIndicator.Items.Add(ind360.Name);
                        this.cmbDeleteIndicator.Items.Add(ind360.Name);
                    }

                    // Selecting index 0 is safe here because this branch runs only when at least
                    // one name was added to each combo box.
                    this.cmbModifyIndicator.SelectedIndex = 0;
                    this.cmbDeleteIndicator.SelectedIndex = 0;
                }
            }
            catch (Exception ex)
            {
                CVError.ShowError(this, "Error in intializing - populating pre-existing 360 Indicators: " + ex.Message, ex.StackTrace);
            }

            // The default name is only a suggestion; NewIndicator360 may return a set with a
            // different name, which is written back to the text box so the later lookup by that
            // text finds it.
            this.txtNew360Indicator.Text = "360 Indicators";
            this.PopulateFilters();

            try
            {
                this._newInd = this._analysis.Indicators360.NewIndicator360(this.txtNew360Indicator.Text, _outputUnits);
                this.txtNew360Indicator.Text = this._newInd.Name;
                // The caption and description offsets move the page text to the right of the logo
                // shown next.
                this.wzdIndicators360.PageCaptionOffset = 85;
                this.wzdIndicators360.PageDescriptionOffset = 101;
                this.pct360ILogo.Visible = true;
                this.pct360ILogo.BringToFront();
            }
            catch (Exception ex)
            {
                CVError.ShowError(this, "Error in intializing - creating new 360 Indicators: " + ex.Message, ex.StackTrace);
            }
           
            // Every working list and dictionary is replaced with an empty one, so choices from an
            // earlier run of the wizard do not carry into this one.
            this._indicatorsList = new List<string>();
            this._checkedIndicatorList = new List<string>();
            this._dgRequiredLayersRowList = new List<string>();
            this._userAttributeValues = new Dictionary<string, string>();
            this._userDataSources = new Dictionary<string, string>();
            this._landUseMap = new Dictionary<string, string>();
            
            try
            {
                string mapName = this._analysis.ActiveMapName;
                // The map is taken from the scenario named by the active map name; if that lookup
                // fails the error is shown and _map keeps its previous value.
                this._map = this._analysis.Scenarios[mapName].Map as IMap;
            }
            catch (Exception ex)
            {
                CVError.ShowError(this, "Error obtaining scenario name and setting map: " + ex.Message, ex.StackTrace);
            }

            // These run last because they depend on the state set up above, and
            // ValidateNAExtension sets the _naEnabled flag that EnableDistanceControls reads.
            this.SetRequiredLayers();
            this.ValidateNAExtension();
        }

        private void OnHelp(int topic)
        {
            CVHtmlHelper.DisplayTopic(topic);
        }

        /// <summary>
        /// Decides whether the data source row at _currentSelectedDataSourceNeeded is complete by
        /// scanning every row of the attribute grid, then shows a check or warning icon on that row
        /// and stores "true" or "false" in its ReadyToExecute cell.
        /// </summary>
        private void CheckLayerReady()
        {
            // The flag starts true and can only be cleared, so a single row with an unassigned
            // source marks the input as not ready; an empty grid counts as ready.
            bool allAreFilledIn = true;

            foreach (DataGridViewRow rw in this.dgAttributes.Rows)
            {
                // The flag as it stood before this row, used to undo any change this row would
                // make.
                bool flagBeforeRow = allAreFilledIn;

                if (rw.Cells["AttributeDataNeededColumn"].Value.ToString() != "No required attributes")
                {
                    // Floodplain 0/1 and FEMA code rows never clear the flag, whatever their
                    // source cell holds.
                    if (rw.Cells["AttributeDataNeededColumn"].Value.ToString() == "Floodplain 0/1" ||
                        rw.Cells["AttributeDataNeededColumn"].Value.ToString() == "FEMA Codes")
                    {
                        allAreFilledIn = flagBeforeRow;
                    }
                    else if (rw.Cells["AttributeDataSourceColumn"].Value.ToString().IndexOf("Attributes") > -1)
                    {
                        allAreFilledIn = false;
                    }
                }

                // Any row whose needed attribute mentions "0/1" does not clear the flag itself,
                // but an earlier row that cleared it still counts.
                if (rw.Cells["AttributeDataNeededColumn"].Value.ToString().IndexOf("0/1") > -1)
                {
                    allAreFilledIn = flagBeforeRow;
                }
            }

            // The verdict is written to the row chosen in the data sources grid, so that selection
            // index must be valid before this method is called.
            DataGridViewCell readyCell = this.dgDataSources.Rows[this._currentSelectedDataSourceNeeded].Cells["ConfirmationColumn"];

            if (allAreFilledIn)
            {
                readyCell.Value = CVResourceLoader.LoadBitmap("Check-16.gif");
                readyCell.ToolTipText = "This input is ready!";
                // ReadyToExecute holds the string "true" or "false", not a bool, so readers of
                // this cell must compare text.
                this.dgDataSources.Rows[this._currentSelectedDataSourceNeeded].Cells["ReadyToExecute"].Value = "true";
            }
            else
            {
                readyCell.Value = CVResourceLoader.LoadBitmap("Critical-16.gif");
                readyCell.ToolTipText = "This input still needs layer or attribute assignments.";
                this.dgDataSources.Rows[this._currentSelectedDataSourceNeeded].Cells["ReadyToExecute"].Value = "false";
            }
        }

        /// <summary>
        /// Adds to _chartsToDelete the summary charts that combine several indicators, queuing a
        /// chart when any indicator queued for deletion contributes to it; the match is on fixed
        /// indicator names or on name fragments.
        /// </summary>
        private void DeleteSummaryCharts()
        {
            ICVChart chartToDelete = null;

            // The same chart can be queued once per matching indicator: deleting both "Commercial
            // Percent" and "Office Percent" adds "Land Use Mix" twice, so the removal loop guards
            // each entry with Contains.
            foreach (ICVIndicator ind in this._indicatorsToDelete)
            {
                if (ind.Name == "Commercial Percent" || ind.Name == "Industrial Percent" ||
                    ind.Name == "Parks and Recreation Percent" || ind.Name == "Government Percent" ||
                    ind.Name == "Mixed Use Percent" || ind.Name == "Office Percent" || ind.Name == "School Percent" ||
                    ind.Name == "Vacant Percent" || ind.Name == "Open Space Percent" || ind.Name == "Rural Percent" ||
                    ind.Name == "Agriculture Percent" || ind.Name == "Residential Low Density Percent" ||
                    ind.Name == "Residential Medium Density Percent" || ind.Name == "Residential High Density Percent" ||
                    ind.Name == "Right of Way Percent")
                {
                    // The chart is queued only if a chart with this title is present in the
                    // analysis.
                    if (this._analysis.Charts.Contains(this._analysis.Charts.GetChartByTitle("Land Use Mix")))
                    {
                        chartToDelete = this._analysis.Charts[this._analysis.Charts.GetChartByTitle("Land Use Mix")];
                        this._chartsToDelete.Add(chartToDelete);
                    }
                }

                // Any indicator whose name contains "Housing near", such as one for a single
                // amenity, pulls in the combined "Housing Adjacency" chart.
                if (ind.Name.IndexOf("Housing near") > -1 && this._analysis.Charts.Contains(this._analysis.Charts.GetChartByTitle("Housing Adjacency")))
                {
                    chartToDelete = this._analysis.Charts[this._analysis.Charts.GetChartByTitle("Housing Adjacency")];
                    this._chartsToDelete.Add(chartToDelete);
                }

                if (ind.Name.IndexOf("Jobs near") > -1 && this._analysis.Charts.Contains(this._analysis.Charts.GetChartByTitle("Jobs Adjacency")))
                {
                    chartToDelete = this._analysis.Charts[this._analysis.Charts.GetChartByTitle("Jobs Adjacency")];
                    this._chartsToDelete.Add(chartToDelete);
                }

                // The fragment "per 1000" matches every per-capita land area indicator, all of
                // which feed the one "Land Area per 1000" chart.
                if (ind.Name.IndexOf("per 1000") > -1 && this._analysis.Charts.Contains(this._analysis.Charts.GetChartByTitle("Land Area per 1000")))
                {
                    chartToDelete = this._analysis.Charts[this._analysis.Charts.GetChartByTitle("Land Area per 1000")];
                    this._chartsToDelete.Add(chartToDelete);
                }

                if (ind.Name == "Single Family Dwelling Units" || ind.Name == "Multifamily Dwelling Units")
                {
                    if (this._analysis.Charts.Contains(this._analysis.Charts.GetChartByTitle("Housing Units Mix")))
                    {
                        chartToDelete = this._analysis.Charts[this._analysis.Charts.GetChartByTitle("Housing Units Mix")];
                        this._chartsToDelete.Add(chartToDelete);
                    }
                }

                if (ind.Name == "Parcels Area Total" || ind.Name == "Developed Land Area" || ind.Name == "Floodplain Area")
                {
                    if (this._analysis.Charts.Contains(this._analysis.Charts.GetChartByTitle("Land Areas")))
                    {
                        chartToDelete = this._analysis.Charts[this._analysis.Charts.GetChartByTitle("Land Areas")];
                        this._chartsToDelete.Add(chartToDelete);
                    }
                }
            }
        }

        /// <summary>
        /// Removes either everything queued for deletion or only the set picked in the delete combo
        /// box, depending on the delete-all radio, while stepping the shared progress form once per
        /// item handled.
        /// </summary>
        private void Delete360Components()
        {
            try
            {
                // The progress form is a shared instance, so Reset clears any values left from an
                // earlier task before this one is configured.
                ProgressMonitorForm progressForm = ProgressMonitorForm.Instance;

                progressForm.Reset();
                progressForm.Title = "Deleting 360 Indicators";
                progressForm.Message = "Deleting 360 Indicators Categories and/or Components...";
                progressForm.ShowOverallValue = false;
                progressForm.Show(this._analysis.Application.FormsManager.AppWindow);

                // DoEvents lets the form paint before the removal loops, which run on the UI
                // thread.
                System.Windows.Forms.Application.DoEvents();
                progressForm.BringToFront();

                if (this.rdDeleteAllYes.Checked)
                {
                    // The maximum is the sum of the five queue sizes, and each loop below steps
                    // once per queued item, found or not, so the bar ends at its maximum.
                    progressForm.MaxStepValue = this._indicators360ToDelete.Count + this._indicatorsToDelete.Count + this._chartsToDelete.Count + this._assumptionsToDelete.Count + this._attributesToDelete.Count;

                    // The delete-all path works from queues built before this call; it does not
                    // rebuild them from the analysis.
                    foreach (ICVIndicator360 ind360 in this._indicators360ToDelete)
                    {
                        if (this._analysis.Indicators360.Contains(ind360))
                        {
                            this._analysis.Indicators360.Remove(ind360);
                            // The category carries the set's name, so it is removed together with
                            // the set.
                            this._analysis.Categories.Remove(ind360.Name);
                        }

                        progressForm.StepValue += 1;
                    }

                    foreach (ICVIndicator ind in this._indicatorsToDelete)
                    {
                        if (this._analysis.Indicators.Contains(ind))
                        {
                            this._analysis.Indicators.Remove(ind);
                        }

                        progressForm.StepValue += 1;
                    }

                    foreach (ICVChart chrt in this._chartsToDelete)
                    {
                        if (this._analysis.Charts.Contains(chrt))
                        {
                            // The chart is removed through its own Analysis reference rather than
                            // this._analysis.
                            chrt.Analysis.Charts.Remove(chrt);
                        }

                        progressForm.StepValue += 1;
                    }

                    foreach (ICVAssumption assump in this._assumptionsToDelete)
                    {
                        if (this._analysis.Assumptions.Contains(assump))
                        {
                            this._analysis.Assumptions.Remove(assump);
                        }

                        progressForm.StepValue += 1;
                    }

                    foreach (ICVAttribute att in this._attributesToDelete)
                    {
                        if (this._analysis.Attributes.Contains(att))
                        {
                            this._analysis.Attributes.Remove(att);
                            // Besides the analysis-level attribute list, the attribute is also
                            // deleted from the attribute collection of the layer it belongs to,
                            // looked up by that layer's name.
                            att.Analysis.Layers[att.Layer.Name].Attributes.DeleteAttribute(att);
                        }

                        progressForm.StepValue += 1;
                    }

                    // The shared base category is removed only when everything is deleted;
                    // deleting a single set leaves it in place.
                    this._analysis.Categories.Remove("360 Indicators Base");
                }
                else if (this.rdDeleteAllNo.Checked)
                {
                    // For a single set the queues are rebuilt from scratch, replacing whatever the
                    // delete-all path would have used.
                    this._indicatorsToDelete = new List<ICVIndicator>();
                    this._chartsToDelete = new List<ICVChart>();
                    
                    foreach (ICVIndicator360 ind360 in this._analysis.Indicators360)
                    {
                        if (ind360.Name == this.cmbDeleteIndicator.Text)
                        {
                            foreach (ICVIndicator ind in this._analysis.Indicators)
                            {
                                // An indicator belongs to the set when its Category equals the set
                                // name; its own chart is found by the indicator's name as title,
                                // so each such indicator queues one chart.
                                if (ind.Category == ind360.Name)
                                {
                                    this._indicatorsToDelete.Add(ind);
                                    ICVChart chartToDelete = this._analysis.Charts[this._analysis.Charts.GetChartByTitle(ind.Name)];
                                    this._chartsToDelete.Add(chartToDelete);
                                }
                            }
                        }
                    }

                    // The maximum counts the indicators and their own charts only; summary charts
                    // that DeleteSummaryCharts adds next are stepped as well.
                    progressForm.MaxStepValue = this._indicatorsToDelete.Count + this._chartsToDelete.Count;

                    foreach (ICVIndicator ind in this._indicatorsToDelete)
                    {
                        if (this._analysis.Indicators.Contains(ind))
                        {
                            this._analysis.Indicators.Remove(ind);
                        }

                        progressForm.StepValue += 1;
                    }
                    
                    // This has to follow the rebuild above, because it reads _indicatorsToDelete
                    // to decide which summary charts to queue, and it has to precede the chart
                    // loop so those charts are removed too.
                    this.DeleteSummaryCharts();

                    foreach (ICVChart chrt in this._chartsToDelete)
                    {
                        if (this._analysis.Charts.Contains(chrt))
                        {
                            chrt.Analysis.Charts.Remove(chrt);
                        }

                        progressForm.StepValue += 1;
                    }

                    // The set and its category are removed last, after its indicators and charts,
                    // by the name still shown in the delete combo box.
                    this._analysis.Indicators360.Remove(this._analysis.Indicators360[cmbDeleteIndicator.Text]);
                    this._analysis.Categories.Remove(cmbDeleteIndicator.Text);
                }

                if (progressForm != null)
                {
                    progressForm.Hide();
                    progressForm = null;
                }

                // The wizard hides on success and on error alike, so a failed delete does not
                // leave the wizard open.
                this.Hide();
            }
            catch (Exception ex)
            {
               CVError.ShowError(this, "Error deleting 360 Indicators " + ex.Message, ex.StackTrace);
                this.Hide();
            }
        }

        /// <summary>
        /// Sets the English and metric radios: from the stored units of the set being modified,
        /// otherwise from units assigned earlier, and if none were assigned, from the linear unit
        /// of the parcel layer's projected coordinate system.
        /// </summary>
        private void SetOutputUnits()
        {
            try
            {
                if (this.rdModifyIndicator.Checked)
                {
                    ICVIndicator360 ind360 = this._analysis.Indicators360[this.cmbModifyIndicator.Text];

                    // Only the exact strings "english" and "metric" are recognized; any other
                    // stored value leaves both radios unchanged.
                    if (ind360.OutputUnits == "english")
                    {
                        this.rdEnglish.Checked = true;
                        this.rdMetric.Checked = false;
                    }
                    else if (ind360.OutputUnits == "metric")
                    {
                        this.rdEnglish.Checked = false;
                        this.rdMetric.Checked = true;
                    }
                }
                else
                {
                    // A null _assignedUnits means the user has not picked units yet, so they are
                    // inferred from map data.
                    if (this._assignedUnits == null)
                    {
                        string parcelLyr = "";
                        ArrayList layers = new ArrayList();

                        // This GUID identifies the ArcObjects IFeatureLayer interface, so the
                        // layer array holds only feature layers.
                        string IID_IFeatureLayer = "{40A9E885-5533-11d0-98BE-00805F7CED21}";
                        layers = ArcHelper.GetLayerArray(this._map as IBasicMap, IID_IFeatureLayer);

                        // When the user has assigned a Parcels layer, that layer's units decide;
                        // an empty assignment leaves the radios unchanged.
                        if (this._userDataSources.ContainsKey("Parcels"))
                        {
                            parcelLyr = this._userDataSources["Parcels"];

                            if (parcelLyr.Length > 0)
                            {
                                foreach (object obj in layers)
                                {
                                    IFeatureLayer fLayer = obj as IFeatureLayer;

                                    // Layers are matched by display name, so if several feature
                                    // layers share the parcel name, each is examined and the last
                                    // recognized unit wins.
                                    if (fLayer.Name == parcelLyr)
                                    {
                                        ISpatialReference spRef = (fLayer as IGeoDataset).SpatialReference;

                                        // Only projected systems carry a linear unit; a geographic
                                        // system leaves the radios as they were.
                                        if (spRef is IProjectedCoordinateSystem)
                                        {
                                            IProjectedCoordinateSystem pSpRef = spRef as IProjectedCoordinateSystem;

                                            // Meters or kilometers select metric and feet or miles
                                            // select English; for example a parcel layer in a
                                            // State Plane system measured in US feet reports
                                            // "Foot" and selects English. Any other unit name
                                            // changes nothing.
                                            if (pSpRef.CoordinateUnit.Name == "Meter" || pSpRef.CoordinateUnit.Name == "Kilometer")
                                            {
                                                this.rdMetric.Checked = true;
                                            }
                                            else if (pSpRef.CoordinateUnit.Name == "Foot" || pSpRef.CoordinateUnit.Name == "Mile")
                                            {
                                                this.rdEnglish.Checked = true;
                                            }
                                        }
                                    }
                                }
                            }
                        }
                        else
                        {
                            // Without a Parcels assignment the first feature layer in the map
                            // decides; if the map has no feature layers, the index is out of range
                            // and the catch below reports the error.
                            ISpatialReference spRef = (layers[0] as IFeatureLayer as IGeoDataset).SpatialReference;

                            if (spRef is IProjectedCoordinateSystem)
                            {
                                IProjectedCoordinateSystem pSpRef = spRef as IProjectedCoordinateSystem;

                                if (pSpRef.CoordinateUnit.Name == "Meter" || pSpRef.CoordinateUnit.Name == "Kilometer")
                                {
                                    this.rdMetric.Checked = true;
                                }
                                else if (pSpRef.CoordinateUnit.Name == "Foot" || pSpRef.CoordinateUnit.Name == "Mile")
                                {
                                    this.rdEnglish.Checked = true;
                                }
                            }
                        }
                    }
                    else
                    {
                        // Units already assigned keep precedence over anything inferred from
                        // layers.
                        if (this._assignedUnits == "english")
                        {
                            this.rdEnglish.Checked = true;
                            this.rdMetric.Checked = false;
                        }
                        else if (this._assignedUnits == "metric")
                        {
                            this.rdMetric.Checked = true;
                            this.rdEnglish.Checked = false;
                        }
                    }
                }
            }
            catch (Exception ex)
            {
                CVError.ShowError(this, "Error setting output units: " + ex.Message, ex.StackTrace);
            }
        }

        /// <summary>
        /// Selects in a land use combo cell the item whose text equals lu360, then records that
        /// choice for the grid row's land use in _luDesignerFields.
        /// </summary>
        private void SetLUDesignerLandUseValues(DataGridViewComboBoxCell cell, string lu360, int row)
        {
            // The loop does not stop at a match, so if several items share the text the last one
            // is selected; if none match, the cell keeps its value while the mapping below is
            // still recorded.
            for (int c = 0; c < cell.Items.Count; c++)
            {
                if (cell.Items[c].ToString() == lu360)
                {
                    cell.Value = cell.Items[c];
                }
            }

            // Each land use key maps to a single value; an existing entry is removed and added
            // again so the newest choice replaces the old one.
            if (this._luDesignerFields.ContainsKey(this.dgLandUses.Rows[row].Cells["LandUseColumn"].Value.ToString()) == false)
            {
                this._luDesignerFields.Add(this.dgLandUses.Rows[row].Cells["LandUseColumn"].Value.ToString(), lu360);
            }
            else
            {
                this._luDesignerFields.Remove(this.dgLandUses.Rows[row].Cells["LandUseColumn"].Value.ToString());
                this._luDesignerFields.Add(this.dgLandUses.Rows[row].Cells["LandUseColumn"].Value.ToString(), lu360);
            }
        }

        /// <summary>
        /// Returns the names of indicators whose required layers or required attributes have not
        /// all been assigned by the user, based on the rows in _dgRequiredLayersRowList.
        /// </summary>
        private List<string> CreateIndicatorList()
        {
            bool useNetworkDistance = this.rdNetwork.Checked;
            Indicators360Data data = null;
            List<string> missingLayers = new List<string>();
            List<string> checkedIndicators = new List<string>();

            foreach (string row in this._dgRequiredLayersRowList)
            {
                // Rows are expected as "Indicator:Layer (note)". For "Foo:Parks (x)" the colon is
                // at 3 and "(" at 10, so the length is 10 - 2 - 3 = 5, giving "Parks" from index 4
                // and the indicator name "Foo".
                int length = row.IndexOf(":");
                int lengthWithAsterix = row.IndexOf("(") - 2 - length;
                string requiredLayer = row.Substring(length + 1, lengthWithAsterix);
                string indicatorName = row.Substring(0, length);

                // An indicator can appear in several rows, one per layer, but its layers are
                // checked only on its first row; the indicator's full list of required layers is
                // examined there.
                if (!checkedIndicators.Contains(indicatorName))
                {
                    foreach (Indicators360Data dt in this._allIndicators)
                    {
                        // The loop keeps going after a match, so if two entries share a name the
                        // last one is used.
                        if (indicatorName == dt.Name)
                        {
                            data = dt;
                        }
                    }
                    
                    foreach (RequiredLayer rl in data.RequiredLayers)
                    {
                        // The parcels bounding area is never checked here, whether assigned or
                        // not.
                        if (rl.Name != "Parcels Bounding Area")
                        {
                            if (this._userDataSources.ContainsKey(rl.Name))
                            {
                                // A network dataset and its attributes matter only when network
                                // distance is chosen; with straight-line distance it never marks
                                // the indicator as missing.
                                if (rl.Name == "Network Dataset")
                                {
                                    if (useNetworkDistance && rl.RequiredAttributes.Count > 0)
                                    {
                                        int numberOfAttributes = 0;

                                        // Attribute keys are "prefix:Attribute", and only the text
                                        // after the first colon is compared. With required "Pop"
                                        // and "Jobs" and only the key "Parcels:Pop", the count is
                                        // 1 of 2 and the indicator is reported; a key from any
                                        // layer with a matching suffix also counts.
                                        foreach (string reqAtt in rl.RequiredAttributes)
                                        {
                                            foreach (string attKey in this._userAttributeValues.Keys)
                                            {
                                                int attLength = attKey.IndexOf(":");
                                                string att = attKey.Substring(attLength + 1);

                                                if (att == reqAtt)
                                                {
                                                    numberOfAttributes += 1;
                                                }
                                            }
                                        }

                                        if (numberOfAttributes < rl.RequiredAttributes.Count)
                                        {
                                            missingLayers.Add(indicatorName);
                                        }
                                    }
                                }
                                else
                                {
                                    if (rl.RequiredAttributes.Count > 0)
                                    {
                                        bool addCheck = false;
                                        int numberOfAttributes = 0;

                                        foreach (string reqAtt in rl.RequiredAttributes)
                                        {
                                            foreach (string attKey in this._userAttributeValues.Keys)
                                            {
                                                int attLength = attKey.IndexOf(":");
                                                string att = attKey.Substring(attLength + 1);

                                                if (att == reqAtt)
                                                {
                                                    numberOfAttributes += 1;
                                                }
                                            }
                                        }

                                        // If any required attribute mentions 0/1 or FEMA, or is
                                        // "Slope Percentage", the attribute count is not checked
                                        // for this layer, matching how CheckLayerReady skips such
                                        // rows.
                                        foreach (string reqAtt in rl.RequiredAttributes)
                                        {
                                            if (reqAtt.IndexOf("0/1") > -1)
                                            {
                                                addCheck = true;
                                            }

                                            if (reqAtt.IndexOf("FEMA") > -1)
                                            {
                                                addCheck = true;
                                            }

                                            if (reqAtt == "Slope Percentage")
                                            {
                                                addCheck = true;
                                            }
                                        }

                                        if (!addCheck)
                                        {
                                            if (numberOfAttributes < rl.RequiredAttributes.Count)
                                            {
                                                missingLayers.Add(indicatorName);
                                            }
                                        }
                                    }
                                }
                            }
                            else
                            {
                                if (rl.Name == "Network Dataset")
                                {
                                    if (useNetworkDistance)
                                    {
                                        missingLayers.Add(indicatorName);
                                    }
                                }
                                else
                                {
                                    // An unassigned layer other than the network dataset always
                                    // reports the indicator. Each failing layer adds the name
                                    // once, so one indicator can appear in the list several times.
                                    missingLayers.Add(indicatorName);
                                }
                            }
                        }
                    }

                    checkedIndicators.Add(indicatorName);
                }
            }

            return missingLayers;
        }

        /// <summary>
        /// Sets _naEnabled to whether the Network Analyst extension is in the enabled state; any
        /// other state, including unavailable, gives false.
        /// </summary>
        private void ValidateNAExtension()
        {
            // The extension manager is created from its ProgID at run time, and the extension is
            // found by its own ProgID in the UID.
            IExtensionManager extMgr = (IExtensionManager)Activator.CreateInstance(
                System.Type.GetTypeFromProgID("esriSystem.ExtensionManager"));
            IUID extUID = new UIDClass();
            extUID.Value = "esriNetworkAnalystUI.NetworkAnalystExtension";
            
            IExtensionConfig extConfig = (IExtensionConfig)extMgr.FindExtension(extUID);
            this._naEnabled = (extConfig.State == esriExtensionState.esriESEnabled);
        }

        /// <summary>
        /// Enables the distance method controls only when Network Analyst is enabled and at least
        /// one indicator whose name contains "near" or "Distance" is checked; otherwise every
        /// distance control is disabled and the network dataset layer is no longer flagged for
        /// display.
        /// </summary>
        private void EnableDistanceControls()
        {
            bool distanceIndicatorIsChecked = false;

            foreach (DataGridViewRow rw in this.dgIndicators.Rows)
            {
                if (rw.Cells["IndicatorNameColumn"].Value.ToString().IndexOf("near") > -1 ||
                    rw.Cells["IndicatorNameColumn"].Value.ToString().IndexOf("Distance") > -1)
                {
                    // EditedFormattedValue reflects a checkbox the user has just toggled but not
                    // yet committed, so this works while a grid edit is still in progress.
                    if (this._naEnabled && (bool)rw.Cells["CheckboxColumn"].EditedFormattedValue)
                    {
                        this.rdStraightLine.Enabled = true;
                        this.rdNetwork.Enabled = true;
                        this.lnkStraightLineNetwork.Enabled = true;
                        this.lblDistanceTitle.Enabled = true;
                        this.pctNetworkInfo.Enabled = true;
                        string tip = "Distance calculations are needed only for indicators beginning with ‘Distance to’, ‘Housing near’, or ‘Jobs near’.\nNetwork Distance requires an enabled Network Analyst extension, a built network dataset, and a network cost attribute.";                        
                        ToolTip networkNotes = new ToolTip();

                        networkNotes.SetToolTip(pctNetworkInfo, tip);

                        distanceIndicatorIsChecked = true;
                        this._displayNetworkDatasetRequiredLayer = true;

                        // The search distance and tolerance boxes are enabled only for network
                        // distance; with straight-line distance this loop does not change them.
                        if (this.rdNetwork.Checked)
                        {
                            this.txtNetworkSearchDistance.Enabled = true;
                            this.txtNetworkSearchTolerance.Enabled = true;
                            this.lblNetworkSearchDistance.Enabled = true;
                            this.lblNetworkSearchTolerance.Enabled =true;
                        }
                    }
                }
            }

            if (!distanceIndicatorIsChecked)
            {
                this.rdStraightLine.Enabled = false;
                this.rdNetwork.Enabled = false;
                this.pctNetworkInfo.Enabled = false;
                this.lnkStraightLineNetwork.Enabled = false;
                this.txtNetworkSearchDistance.Enabled = false;
                this.txtNetworkSearchTolerance.Enabled = false;
                this.lblNetworkSearchDistance.Enabled = false;
                this.lblNetworkSearchTolerance.Enabled = false;
                this.lblDistanceTitle.Enabled = false;
                this._displayNetworkDatasetRequiredLayer = false;
            }
        }

        /// <summary>
        /// Hides every layer help link, then shows the one whose layer name matches exactly; an
        /// unrecognized name leaves all links hidden.
        /// </summary>
        private void SetLayerHelpLink(string layerName)
        {
            this.lnkAdditionalConstraints.Visible = false;
            this.lnkAmenities.Visible = false;
            this.lnkBicycleRoutes.Visible = false;
            this.lnkCityCenter.Visible = false;
            this.lnkFloodplain.Visible = false;
            this.lnkHazards.Visible = false;
            this.lnkIntersections.Visible = false;
            this.lnkNetworkDataset.Visible = false;
            this.lnkOpenSpace.Visible = false;
            this.lnkParcels.Visible = false;
            this.lnkParcelsBoundingArea.Visible = false;
            this.lnkParkingLots.Visible = false;
            this.lnkParks.Visible = false;
            this.lnkPoi.Visible = false;
            this.lnkSchools.Visible = false;
            this.lnkSidewalks.Visible = false;
            this.lnkSlopes.Visible = false;
            this.lnkStreets.Visible = false;
            this.lnkTransitStops.Visible = false;

            switch (layerName)
            {
                case ("Additional Constraints"):
                    this.lnkAdditionalConstraints.Visible = true;
                    break;
                case ("Amenities"):
                    this.lnkAmenities.Visible = true;
                    break;
                case ("Bicycle Routes"):
                    this.lnkBicycleRoutes.Visible = true;
                    break;
                case ("City Center"):
                    this.lnkCityCenter.Visible = true;
                    break;
                case ("Floodplain"):
                    this.lnkFloodplain.Visible = true;
                    break;
                case ("Hazards and Risks"):
                    this.lnkHazards.Visible = true;
                    break;
                case ("Intersections"):
                    this.lnkIntersections.Visible = true;
                    break;
                case ("Network Dataset"):
                    this.lnkNetworkDataset.Visible = true;
                    break;
                case ("Open Space"):
                    this.lnkOpenSpace.Visible = true;
                    break;
                case ("Parcels"):
                    this.lnkParcels.Visible = true;
                    break;
                case ("Parcels Bounding Area"):
                    this.lnkParcelsBoundingArea.Visible = true;
                    break;
                case ("Parking Lots"):
                    this.lnkParkingLots.Visible = true;
                    break;
                case ("Parks"):
                    this.lnkParks.Visible = true;
                    break;
                case ("Points of Interest"):
                    this.lnkPoi.Visible = true;
                    break;
                case ("Schools"):
                    this.lnkSchools.Visible = true;
                    break;
                case ("Sidewalks"):
                    this.lnkSidewalks.Visible = true;
                    break;
                case ("Slopes"):
                    this.lnkSlopes.Visible = true;
                    break;
                case ("Streets"):
                    this.lnkStreets.Visible = true;
                    break;
                case ("Transit Stops"):
                    this.lnkTransitStops.Visible = true;
                    break;
            }
        }
    }
}
