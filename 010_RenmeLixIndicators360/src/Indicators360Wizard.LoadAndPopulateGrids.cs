/*
 * Loads the 360-indicator definitions from an XML resource embedded in the assembly, then fills
 * the wizard's grids as the user moves from page to page. LoadPage branches on the selected wizard
 * page. For the indicators page it builds dgIndicators from _allIndicators filtered by cmbFilters.
 * For the data sources page it rebuilds dgDataSources from the rows of dgRequiredData, and
 * PopulateDataLayers gives each row a combo box of map layers whose geometry matches that row.
 * PopulateAttributesDataGrid fills dgAttributes for one required layer and its chosen source, and
 * PopulateExistingAttributes rebuilds attribute rows from a stored indicator. In modify mode, the
 * stored indicator whose name equals cmbModifyIndicator.Text supplies the checked indicators, the
 * layer and attribute choices, and the distance settings, through the shared
 * _checkedIndicatorList, _userDataSources and _userAttributeValues.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.ComponentModel;
using System.Data;
using System.Drawing;
using System.Drawing.Drawing2D;
using System.IO;
using System.Linq;
using System.Runtime.InteropServices;
using System.Windows.Forms;
using ESRI.ArcGIS.ArcMapUI;
using ESRI.ArcGIS.esriSystem;
using ESRI.ArcGIS.Carto;
using ESRI.ArcGIS.Framework;
using ESRI.ArcGIS.Geodatabase;
using ESRI.ArcGIS.Geometry;
using RenmeLix.Analysis;
using RenmeLix.BasicUI;
using RenmeLix.Utility;
using ActiproSoftware.Wizard;
using RenmeLix.ProgressMonitor;
using System.Reflection;

namespace RenmeLix.Indicators360
{
    public partial class Indicators360Wizard : Form
    {
        /// <summary>
        /// LoadXml will load the xml file containgin the data required for 360 Inidicators.
        /// </summary>
        private void LoadXml()
        {
            // Any failure while reading the resource or parsing it is reported through CVError and
            // then swallowed, so the wizard keeps running with whatever the collection fields hold
            // at that point.
            try
            {
                string tempXmlString = String.Empty;
                // If the resource name is not found, GetManifestResourceStream returns null and
                // the StreamReader constructor throws ArgumentNullException. That lands in the
                // catch below before any collection field has been touched.
                using (Stream stream = this.GetType().Assembly.GetManifestResourceStream("RenmeLix.Indicators360.Resources.Indicators360.xml"))
                {
                    using (StreamReader reader = new StreamReader(stream))
                    {
                        tempXmlString = reader.ReadToEnd();
                    }
                }

                // All six collections are set to empty instances before parsing starts. If the
                // reader throws partway through, the fields that were not yet reassigned are empty
                // rather than null or left over from an earlier load.
                _allIndicators = new List<Indicators360Data>();
                _all360LandUseCategories = new List<string>();
                _allRequiredLayerDescriptions = new Dictionary<string, string>();
                _allFilterCategories = new List<string>();
                _allAssumptions = new Dictionary<string, Assumption>();
                _allHelpMessages = new Dictionary<string, string>();

                // SetXML has to receive the whole document before Read or any of the Get calls,
                // since those calls take their results from the reader rather than from an
                // argument.
                Indicators360Reader reader360 = new Indicators360Reader();
                reader360.SetXML(tempXmlString);
                // Each assignment from here on replaces the empty placeholder created above with
                // what the reader parsed.
                _allIndicators = reader360.Read();
                _all360LandUseCategories = reader360.GetLandUseCategories();
                _allRequiredLayerDescriptions = reader360.GetRequiredLayerDescriptions();
                _allFilterCategories = reader360.GetFilterCategories();
                _allAssumptions = reader360.GetAssumptions();
                _allHelpMessages = reader360.GetHelpMessages();
            }
            catch (System.Exception err)
            {
                CVError.ShowError(this, "Error reading 360 Indicators Data XML file: " + err.Message, err.StackTrace);
            }
        }

        /// <summary>
        /// Depending on the page we are sending the user to we can at that page with the logic we need to look at things.
        /// </summary>
        private void LoadPage()
        {
            // Until _isLoaded is true the method does nothing at all. That includes leaving the
            // accept button setting at the bottom unchanged.
            if (!_isLoaded)
                return;

            // Each branch is chosen by comparing the selected page with a page instance. The block
            // after these branches runs for every page, including pages that match none of them.
            if (this.wzdIndicators360.SelectedPage == this.wzdWelcomePage)
            {
                if (this.rdCreateNewIndicator.Checked)
                {
                    // In create mode with an empty name, Next is turned off. A non-empty name
                    // leaves Next in whatever state it already had.
                    if (this.txtNew360Indicator.Text.Length == 0)
                    {
                        this.wzdIndicators360.NextButtonEnabled = false;
                    }
                }
                else if (this.rdModifyIndicator.Checked)
                {
                    // Runs the combo box's change handler with a placeholder sender and empty
                    // args, so its logic for the indicator currently selected runs again whenever
                    // the welcome page is shown.
                    this.cmbModifyIndicator_SelectedValueChanged(new Object(), new EventArgs());
                }
                else if (this.rdDeleteIndicator.Checked)
                {
                    this.cmbDeleteIndicator_SelectedValueChanged(new Object(), new EventArgs());
                }

                // Save is disabled only on the welcome page. Every other branch below turns it
                // back on.
                this.btnSave.Enabled = false;
                try
                {
                    // A failure to load the breadcrumb image is only reported; the page logic goes
                    // on without the image.
                    pctBreadCrumbs.Image = CVResourceLoader.LoadBitmap("indicators360_welcome.gif");
                }
                catch (System.Exception err)
                {
                    CVError.ShowError(this, "Error loading bread crumbs welcome image: " + err.Message, err.StackTrace);
                }
            }
            else if (this.wzdIndicators360.SelectedPage == this.wzdSelectIndicatorsPage)
            {
                // In delete mode there is nothing to pick, so the wizard is sent back to the
                // welcome page. The rest of this branch still runs after the redirect: Save is
                // enabled and the name check is done.
                if (this.rdDeleteIndicator.Checked)
                {
                    this.wzdIndicators360.SelectedPage = this.wzdWelcomePage;
                }
                else
                {
                    try
                    {
                        pctBreadCrumbs.Image = CVResourceLoader.LoadBitmap("indicators360_sel_indicators.gif");
                    }
                    catch (System.Exception err)
                    {
                        CVError.ShowError(this, "Error loading bread crumbs image for Select Indicators page: " + err.Message, err.StackTrace);
                    }

                    // The grid is filled only in create and modify modes.
                    PopulateIndicatorsDataGrid();
                }

                this.btnSave.Enabled = true;
                
                // SetOutputUnits runs before the name check, ahead of the NewIndicator360 call
                // that receives _outputUnits.
                SetOutputUnits();
                //check to see if we have a different "New 360 Indicator" name
                if (this.txtNew360Indicator.Text != _newInd.Name)
                {
                    //if the user has modified the name of the indicator, then we are getting rid of the 
                    //_newInd and creating a nwe one with the given name
                    this._analysis.Indicators360.Remove(_newInd.Name);

                    // The indicator stored under the old name has already been removed at this
                    // point. If creation throws, _newInd still refers to that removed indicator.
                    try
                    {
                        _newInd = this._analysis.Indicators360.NewIndicator360(this.txtNew360Indicator.Text, this._outputUnits);
                        // The text box is rewritten with the name the collection actually gave the
                        // new indicator. On the next visit the comparison above then finds the two
                        // equal and does not create it again.
                        this.txtNew360Indicator.Text = _newInd.Name;
                    }
                    catch (System.Exception err)
                    {
                        CVError.ShowError(this, "Error in intializing - creating new 360 Indicators: " + err.Message, err.StackTrace);
                    }
                }
                // In modify mode the _newInd instance is taken back out of the collection. The
                // indicator being edited is the stored one whose name matches
                // cmbModifyIndicator.Text.
                if (this.rdModifyIndicator.Checked)
                {
                    this._analysis.Indicators360.Remove(_newInd);
                }
            }
            else if (this.wzdIndicators360.SelectedPage == this.wzdDataSourcesPage)
            {
                // The data sources grid and _geographicCoordLayers are reset on every visit. The
                // rows are rebuilt from dgRequiredData, so any change made on the indicators page
                // shows up here.
                this.dgDataSources.Rows.Clear();
                _geographicCoordLayers = new List<string>();

                try
                {
                    pctBreadCrumbs.Image = CVResourceLoader.LoadBitmap("indicators360_sel_data.gif");
                }
                catch (System.Exception err)
                {
                    CVError.ShowError(this, "Error loading bread crumbs image for Select Data page: " + err.Message, err.StackTrace);
                }

                // Builds one row per required-data row and fills each row's layer combo box.
                PopulateDataSourcesDataGrid();
                this.btnSave.Enabled = true;
            }
            else if (this.wzdIndicators360.SelectedPage == this.wzdFinishPage)
            {
                try
                {
                    pctBreadCrumbs.Image = CVResourceLoader.LoadBitmap("indicators360_finish.gif");
                }
                catch (System.Exception err)
                {
                    CVError.ShowError(this, "Error loading bread crumbs image for Finish page: " + err.Message, err.StackTrace);
                }
                // The land uses grid is populated every time the finish page is shown.
                PopulateLandUsesDataGrid();
                this.btnSave.Enabled = true;
            }

            if (this.wzdIndicators360.SelectedPage == this.wzdFinishPage)
            {
                // Pressing Enter triggers Finish on the last page and Next on every other page.
                this.wzdIndicators360.FormAcceptButton = WizardAcceptButtonDefault.Finish;
            }
            else
            {
                this.wzdIndicators360.FormAcceptButton = WizardAcceptButtonDefault.Next;
            }
        }

        /// <summary>
        /// This function will populate the indicators data grid depending on the required data layers and 
        /// filter categories.
        /// </summary>
        private void PopulateIndicatorsDataGrid()
        {
            // Errors, such as a missing named column or a null cell value, are reported through
            // CVError. Rows added before the failure stay in the grid.
            try
            {
                // The full build runs only while the grid is empty, so later visits keep the
                // existing rows and check states. On those later visits, the else branch below
                // only re-syncs modify-mode selections.
                if (this.dgIndicators.Rows.Count == 0)
                {
                    foreach (Indicators360Data data in _allIndicators)
                    {
                        // Indicators whose Display flag is false never get a row, whatever the
                        // filter is.
                        if (data.Display)
                        {
                            // With the filter "All", every displayable indicator gets a row.
                            // Otherwise an indicator gets a row for each of its categories that
                            // equals the filter text exactly.
                            if (this.cmbFilters.Text == "All")
                            {
                                int rowIndex = this.dgIndicators.Rows.Add();
                                this.dgIndicators.Rows[rowIndex].Cells["IndicatorNameColumn"].Value = data.Name;
                                this.dgIndicators.Rows[rowIndex].Cells["IndicatorInfoColumn"].ToolTipText = data.Description;
                                DataGridViewCheckBoxCell checkBoxCell = this.dgIndicators.Rows[rowIndex].Cells["CheckboxColumn"] as DataGridViewCheckBoxCell;
                                // Rows that are re-created after the grid has been emptied get
                                // their check back when the indicator's name is already in
                                // _checkedIndicatorList.
                                foreach (string indicatorName in _checkedIndicatorList)
                                {
                                    if (data.Name == indicatorName)
                                    {
                                        checkBoxCell.Value = true;
                                    }
                                }

                            }
                            else
                            {
                                // An indicator whose categories include none equal to the filter
                                // text is left out.
                                foreach (string c in data.Categories)
                                {
                                    if (this.cmbFilters.Text == c)
                                    {
                                        int rowIndex = this.dgIndicators.Rows.Add();
                                        this.dgIndicators.Rows[rowIndex].Cells["IndicatorNameColumn"].Value = data.Name;
                                        this.dgIndicators.Rows[rowIndex].Cells["IndicatorInfoColumn"].ToolTipText = data.Description;
                                        DataGridViewCheckBoxCell checkBoxCell = this.dgIndicators.Rows[rowIndex].Cells["CheckboxColumn"] as DataGridViewCheckBoxCell;
                                        foreach (string indicatorName in _checkedIndicatorList)
                                        {
                                            if (data.Name == indicatorName)
                                            {
                                                checkBoxCell.Value = true;
                                            }
                                        }
                                    }
                                }
                            }
                        }
                    }

                    //Check to see if the user has chosen to modify the indicator, if so then we will
                    //retrieve all the stored properties and re-populate the appropriate fields on the 
                    //select indicator and data sources page
                    if (this.rdModifyIndicator.Checked)
                    {
                        // Stored indicators are matched by their exact name against the modify
                        // combo box text. Every match is applied, in collection order.
                        foreach (ICVIndicator360 indicator in this._analysis.Indicators360)
                        {
                            if (this.cmbModifyIndicator.Text == indicator.Name)
                            {
                                // The stored layer map and attribute map become the current
                                // selections. _userDataSources is read by PopulateDataLayers
                                // outside modify mode, and _userAttributeValues by
                                // PopulateAttributesDataGrid when it restores attribute choices.
                                _userDataSources = indicator.RequiredLayers;
                                _userAttributeValues = indicator.RequiredAttributes;
                                // A stored indicator name with no row in the grid is skipped, for
                                // example when the filter or the Display flag hid it. Matching
                                // rows are checked, recorded in _checkedIndicatorList and passed
                                // to AddRequiredData.
                                foreach (string selIndicator in indicator.SelectedIndicators)
                                {
                                    foreach(DataGridViewRow r in this.dgIndicators.Rows)
                                    {
                                        if (selIndicator == r.Cells["IndicatorNameColumn"].Value.ToString())
                                        {
                                            r.Cells["CheckboxColumn"].Value = true;
                                            _checkedIndicatorList.Add(r.Cells["IndicatorNameColumn"].Value.ToString());                                            
                                            //add all required data to the user interface
                                            AddRequiredData(r.Cells["IndicatorNameColumn"].Value.ToString());
                                        }
                                    }
                                }

                                // Any value other than exactly "Network", including null, selects
                                // straight-line distance.
                                if (indicator.DistanceMeasurementType == "Network")
                                {
                                    this.rdNetwork.Checked = true;
                                    this.rdStraightLine.Checked = false;
                                }
                                else
                                {
                                    this.rdNetwork.Checked = false;
                                    this.rdStraightLine.Checked = true;
                                }

                                // A null or empty stored value leaves whatever the text box
                                // already holds.
                                if (indicator.NetworkCutoffDistance != null && indicator.NetworkCutoffDistance.Length > 0)
                                {
                                    this.txtNetworkSearchDistance.Text = indicator.NetworkCutoffDistance;
                                }

                                if (indicator.NetworkSearchTolerance != null && indicator.NetworkSearchTolerance.Length > 0)
                                {
                                    this.txtNetworkSearchTolerance.Text = indicator.NetworkSearchTolerance;
                                }
                            }
                        }
                        // Runs after the radio buttons have been set, so the distance controls
                        // follow the restored mode. It also runs when no stored indicator matched.
                        EnableDistanceControls();
                    }
                }
                else
                {
                    //we only want to do this if we are in modify mode:
                    if (this.rdModifyIndicator.Checked  && !_runModified)
                    {
                        //we want to clear all information in data grid DGRequiredLayers
                        this.dgRequiredData.Rows.Clear();
                        // The required data grid and _dgRequiredLayersRowList are cleared together
                        // before AddRequiredData is called again for each stored selected
                        // indicator. This resync is skipped once _runModified is true.
                        _dgRequiredLayersRowList.Clear();

                        foreach (ICVIndicator360 ind in this._analysis.Indicators360)
                        {
                            if (this.cmbModifyIndicator.Text == ind.Name)
                            {
                                foreach (string selIndicator in ind.SelectedIndicators)
                                {
                                    foreach (DataGridViewRow r in this.dgIndicators.Rows)
                                    {
                                        if (selIndicator == r.Cells["IndicatorNameColumn"].Value.ToString())
                                        {
                                            r.Cells["CheckboxColumn"].Value = true;
                                            // The grid rows already exist on this path, so the
                                            // Contains test keeps a name from being recorded twice
                                            // in _checkedIndicatorList.
                                            if (!_checkedIndicatorList.Contains(r.Cells["IndicatorNameColumn"].Value.ToString()))
                                            {
                                                _checkedIndicatorList.Add(r.Cells["IndicatorNameColumn"].Value.ToString());
                                            }
                                            //add all required data to the user interface
                                            AddRequiredData(r.Cells["IndicatorNameColumn"].Value.ToString());
                                        }
                                    }
                                }
                            }
                        }                        
                    }
                }



                // force a sort on the data grid.  Without this line, for some reason none of the grid comes up, not even the column headers
                DataGridViewColumn column = this.dgIndicators.Columns["IndicatorNameColumn"];
                ListSortDirection sortDirection = ListSortDirection.Ascending;
                this.dgIndicators.Sort(column, sortDirection);

                // After the sort no row is shown as selected.
                this.dgIndicators.ClearSelection();

                // Column index 2 takes up whatever width is left over.
                this.dgIndicators.Columns[2].AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill;
            }
            catch (System.Exception err)
            {
                CVError.ShowError(this, "Error populating Indicators Data Grid: " + err.Message, err.StackTrace);
            }
        }

        /// <summary>
        /// This function will populate the required data source dataGrid and combobox with the
        /// data sources from the map document.
        /// </summary>
        private void PopulateDataSourcesDataGrid()
        {
            // Any exception ends the loop and is reported; the rows added before it remain in the
            // grid.
            try
            {
                // Each required-data row holds text of the form "Name (types)", with the types
                // separated by commas. It produces one data-source row.
                foreach (DataGridViewRow r in this.dgRequiredData.Rows)
                {
                    List<string> geometryTypes = new List<string>();
                    string layer = r.Cells["RequiredLayersColumn"].Value.ToString();
                    // for this case we need to strip out the required attributes
                    if (layer.IndexOf("Parcels Bounding Area") > -1)
                    {
                        // For "Parcels Bounding Area (polygon) (X)", the last "(" starts the
                        // attribute group. Cutting one character before it also drops the space,
                        // leaving "Parcels Bounding Area (polygon)".
                        int attributesIndex = layer.LastIndexOf("(");
                        layer = layer.Substring(0, attributesIndex - 1);
                    }
                    // we need to strip out the geometryTypes
                    int geometryTypeIndex = layer.IndexOf("(");
                    // need to parse since geometryTypes might be points, lines, or polygon
                    string geometriesToParse = layer.Substring(geometryTypeIndex + 1).Replace(")", "");
                    // Tokens are split on commas without trimming. PopulateDataLayers compares
                    // them exactly against "point", "line", "polygon" and "NA".
                    string[] geoms = geometriesToParse.Split(',');
                    foreach (string str in geoms)
                    {
                        geometryTypes.Add(str);
                    }

                    // The text before "(" minus one character (the space) is the data-source name.
                    // For example, "Walk Routes (line)" has "(" at index 12, giving "Walk Routes"
                    // with geometry token "line".
                    string dataSource = layer.Substring(0, geometryTypeIndex - 1);

                    //add a new row to dgDataSources
                    int rowIndex = this.dgDataSources.Rows.Add();
                    this.dgDataSources.Rows[rowIndex].Cells["DataNeededColumn"].Value = dataSource;
                    // we need to make "Parcels Bounding Area" look italicized:
                    if (dataSource == "Parcels Bounding Area")
                    {
                        // A new style with an italic version of the grid font is assigned to this
                        // one cell, so other rows keep the default look.
                        DataGridViewCell dataNeededCell = this.dgDataSources.Rows[rowIndex].Cells["DataNeededColumn"];
                        DataGridViewCellStyle linkStyle = new DataGridViewCellStyle();
                        linkStyle.Font = new Font(this.dgDataSources.Font, FontStyle.Italic);
                        dataNeededCell.Style = linkStyle;
                    }
                    // The tooltip comes from the description whose key equals the data-source
                    // name. Without a match the tooltip stays empty.
                    foreach (KeyValuePair<string, string> description in _allRequiredLayerDescriptions)
                    {

                        if (description.Key == dataSource)
                        {
                            this.dgDataSources.Rows[rowIndex].Cells["InfoColumn"].ToolTipText = description.Value;
                        }
                    }
                    if (dataSource == "Parcels Bounding Area")
                    {
                        // This row is marked optional: it gets the yellow icon and ReadyToExecute
                        // is set to the string "true". PopulateDataLayers sets "false" for every
                        // other row.
                        this.dgDataSources.Rows[rowIndex].Cells["ConfirmationColumn"].Value = CVResourceLoader.LoadBitmap("YellowCircle-16.png");
                        this.dgDataSources.Rows[rowIndex].Cells["ReadyToExecute"].Value = "true";
                        this.dgDataSources.Rows[rowIndex].Cells["ConfirmationColumn"].ToolTipText = "This input is optional.";
                    }

                    // The row index passed here is the position at the moment the row was added.
                    // Sorting happens only after all rows are filled, so the index still points at
                    // the right row.
                    PopulateDataLayers(geometryTypes, rowIndex);
                }
                // With no required data there is nothing to sort, select or resize.
                if (this.dgDataSources.RowCount > 0)
                {
                    // make sure the dgDataNeeded column is in sorted order
                    DataGridViewColumn column = this.dgDataSources.Columns["DataNeededColumn"];
                    ListSortDirection sortDirection = ListSortDirection.Ascending;
                    this.dgDataSources.Sort(column, sortDirection);

                    // The first row's cell 1 is selected, and the click handler is then called
                    // directly with column 1 and row 0. The handler's work for the top row runs
                    // without the user clicking.
                    this.dgDataSources.Rows[0].Cells[1].Selected = true;
                    this.dgDataSources_CellClick(this.dgDataSources.Rows[0].Cells[1], new DataGridViewCellEventArgs(1, 0));
                    // Column 1 is sized to fit its contents, and column 2 fills the rest of the
                    // width.
                    this.dgDataSources.AutoResizeColumn(1);

                    this.dgDataSources.Columns[2].AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill;
                }
            }
            catch (System.Exception err)
            {
                CVError.ShowError(this, "Error populating Data Sources Data Grid: " + err.Message, err.StackTrace);
            }
        }

        /// <summary>
        /// This method will populate the combobox on each row of the dategridview for the data sources
        /// </summary>
        /// <param name="geometryTypes">what types of geometry can be used to populate the combobox [point, line, polygon]</param>
        /// <param name="row">what row of the datagridview are we populating</param>
        private void PopulateDataLayers(List<string> geometryTypes, int row)
        {
            // Both cells are looked up by column name on the given row. The combo box cell
            // receives the list of candidate layers.
            DataGridViewComboBoxCell dataSources = this.dgDataSources.Rows[row].Cells["DataSourceColumn"] as DataGridViewComboBoxCell;
            DataGridViewTextBoxCell dataNeededCell = this.dgDataSources.Rows[row].Cells["DataNeededColumn"] as DataGridViewTextBoxCell;

            // Every row except "Parcels Bounding Area" starts as not ready. That row keeps the
            // "true" set when it was created.
            if (dataNeededCell.Value.ToString() != "Parcels Bounding Area")
            {
                this.dgDataSources.Rows[row].Cells["ReadyToExecute"].Value = "false";
            }

            ArrayList lineNetworkLayers = new ArrayList();

            // This identifier string tells ArcHelper.GetLayerArray which layers of _map to return;
            // the layer list is fetched again on each call.
            string uid = "{40A9E885-5533-11d0-98BE-00805F7CED21}";
            ArrayList featureLayers = ArcHelper.GetLayerArray(this._map as IBasicMap, uid);

            string networkLayerUID = "{82870538-E09E-42C0-9228-CBCB244B91BA}";
            lineNetworkLayers = ArcHelper.GetLayerArray(this._map as IBasicMap, networkLayerUID);

            List<string> applicableLayerList = new List<string>();
            // Every feature layer is checked against each geometry token. A layer is added once
            // for every token its shape type satisfies, and the continue moves on to the next
            // token.
            foreach (object var in featureLayers)
            {
                IFeatureLayer fl = var as ILayer as IFeatureLayer;
                foreach (string geometryType in geometryTypes)
                {
                    switch (geometryType)
                    {
                        case "point":
                            // A "point" token accepts both point and multipoint layers. The "line"
                            // and "polygon" tokens accept only polyline and polygon layers
                            // respectively.
                            if (fl.FeatureClass.ShapeType == esriGeometryType.esriGeometryPoint ||
                                fl.FeatureClass.ShapeType == esriGeometryType.esriGeometryMultipoint)
                            {
                                applicableLayerList.Add(fl.Name);
                            }
                            continue;
                        case "line":
                            if (fl.FeatureClass.ShapeType == esriGeometryType.esriGeometryPolyline)
                            {
                                applicableLayerList.Add(fl.Name);
                            }
                            continue;
                        case "polygon":
                            if (fl.FeatureClass.ShapeType == esriGeometryType.esriGeometryPolygon)
                            {
                                applicableLayerList.Add(fl.Name);
                            }
                            continue;
                    }
                }
            }
            //performance bummer, but should be ok for such small lists
            if (geometryTypes[0] == "NA")
            {
                foreach (object var in lineNetworkLayers)
                {
                    INetworkLayer layer = var as ILayer as INetworkLayer;
                    NetworkLayer nl = layer as NetworkLayer;
                    applicableLayerList.Add(nl.Name);
                }
            }

            // Names are sorted, then "Not Selected" is put in at index 0 and chosen as the
            // default. A row with no restorable choice therefore starts unselected.
            applicableLayerList.Sort();
            applicableLayerList.Insert(0, "Not Selected");
            dataSources.DataSource = applicableLayerList;
            dataSources.Value = dataSources.Items[0];
                

            // In modify mode the stored indicator's layer map is used to restore this row's combo
            // box choice.
            if (this.rdModifyIndicator.Checked)
            {
                Dictionary<string, string> listOfAttributes = new Dictionary<string, string>();
                foreach (ICVIndicator360 indicator in this._analysis.Indicators360)
                {
                    if (this.cmbModifyIndicator.Text == indicator.Name)
                    {
                        bool hasLandUseLayer = false;
                        if (indicator.RequiredLayers.Count > 0)
                        {
                            
                            foreach (KeyValuePair<string, string> reqLayer in indicator.RequiredLayers)
                            {
                                // In RequiredLayers the key is the data-needed name and the value
                                // is the layer name that was chosen for it.
                                if (dataNeededCell.Value.ToString() == reqLayer.Key)
                                {
                                    //This code is grabbing all previously used attributes and putting them into a dictionary
                                    //which we need later when we retrieve all the attributes for the various data needed
                                    //layers still chosen for this run:
                                    if (dataNeededCell.RowIndex == 0)
                                    {
                                        foreach (KeyValuePair<string, string> reqAtt in indicator.RequiredAttributes)
                                        {
                                            // Stored attribute keys take the form
                                            // "layer:attribute". A key is kept when it contains
                                            // the stored layer name, so with layer "Parcels" the
                                            // key "Parcels:Land Use" is kept.
                                            if (reqAtt.Key.IndexOf(reqLayer.Value) > -1)
                                            {
                                                listOfAttributes.Add(reqAtt.Key, reqAtt.Value);
                                                // Seeing any kept key that contains "Land Use" marks
                                                // this indicator as having a land-use layer. The
                                                // check for a Parcels entry below depends on that
                                                // mark.
                                                if (reqAtt.Key.IndexOf("Land Use") > -1)
                                                {
                                                    hasLandUseLayer = true;
                                                }
                                            }
                                        }
                                    }

                                    //Now we want to set the data source combo box value:
                                    if (dataSources.Items.Contains(reqLayer.Value))
                                    {
                                        for (int i = 0; i < dataSources.Items.Count; i++)
                                        {
                                            if (reqLayer.Value == dataSources.Items[i].ToString())
                                            {
                                                dataSources.Value = dataSources.Items[i];
                                                // _landUseLayer is set only when the data-needed
                                                // name is "Parcels" and a land-use attribute was
                                                // seen. Since the mark is set only for row 0, that
                                                // means row 0.
                                                if (hasLandUseLayer && reqLayer.Key == "Parcels")
                                                {
                                                    _landUseLayer = reqLayer.Value;
                                                }
                                            }
                                        }
                                    }
                                }
                            }
                        }
                        // Row 0 rebuilds the attribute grid from the collected pairs, and does so
                        // even when none were collected.
                        if (row == 0)
                        {
                            this.PopulateExistingAttributes(listOfAttributes);
                        }
                    }
                }
            }
            else
            {
                // Outside modify mode, a layer chosen earlier in _userDataSources is restored when
                // it is still on the map. That keeps choices when the user leaves this page and
                // comes back.
                if (this._userDataSources.ContainsKey(dataNeededCell.Value.ToString()))
                {
                    string layer = this._userDataSources[dataNeededCell.Value.ToString()];
                    if (dataSources.Items.Contains(layer))
                    {
                        for (int i = 0; i < dataSources.Items.Count; i++)
                        {
                            if (layer == dataSources.Items[i].ToString())
                            {
                                dataSources.Value = dataSources.Items[i];
                            }
                        }
                    }
                }
            }
            // Each row except "Parcels Bounding Area" runs the click handler with the coordinates
            // of its data-needed cell, as if that cell had been clicked.
            if (dataNeededCell.Value.ToString() != "Parcels Bounding Area")
            {

                this.dgDataSources_CellClick(dataNeededCell, new DataGridViewCellEventArgs(dataNeededCell.ColumnIndex, dataNeededCell.RowIndex));
            }
        }

        /// <summary>
        /// This method will populate the attributes for a certain data layer chosen in the datasource datagridview
        /// </summary>
        /// <param name="requiredLayer">What is the type of data we are needed, for example land parcels, addresses, walk routes ...</param>
        /// <param name="selectedDataSource">what is the name of the data layer that the user has chosen to be used as a data source</param>
        /// <param name="selectedIndicators">Which 360 indicators are we trying to use</param>
        private void PopulateAttributesDataGrid(string requiredLayer, string selectedDataSource, List<string> selectedIndicators)
        {
            // Errors are reported through CVError. Any attribute rows added before the error
            // remain.
            try
            {
                // The grid always starts empty, so it shows only the attributes for this one
                // required layer and data source.
                this.dgAttributes.Rows.Clear();

                ArrayList lineLayers = new ArrayList();
                ArrayList lineNetworkLayers = new ArrayList();
                string uid = "{40A9E885-5533-11d0-98BE-00805F7CED21}";
                // The map's feature layers and network layers are both fetched. Attribute choices
                // come from the network layers for "Network Attribute" and from the feature layers
                // for everything else.
                lineLayers = ArcHelper.GetLayerArray(this._map as IBasicMap, uid);
                string networkLayerUID = "{82870538-E09E-42C0-9228-CBCB244B91BA}";
                lineNetworkLayers = ArcHelper.GetLayerArray(this._map as IBasicMap, networkLayerUID);

                foreach (Indicators360Data data in _allIndicators)
                {
                    foreach (RequiredLayer reqLayer in data.RequiredLayers)
                    {
                        foreach (string selInd in selectedIndicators)
                        {
                            // Only entries whose indicator is one of the selected indicators and
                            // whose name equals requiredLayer contribute rows. Each matching pair
                            // is handled separately.
                            if (reqLayer.Indicator == selInd && reqLayer.Name == requiredLayer)
                            {
                                if (reqLayer.RequiredAttributes.Count() > 0)
                                {
                                    
                                    // Several selected indicators can need the same attribute, so
                                    // each name is checked against the rows already present and
                                    // added only once.
                                    foreach (string sAtt in reqLayer.RequiredAttributes)
                                    {
                                        //Uses a checking to make sure there are no duplicates
                                        bool addAttribute = false;
                                        foreach (DataGridViewRow r in this.dgAttributes.Rows)
                                        {
                                            if (r.Cells["AttributeDataNeededColumn"].Value.ToString() == sAtt)
                                            {
                                                addAttribute = true;
                                            }
                                        }

                                        //only adding if the attribute doesnt already exists in dgAttributes
                                        if (!addAttribute)
                                        {
                                            int rowIndex = this.dgAttributes.Rows.Add();
                                            this.dgAttributes.Rows[rowIndex].Cells["AttributeDataNeededColumn"].Value = sAtt;

                                            // Names containing "0/1", plus "FEMA Codes" and "Slope
                                            // Percentage", are shown in italics with the help text
                                            // box visible. Each new row resets the visibility, so
                                            // the last row added decides what is shown.
                                            if (sAtt.IndexOf("0/1") > -1 || sAtt == "FEMA Codes" || sAtt == "Slope Percentage")
                                            {
                                                DataGridViewCell dataNeededCell = this.dgAttributes.Rows[rowIndex].Cells["AttributeDataNeededColumn"];
                                                DataGridViewCellStyle linkStyle = new DataGridViewCellStyle();
                                                linkStyle.Font = new Font(this.dgAttributes.Font, FontStyle.Italic);
                                                dataNeededCell.Style = linkStyle;
                                                this.txtHelpMessage.Visible = true;
                                                this.lnkPba.Visible = false;
                                                this.lnk01Values.Visible = true;
                                                // Only the five 0/1 names load a help message here.
                                                // For "FEMA Codes" and "Slope Percentage" the text
                                                // box is made visible and its text is not changed.
                                                switch (sAtt)
                                                {
                                                    case "Excluded Street 0/1":
                                                        // The indexer throws KeyNotFoundException if the
                                                        // name is missing from _allHelpMessages. The outer
                                                        // catch then reports the error and stops filling the
                                                        // grid.
                                                        this.txtHelpMessage.Text = _allHelpMessages[sAtt];
                                                        break;
                                                    case "Cul de Sac 0/1":
                                                        this.txtHelpMessage.Text = _allHelpMessages[sAtt];
                                                        break;
                                                    case "Steep Slope 0/1":
                                                        this.txtHelpMessage.Text = _allHelpMessages[sAtt];
                                                        break;
                                                    case "Floodplain 0/1":
                                                        this.txtHelpMessage.Text = _allHelpMessages[sAtt];
                                                        break;
                                                    case "Constraint 0/1":
                                                        this.txtHelpMessage.Text = _allHelpMessages[sAtt];
                                                        break;
                                                }
                                            }
                                            else
                                            {
                                                this.txtHelpMessage.Visible = false;
                                                this.lnk01Values.Visible = false;
                                            }

                                            DataGridViewComboBoxCell attributeValueCell = this.dgAttributes.Rows[rowIndex].Cells["AttributeDataSourceColumn"] as DataGridViewComboBoxCell;
                                            List<string> values = new List<string>();

                                            // For "Network Attribute", the choices are the
                                            // Cost-usage attributes of the network layer whose
                                            // name equals selectedDataSource, each written as
                                            // "layer:attribute".
                                            if (sAtt == "Network Attribute")
                                            {
                                                foreach (object var in lineNetworkLayers)
                                                {
                                                    INetworkLayer layer = var as ILayer as INetworkLayer;
                                                    NetworkLayer nl = layer as NetworkLayer;
                                                    if (nl.Name == selectedDataSource)
                                                    {
                                                        INetworkDataset ds = layer.NetworkDataset;
                                                        // Get number of attributes 
                                                        for (int indexAtt = 0; indexAtt < ds.AttributeCount; indexAtt++)
                                                        { // Get attribute 
                                                            INetworkAttribute att = ds.get_Attribute(indexAtt);
                                                            // Get onlyAttributes whose usage type is Cost 
                                                            if (att.UsageType == esriNetworkAttributeUsageType.esriNAUTCost)
                                                            {
                                                                values.Add(nl.Name + ":" + att.Name + "");
                                                            }
                                                        }
                                                    }
                                                }
                                            }
                                            else
                                            {

                                                // For every other attribute, the fields come from
                                                // the analysis layer with the same name as the
                                                // chosen feature layer. The
                                                // "Land_Use_360_Indicators" field is never offered.
                                                foreach (object var in lineLayers)
                                                {
                                                    IFeatureLayer fl = var as ILayer as IFeatureLayer;
                                                    if (fl.Name == selectedDataSource)
                                                    {
                                                        ICVDatasetAttributeCollection layerList = this.Analysis.Layers[fl.Name].Attributes;
                                                        ArrayList attributeValue = new ArrayList(layerList);
                                                        // we want to go throught the list of attributes, and only look at the given field we need
                                                        foreach (ICVAttribute icvAttribute in attributeValue)
                                                        {
                                                            string name = (icvAttribute as ICVAnalysisComponent).Name;
                                                            if (name != "Land_Use_360_Indicators")
                                                            {
                                                                // "Land Use" and "FEMA Codes" accept any field type.
                                                                // "Dwelling Unit Type" accepts only Double, and
                                                                // every other attribute accepts small integer,
                                                                // integer or string fields.
                                                                if (sAtt == "Land Use" || sAtt == "FEMA Codes")
                                                                {
                                                                    values.Add(fl.Name + ":" + name);
                                                                }
                                                                else if (sAtt == "Dwelling Unit Type")
                                                                {
                                                                    //for some reason for doubles the attribute grabs the .GetType() value of double not the esriFieldType (integer, string, double ...)
                                                                    if (icvAttribute.DataType == ecv_FieldType.Double)
                                                                    {
                                                                        values.Add(fl.Name + ":" + name);
                                                                    }
                                                                }
                                                                else
                                                                {
                                                                    if (icvAttribute.DataType == ecv_FieldType.SmallInteger ||
                                                                        icvAttribute.DataType == ecv_FieldType.Integer ||
                                                                        icvAttribute.DataType == ecv_FieldType.String)
                                                                    {
                                                                        values.Add(fl.Name + ":" + name);
                                                                    }
                                                                }
                                                            }
                                                        }
                                                    }
                                                }
                                            }
                                            // Choices are sorted, then a header such as "Parcels:
                                            // Attributes" is put in at index 0 and selected, so a
                                            // row with no restored value shows the header.
                                            values.Sort();
                                            values.Insert(0, selectedDataSource + ": Attributes");
                                            attributeValueCell.DataSource = values;
                                            attributeValueCell.Value = attributeValueCell.Items[0];

                                            //We need to check to see if we modifying the indicator, and if so then we want to try and put back the 
                                            //original value of the attribute
                                            if (_userAttributeValues.Count > 0)
                                            {
                                                foreach (KeyValuePair<string, string> attVal in _userAttributeValues)
                                                {
                                                    if (attVal.Key.IndexOf(selectedDataSource + ":" + sAtt) > -1)
                                                    {
                                                        if (attributeValueCell.Items.Contains(attVal.Value))
                                                        {
                                                            for (int i = 0; i < attributeValueCell.Items.Count; i++)
                                                            {
                                                                if (attVal.Value == attributeValueCell.Items[i].ToString())
                                                                {
                                                                    attributeValueCell.Value = attributeValueCell.Items[i];
                                                                }
                                                            }
                                                        }
                                                        break;
                                                    }
                                                }
                                            }
                                            // The tooltip shows the selected value, either the
                                            // header or the restored field.
                                            attributeValueCell.ToolTipText = attributeValueCell.Value.ToString();
                                        }
                                    }
                                }
                                else
                                {
                                    //there are no required attributes, but we will put a message in teh table explaining this.
                                    bool addAttribute = false;
                                    foreach (DataGridViewRow r in this.dgAttributes.Rows)
                                    {
                                        if (r.Cells["AttributeDataNeededColumn"].Value.ToString() == "No required attributes")
                                        {
                                            addAttribute = true;
                                        }
                                    }

                                    if (!addAttribute)
                                    {
                                        int rowIndex = this.dgAttributes.Rows.Add();
                                        this.dgAttributes.Rows[rowIndex].Cells["AttributeDataNeededColumn"].Value = "No required attributes";

                                        DataGridViewComboBoxCell attributeValueCell = this.dgAttributes.Rows[rowIndex].Cells["AttributeDataSourceColumn"] as DataGridViewComboBoxCell;

                                        attributeValueCell.DisplayStyle = DataGridViewComboBoxDisplayStyle.Nothing;
                                        attributeValueCell.ReadOnly = true;
                                    }
                                    // The help text is hidden for every layer without attributes
                                    // except "Parcels Bounding Area". The 0/1 link is hidden in
                                    // every case.
                                    if (reqLayer.Name != "Parcels Bounding Area")
                                    {
                                        this.txtHelpMessage.Visible = false;
                                        this.lnkPba.Visible = false;
                                    }
                                    this.lnk01Values.Visible = false;
                                }
                                //Remove the no required attributes line if we have any attributes to the more than 1 row
                                if (this.dgAttributes.RowCount > 1)
                                {
                                    // The loop walks a copy of the rows, so removing a placeholder
                                    // row does not disturb the loop over the grid's own
                                    // collection.
                                    foreach (DataGridViewRow r in new ArrayList(this.dgAttributes.Rows))
                                    {
                                        if (r.Cells["AttributeDataNeededColumn"].Value == "No required attributes")
                                        {
                                            this.dgAttributes.Rows.Remove(r);
                                        }
                                    }
                                }
                            }
                        }
                    }
                }
                // The rows are sorted by attribute name, column 0 is sized to its contents and
                // column 1 fills the remaining width.
                if (this.dgAttributes.RowCount > 0)
                {
                    DataGridViewColumn column = this.dgAttributes.Columns["AttributeDataNeededColumn"];
                    ListSortDirection sortDirection = ListSortDirection.Ascending;
                    this.dgAttributes.Sort(column, sortDirection);

                    //Autosize the columns where attribute  is
                    this.dgAttributes.AutoResizeColumn(0);
                    this.dgAttributes.Columns[1].AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill;
                }
            }
            catch (System.Exception err)
            {
                CVError.ShowError(this, "Error populating required attributes: " + err.Message, err.StackTrace);
            }
        }

        /// <summary>
        /// This method will try to populate the attributes for a certain data layer chosen in the datasource datagridview
        /// </summary>
        /// <param name="attributes">Dictionary of Data Source : Attribute values grabbed from a previously stored 360 indicator</param>
        private void PopulateExistingAttributes(Dictionary<string, string> attributes)
        {
            // Errors are reported through CVError. The _currentSelectedDataSourceNeeded reset and
            // CheckLayerReady are then skipped.
            try
            {
                ArrayList lineLayers = new ArrayList();

                string uid = "{40A9E885-5533-11d0-98BE-00805F7CED21}";
                lineLayers = ArcHelper.GetLayerArray(this._map as IBasicMap, uid);

                // Rows are added to whatever dgAttributes already holds; the grid is not cleared
                // here.
                foreach (KeyValuePair<string, string> kvp in attributes)
                {
                    //kvp.Key contains the data source : attribute value
                    //kvp.Value contains the data source : analysis layer

                    //first we need to get the data layer:
                    int dataSource = kvp.Key.IndexOf(":");

                    // For the key "Parcels:Land Use", the colon at index 7 gives "Parcels" as the
                    // data source and "Land Use" as the attribute. A key without a colon makes
                    // Substring throw, and the catch reports it.
                    string dataSourceValue = kvp.Key.Substring(0, dataSource);

                    string attributeValue = kvp.Key.Substring(dataSource + 1);

                    int rowIndex = this.dgAttributes.Rows.Add();
                    this.dgAttributes.Rows[rowIndex].Cells["AttributeDataNeededColumn"].Value = attributeValue;

                    DataGridViewComboBoxCell attributeValueCell = this.dgAttributes.Rows[rowIndex].Cells["AttributeDataSourceColumn"] as DataGridViewComboBoxCell;
                    // The header "source: Attributes" is added at index 0 and selected first. The
                    // stored value replaces it below only if that value is found.
                    attributeValueCell.Items.Add(dataSourceValue + ": Attributes");
                    attributeValueCell.Value = attributeValueCell.Items[0];
                    //now we have to query for the attributes:
                    foreach (object var in lineLayers)
                    {
                        IFeatureLayer fl = var as ILayer as IFeatureLayer;
                        if (fl.Name == dataSourceValue)
                        {
                            // The cursor is opened only to read the layer's field list. It is
                            // released right after the fields have been listed.
                            IFeatureCursor getGeom = fl.Search(null, true);
                            IFields fields = getGeom.Fields;
                            for (int i = 0, n = fields.FieldCount; i < n; i++)
                            {
                                IField field = fields.get_Field(i);
                                // Choices use each field's alias, written as "layer:alias". Stored
                                // values must match that form exactly to be restored.
                                string name = field.AliasName;
                                // Land Use and Dwelling Unit Type accept any field type. Other
                                // attributes accept integer, small integer, double or string fields.
                                if (kvp.Key.IndexOf("Land Use") > -1 || kvp.Key.IndexOf("Dwelling Unit Type") > -1)
                                {
                                    attributeValueCell.Items.Add(fl.Name + ":" + name);
                                }
                                else if (field.Type == esriFieldType.esriFieldTypeInteger ||
                                    field.Type == esriFieldType.esriFieldTypeDouble ||
                                    field.Type == esriFieldType.esriFieldTypeSmallInteger ||
                                    field.Type == esriFieldType.esriFieldTypeString)
                                {
                                    attributeValueCell.Items.Add(fl.Name + ":" + name);
                                }
                            }
                            Marshal.ReleaseComObject(getGeom);
                        }
                    }

                    //Now we want to set the user's attribute value
                    if (attributeValueCell.Items.Contains(kvp.Value))
                    {
                        for (int i = 0; i < attributeValueCell.Items.Count; i++)
                        {
                            if (kvp.Value == attributeValueCell.Items[i].ToString())
                            {
                                attributeValueCell.Value = attributeValueCell.Items[i];
                                if (kvp.Key.IndexOf("Land Use") > -1)
                                {
                                    _landUseFieldName = kvp.Value;

                                }
                            }
                        }
                    }
                }
                // Once all stored attributes are in place, the current data-source index is reset
                // to 0 and CheckLayerReady runs.
                this._currentSelectedDataSourceNeeded = 0;
                CheckLayerReady();
            }
            catch (System.Exception err)
            {
                CVError.ShowError(this, "Error populating existing 360 Indicators attributes: " + err.Message, err.StackTrace);
            }
        }
    }
}
