/*
 * Checks the tables and layers chosen in the wizard against each other and builds a text report of
 * any mismatches. It also records land-use page choices into the settings object and exposes the
 * analysis, scenario, forms manager and ArcMap document the wizard works with. The string
 * validators take the report built so far, append to it and return it, so calls can be chained.
 * They read values through GetUniqueValues and look up tables in the shared allocationTables map.
 * ValidateAllocationLayerAttributes refills that map in land-use-specific mode, while the other
 * two validators read from it without filling it. The Document setter keeps _mxDoc and the cached
 * _map in step.
 */
using System;
using System.Collections.Generic;
using System.Windows.Forms;
using System.Data;
using RenmeLix.ProgressMonitor;
using RenmeLix.Analysis;
using RenmeLix.BasicUI;
using ESRI.ArcGIS.Carto;
using ESRI.ArcGIS.Geodatabase;
using ESRI.ArcGIS.Framework;
using ESRI.ArcGIS.ArcMapUI;
using ActiproSoftware.Wizard;
using MessageBoxButtons = System.Windows.Forms.MessageBoxButtons;
using MessageBoxIcon = System.Windows.Forms.MessageBoxIcon;

namespace RenmeLix.Allocator5
{
    //Wizard used to provide information needed to perform Suitability Analysis allocation.
    public partial class Allocator5Wizard : Form
    {
        #region Private Methods

        /// <summary>
        /// Every value in every column of the capacity and desirability tables' unique values must
        /// be an attribute of the allocation layer. In land-use-specific mode, field names are
        /// first gathered from the allocation layer, and values are then checked in both directions
        /// between that list and the land-use table. The problems counter spans the whole call, so
        /// the "Missing Attributes in Allocation Layer" header is written only before the first
        /// problem found.
        /// </summary>
        private string ValidateAllocationLayerAttributes(string tableProblems)
        {
            int problems = 0;
            // GetUniqueValues can return null, which is why each result is tested before its rows
            // are walked.
            DataTable capTable = GetUniqueValues("CapAttribute_Alctr", "standalone table", cmbCapacityTable.Text, false);
            DataTable desTable = GetUniqueValues("DesAttribute_Alctr", "standalone table", cmbDesirabilityTable.Text, false);
      
            if (capTable !=null)
              foreach (DataRow row in capTable.Rows)
                foreach (object item in row.ItemArray)
                    if (!allocationAttributes.Contains(item.ToString()))
                    {
                        if (problems == 0)
                            tableProblems += "Missing Attributes in Allocation Layer\r\n";

                        tableProblems += "     Table: " + cmbAllocationLayers.Text + ".  Missing Field: " + item.ToString() + " - specified in Capacity Table.\r\n";
                        problems++;
                    }
            if (desTable !=null)
              foreach (DataRow row in desTable.Rows)
                foreach (object item in row.ItemArray)
                    if (!allocationAttributes.Contains(item.ToString()))
                    {
                        if (problems == 0)
                            tableProblems += "Missing Attributes in Allocation Layer\r\n";

                        tableProblems += "     Table: " + cmbAllocationLayers.Text + ".  Missing Field: " + item.ToString() + " - specified in Desirability Table.\r\n";
                        problems++;
                    }            
            // LU-specific     
            if (rdLuSpecific.Checked)
            {
                // Here the same capacity and desirability tables are read again, this time for
                // their LandUse_Alctr values rather than their attribute values.
                DataTable luCapTable = GetUniqueValues("LandUse_Alctr", "standalone table", cmbCapacityTable.Text, false);
                DataTable luDesTable = GetUniqueValues("LandUse_Alctr", "standalone table", cmbDesirabilityTable.Text, false);
                DataTable lugrowthTable = null;
                List<string> allocAttrsByLayer = new List<string>();
                List<string> allocAttrsByMetadata = new List<string>();
                ICursor cursor = null;

                // popuate allocationTables
                allocationTables = GetAllocationTables();

                ITable luTable = allocationTables[cmbLandUseTable.Text] as ITable;
                // A null filter returns every row, and a recycling cursor reuses one row object.
                // This is fine because each row's value is read before NextRow is called again.
                cursor = luTable.Search(null, true);
                IRow row = null;

                // FindField returns -1 when LUAttr_Alctr is absent. In that case the whole block
                // below is skipped and no land-use problems are reported.
                int FCnameField = luTable.FindField("LUAttr_Alctr");

                DataTable luNames = GetUniqueValues("LandUse_Alctr", "land use table", cmbLandUseTable.Text, false);
                // The growth table joins the check only when subregions are not in use. With
                // subregions, growth tables are checked by ValidateSubregionGrowthTable and
                // ValidateLandUseCount instead.
                if (rdLuSpecific.Checked && !rdUseSubregions.Checked)
                    lugrowthTable = GetUniqueValues("LandUse_Alctr", "standalone table", cmbGrowthTable.Text, false);
                if (FCnameField > -1)
                {
                    // The layer values are gathered from every row of the land-use table first,
                    // and the checks below then run once against the full list.
                    while ((row = cursor.NextRow()) != null)
                    {
                        // Each land-use row names a field in the allocation layer, and that
                        // field's unique values are added to the list of land uses the layer
                        // actually holds.
                        DataTable uniqueValues = GetUniqueValues(row.get_Value(FCnameField) as string, "feature layer", cmbAllocationLayers.Text, false);
                        if (uniqueValues != null)
                            foreach (DataRow aRow in uniqueValues.Rows)
                                foreach (object item in aRow.ItemArray)
                                {
                                    // Duplicates are kept. Contains checks are unaffected, but the
                                    // reverse check below reports a value once for each time it
                                    // was added.
                                    allocAttrsByLayer.Add(item.ToString());
                                }
                    }

                        if (luCapTable != null)
                            foreach (DataRow aRow in luCapTable.Rows)
                                foreach (object item in aRow.ItemArray)
                                {
                                    if (!allocAttrsByLayer.Contains(item.ToString()))
                                    {
                                        if (problems == 0)
                                            tableProblems += "Missing Attributes in Allocation Layer\r\n";

                                        tableProblems += "     Table: " + cmbAllocationLayers.Text + ".  Missing Field: " + item.ToString() + " - specified in Capacity Table.\r\n";
                                        problems++;
                                    }
                                }

                        if (luDesTable != null)
                            foreach (DataRow aRow in luDesTable.Rows)
                                foreach (object item in aRow.ItemArray)
                                {
                                    if (!allocAttrsByLayer.Contains(item.ToString()))
                                    {
                                        if (problems == 0)
                                            tableProblems += "Missing Attributes in Allocation Layer\r\n";

                                        tableProblems += "     Table: " + cmbAllocationLayers.Text + ".  Missing Field: " + item.ToString() + " - specified in Desirability Table.\r\n";
                                        problems++;
                                    }
                                }

                        if (lugrowthTable != null)
                            foreach (DataRow aRow in lugrowthTable.Rows)
                                foreach (object item in aRow.ItemArray)
                                {
                                    if (!allocAttrsByLayer.Contains(item.ToString()))
                                    {
                                        if (problems == 0)
                                            tableProblems += "Missing Attributes in Allocation Layer\r\n";

                                        tableProblems += "     Table: " + cmbAllocationLayers.Text + ".  Missing Field: " + item.ToString() + " - specified in Growth Table.\r\n";
                                        problems++;
                                    }
                                }

                        if (luNames != null)
                            foreach (DataRow aRow in luNames.Rows)
                                foreach (object item in aRow.ItemArray)
                                {
                                    if (!allocAttrsByLayer.Contains(item.ToString()))
                                    {
                                        if (problems == 0)
                                            tableProblems += "Missing Attributes in Allocation Layer\r\n";

                                        tableProblems += "     Table: " + cmbAllocationLayers.Text + ".  Missing Field: " + item.ToString() + " - specified in Land Use table.\r\n";
                                        problems++;
                                    }
                                }
                        // The land-use table's names are collected again as the reference list for
                        // the reverse direction, where layer values must appear in the land-use
                        // table.
                        if (luNames != null)
                        foreach (DataRow aRow in luNames.Rows)
                            foreach (object item in aRow.ItemArray)
                            {
                                allocAttrsByMetadata.Add(item.ToString());
                            }

                        foreach (string attribute in allocAttrsByLayer)
                        {
                            if (!allocAttrsByMetadata.Contains(attribute))
                            {
                                // This header is written only if nothing earlier in the call was
                                // counted as a problem. When allocation-layer problems came first,
                                // these lines follow under that earlier header.
                                if (problems == 0)
                                    tableProblems += "Missing Attributes in Land Use Table\r\n";

                                tableProblems += "     Table: " + cmbLandUseTable.Text + ".  Missing Field: " + attribute + " - specified in Allocation Layer.\r\n";
                                problems++;
                            }
                        }
                }
            }
            return tableProblems;           // don't ask why this is a method that takes and returns a string
        }

        /*
         * For LU-specific subregion growth, we need to check subregions from the allocation layer against a selected
         * attribute and table.
         */
        private void ValidateSubregionGrowthTable(WizardPageCancelEventArgs e)
        {
            // The two radio modes read their growth table and subregion attribute from different
            // combo boxes. Only the pair chosen here is checked.
            string growthTable = string.Empty;
            string growthTableAttribute = string.Empty;

            if (rdLuSpecific.Checked)
            {
                growthTable = cmbGrowthTableLuSubs.Text;
                growthTableAttribute = cmbSubregionAttributeLuSubs.Text;
            }
            else
            {
                growthTable = cmbSubregionGrowthTable.Text;
                growthTableAttribute = cmbGrowthTableSubregionAttribute.Text;
            }
            
            // get unique values from allocation layer subregion column
            DataTable allocationValues = GetUniqueValues(cmbSubregionAttribute.Text, "feature layer", string.Empty, true);
            // get all unique values from selected subregion column in selected growth table
            DataTable subregionValues = GetUniqueValues(growthTableAttribute, "standalone table", growthTable, true);
            // The growth table's subregion values are flattened into one list so that each
            // allocation-layer value can be looked up with Contains.
            List<string> subregions = new List<string>();
            string unmatchedRow;
            string msg = string.Empty;

            if (subregionValues != null)
            foreach (DataRow row in subregionValues.Rows)
                foreach (object obj in row.ItemArray)
                    subregions.Add(obj.ToString());

            // for each allocation layer subregion value check that it's in the growth table column; if not, add it to the message for the user
            foreach (DataRow row in allocationValues.Rows)
                foreach (object obj in row.ItemArray)
                {
                    // Matching uses the ToString text of both sides, so a value must be written
                    // the same way in the layer and in the table. For example, "A1" does not match
                    // "a1".
                    unmatchedRow = obj.ToString();
                    if (!subregions.Contains(unmatchedRow))
                        msg += "    - " + unmatchedRow + Environment.NewLine;
                }

            // A non-empty msg means at least one allocation subregion has no growth row. The
            // dialog's result is not read, and the page change is cancelled either way.
            if (msg.Length > 0)
            {
                // The header is put in front only after the list is built, so an empty msg can
                // still signal that everything matched.
                msg = msg.Insert(0, "The following subregion values are in the allocation layer but not in the attribute " + growthTableAttribute + ":"
                    + Environment.NewLine + Environment.NewLine);
                // display a message
                RenmeLix.BasicUI.MessageBox.Show(this,
                    msg,
                    "Subregion Growth Table",
                    MessageBoxButtons.OKCancel,
                    MessageBoxIcon.Asterisk,
                    MessageBoxDefaultButton.Button1,
                    null,
                    400,
                    true);
                e.Cancel = true;
            }
        }

        /// <summary>
        /// The report gains either a warning about the land-use count or a list of land uses that
        /// have no matching column in the shared growth table. It never gains both in one call.
        /// </summary>
        private string ValidateLandUseCount(string tableProblems)
        {
            //For Land Use Specific
            //We need to check if there are more than 10 unqiue Land Use values, if so
            //we'll show a warning and just use the first 10 in the subsequest validations.
            DataTable luInTable = GetUniqueValues("LandUse_Alctr", "land use table", cmbLandUseTable.Text, false);
            // With 12 unique land uses, for example, the warning is added and the method returns
            // at once, so the growth-table field check below does not run.
            if ((luInTable != null) && (luInTable.Rows.Count > 10))
            {
                tableProblems += "Unique Land Use Values\r\n";
                tableProblems += "     Table: " + cmbLandUseTable.Text + ".  There are more than ten unique Land Use values.  The first ten will be used.\r\n";
                return tableProblems;
            }

            //For use subregions sharing a Growth table, the Land Use names must match the Growth table fields.
            if (rdLuSpecific.Checked && rdUseSubregions.Checked && !chkAggregateLUsTables.Checked)
            {
                // This reads the shared table map by the growth table's name, so the map must
                // already hold that entry.
                ITable growthTable = allocationTables[cmbGrowthTable.Text] as ITable;
                 // field alias and name are same=> need to check alias
                IFields fields = growthTable.Fields;
                List<string> colnames = new List<string>();
                List<string> landUses = new List<string>();

                // OBJECTID and Subregion_Alctr are skipped by Name, but the remaining columns are
                // stored by AliasName. Land-use names are then matched against those aliases.
                for (int i = 0; i < fields.FieldCount; i++)
                    if( (fields.get_Field(i)).Name != "OBJECTID" && (fields.get_Field(i)).Name != "Subregion_Alctr")
                        colnames.Add(fields.get_Field(i).AliasName);
                
                if (luInTable != null)
                foreach (DataRow row in luInTable.Rows)
                    foreach (Object item in row.ItemArray)
                        landUses.Add(item.ToString());

                foreach(string lu in landUses)
                    if (!colnames.Contains(lu))
                    {
                        // The header test searches the whole accumulated report, including text
                        // added by earlier validators, so this header appears at most once.
                        if (tableProblems.IndexOf("Missing Land Use Fields in Growth Table\r\n") == -1)
                            tableProblems += "Missing Land Use Fields in Growth Table\r\n";

                        tableProblems += "     Table: " + cmbGrowthTable.Text + ".  There are fields present in your Land Use table that are missing from your Growth table: " + lu + "\r\n";
                    }
            }

            return tableProblems;
        }

        /*
         * For Land Use Specific with a global growth table, check there's no missing TargetTypes between the growth
         * and aggregation/land use table
         */
        private string ValidateTargetTypeAttributes(string tableProblems)
        {
            // The cursor and field index are prepared before the branch, but they are used only in
            // the branch for a global growth table without subregions.
            ITable growthTable = allocationTables[cmbGrowthTable.Text] as ITable;
            List<string> aggregations = new List<string>();
            IRow row;
            int idxTarget = growthTable.FindField("TargetType_Alctr");
            ICursor cursor = growthTable.Search(null, true);

            // The aggregation table's TargetType_Alctr values form the list of target types that
            // the growth table is checked against.
            DataTable targetTypes = GetUniqueValues("TargetType_Alctr", "standalone table", cmbAggregationTable.Text, false);
            if (targetTypes != null)
            foreach (DataRow aRow in targetTypes.Rows)
                foreach (Object field in aRow.ItemArray)
                    aggregations.Add(field.ToString());

            // user has option to use aggregation table instead of land use table
            // verify all fields in selected candidate growth table (aggregation/land use) for specific land uses are included growth table -
            // otherwise no matter what's matched in the cursor, all global growth values are the same

            if (useSubregions)
            {
                // With subregions, each target type is expected to be a column of the growth
                // table, matched here by field Name rather than by alias.
                IFields fields = allocationTables[cmbGrowthTable.Text].Table.Fields;
                List<string> colnames = new List<string>();

                for (int i = 0; i < fields.FieldCount; i++)
                    if (fields.get_Field(i).Name != "Subregion_Alctr" && fields.get_Field(i).Name != "OBJECTID")
                        colnames.Add(fields.get_Field(i).Name);

                foreach (string agg in aggregations)
                    if (!colnames.Contains(agg))
                    {
                        if (tableProblems.IndexOf("Missing Target Type Fields in Growth Table\r\n") == -1)
                            tableProblems += "Missing Target Type Fields in Growth Table\r\n";

                        tableProblems += "     Table: " + cmbAggregationTable.Text + ".  There are fields present in your Aggregation table that are missing from your Growth table: " + agg + "\r\n";
                    }
            }
            else
            {
                // Without subregions, each growth row's TargetType_Alctr value must be in the
                // aggregation list. Each unmatched row is reported, so repeated values produce
                // repeated lines. When idxTarget is -1, the rows are read but nothing is reported.
                while ((row = cursor.NextRow()) != null)
                {
                    // A value that is not a string becomes null through the cast and so counts as
                    // unmatched, unless the list holds null.
                    if (idxTarget > -1 && !aggregations.Contains(row.get_Value(idxTarget) as string))
                    {
                        if (tableProblems.IndexOf("Missing Target Type Fields in Growth Table\r\n") == -1)
                            tableProblems += "Missing Target Type Fields in Growth Table\r\n";

                        tableProblems += "     Table: " + cmbAggregationTable.Text + ".  There are fields present in your Aggregation table that are missing from your Growth table: " + row.get_Value(idxTarget) + "\r\n";
                    }
                }
            }

            return tableProblems;
        }

        /// <summary>
        /// Only the land-use page is stored. The list is cleared first, so revisiting the page
        /// replaces the earlier choices instead of adding to them.
        /// </summary>
        private void StorePageSettings(WizardPage wizardPage)
        {
            if (wizardPage == this.wzdLandUsePage)
            {
                _allocator5Settings.IncludedLandUses.Clear();
                for (int i = 0; i < includedLandUses.Rows.Count; i++)
                {
                    object value;
                    // The column that holds the land-use name depends on the radio choice: the
                    // assigned-land-use attribute when the allocator assigns land uses, and
                    // otherwise the land-use attribute.
                    if (rdAllocatorAssignsLandUses.Checked)
                        value = includedLandUses.Rows[i][cmbAssignedLandUsesAttribute.Text];
                    else
                        value = includedLandUses.Rows[i][cmbLandUseAttribute.Text];

                    // Convert.ToString turns each cell, whatever its type, into the string form
                    // stored in the settings.
                    _allocator5Settings.IncludedLandUses.Add(Convert.ToString(value));
                }

                _allocator5Settings.LandUseShortCodes = landUseShortCodes;
            }
        }

        /// <summary>
        /// This only drops the wizard's references to the document and its map. The Document setter
        /// calls it before it stores a new document.
        /// </summary>
        private void ClearDocument()
        {
            if (_mxDoc != null)
                _mxDoc = null;

            if (_map != null)
            {
                _map = null;
            }
        }

        #endregion

        #region Public Methods

        /// <summary>
        /// Standard form disposal: designer components are disposed only on an explicit Dispose,
        /// and the base class always runs.
        /// </summary>
        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        #endregion

        #region Public Properties

        /// <summary>
        /// The analysis, scenario name and forms manager are plain pass-throughs to their backing
        /// fields.
        /// </summary>
        public ICVAnalysis Analysis { get { return _analysis; } set { _analysis = value; } }
        public string ScenarioName { get { return _scenarioName; } set { _scenarioName = value; } }
        public ICVFormsManager FormsManager { get { return _FormsMgr; } set { _FormsMgr = value; } }
        /// <summary>
        /// Setting the document also caches its FocusMap in _map. Setting null leaves both fields
        /// null. A later change of focus map in the document is not picked up until Document is set
        /// again.
        /// </summary>
        public IMxDocument Document
        {
            get { return _mxDoc; }
            set
            {
                ClearDocument();
                _mxDoc = value;
                if (_mxDoc != null)
                    _map = _mxDoc.FocusMap;
            }
        }

        #endregion
    }
}
