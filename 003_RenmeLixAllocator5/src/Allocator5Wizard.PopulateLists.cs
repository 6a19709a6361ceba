/*
 * Fills the wizard's combo boxes and grids with layer, table, attribute and land-use choices, and
 * restores saved choices when an allocation already exists. The allocation-layer choice in
 * cmbAllocationLayers drives attribute lists through PopulateAttributes and GetNumericAttributes,
 * and sets the shared allocationLayerName as it goes. PopulateAllocationTables binds table lists,
 * and binds some of them only on the wizard page that is showing. The grid builders read rows from
 * the shared includedLandUses table and use whichever land-use column the radio buttons pick.
 * Restored values come from _allocator5Settings, mostly only while allocationExists is true and
 * existingAllocationModified is false, and several builders also record them in per-land-use
 * dictionaries held by the form.
 */
using System;
using System.Windows.Forms;
using System.Data;
using System.Collections;
using System.Collections.Generic;
using System.ComponentModel;
using RenmeLix.BasicUI;
using RenmeLix.Allocator5;
using RenmeLix.Analysis;
using RenmeLix.AnalysisUI;
using ESRI.ArcGIS.Geodatabase;
using MessageBoxButtons = System.Windows.Forms.MessageBoxButtons;
using MessageBoxIcon = System.Windows.Forms.MessageBoxIcon;

namespace RenmeLix.Allocator5 {
    public partial class Allocator5Wizard : System.Windows.Forms.Form {

        #region Methods

        /// <summary>
        /// The attrType text picks the branch. Recognised values are "land use standalone tables",
        /// "growth", "subregions", "capacity", "desirability", "land use" and "results". Any other
        /// value still rebuilds the allocation-layer list and sets allocationLayerName, but binds
        /// no combo. Every list gets "Not Selected" at index 0, so a selected index of 0 means no
        /// choice. Errors are caught and shown to the user rather than thrown to the caller.
        /// </summary>
        private void PopulateAttributes(string attrType)
        {
            List<string> attributeNames = new List<string>();
            try
            {
                // This branch lists the fields of the table chosen in cmbContainingTable, which is
                // used when the allocator assigns land uses itself.
                if (attrType == "land use standalone tables")
                {
                    // "Not Selected" is the placeholder entry, so nothing is rebound until a real
                    // table is picked, and the attribute combo keeps its old list.
                    if (cmbContainingTable.Text != "Not Selected")
                    {
                        ICVLayer conTable = this.Analysis.Layers[cmbContainingTable.Text];

                        foreach (ICVAttribute att in conTable.Attributes)
                        {
                            // Only numeric and string fields are offered, because either type can
                            // hold land-use names or codes.
                            if (IsNumericAttribute(att) || att.DataType == ecv_FieldType.String)
                            {
                                attributeNames.Add(att.Name);
                            }
                        }

                        attributeNames.Sort();
                        // The placeholder is inserted after the sort, so it stays first whatever
                        // the field names are, and index 0 selects it.
                        attributeNames.Insert(0, "Not Selected");
                        cmbAssignedLandUsesAttribute.DataSource = attributeNames;
                        cmbAssignedLandUsesAttribute.SelectedIndex = 0;
                    }
                }
                else if (attrType == "growth")
                {
                    // The growth table comes from a different combo on each of the two growth
                    // pages. On any other page conTable stays null, and every list below holds
                    // only "Not Selected".
                    ICVLayer conTable = null;
                    //determine which combo box should drive the population of this combo box
                    // based on the visible wizard page
                    if (wzdAllocator5.SelectedPage == wzdGrowthSubregionsPage)
                    {
                        conTable = this.Analysis.Layers[cmbSubregionGrowthTable.Text];
                    }
                    else if (wzdAllocator5.SelectedPage == this.wzdGrowthLuSubregionsPage)
                    {
                        conTable = this.Analysis.Layers[cmbGrowthTableLuSubs.Text];
                    }

                    // Each combo gets its own list object. Combo boxes bound to the same list
                    // share one binding position in WinForms, so choosing in one would change the
                    // others.
                    List<string> subregionNames = new List<string>();
                    List<string> subregionNamesLuSubs = new List<string>();
                    List<string> empty = new List<string>();//used for the growth land use subregions grid

                    if (conTable != null)
                    {
                        foreach (ICVAttribute att in conTable.Attributes)
                        {
                            if (IsNumericAttribute(att) || att.DataType == ecv_FieldType.String)
                            {
                                attributeNames.Add(att.Name);
                                subregionNames.Add(att.Name);
                                subregionNamesLuSubs.Add(att.Name);
                                // The Subregion_Alctr field is left out of the grid's list only.
                                // The three combo lists still offer it.
                                if (att.Name != "Subregion_Alctr")
                                {//do not add the subregion alloc attribute
                                    empty.Add(att.Name);
                                }
                            }
                        }
                    }

                    attributeNames.Sort();
                    attributeNames.Insert(0, "Not Selected");
                    subregionNames.Sort();
                    subregionNames.Insert(0, "Not Selected");
                    subregionNamesLuSubs.Sort();
                    subregionNamesLuSubs.Insert(0, "Not Selected");
                    empty.Sort();
                    empty.Insert(0, "Not Selected");

                    cmbGrowthTableSubregionAttribute.DataSource = attributeNames;
                    cmbGrowthTableGrowthAttribute.DataSource = subregionNames;

                    // A saved selection is restored only for an existing, unmodified allocation.
                    // Otherwise the placeholder is selected.
                    if (allocationExists && !existingAllocationModified)
                    {
                        cmbGrowthTableSubregionAttribute.SelectedItem = GetAliasName(_allocator5Settings.GrowthTableSubregionAttribute, conTable.Name);
                        cmbGrowthTableGrowthAttribute.SelectedItem = GetAliasName(_allocator5Settings.GrowthTableGrowthAttribute, conTable.Name);
                    }
                    else
                    {
                        cmbGrowthTableSubregionAttribute.SelectedIndex = 0;
                        cmbGrowthTableGrowthAttribute.SelectedIndex = 0;
                    }

                    cmbSubregionAttributeLuSubs.DataSource = subregionNamesLuSubs;

                    if (allocationExists && !existingAllocationModified)
                    {
                        cmbSubregionAttributeLuSubs.SelectedItem = GetAliasName(_allocator5Settings.GrowthTableSubregionAttribute, conTable.Name);
                    }
                    else
                    {
                        cmbSubregionAttributeLuSubs.SelectedIndex = 0;
                    }

                    // The land-use grid is cleared and rebuilt only when the land-use subregions
                    // page is showing. Its combo cells get the list that has Subregion_Alctr
                    // removed.
                    if (wzdAllocator5.SelectedPage == this.wzdGrowthLuSubregionsPage)
                    {//force the DataGrid to reinitialize
                        dgGrowthLuSubregions.Rows.Clear();
                        PopulateGrowthLuSubsDataGrid(empty);
                    }
                }
                else
                {
                    // Index 0 is the placeholder, so a real layer has index 1 or higher.
                    if (cmbAllocationLayers.SelectedIndex > 0)
                    {
                        // This updates the form-level allocationLayerName that other members read,
                        // as a side effect of filling the list.
                        allocationLayerName = cmbAllocationLayers.Text;
                        ICVLayer allocLayer = this.Analysis.Layers[allocationLayerName];

                        // Reserved attribute names are skipped for numeric and string fields
                        // alike, so the wizard's own output fields are never offered as inputs.
                        List<string> reservedNames = GetReservedAttributeNames();
                        foreach (ICVAttribute att in allocLayer.Attributes)
                        {
                            if (IsNumericAttribute(att))
                            {
                                if (!IsReservedName(reservedNames, att.Name))
                                {
                                    attributeNames.Add(att.Name);
                                }
                            }
                            else if (att.DataType == ecv_FieldType.String)
                            {
                                // Desirability and capacity must be numeric, so string fields are
                                // left out for those two types and offered for the rest.
                                if (attrType != "desirability" && attrType != "capacity")
                                {
                                    if (!IsReservedName(reservedNames, att.Name))
                                    {
                                        attributeNames.Add(att.Name);
                                    }
                                }
                            }
                        }

                        attributeNames.Sort();
                        attributeNames.Insert(0, "Not Selected");

                        if (attrType == "subregions")
                        {
                            cmbSubregionAttribute.DataSource = attributeNames;
                            cmbSubregionAttribute.SelectedIndex = 0;
                            //The numeric data field chosen here for use as subregions is not added to the reserved name array.
                            //Keep the list of attribute names in the allocationAttributes object.
                            allocationAttributes = attributeNames;
                        }
                        else if (attrType == "capacity")
                        {
                            cmbCapacityAttribute.DataSource = attributeNames;

                            if (allocationExists && !existingAllocationModified)
                            {
                                // The string.Empty key holds the single capacity attribute used
                                // for all land uses. The per-land-use entries are read by the grid
                                // methods below.
                                if (_allocator5Settings.CapacityAttributes.ContainsKey(string.Empty))
                                {
                                    cmbCapacityAttribute.SelectedItem = GetAliasName(_allocator5Settings.CapacityAttributes[string.Empty]);
                                }
                            }
                            else
                            {
                                cmbCapacityAttribute.SelectedIndex = 0;
                            }
                        }
                        else if (attrType == "desirability")
                        {
                            cmbDesirabilityAttribute.DataSource = attributeNames;

                            if (allocationExists && !existingAllocationModified)
                            {
                                if (_allocator5Settings.DesirabilityAttributes.ContainsKey(string.Empty))
                                {
                                    cmbDesirabilityAttribute.SelectedItem = GetAliasName(_allocator5Settings.DesirabilityAttributes[string.Empty]);
                                }

                                // The randomness trackbar is restored together with the
                                // desirability attribute. Convert.ToInt32 rounds a fractional
                                // saved factor to the nearest integer.
                                trkRandomness.Value = Convert.ToInt32(_allocator5Settings.RandomnessFactor);
                            }
                            else
                            {
                                cmbDesirabilityAttribute.SelectedIndex = 0;
                            }
                        }
                        else if (attrType == "land use")
                        {
                            cmbLandUseAttribute.DataSource = attributeNames;

                            // Unlike the other types, land-use settings are restored whenever an
                            // allocation exists, even if it has been modified.
                            if (allocationExists)
                            {
                                if (_allocator5Settings.AllocatorAssignsLUs)
                                {
                                    // When the allocator assigns land uses, the saved containing
                                    // table and its attribute are restored and the layer attribute
                                    // combo is left alone. Otherwise only the layer's land-use
                                    // attribute is restored.
                                    rdAllocatorAssignsLandUses.Checked = true;
                                    cmbContainingTable.SelectedItem = _allocator5Settings.AssignLUsTable;
                                    cmbAssignedLandUsesAttribute.SelectedItem = _allocator5Settings.AssignLUsAttribute;
                                }
                                else
                                {
                                    cmbLandUseAttribute.SelectedItem = _allocator5Settings.AllocationLayerLandUseAttribute;
                                }
                            }
                            else
                            {
                                cmbLandUseAttribute.SelectedIndex = 0;
                            }
                        }
                        else if (attrType == "results")
                        {
                            this.cmbClassificationAttribute.DataSource = attributeNames;
                            cmbClassificationAttribute.SelectedIndex = 0;
                        }
                    }
                    else
                    {
                        // With no layer chosen the shared name is cleared, so later readers see
                        // null rather than a stale layer.
                        allocationLayerName = null;
                    }
                }
            }
            catch (Exception ex)
            {
                CVError.ShowError(this, "Error populating attributes: " + ex.Message, ex.StackTrace);
            }
        }

        /// <summary>
        /// Returns the numeric, non-reserved attribute names of the selected allocation layer,
        /// unsorted and without the placeholder. Callers sort the list and insert the placeholder
        /// themselves. If no layer is selected, it returns an empty list. Like PopulateAttributes,
        /// it also sets allocationLayerName.
        /// </summary>
        private List<string> GetNumericAttributes()
        {
            List<string> numericAttributeNames = new List<string>();

            if (cmbAllocationLayers.SelectedIndex > 0)
            {
                allocationLayerName = cmbAllocationLayers.Text;
                ICVLayer allocLayer = this.Analysis.Layers[allocationLayerName];

                List<string> reservedNames = this.GetReservedAttributeNames();
                foreach (ICVAttribute att in allocLayer.Attributes)
                {
                    if (IsNumericAttribute(att) == true)
                    {
                        if (!IsReservedName(reservedNames, att.Name))
                        {
                            numericAttributeNames.Add(att.Name);
                        }
                    }
                }
            }

            return numericAttributeNames;
        }

        private void PopulateAllocationTables()
        {
            // Each combo gets its own ArrayList copy of the same names, so their selections stay
            // independent instead of sharing one binding position.
            ArrayList tables = new ArrayList();
            ArrayList lu = new ArrayList();
            ArrayList cap = new ArrayList();
            ArrayList des = new ArrayList();
            ArrayList growth = new ArrayList();
            ArrayList growthSubs = new ArrayList();
            ArrayList re = new ArrayList();
            ArrayList conTable = new ArrayList();
            // When rdUseTables is not checked, feature classes are listed along with standalone
            // tables.
            bool enabled = rdUseTables.Checked;
            List<string> vtNames = new List<string>();
            int longestName = 0;
            
            foreach (RenmeLix.Analysis.ICVLayer l in this._analysis.Layers)
            {
                // Invalid layers are never offered. The longest valid name is tracked so
                // drop-downs can be widened below.
                if (l.IsValid == true)
                {
                    if (l.SourceType == ecv_DatasetType.TableClass || (!enabled && l.SourceType == ecv_DatasetType.FeatureClass))
                    {
                        vtNames.Add(l.Name);
                        if (l.Name.Length > longestName)
                        {
                            longestName = l.Name.Length;
                        }
                    }
                }
            }

            // With no usable tables, nothing is bound and the user is told that standalone tables
            // are needed.
            if (vtNames.Count > 0)
            {
                vtNames.Sort();
                vtNames.Insert(0, "Not Selected");

                tables.AddRange(vtNames);
                lu.AddRange(vtNames);
                cap.AddRange(vtNames);
                des.AddRange(vtNames);
                growth.AddRange(vtNames);
                growthSubs.AddRange(vtNames);
                re.AddRange(vtNames);
                conTable.AddRange(vtNames);

                // The land-use table combo is bound whether or not tables are in use. The other
                // four table combos are bound only when rdUseTables is checked.
                cmbLandUseTable.DataSource = tables;
                
                if (rdUseTables.Checked)
                {
                    cmbLandUseTable.DataSource = tables;
                    cmbCapacityTable.DataSource = lu;
                    cmbDesirabilityTable.DataSource = cap;
                    cmbGrowthTable.DataSource = des;
                    cmbAggregationTable.DataSource = re;
                }

                if (wzdAllocator5.SelectedPage == wzdGrowthSubregionsPage)
                {
                    // This combo is bound only once, while its DataSource is still null. Returning
                    // to the page therefore keeps the user's current choice instead of resetting
                    // it.
                    if (cmbSubregionGrowthTable.DataSource == null)
                    {
                        cmbSubregionGrowthTable.DataSource = growth;
                        // The saved growth table is preselected only for an existing, unmodified
                        // allocation that has one.
                        if (allocationExists && !existingAllocationModified && _allocator5Settings.GrowthTable != null)
                        {
                            cmbSubregionGrowthTable.SelectedItem = _allocator5Settings.GrowthTable;
                        }

                        // The name length plus 160 is compared with the combo width. For example,
                        // a 40-character name and a width of 180 give 200 > 180, so the drop-down
                        // is widened to 230.
                        if (longestName + 160 > cmbSubregionGrowthTable.Width)
                        {
                            cmbSubregionGrowthTable.DropDownWidth = cmbSubregionGrowthTable.Width + 50;
                        }
                    }
                }

                // The containing-table combo is bound only on the land-use page and only once,
                // like the growth table combo above.
                if (wzdAllocator5.SelectedPage == wzdLandUsePage && cmbContainingTable.DataSource == null)
                {
                    cmbContainingTable.DataSource = conTable;
                    if (longestName + 160 > cmbContainingTable.Width)
                    {
                        cmbContainingTable.DropDownWidth = cmbContainingTable.Width + 50;
                    }
                }

                if (wzdAllocator5.SelectedPage == this.wzdGrowthLuSubregionsPage)
                {
                    if (cmbGrowthTableLuSubs.DataSource == null)
                    {
                        cmbGrowthTableLuSubs.DataSource = growthSubs;
                    }

                    // Unlike the other pages, the widening check here runs on every visit, whether
                    // or not the combo was just bound.
                    if (longestName + 160 > cmbGrowthTableLuSubs.Width)
                    {
                        cmbGrowthTableLuSubs.DropDownWidth = cmbGrowthTableLuSubs.Width + 50;
                    }
                }

            }
            else
            {
                DialogResult result = DialogResult.OK;
                string titleMsg = "The Allocator 5 Wizard requires certain standalone tables " + 
                    "in your analysis.  Please check the Help for required tables and formats.";
                string boxTitle = "Standalone Tables";

                // The message is skipped once the user has chosen to suppress it. The choice is
                // remembered by the box title in the settings collection.
                if (!_settingsCollection.SuppressMessageBoxTitles.Contains(boxTitle))
                {
					bool supressMessage;

                    RenmeLix.BasicUI.MessageBox.ShowWithSuppressOption(this, titleMsg, boxTitle, SuppressMsg,
                        MessageBoxButtons.OK, MessageBoxIcon.Information, out result, out supressMessage);
                    // The title is stored only when the user pressed OK and ticked the suppress
                    // option.
                    if (result == DialogResult.OK && supressMessage)
                    {
                        _settingsCollection.SuppressMessageBoxTitles.Add(boxTitle);
                    }
                }
            }
        }

        /// <summary>
        /// Rebuilds dgLandUses from the unique values of fieldName, and clears the grid and the
        /// landUseShortCodes collection first so no old rows stay. Each row gets a short code and
        /// an include checkbox. Checkboxes come from saved settings, or default to the first 11
        /// rows after an alphabetical sort. Errors are shown to the user rather than thrown.
        /// </summary>
        private void PopulateLandUseDataGrid(string fieldName, string tableType, bool modifySearchField)
        {
            try
            {
                DataTable luTable = null;
                dgLandUses.Rows.Clear();
                this.landUseShortCodes.Clear();

                luTable = GetUniqueValues(fieldName, tableType, cmbContainingTable.Text, modifySearchField);
                if (luTable != null)
                {
                    for (int i = 0; i < luTable.Rows.Count; i++)
                    {
                        string landUseName = Convert.ToString(luTable.Rows[i][fieldName]);
                        // Empty land-use values are skipped. Convert.ToString turns a DBNull cell
                        // into an empty string, so null values are skipped too.
                        if (landUseName.Length > 0)
                        {
                            string landUseShortCode = string.Empty;
                            // A saved short code is reused for an existing allocation. Otherwise
                            // the code is the first three characters in upper case, so
                            // "residential" gives "RES", and a name of two characters or fewer is
                            // upper-cased whole, so "ab" gives "AB".
                            if (this.allocationExists)
                            {
                                if (this._allocator5Settings.LandUseShortCodes.ContainsKey(landUseName))
                                {
                                    landUseShortCode = this._allocator5Settings.LandUseShortCodes[landUseName];
                                }
                                else
                                {
                                    if (landUseName.Length > 2)
                                    {
                                        landUseShortCode = landUseName.Substring(0, 3).ToUpper();
                                    }
                                    else
                                    {
                                        landUseShortCode = landUseName.Substring(0, landUseName.Length).ToUpper();
                                    }
                                }
                            }
                            else
                            {
                                if (landUseName.Length > 2)
                                {
                                    landUseShortCode = landUseName.Substring(0, 3).ToUpper();
                                }
                                else
                                {
                                    landUseShortCode = landUseName.Substring(0, landUseName.Length).ToUpper();
                                }
                            }

                            int rowNum = dgLandUses.Rows.Add();
                            dgLandUses.Rows[rowNum].Cells["LandUseColumn"].Value = landUseName;
                            dgLandUses.Rows[rowNum].Cells["ShortCodeColumn"].Value = landUseShortCode;
                        }
                    }

                    // Rows are sorted by land-use name before the defaults are set, so "first 11"
                    // means the first 11 names in alphabetical order.
                    if (dgLandUses.RowCount > 0)
                    {
                        DataGridViewColumn column = dgLandUses.Columns["LandUseColumn"];
                        ListSortDirection direction = System.ComponentModel.ListSortDirection.Ascending;
                        dgLandUses.Sort(column, direction);
                        dgLandUses.ClearSelection();

                        if (allocationExists)
                        {
                            List<string> includes = new List<string>();
                            includes = _allocator5Settings.IncludedLandUses;
                            // With no saved inclusions, rows 0 to 10 are checked and the rest
                            // unchecked. For 15 land uses, rows 11 to 14 start unchecked.
                            if (includes.Count == 0)
                            {//the user has not selected any, so default to first 11
                                for (int i = 0; i < dgLandUses.RowCount; i++)
                                {
                                    if (i < 11)
                                    {
                                        (dgLandUses.Rows[i].Cells["IncludeLuColumn"] as DataGridViewCheckBoxCell).Value = true;
                                    }
                                    else
                                    {
                                        (dgLandUses.Rows[i].Cells["IncludeLuColumn"] as DataGridViewCheckBoxCell).Value = false;
                                    }
                                }
                            }
                            else
                            {
                                // Only saved land uses are ticked here. A row whose name is not in
                                // the saved list is left as it was added.
                                for (int i = 0; i < dgLandUses.RowCount; i++)
                                {
                                    if (includes.Contains(dgLandUses.Rows[i].Cells["LandUseColumn"].Value.ToString()))
                                    {
                                        (dgLandUses.Rows[i].Cells["IncludeLuColumn"] as DataGridViewCheckBoxCell).Value = true;
                                    }
                                }
                            }
                        }
                        else
                        {
                            // For a new allocation the same first-11 default applies.
                            for (int i = 0; i < dgLandUses.RowCount; i++)
                            {
                                if (i < 11)
                                {
                                    (dgLandUses.Rows[i].Cells["IncludeLuColumn"] as DataGridViewCheckBoxCell).Value = true;
                                }
                                else
                                {
                                    (dgLandUses.Rows[i].Cells["IncludeLuColumn"] as DataGridViewCheckBoxCell).Value = false;
                                }
                            }
                        }
                    }
                }
            }
            catch (Exception ex)
            {
                CVError.ShowError(this, "Error populating land use table: " + ex.Message, ex.StackTrace);
            }
        }

        /// <summary>
        /// Adds one row to dgCapacityAttributes for each non-empty land use in includedLandUses,
        /// with a combo cell of the layer's numeric attributes. For an existing, unmodified
        /// allocation, the saved attribute is restored and also recorded in
        /// capacityAttributesByLandUse. Does nothing when includedLandUses is null.
        /// </summary>
        private void PopulateCapacityDataGrid()
        {
            if (this.includedLandUses != null)
            {
                for (int i = 0; i < includedLandUses.Rows.Count; i++)
                {
                    object luTest;
                    // The land-use column is read by name from whichever attribute combo applies:
                    // the assigned-land-uses attribute when the allocator assigns land uses,
                    // otherwise the layer's land-use attribute.
                    if (rdAllocatorAssignsLandUses.Checked)
                    {
                        luTest = includedLandUses.Rows[i][cmbAssignedLandUsesAttribute.Text];
                    }
                    else
                    {
                        luTest = includedLandUses.Rows[i][cmbLandUseAttribute.Text];
                    }
                    string landUse = Convert.ToString(luTest);
                    if (landUse.Length > 0)
                    {
                        int rowNum = this.dgCapacityAttributes.Rows.Add();
                        this.dgCapacityAttributes.Rows[rowNum].Cells["CapTableLandUsesColumn"].Value = landUse;
                        DataGridViewComboBoxCell capAtt = this.dgCapacityAttributes.Rows[rowNum].Cells["CapTableCapacityAttributeColumn"] as DataGridViewComboBoxCell;
                        List<string> dataSource = new List<string>();
                        // Each row's combo cell gets its own freshly built list, with the
                        // placeholder first, so dataSource[0] is always "Not Selected".
                        dataSource = GetNumericAttributes();
                        dataSource.Sort();
                        dataSource.Insert(0, "Not Selected");
                        capAtt.DataSource = dataSource;

                        if (allocationExists && !existingAllocationModified)
                        {
                            //as these attributes can be user defined, need to check for Alias names as well
                            if (_allocator5Settings.CapacityAttributes.ContainsKey(landUse))
                            {
                                capAtt.Value = GetAliasName(_allocator5Settings.CapacityAttributes[landUse]);
                                this.capacityAttributesByLandUse.Add(landUse, GetAliasName(_allocator5Settings.CapacityAttributes[landUse]));
                            }
                            else
                            {
                                capAtt.Value = dataSource[0];
                            }
                        }
                        else
                        {
                            capAtt.Value = dataSource[0];
                        }
                    }
                }

                // Sorting by land-use name keeps the grid's order the same however
                // includedLandUses is ordered.
                DataGridViewColumn column = this.dgCapacityAttributes.Columns["CapTableLandUsesColumn"];
                ListSortDirection direction = System.ComponentModel.ListSortDirection.Ascending;
                this.dgCapacityAttributes.Sort(column, direction);
                this.dgCapacityAttributes.ClearSelection();
            }
        }

        /// <summary>
        /// Builds dgDesirabilityAttributes in the same way as the capacity grid. Saved attributes
        /// are restored, and recorded in desirabilityAttributesByLandUse, only for an existing,
        /// unmodified allocation.
        /// </summary>
        private void PopulateDesirabilityDataGrid()
        {
            if (this.includedLandUses != null)
            {
                for (int i = 0; i < includedLandUses.Rows.Count; i++)
                {
                    object luVal;
                    if (rdAllocatorAssignsLandUses.Checked)
                    {
                        luVal = includedLandUses.Rows[i][cmbAssignedLandUsesAttribute.Text];
                    }
                    else
                    {
                        luVal = includedLandUses.Rows[i][cmbLandUseAttribute.Text];
                    }
                    string landUse = Convert.ToString(luVal);
                    if (landUse.Length > 0)
                    {
                        int rowNum = dgDesirabilityAttributes.Rows.Add();
                        dgDesirabilityAttributes.Rows[rowNum].Cells["DesTableLandUsesColumn"].Value = landUse;
                        DataGridViewComboBoxCell desAtt = dgDesirabilityAttributes.Rows[rowNum].Cells["DesTableDesAttributeColumn"] as DataGridViewComboBoxCell;
                        List<string> dataSource = new List<string>();
                        dataSource = GetNumericAttributes();
                        dataSource.Sort();
                        dataSource.Insert(0, "Not Selected");
                        desAtt.DataSource = dataSource;

                        if (allocationExists && !existingAllocationModified)
                        {
                            if (_allocator5Settings.DesirabilityAttributes.ContainsKey(landUse))
                            {
                                desAtt.Value = GetAliasName(_allocator5Settings.DesirabilityAttributes[landUse]);
                                this.desirabilityAttributesByLandUse.Add(landUse, GetAliasName(_allocator5Settings.DesirabilityAttributes[landUse]));
                            }
                            else
                            {
                                desAtt.Value = dataSource[0];
                            }
                        }
                        else
                        {
                            desAtt.Value = dataSource[0];
                        }
                    }
                }

                DataGridViewColumn column = dgDesirabilityAttributes.Columns["DesTableLandUsesColumn"];
                ListSortDirection direction = System.ComponentModel.ListSortDirection.Ascending;
                dgDesirabilityAttributes.Sort(column, direction);
                dgDesirabilityAttributes.ClearSelection();
            }
        }

        /// <summary>
        /// Fills dgGrowthLuSubregions with one row per non-empty included land use. Every row's
        /// combo cell is bound to the same caller-supplied list, and its first entry is used as the
        /// default. PopulateAttributes passes a list that starts with "Not Selected", and it clears
        /// the rows before calling.
        /// </summary>
        private void PopulateGrowthLuSubsDataGrid(List<string> dataSource)
        {
            if (this.includedLandUses != null)
            {
                for (int i = 0; i < includedLandUses.Rows.Count; i++)
                {
                    object luVal;
                    if (rdAllocatorAssignsLandUses.Checked)
                    {
                        luVal = includedLandUses.Rows[i][cmbAssignedLandUsesAttribute.Text];
                    }
                    else
                    {
                        luVal = includedLandUses.Rows[i][cmbLandUseAttribute.Text];
                    }
                    string landUse = Convert.ToString(luVal);
                    if (landUse.Length > 0)
                    {
                        int rowNum = dgGrowthLuSubregions.Rows.Add();
                        dgGrowthLuSubregions.Rows[rowNum].Cells["GrowthTableLandUsesColumn"].Value = landUse;
                        DataGridViewComboBoxCell desGrowth = dgGrowthLuSubregions.Rows[rowNum].Cells["GrowthTableGrowthAmountColumn"] as DataGridViewComboBoxCell;
                        desGrowth.DataSource = dataSource;

                        // Saved growth attributes are restored only when the chosen growth table
                        // is the one saved in the settings. This check does not look at
                        // existingAllocationModified.
                        if (allocationExists && cmbGrowthTableLuSubs.Text == _allocator5Settings.GrowthTable)
                        {
                            if (_allocator5Settings.GrowthAttributesByLandUse.ContainsKey(landUse))
                            {
                                // The saved value is used as it is, without GetAliasName, and is
                                // also recorded in growthAttributesByLandUse.
                                desGrowth.Value = _allocator5Settings.GrowthAttributesByLandUse[landUse];
                                growthAttributesByLandUse.Add(landUse, _allocator5Settings.GrowthAttributesByLandUse[landUse]);
                            }
                            else
                            {
                                desGrowth.Value = dataSource[0];
                            }
                        }
                        else
                        {
                            desGrowth.Value = dataSource[0];
                        }
                    }
                }

                DataGridViewColumn column = dgGrowthLuSubregions.Columns["GrowthTableLandUsesColumn"];
                ListSortDirection direction = System.ComponentModel.ListSortDirection.Ascending;
                dgGrowthLuSubregions.Sort(column, direction);
                dgGrowthLuSubregions.ClearSelection();
            }
        }

        /// <summary>
        /// Rebuilds dgGrowthLandUses with a growth-amount cell and a target-type cell for each
        /// non-empty included land use, restoring saved values when possible. It then calls
        /// rdDifferentAmounts_CheckedChanged so the cells are enabled or disabled for the current
        /// option. Errors are shown to the user rather than thrown.
        /// </summary>
        private void PopulateGrowthLandUsesDataGrid()
        {
            try
            {
                if (this.includedLandUses != null)
                {
                    dgGrowthLandUses.Rows.Clear();

                    for (int i = 0; i < includedLandUses.Rows.Count; i++)
                    {
                        string landUse = string.Empty;
                        if (rdAllocatorAssignsLandUses.Checked)
                        {
                            landUse = Convert.ToString(includedLandUses.Rows[i][cmbAssignedLandUsesAttribute.Text]);
                        }
                        else
                        {
                            landUse = Convert.ToString(includedLandUses.Rows[i][cmbLandUseAttribute.Text]);
                        }

                        if (landUse.Length > 0)
                        {
                            int rowNum = dgGrowthLandUses.Rows.Add();
                            dgGrowthLandUses.Rows[rowNum].Cells["LandUsesColumn"].Value = landUse;
                            DataGridViewComboBoxCell desGrowth = dgGrowthLandUses.Rows[rowNum].Cells["GrowthAmountColumn"] as DataGridViewComboBoxCell;
                            DataGridViewComboBoxCell targetType = dgGrowthLandUses.Rows[rowNum].Cells["TargetTypeColumn"] as DataGridViewComboBoxCell;

                            string toolTipTextTargetType = "You must choose the 'Aggregate commercial and residential amounts' option for this cell to become active.";
                            string toolTipTextGrowAmount = "You must choose the 'Different amounts for each land use' option for this cell to become active.";

                            // The tooltips tell the user which option makes each cell editable.
                            targetType.ToolTipText = toolTipTextTargetType;
                            desGrowth.ToolTipText = toolTipTextGrowAmount;

                            //if saved settings exist for the growth & target type columns, show the user's setting,
                            //else default to first items in the combo boxes
                            if (allocationExists && !existingAllocationModified)
                            {
                                // In aggregate mode each row gets a saved target type, or the
                                // first one. The growth cell offers only the three fixed prompts
                                // and shows the first.
                                if (_allocator5Settings.AggregateLUs)
                                {
                                    targetType.DataSource = staticTargetTypeComboboxValues;
                                    if (_allocator5Settings.TargetTypesByLandUse.ContainsKey(landUse))
                                    {
                                        targetType.Value = _allocator5Settings.TargetTypesByLandUse[landUse];
                                        targetTypesByLandUse.Add(landUse, _allocator5Settings.TargetTypesByLandUse[landUse]);
                                        growthAmountsByLandUse.Add(landUse, _allocator5Settings.GrowthAmountsByLandUse[landUse]);
                                    }
                                    else
                                    {
                                        targetType.Value = staticTargetTypeComboboxValues[0];
                                    }

                                    // The aggregate amounts table is rebuilt from the settings for
                                    // every aggregate row, so after the loop it holds the saved
                                    // values once.
                                    aggregateGrowthAmounts = MakeHashtable(_allocator5Settings.AggregateGrowthAmounts);
                                    desGrowth.Items.Add("Type a number, or...");
                                    desGrowth.Items.Add("Assumption...");
                                    desGrowth.Items.Add("Indicator...");
                                    desGrowth.Value = desGrowth.Items[0];
                                }
                                else
                                {
                                    // A saved component reference takes priority over a saved
                                    // plain growth amount for the same land use.
                                    if (_allocator5Settings.GrowthComponentsByLandUse.ContainsKey(landUse))
                                    {
                                        //set the value that is used for solving to determine if the item has been changed by the user prior to solving
                                        string lookUpForComp = _allocator5Settings.GrowthComponentsByLandUse[landUse];
                                        // The component name is the text after the first colon
                                        // with the last two characters removed. Tracing the code,
                                        // "Kind:Rate12" gives "Rate12" and then "Rate".
                                        string comp = lookUpForComp.Substring(lookUpForComp.IndexOf(":") + 1);
                                        comp = comp.Substring(0, comp.Length - 2);
                                        ICVValue component = SetComponentGrowthValue(lookUpForComp, comp);

                                        // If cmbGrowthAmount does not already list the saved
                                        // component text, that text is added to the cell's items
                                        // as well, so the cell can show it as its value.
                                        if (!cmbGrowthAmount.Items.Contains(_allocator5Settings.GrowthComponentsByLandUse[landUse]))
                                        {
                                            desGrowth.Items.Add("Type a number, or...");
                                            desGrowth.Items.Add("Assumption...");
                                            desGrowth.Items.Add("Indicator...");
                                            desGrowth.Items.Add(Convert.ToString(_allocator5Settings.GrowthComponentsByLandUse[landUse]));
                                            desGrowth.Value = Convert.ToString(_allocator5Settings.GrowthComponentsByLandUse[landUse]);
                                        }
                                        else
                                        {
                                            desGrowth.Items.Add("Type a number, or...");
                                            desGrowth.Items.Add("Assumption...");
                                            desGrowth.Items.Add("Indicator...");
                                            desGrowth.Value = _allocator5Settings.GrowthComponentsByLandUse[landUse];
                                        }

                                        if (!growthAmountsByLandUse.ContainsKey(landUse))
                                        {
                                            // The stored amount is the component's current value
                                            // as text, which may already be rounded, or null
                                            // when it is not a number.
                                            growthAmountsByLandUse.Add(landUse, component?.AsString());
                                        }

                                        // Both dictionaries persist across calls and are only
                                        // added to, so the ContainsKey checks stop a repeat
                                        // rebuild from adding the same land use twice.
                                        if (!growthCVComponentsByLandUse.ContainsKey(landUse))
                                        {
                                            growthCVComponentsByLandUse.Add(landUse, _allocator5Settings.GrowthComponentsByLandUse[landUse]);
                                        }

                                        targetType.DataSource = staticTargetTypeComboboxValues;
                                        targetType.Value = staticTargetTypeComboboxValues[0];
                                    }
                                    else if (_allocator5Settings.GrowthAmountsByLandUse.ContainsKey(landUse))
                                    {
                                        // A saved plain amount that cmbGrowthAmount does not list
                                        // is added to the cell's items before it is shown.
                                        if (!cmbGrowthAmount.Items.Contains(_allocator5Settings.GrowthAmountsByLandUse[landUse]))
                                        {
                                            desGrowth.Items.Add("Type a number, or...");
                                            desGrowth.Items.Add("Assumption...");
                                            desGrowth.Items.Add("Indicator...");
                                            desGrowth.Items.Add(_allocator5Settings.GrowthAmountsByLandUse[landUse]);
                                            desGrowth.Value = _allocator5Settings.GrowthAmountsByLandUse[landUse];
                                        }
                                        else
                                        {
                                            desGrowth.Items.Add("Type a number, or...");
                                            desGrowth.Items.Add("Assumption...");
                                            desGrowth.Items.Add("Indicator...");
                                            desGrowth.Value = _allocator5Settings.GrowthAmountsByLandUse[landUse];
                                        }

                                        if (!growthAmountsByLandUse.ContainsKey(landUse))
                                        {
                                            growthAmountsByLandUse.Add(landUse, _allocator5Settings.GrowthAmountsByLandUse[landUse]);
                                        }
                                        
                                        targetType.DataSource = staticTargetTypeComboboxValues;
                                        targetType.Value = staticTargetTypeComboboxValues[0];
                                    }
                                    else
                                    {
                                        // A land use with no saved component or amount falls back
                                        // to the first prompt and the first target type.
                                        desGrowth.Items.Add("Type a number, or...");
                                        desGrowth.Items.Add("Assumption...");
                                        desGrowth.Items.Add("Indicator...");
                                        desGrowth.Value = desGrowth.Items[0];
                                        targetType.DataSource = staticTargetTypeComboboxValues;
                                        targetType.Value = staticTargetTypeComboboxValues[0];
                                    }
                                }
                            }
                            else
                            {
                                desGrowth.Items.Add("Type a number, or...");
                                desGrowth.Items.Add("Assumption...");
                                desGrowth.Items.Add("Indicator...");
                                desGrowth.Value = desGrowth.Items[0];
                                targetType.DataSource = staticTargetTypeComboboxValues;
                                targetType.Value = staticTargetTypeComboboxValues[0];
                            }
                        }
                    }

                    DataGridViewColumn column = dgGrowthLandUses.Columns["LandUsesColumn"];
                    ListSortDirection direction = System.ComponentModel.ListSortDirection.Ascending;
                    dgGrowthLandUses.Sort(column, direction);
                    dgGrowthLandUses.ClearSelection();
                }

                // Passing nulls runs the option handler directly, so cell enabling matches the
                // current radio button even when the grid was not rebuilt.
                rdDifferentAmounts_CheckedChanged(null, null);
            }
            catch (Exception ex)
            {
                CVError.ShowError(this, "Error populating growth land use data grid: " + ex.Message, ex.StackTrace);
            }
        }

        /// <summary>
        /// Resolves a saved assumption or indicator by name for the active scenario and returns its
        /// value. A decimal value is rounded to an integer, with a message to the user. A
        /// non-numeric value, or a component that is not found, returns null after a message.
        /// </summary>
        private ICVValue SetComponentGrowthValue(string compFullName, string compName)
        {
            // number only receives the TryParse result. Its starting value is never read.
            ICVValue comp = null;
            int number = -1;
            // The kind is decided by whether the full name contains "Assumption" or otherwise
            // "Indicator". A name with neither leaves comp null, which leads to the non-numeric
            // message below.
            if (compFullName.IndexOf("Assumption") > -1)
            {
                if (this._analysis.Assumptions.Contains(this._analysis.Assumptions[compName]))
                {
                    // The value is taken for the scenario named by the analysis's active map name.
                    comp = this._analysis.Assumptions[compName].GetValue(this._analysis.Scenarios[this._analysis.ActiveMapName]);
                }
            }
            else if (compFullName.IndexOf("Indicator") > -1)
            {
                if (this._analysis.Indicators.Contains(this._analysis.Indicators[compName]))
                {
                    comp = this._analysis.Indicators[compName].GetValue(this._analysis.Scenarios[this._analysis.ActiveMapName]);
                }
            }

            // A null comp fails this test too, so a missing component gets the non-numeric message
            // and returns null.
            if (comp?.ValueType == ecv_ValueType.Number)
            {
                // A value that parses as an integer is kept as it is. Anything else is rounded
                // half away from zero, so 2.5 becomes 3 and -2.5 becomes -3.
                if (!int.TryParse(comp.AsString(), out number))
                {
                    try
                    {
                        double compNum = comp.AsNumber();
                        comp.SetValue(Math.Round(compNum, 0, MidpointRounding.AwayFromZero));
                        string ct = "You have selected a component with a decimal value.  Integer values are " +
                        "required for growth amounts.  The component value that you selected will be rounded.";

                        RenmeLix.BasicUI.MessageBox.Show(this, ct, "Component Value", MessageBoxButtons.OKCancel, MessageBoxIcon.Information);
                    }
                    catch (Exception e)
                    {
                        // If reading or rounding the value throws, the error is shown and the
                        // unrounded comp is still recorded and returned below.
                        CVError.ShowError(this, "The component value that you have selected cannot be " + 
                            "used for a growth amount.  Please correct the value and continue. " + e.Message, e.StackTrace);
                    }
                }

                // The value recorded under the full name is the text after any rounding, and only
                // the first value seen for each name is kept.
                if (comp != null && !growthCVComponentValues.ContainsKey(compFullName))
                {
                    growthCVComponentValues.Add(compFullName, comp.AsString());
                }

                return comp;
            }
            else
            {
                
                string nonNumericComponentMessage = "Integer values are required for growth amounts.  The component value that you have selected is non-numeric.";

                RenmeLix.BasicUI.MessageBox.Show(this, nonNumericComponentMessage, "Numeric Component Value Required", MessageBoxButtons.OKCancel, MessageBoxIcon.Information);
                
                return null;
            }
        }

        /// <summary>
        /// Copies a string dictionary into a Hashtable. A null dictionary gives an empty table
        /// rather than null.
        /// </summary>
        private Hashtable MakeHashtable(Dictionary<string, string> dict)
        {
            Hashtable ht = new Hashtable();

            if (dict != null)
            {
                foreach (KeyValuePair<string, string> k in dict)
                {
                    ht.Add(k.Key, k.Value);
                }
            }

            return ht;
        }

        #endregion
    }
}
