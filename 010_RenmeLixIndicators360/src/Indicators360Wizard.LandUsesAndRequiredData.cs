/*
 * Builds and keeps up to date two grids of the wizard: the land-use grid, which maps each distinct
 * value of the land use layer's chosen field to a standard 360 category, and the required-data
 * grid, which lists the layers the checked indicators need. PopulateLandUsesDataGrid preselects
 * each row from the layer's stored Land_Use_360_Indicators values, from _landUseMap, or by
 * matching "LU ..." names, and merges the result back into _landUseMap. AddRequiredData and
 * RemoveRequiredData keep dgRequiredData and _dgRequiredLayersRowList in step, and rely on
 * LayerExists, AttributeIsShared and EvalGeometryTypes. Grid rows read "Name (geom,geom)" and list
 * entries read "Indicator:Name (geom,geom)"; AddGeometryTypes builds the shared suffix. Layer
 * lookups go through _map, which the Document setter takes from the document's focus map.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Data;
using System.Drawing;
using System.Windows.Forms;
using System.Collections;
using System.Linq;

using ActiproSoftware.Wizard;

using ESRI.ArcGIS.ArcMapUI;
using ESRI.ArcGIS.Carto;
using ESRI.ArcGIS.esriSystem;
using ESRI.ArcGIS.Framework;
using ESRI.ArcGIS.Geodatabase;
using ESRI.ArcGIS.Geometry;
using ESRI.ArcGIS.SystemUI;

using RenmeLix.Analysis;
using RenmeLix.BasicUI;
using RenmeLix.Utility;

namespace RenmeLix.Indicators360
{
    public partial class Indicators360Wizard : System.Windows.Forms.Form
    {
        /// <summary>
        /// Rebuilds the grid from nothing on every call. _landUseFieldName is expected as "prefix:
        /// alias", and only the trimmed text after the first colon is used as the land use field
        /// alias. Without a colon, or when the name is null, the alias stays empty and the grid
        /// shows a single disabled "Land uses not required" row.
        /// </summary>
        private void PopulateLandUsesDataGrid()
        {
            try
            {
                // The wait cursor is reset both at the end and in the catch block, so a failure
                // does not leave it on.
                dgLandUses.UseWaitCursor = true;
                dgLandUses.Rows.Clear();

                string landUseField = string.Empty;
                int count = 0;
                // Cleared below when the alias differs from the one used on the previous call. The
                // rows then skip preselection from the layer's stored indicator field and fall
                // back to _landUseMap or name matching.
                bool bCheckForFields = true;

                // Reset on each call, so that only entries collected during this call are merged
                // into _landUseMap after the rows are built.
                _luDesignerFields = new Dictionary<string, string>();

                ArrayList layers = new ArrayList();
                // Layers come from _map, so the Document property must be set before this runs.
                string CLSID = "{40A9E885-5533-11d0-98BE-00805F7CED21}";  //Feature Layers
                layers = ArcHelper.GetLayerArray(_map as IBasicMap, CLSID);

                if (this._landUseFieldName != null)
                {
                    string fName = this._landUseFieldName;
                    // For example, "Land Use: LUCODE" gives a colon index of 8, and
                    // Substring(9).Trim() yields "LUCODE".
                    if (fName.IndexOf(":") > -1)
                    {
                        int colon = fName.IndexOf(":");
                        landUseField = fName.Substring(colon + 1).Trim();

                        if (this._currentLandUseFieldName != null)
                        {
                            if (landUseField != this._currentLandUseFieldName)
                                bCheckForFields = false;
                        }

                        // Remembered so that the next call can tell whether the user picked a
                        // different field.
                        this._currentLandUseFieldName = landUseField;
                    }
                }

                if (landUseField.Length > 0)
                {
                    // enable the Land Uses Label and Datagrid
                    this.lblLandUsesTitle.Enabled = true;
                    this.dgLandUses.Enabled = true;

                    // Only layers whose name equals _landUseLayer do any work. If several layers
                    // share that name, each one adds its own set of rows.
                    foreach (ESRI.ArcGIS.Carto.ILayer layer in layers)
                    {
                        bool hasField = false;
                        IFeatureLayer mFeatureLayer = layer as IFeatureLayer;
                        if (mFeatureLayer.Name == this._landUseLayer)
                        {
                            // Check if the Land Use Layer has the 360 Indicators Field
                            IFeatureCursor cursor = mFeatureLayer.Search(null, true);
                            IFields fields = cursor.Fields;
                            int fieldCount = fields.FieldCount;

                            for (int i = 0; i < fieldCount; i++)
                            {
                                // Exact, case-sensitive match on the field name. hasField enables
                                // the first preselection path below.
                                if (fields.get_Field(i).Name == "Land_Use_360_Indicators")
                                {
                                    hasField = true;
                                }
                            }
                            System.Runtime.InteropServices.Marshal.ReleaseComObject(cursor);
                        }

                        IFeatureLayer featureLayer = layer as IFeatureLayer;

                        string fieldName = string.Empty;
                        if (featureLayer.Name == this._landUseLayer)
                        {
                            // Turns the alias into the real field name through the analysis
                            // attribute list. If several attributes share the alias, the last one
                            // wins.
                            ArrayList attArray = new ArrayList((ICollection)Analysis.Layers[featureLayer.Name].Attributes);
                            foreach (ICVAttribute att in attArray)
                            {
                                if (att.FieldAlias == landUseField)
                                    fieldName = att.FieldName;
                            }

                            // create data table from features
                            IFeatureClass fClass = featureLayer.FeatureClass;
                            //Determine data type of Land Use Field
                            esriFieldType luFieldType = fClass.Fields.get_Field(fClass.FindField(fieldName)).Type;

                            // The table exists only so that DefaultView.ToTable(true, ...) can
                            // return the distinct land use values.
                            DataTable dtFeatures = new DataTable();
                            dtFeatures.Columns.Add("Land Use");
                            // Iterate through the features and collect the land use values
                            IFeatureCursor featureCursor1 = fClass.Search(null, true);
                            IFeature feature = null;

                            // Find the field index
                            int iLandUseFieldIdx = fClass.FindField(fieldName);

                            // Every feature's value is collected, including duplicates. They are
                            // collapsed in the next step.
                            while ((feature = featureCursor1.NextFeature()) != null)
                            {
                                dtFeatures.Rows.Add(new Object[] { feature.get_Value(iLandUseFieldIdx) });
                            }

                            // Distinct values only. Values that convert to an empty string are
                            // skipped by the length check below.
                            DataTable uniqueLandUses = dtFeatures.DefaultView.ToTable(true, new string[] { "Land Use" });
                            for (int i = 0; i < uniqueLandUses.Rows.Count; i++)
                            {
                                string landUse = Convert.ToString(uniqueLandUses.Rows[i]["Land Use"]);
                                // Because count is reset to 0 just before the check, "Not
                                // Selected" is always added as item 0 of every cell.
                                count = 0;
                                if (landUse.Length > 0)
                                {
                                    // add a row and populate the land use field
                                    int rowNum = dgLandUses.Rows.Add();
                                    dgLandUses.Rows[rowNum].Cells["LandUseColumn"].Value = landUse;

                                    // populate the combobox with the list of standard 360 land use categories
                                    DataGridViewComboBoxCell cell = dgLandUses.Rows[rowNum].Cells["Indicator360LandUseColumn"] as DataGridViewComboBoxCell;

                                    if (count == 0)
                                    {
                                        cell.Items.Add("Not Selected");
                                    }
                                    // Every row starts at "Not Selected" until one of the
                                    // preselection paths below overrides it.
                                    cell.Value = cell.Items[0];
                                    count++;

                                    foreach (string standardLandUse in _all360LandUseCategories)
                                    {
                                        cell.Items.Add(standardLandUse);
                                        count++;
                                    }

                                    // The preselection order is: the value stored on the layer,
                                    // when the field exists and the alias is unchanged; otherwise
                                    // an existing _landUseMap entry; otherwise, when the map is
                                    // empty, a match on the "LU ..." name.
                                    if (hasField && bCheckForFields)
                                    {
                                        // use the cursor
                                        int fieldIndex = fClass.FindField("Land_Use_360_Indicators");
                                        IQueryFilter filter = new QueryFilterClass();

                                        if (luFieldType == esriFieldType.esriFieldTypeString)
                                        {
                                            // String fields get quotes, with embedded quotes
                                            // doubled; for example O'Hara becomes 'O''Hara'. Other
                                            // types get the raw value, for example LUCODE = 12.
                                            filter.WhereClause = fieldName + " = '" + landUse.Replace("'", "''") + "'";
                                        }
                                        else
                                        {
                                            filter.WhereClause = fieldName + " = " + landUse;
                                        }

                                        IFeatureCursor newCursor = fClass.Search(filter, true);
                                        // Only the first matching feature is read. Its stored
                                        // indicator value stands for the whole land use.
                                        string indValue = ((IRow)(newCursor.NextFeature())).get_Value(fieldIndex).ToString();

                                        // if there's a matching value, go to that 
                                        if (cell.Items.Contains(indValue))
                                        {
                                            for (int i1 = 0; i1 < cell.Items.Count; i1++)
                                            {
                                                if (indValue == cell.Items[i1].ToString())
                                                {
                                                    cell.Value = cell.Items[i1];
                                                    // Remove-then-add replaces any existing mapping, so
                                                    // the map always holds the latest stored value for
                                                    // this land use.
                                                    if (!_landUseMap.ContainsKey(dgLandUses.Rows[rowNum].Cells["LandUseColumn"].Value.ToString()))
                                                        _landUseMap.Add(dgLandUses.Rows[rowNum].Cells["LandUseColumn"].Value.ToString(), indValue);
                                                    else
                                                    {
                                                        _landUseMap.Remove(dgLandUses.Rows[rowNum].Cells["LandUseColumn"].Value.ToString());
                                                        _landUseMap.Add(dgLandUses.Rows[rowNum].Cells["LandUseColumn"].Value.ToString(), indValue);
                                                    }
                                                }

                                            }
                                        }
                                        System.Runtime.InteropServices.Marshal.ReleaseComObject(newCursor);
                                    }
                                    else
                                    {
                                        // First, try to use the map from previously selected unique land uses
                                        if (_landUseMap.Count > 0)
                                        {
                                            // Looks up the row's land use among the map keys. A
                                            // mapped category that is no longer in the item list
                                            // leaves the default in place.
                                            foreach (KeyValuePair<string, string> thisKey in _landUseMap)
                                            {
                                                if (dgLandUses.Rows[rowNum].Cells["LandUseColumn"].Value.ToString() == thisKey.Key)
                                                {
                                                    if (cell.Items.Contains(thisKey.Value))
                                                    {
                                                        for (int i1 = 0; i1 < cell.Items.Count; i1++)
                                                        {
                                                            if (thisKey.Value == cell.Items[i1].ToString())
                                                            {
                                                                cell.Value = cell.Items[i1];
                                                            }
                                                        }
                                                    }
                                                }
                                            }
                                        }
                                        else if (_landUseMap.Count == 0)
                                        {
                                            // Used only when the map is empty. For example, "LU
                                            // Office" passes "Office" with the cell and row index
                                            // to SetLUDesignerLandUseValues. Any other name keeps
                                            // "Not Selected".
                                            switch (landUse)
                                            {
                                                case "LU Government":
                                                    SetLUDesignerLandUseValues(cell, "Government", rowNum);
                                                    break;
                                                case "LU Commercial":
                                                    SetLUDesignerLandUseValues(cell, "Commercial", rowNum);
                                                    break;
                                                case "LU Industrial":
                                                    SetLUDesignerLandUseValues(cell, "Industrial", rowNum);
                                                    break;
                                                case "LU Mixed Use":
                                                    SetLUDesignerLandUseValues(cell, "Mixed Use", rowNum);
                                                    break;
                                                case "LU Office":
                                                    SetLUDesignerLandUseValues(cell, "Office", rowNum);
                                                    break;
                                                case "LU Parks and Rec":
                                                    SetLUDesignerLandUseValues(cell, "Parks and Recreation", rowNum);
                                                    break;
                                                case "LU Res Low Density":
                                                    SetLUDesignerLandUseValues(cell, "Residential Low Density", rowNum);
                                                    break;
                                                case "LU Res Med Density":
                                                    SetLUDesignerLandUseValues(cell, "Residential Medium Density", rowNum);
                                                    break;
                                                case "LU Res High Density":
                                                    SetLUDesignerLandUseValues(cell, "Residential High Density", rowNum);
                                                    break;
                                                case "LU Rural":
                                                    SetLUDesignerLandUseValues(cell, "Rural", rowNum);
                                                    break;
                                                default:
                                                    cell.Value = cell.Items[0];
                                                    break;
                                            }
                                        }
                                    }
                                }
                            }
                            // Runs once per matching layer, after all its rows are built. Entries
                            // gathered in _luDesignerFields during this call overwrite the same
                            // keys in _landUseMap.
                            foreach (KeyValuePair<string, string> luPair in _luDesignerFields)
                            {
                                if (!_landUseMap.ContainsKey(luPair.Key))
                                    _landUseMap.Add(luPair.Key, luPair.Value);
                                else
                                {
                                    _landUseMap.Remove(luPair.Key);
                                    _landUseMap.Add(luPair.Key, luPair.Value);
                                }
                            }
                        }
                    }
                }
                else // Land Use Field is empty
                {
                    // A placeholder row whose combo box is hidden by DisplayStyle.Nothing. The
                    // tooltip repeats the text in case the column is too narrow.
                    int rowNum = dgLandUses.Rows.Add();
                    dgLandUses.Rows[rowNum].Cells["LandUseColumn"].Value = "Land uses not required";
                    dgLandUses.Rows[rowNum].Cells["LandUseColumn"].ToolTipText = dgLandUses.Rows[rowNum].Cells["LandUseColumn"].Value.ToString();
                    DataGridViewComboBoxCell cell = dgLandUses.Rows[rowNum].Cells["Indicator360LandUseColumn"] as DataGridViewComboBoxCell;
                    cell.DisplayStyle = DataGridViewComboBoxDisplayStyle.Nothing;

                    // disable the Land Uses Label and Datagrid
                    this.lblLandUsesTitle.Enabled = false;
                    this.dgLandUses.Enabled = false;
                }

                // Sorting by land use name happens after all rows exist. The combo cell of the top
                // row is then selected so the user can start there.
                if (dgLandUses.RowCount > 1)
                {
                    DataGridViewColumn col = dgLandUses.Columns["LandUseColumn"];
                    ListSortDirection dir = ListSortDirection.Ascending;
                    //Sort by the Land Use field
                    dgLandUses.Sort(col, dir);

                    dgLandUses.Rows[0].Cells[1].Selected = true;
                }

                // Both columns share the width of the grid.
                dgLandUses.Columns[0].AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill;
                dgLandUses.Columns[1].AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill;
                dgLandUses.UseWaitCursor = false;
            }
            catch (Exception ex)
            {
                CVError.ShowError(this, "Error populating Land Uses Data Grid: " + ex.Message, ex.StackTrace);
                dgLandUses.UseWaitCursor = false;
            }
        }

        /// <summary>
        /// Switches the shared Parks or Schools row of dgRequiredData between its "(point,polygon)"
        /// and "(polygon)" labels for the Park Area per 1000 and School Area per 1000 indicators.
        /// It acts only while at least one of the four park and school indicators is checked. On
        /// "add", a point-or-polygon row is replaced by a polygon-only row; on "remove", the
        /// reverse happens. The new row is appended at the end and marked shared. It returns true
        /// only when it replaced currentRow, which tells the callers to skip their own handling of
        /// that row.
        /// </summary>
        private bool EvalGeometryTypes(string action, string currentIndicator, DataGridViewRow currentRow)
        {
            if (_checkedIndicatorList.Contains("Park Area per 1000") || _checkedIndicatorList.Contains("School Area per 1000") || _checkedIndicatorList.Contains("Distance to Parks") || _checkedIndicatorList.Contains("Distance to Schools"))
            {
                if (action == "add")
                {
                    switch (currentIndicator)
                    {
                        case "Park Area per 1000":
                            if (currentRow.Cells["RequiredLayersColumn"].Value.ToString() == "Parks (point,polygon)")
                            {
                                // remove that entry and then add the other entry
                                this.dgRequiredData.Rows.Remove(currentRow);
                                int rowNum = dgRequiredData.Rows.Add();
                                dgRequiredData.Rows[rowNum].Cells[0].Value = "Parks (polygon)";
                                dgRequiredData.Rows[rowNum].Cells["SharedLayerColumn"].Value = "shared";
                                return true;
                            }
                            break;
                        case "School Area per 1000":
                            if (currentRow.Cells["RequiredLayersColumn"].Value.ToString() == "Schools (point,polygon)")
                            {
                                // remove that entry and then add the other entry
                                this.dgRequiredData.Rows.Remove(currentRow);
                                int rowNum = dgRequiredData.Rows.Add();
                                dgRequiredData.Rows[rowNum].Cells[0].Value = "Schools (polygon)";
                                dgRequiredData.Rows[rowNum].Cells["SharedLayerColumn"].Value = "shared";
                                return true;
                            }
                            break;
                    }
                }

                if (action == "remove")
                {
                    switch (currentIndicator)
                    {
                        case "Park Area per 1000":
                            if (currentRow.Cells["RequiredLayersColumn"].Value.ToString() == "Parks (polygon)")
                            {
                                // remove (it) and add (the point,polygon one)
                                this.dgRequiredData.Rows.Remove(currentRow);
                                int rowNum = dgRequiredData.Rows.Add();
                                dgRequiredData.Rows[rowNum].Cells[0].Value = "Parks (point,polygon)";
                                dgRequiredData.Rows[rowNum].Cells["SharedLayerColumn"].Value = "shared";
                                return true;
                            }
                            break;
                        case "School Area per 1000":
                            if (currentRow.Cells["RequiredLayersColumn"].Value.ToString() == "Schools (polygon)")
                            {
                                // remove (it) and add (the point,polygon one)
                                this.dgRequiredData.Rows.Remove(currentRow);
                                int rowNum = dgRequiredData.Rows.Add();
                                dgRequiredData.Rows[rowNum].Cells[0].Value = "Schools (point,polygon)";
                                dgRequiredData.Rows[rowNum].Cells["SharedLayerColumn"].Value = "shared";
                                return true;
                            }
                            break;
                    }
                } 
            }
            return false;

        }

        /// <summary>
        /// Returns false as soon as any feature layer in the map uses a geographic coordinate
        /// system. Every layer is checked, not only layerName. An empty layerName skips the check
        /// and returns true.
        /// </summary>
        private bool CheckSpatialReference(string layerName)
        {
            if (layerName.Length > 0)
            {
                // Get the layers from the MXD
                ArrayList layers = new ArrayList();
                string CLSID = "{40A9E885-5533-11d0-98BE-00805F7CED21}";  //Feature Layers
                layers = ArcHelper.GetLayerArray(_map as IBasicMap, CLSID);

                foreach (ESRI.ArcGIS.Carto.ILayer layer in layers)
                {
                    IGeoDataset geoDataset = (layer as IFeatureLayer) as IGeoDataset;
                    if (geoDataset.SpatialReference is IGeographicCoordinateSystem)
                        return false;
                }
            }
            return true;
        }

        // Populate filters dropdown
        private void PopulateFilters()
        {
            try
            {
                // "All" is added and selected first, and the categories follow in list order. The
                // combo box is not cleared, so a second call appends the items again.
                this.cmbFilters.Items.Add("All");
                this.cmbFilters.SelectedIndex = 0;

                foreach (string filterCategory in _allFilterCategories)
                {
                    this.cmbFilters.Items.Add(filterCategory);
                }
            }
            catch (Exception ex)
            {
                CVError.ShowError(this, "Error populating filter categories: " + ex.Message, ex.StackTrace);
            }
        }

        /// <summary>
        /// For each required layer of the named indicator, it either adds a new grid row or marks
        /// the existing row shared. It then records "Indicator:Layer (geom)" in
        /// _dgRequiredLayersRowList. A layer counts as already present when any list entry, from
        /// any indicator, names it.
        /// </summary>
        private void AddRequiredData(string indicatorName)
        {
            try
            {
                // First, find the corresponding Indicator in the all indicators list
                foreach (Indicators360Data ind360Data in _allIndicators)
                {
                    if (indicatorName == ind360Data.Name)
                    {
                        // Iterate through the output required layers, and add unique entries to the data grid
                        foreach (RequiredLayer requiredLayer in ind360Data.RequiredLayers)
                        {
                            bool bAddLayer = true;
                            foreach (string dgRow in _dgRequiredLayersRowList)
                            {
                                int colon = dgRow.IndexOf(":");
                                int paren = dgRow.IndexOf("(");
                                // Takes the layer name between the colon and the " (" before the
                                // geometry suffix. For "A:Parks (point,polygon)", colon=1 and
                                // paren=8, so Substring(2, 8-2-1=5) gives "Parks".
                                if (dgRow.Substring(colon + 1, paren - 2 - colon) == requiredLayer.Name)
                                {
                                    bAddLayer = false;
                                    break;
                                }
                            }

                            if (bAddLayer)
                            {
                                int rowNum = 0;
                                // A Network Dataset row is added only while the network option is
                                // both enabled and checked. Otherwise no row is added for it.
                                if (requiredLayer.Name != "Network Dataset")
                                {
                                    rowNum = dgRequiredData.Rows.Add();
                                    // Add the Name of the required layer to the first cell
                                    dgRequiredData.Rows[rowNum].Cells[0].Value = requiredLayer.Name + " " + AddGeometryTypes(requiredLayer);

                                    // check if the required layer exists in the list of required layers of selected indicators
                                    if (!LayerExists(requiredLayer.Name, indicatorName))
                                        dgRequiredData.Rows[rowNum].Cells["SharedLayerColumn"].Value = "";
                                    else
                                        dgRequiredData.Rows[rowNum].Cells["SharedLayerColumn"].Value = "shared";
                                }
                                else if (rdNetwork.Enabled && rdNetwork.Checked)
                                {
                                    rowNum = dgRequiredData.Rows.Add();
                                    // Add the Name of the required layer to the first cell
                                    dgRequiredData.Rows[rowNum].Cells[0].Value = requiredLayer.Name + " " + AddGeometryTypes(requiredLayer);

                                    // check if the required layer exists in the list of required layers of selected indicators
                                    if (!LayerExists(requiredLayer.Name, indicatorName))
                                        dgRequiredData.Rows[rowNum].Cells["SharedLayerColumn"].Value = "";
                                    else
                                        dgRequiredData.Rows[rowNum].Cells["SharedLayerColumn"].Value = "shared";
                                }

                                // Visually indicate the Parcels Bounding Area is optional
                                if (requiredLayer.Name == "Parcels Bounding Area")
                                {
                                    DataGridViewCell cell = dgRequiredData.Rows[rowNum].Cells[0];
                                    DataGridViewCellStyle fontStyle = new DataGridViewCellStyle()
                                    {
                                        Font = new Font(dgRequiredData.Font, FontStyle.Italic)
                                    };
                                    cell.Style = fontStyle;
                                    string cellValue = cell.Value.ToString() + " (Optional)";
                                    cell.Value = cellValue;
                                }
                            }
                            else
                            {
                                // the layer entry already exists 
                                // evaluate geometry type string
                                foreach (DataGridViewRow gridRow in dgRequiredData.Rows)
                                {
                                    if (!EvalGeometryTypes("add", indicatorName, gridRow))
                                    {
                                        // Get the first word in the value only
                                        string cellValue = gridRow.Cells["RequiredLayersColumn"].Value.ToString();
                                        int length = cellValue.IndexOf("(");
                                        if (cellValue.Substring(0, length - 1) == requiredLayer.Name)
                                        {
                                            // This layer appears to be shared
                                            // mark shared column
                                            gridRow.Cells["SharedLayerColumn"].Value = "shared";
                                        }
                                    }
                                }
                            }
                            // Update the list of dgRequiredLayersRowList
                            if (!this._dgRequiredLayersRowList.Contains(ind360Data.Name + ":" + requiredLayer.Name + " " + AddGeometryTypes(requiredLayer)))
                                this._dgRequiredLayersRowList.Add(ind360Data.Name + ":" + requiredLayer.Name + " " + AddGeometryTypes(requiredLayer));
                        }
                    }
                }

            }
            catch (Exception ex)
            {
                CVError.ShowError(this, "Error adding required layer to Required Layers Data Grid: " + ex.Message, ex.StackTrace);
            }
        }

        /// <summary>
        /// Reverses AddRequiredData for one indicator. A row is deleted only when its shared flag
        /// ends up empty. LayerExists is called with null, so it skips no checked indicator. If
        /// indicatorToRemove is still in _checkedIndicatorList, its own layers count as shared and
        /// their rows stay.
        /// </summary>
        private void RemoveRequiredData(string indicatorToRemove)
        {
            try
            {
                // First, find the corresponding Indicator in the all indicators list
                foreach (Indicators360Data ind360Data in _allIndicators)
                {
                    if (indicatorToRemove == ind360Data.Name)
                    {
                        // Iterate through the output required layers, and remove entries that are no longer needed
                        foreach (RequiredLayer requiredLayer in ind360Data.RequiredLayers)
                        {
                            // remove the required layer entry
                            foreach (DataGridViewRow gridRow in dgRequiredData.Rows)
                            {
                                // Rows that EvalGeometryTypes swaps back to their point-or-polygon
                                // label are not matched by name here.
                                if (!EvalGeometryTypes("remove", indicatorToRemove, gridRow))
                                {
                                    // Get the first word in the value only
                                    string cellValue = gridRow.Cells["RequiredLayersColumn"].Value.ToString();
                                    int length = cellValue.IndexOf("(");
                                    if (cellValue.Substring(0, length - 1) == requiredLayer.Name)
                                    {
                                        // check if the layer exists somewhere else
                                        if (!LayerExists(requiredLayer.Name, null))
                                            gridRow.Cells["SharedLayerColumn"].Value = "";

                                        // A row still flagged shared stays in the grid. A deleted
                                        // row also drops the layer from _userDataSources.
                                        if (gridRow.Cells["SharedLayerColumn"].Value.ToString() != "shared")
                                        {
                                            dgRequiredData.Rows.Remove(gridRow);
                                            // update the data sources collection
                                            _userDataSources.Remove(requiredLayer.Name);
                                        }
                                    }
                                }
                            }

                            // remove the required layer from the required layers row list
                            _dgRequiredLayersRowList.Remove(indicatorToRemove + ":" + requiredLayer.Name + " " + AddGeometryTypes(requiredLayer));

                            // update the user attribute values
                            string rowVal = string.Empty;
                            // Keys of _userAttributeValues read "prefix:Attribute", and the text
                            // after the first colon is compared. For each required layer, only the
                            // last matching key that no checked indicator still needs is removed.
                            // Removing "Land Use" also clears _landUseFieldName, so the land use
                            // grid then shows "not required".
                            foreach (string requiredAttribute in requiredLayer.RequiredAttributes)
                            {
                                foreach (string userAttributeKey in _userAttributeValues.Keys)
                                {
                                    int colon = userAttributeKey.IndexOf(":");
                                    string attributeValue = userAttributeKey.Substring(colon + 1);

                                    if (requiredAttribute == attributeValue)
                                    {
                                        if (!AttributeIsShared(requiredAttribute))
                                        {
                                            rowVal = userAttributeKey;
                                            if (requiredAttribute == "Land Use")
                                                _landUseFieldName = null;
                                        }
                                    }
                                }
                            }

                            if (rowVal.Length > 0)
                            {
                                _userAttributeValues.Remove(rowVal);
                            }
                        }
                    }
                }
            }
            catch (Exception ex)
            {
                CVError.ShowError(this, "Error removing required layer from Required Layers Data Grid: " + ex.Message, ex.StackTrace);
            }
        }

        /// <summary>
        /// Returns true when any checked indicator other than selectedIndicator lists reqLayer
        /// among its required layers. A null selectedIndicator differs from every name, so every
        /// checked indicator is considered. The scan does not stop at the first match, but the
        /// result is the same.
        /// </summary>
        private bool LayerExists(string reqLayer, string selectedIndicator)
        {
            bool boolExists = false;
            // First, find the corresponding Indicator in the all selected indicators list
            foreach (string ind360Data in _checkedIndicatorList)
            {
                if (selectedIndicator != ind360Data)
                {
                    // this is to avoid looking at the current indicator
                    foreach (Indicators360Data currentInd360Data in _allIndicators)
                    {
                        if (ind360Data == currentInd360Data.Name)
                        {

                            foreach (RequiredLayer requiredLayer in currentInd360Data.RequiredLayers)
                            {
                                if (requiredLayer.Name == reqLayer)
                                    boolExists = true;
                            }
                        }
                    }
                }
            }
            return boolExists;
        }

        /// <summary>
        /// Walks the indicator names before the first colon of each _dgRequiredLayersRowList entry.
        /// It returns true at the first one that requires layerName with at least one required
        /// attribute. An indicator listed once per required layer is looked up once per entry.
        /// </summary>
        private bool OtherLayerExistsWithRequiredAttributes(string layerName)
        {
            foreach (string dgRow in _dgRequiredLayersRowList)
            {
                int colon = dgRow.IndexOf(":"); ;
                string indicatorName = dgRow.Substring(0, colon);

                foreach (Indicators360Data ind360Data in _allIndicators)
                {
                    if (ind360Data.Name == indicatorName)
                    {
                        foreach (RequiredLayer requiredLayer in ind360Data.RequiredLayers)
                        {
                            if (requiredLayer.Name == layerName && requiredLayer.RequiredAttributes.Count > 0)
                            {
                                return true;
                            }
                        }
                    }
                }
            }
            return false;
        }

        /// <summary>
        /// Returns true when any checked indicator requires attributeName on any of its layers,
        /// whichever layer that is. The indicator being removed is counted too if it is still
        /// checked.
        /// </summary>
        private bool AttributeIsShared(string attributeName)
        {
            // First, find the corresponding Indicator in the all selected indicators list
            foreach (Indicators360Data ind360Data in _allIndicators)
            {
                foreach (string selectedIndicator in _checkedIndicatorList)
                {
                    if (selectedIndicator == ind360Data.Name)
                    {

                        foreach (RequiredLayer requiredLayer in ind360Data.RequiredLayers)
                        {
                            foreach (string requiredAttribute in requiredLayer.RequiredAttributes)
                            {
                                if (requiredAttribute == attributeName)
                                    return true;
                            }
                        }
                    }
                }
            }
            return false;
        }

        /// <summary>
        /// Joins the geometry types in order, with commas and parentheses. For example,
        /// ["point","polygon"] gives "(point,polygon)", and an empty list gives "()". The counter
        /// starts at 1, so no comma follows the last type.
        /// </summary>
        private string AddGeometryTypes(RequiredLayer reqLayer)
        {
            string strGeom = "(";
            int count = 1;
            foreach (string geomType in reqLayer.GeometryTypes)
            {
                strGeom += geomType;

                if (count < reqLayer.GeometryTypes.Count())
                    strGeom += ",";

                count++;
            }
            strGeom += ")";
            return strGeom;
        }

        /// <summary>
        /// Rebuilds the layer-name-to-geometry-list dictionary from all indicators, checked or not.
        /// The first indicator that lists a layer name fixes its geometry list, and later lists for
        /// the same name are ignored.
        /// </summary>
        private void SetRequiredLayers()
        {
            try
            {
                _allRequiredLayers = new Dictionary<string, List<string>>();
                // Collect the geometry types of every required layer of all indicators
                foreach (Indicators360Data indicator in _allIndicators)
                {
                    foreach (RequiredLayer requiredLayer in indicator.RequiredLayers)
                    {

                        //Add required layer to allRequiredLayers dictionary
                        if (!this._allRequiredLayers.ContainsKey(requiredLayer.Name))
                        {
                            List<string> strGeom = new List<string>();
                            foreach (string geomType in requiredLayer.GeometryTypes)
                            {
                                strGeom.Add(geomType);
                            }
                            this._allRequiredLayers.Add(requiredLayer.Name, strGeom);
                        }
                    }
                }
            }
            catch (Exception ex)
            {
                CVError.ShowError(this, "Error setting required layers: " + ex.Message, ex.StackTrace);
            }
        }
        /// <summary>
        /// Drops both references. The Document setter calls this before assigning a new document,
        /// so _map never refers to the map of an earlier document.
        /// </summary>
        private void ClearDocument()
        {
            if (_mxDoc != null)
            {
                _mxDoc = null;
            }
            if (_map!= null)
            {
                _map = null;
            }
        }

        #region Public Members

        /// <summary>
        /// PopulateLandUsesDataGrid reads the attribute aliases of the land use layer through this
        /// property, so it must be set before the grid is filled.
        /// </summary>
        public RenmeLix.Analysis.ICVAnalysis Analysis
        {
            get
            {
                return _analysis;
            }
            set
            {
                _analysis = value;
            }
        }

        public string ScenarioName
        {
            get
            {
                return _scenarioName;
            }
            set
            {
                _scenarioName = value;
            }
        }

        /// <summary>
        /// Setting null leaves both _mxDoc and _map null. A non-null document supplies its focus
        /// map at the moment of assignment, and a later change of focus map is not picked up.
        /// </summary>
        public IMxDocument Document
        {
            get
            {
                return _mxDoc;
            }
            set
            {
                ClearDocument();

                _mxDoc = value;

                if (_mxDoc != null)
                    _map = _mxDoc.FocusMap;
            }
        }
        #endregion

        #region Dispose

        /// <summary>
        /// The designer components are disposed only on an explicit dispose (disposing true). The
        /// base form then releases its own resources.
        /// </summary>
        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }

            base.Dispose(disposing);
        }

        #endregion Dispose
    }
}
