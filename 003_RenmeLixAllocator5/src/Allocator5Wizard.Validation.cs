/*
 * Checks each page of a multi-page wizard form and gathers the layer and table data those checks
 * need. Each page check takes the wizard's page cancel arguments, shows a message box on bad input
 * and sets Cancel so the wizard stays on that page. ValidateLandUsePage rebuilds landUseShortCodes
 * and includedLandUses from the land use grid. The capacity, desirability, growth and cycles
 * checks later compare their own entries against includedLandUses, so the land use page must be
 * validated before them. ValidateTables refreshes allocationTables and then passes one message
 * string through ValidateFieldsAndTypes and the other table validators, each adding its findings.
 * GetUniqueValues reads one column through ArcObjects cursors and reduces it to distinct values
 * for the classification and subregion lookups.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Data;
using System.Windows.Forms;

using RenmeLix.Analysis;
using RenmeLix.BasicUI;
using RenmeLix.Utility;

using ESRI.ArcGIS.ArcMapUI;
using ESRI.ArcGIS.Carto;
using ESRI.ArcGIS.Framework;
using ESRI.ArcGIS.Geodatabase;
using ESRI.ArcGIS.Geometry;
using ESRI.ArcGIS.SystemUI;

using ESRI.ArcGIS.esriSystem;

using MessageBox = RenmeLix.BasicUI.MessageBox;
using MessageBoxButtons = System.Windows.Forms.MessageBoxButtons;
using MessageBoxIcon = System.Windows.Forms.MessageBoxIcon;

namespace RenmeLix.Allocator5
{
	/// <summary>
	/// Summary description for Allocator5Wizard.
	/// </summary>
	public partial class Allocator5Wizard : System.Windows.Forms.Form
	{
        /// <summary>
        /// Get the unique values for an input field's values in an input table or feature layer
        /// </summary>
        private DataTable GetUniqueValues(string inFieldName, string tableType, string tableName, bool modifySearchField)
        {
            // Collects every raw value, duplicates included; duplicates are removed only at the
            // return, when the distinct view is taken.
            DataTable inTable = new DataTable();
            // Both cursors are declared outside the try so the finally block can release whichever
            // COM cursor was opened, on normal returns and on exceptions alike.
            IFeatureCursor featureCursor = null;
            ICursor tableCursor = null;

            try
            {
                // The single output column is named inFieldName, and the distinct projection at
                // the end selects that same name. With an empty name the rows are still read, but
                // the method returns null further down.
                inTable.Columns.Add(inFieldName);

                // tableType is matched against fixed literal strings. Any other value reads
                // nothing, so the result is an empty distinct table, or null when the field name
                // is empty.
                if (tableType == "feature layer")
                {
                    // This branch always reads the allocation layer's feature class by
                    // allocationLayerName. tableName is not used here, and GetClassificationValues
                    // passes String.Empty for it.
                    IFeatureClass featureClass = allMapLayers[allocationLayerName].FeatureClass;
                    // A null filter returns every feature. With recycling on, the cursor reuses
                    // one feature object, so each value is stored in a new row before NextFeature
                    // is called again.
                    featureCursor = featureClass.Search(null, true);
                    IFeature feature = null;
                    string searchField = inFieldName;
                    // When requested, the lookup uses the name returned by GetFieldName instead of
                    // inFieldName. The output column keeps inFieldName either way.
                    if (modifySearchField)
                    {
                        searchField = GetFieldName(inFieldName);
                    }
                    // FindField returns -1 when the field is absent; then no rows are added and
                    // the caller gets an empty table rather than null.
                    int fieldIndex = featureClass.FindField(searchField);
                    if (fieldIndex > -1)
                    {
                        while ((feature = featureCursor.NextFeature()) != null)
                        {
                            inTable.Rows.Add(new object[] { feature.get_Value(fieldIndex) });
                        }
                    }
                }
                else if (tableType == "standalone table")
                {
                    // "Not Selected" is the combo placeholder. Returning here happens before any
                    // cursor is opened, so the finally block has nothing to release.
                    if (tableName == "Not Selected")
                    {
                        return null;
                    }
                    // The table is resolved by name through _analysis for the current map and cast
                    // to ITable; the as cast yields null when the layer is not a table.
                    ITable table = _analysis.Layers[tableName].GetArcLayer(_map.Name) as ITable;
                    tableCursor = table.Search(null, true);
                    IRow featureRow = null;
                    string searchField = inFieldName;
                    if (modifySearchField)
                    {
                        // The two-argument GetFieldName overload is used here so the lookup is
                        // made against the named table.
                        searchField = GetFieldName(inFieldName, tableName);
                    }
                    int fieldIndex = table.FindField(searchField);
                    if (fieldIndex > -1)
                    {
                        while ((featureRow = tableCursor.NextRow()) != null)
                        {
                            inTable.Rows.Add(new object[] { featureRow.get_Value(fieldIndex) });
                        }
                    }
                }
                else if (tableType == "land use table")
                {
                    // Land use tables use inFieldName as given, without GetFieldName, and keep
                    // only rows flagged for inclusion.
                    if (tableName == "Not Selected")
                    {
                        return null;
                    }
                    ITable ITable = _analysis.Layers[tableName].GetArcLayer(_map.Name) as ITable;
                    tableCursor = ITable.Search(null, true);
                    IRow featureRow = null;
                    int fieldIndex = ITable.FindField(inFieldName);
                    // Include_Alctr is looked up once; its index is reused for every row in the
                    // loop below.
                    int includeFieldIndex = ITable.FindField("Include_Alctr");
                    if (fieldIndex > -1)
                    {
                        while ((featureRow = tableCursor.NextRow()) != null)
                        {
                            // Only rows whose Include_Alctr value converts to 1 are kept. For
                            // example, rows flagged 1, 0 and 1 contribute the first and third
                            // values.
                            if (Convert.ToInt32(featureRow.get_Value(includeFieldIndex)) == 1)
                            {
                                inTable.Rows.Add(new object[] { featureRow.get_Value(fieldIndex) });
                            }  
                        }
                    }
                }
                // The empty-name check comes after the rows are read, so a blank field name yields
                // null even when rows were collected.
                if (inFieldName == String.Empty)
                {
                    return null;
                }
                // ToTable with distinct set to true keeps one row per value, in first-seen order.
                // For example, values A, B, A become A, B.
                return inTable.DefaultView.ToTable(true,new string[]{inFieldName});

            }
            catch (Exception ex)
            {
                // Any failure is shown to the user and turned into a null result, which callers
                // receive instead of an exception.
                CVError.ShowError(this, "Error getting unique table values: " + ex.Message, ex.StackTrace);

                return null;
            }
            finally
            {
                if (featureCursor != null)
                {
                    System.Runtime.InteropServices.Marshal.ReleaseComObject(featureCursor);
                }
                if (tableCursor != null)
                {
                    System.Runtime.InteropServices.Marshal.ReleaseComObject(tableCursor);
                }
            }

        }

        /// <summary>
        /// Get the feature layers in the map
        /// </summary>
        private ArrayList GetFeatureLayers()
        {
            try
            {
                // Returns the map's feature layers as the helper's ArrayList. On an exception it
                // shows the error and returns null, which callers must test.
                return ArcHelper.GetLayerArray(_map as IBasicMap, ArcID.IFeatureLayer);
            }
            catch (Exception ex)
            {
                CVError.ShowError(this,"Error obtaining Feature Layers: " + ex.Message, ex.StackTrace);
                return null;
            }
        }

        /// <summary>
        /// Get the land use field index
        /// </summary>
        private int GetLUFieldIndex()
        {
            // The field is looked up on the allocation layer's feature class; -1 means not found
            // or no option chosen.
            IFeatureClass featureClass = allMapLayers[allocationLayerName].FeatureClass;
            int fieldIndex = -1;

            // An existing allocation that has not been modified takes its land use field from the
            // saved settings. Otherwise the current choices on the land use page decide.
            if (allocationExists && !existingAllocationModified)
            {
                // With saved settings, the assigned-land-use attribute is used when the allocator
                // assigns land uses, and the layer's land use attribute when it does not.
                if (_allocator5Settings.AllocatorAssignsLUs)
                {
                    fieldIndex = featureClass.FindField(_allocator5Settings.AssignLUsAttribute);
                }
                else
                {
                    fieldIndex = featureClass.FindField(_allocator5Settings.AllocationLayerLandUseAttribute);
                }
            }
            else
            {
                // If neither radio button is checked, fieldIndex stays -1.
                if (rdLandUsesAssigned.Checked)
                {
                    // The land use combo text is mapped through GetFieldName first. The
                    // assigned-attribute combo text below is used directly as the field name.
                    fieldIndex = featureClass.FindField(GetFieldName(cmbLandUseAttribute.Text));
                }
                else if (rdAllocatorAssignsLandUses.Checked)
                {
                    fieldIndex = featureClass.FindField(cmbAssignedLandUsesAttribute.Text);
                }
            }
            return fieldIndex;
            
        }

        /// <summary>
        /// Get the allocation type tables in the map
        /// </summary>
        private Dictionary<string,IStandaloneTable> GetAllocationTables()
        {
            try
            {
                // Collects every standalone table in the map, not only allocation tables; later
                // code picks from them by the names chosen in the table combos.
                List<IStandaloneTable> allStandaloneTables = ArcHelper.GetTableArray(_map as IBasicMap);
                Dictionary<string, IStandaloneTable> allAllocationTables = new Dictionary<string, IStandaloneTable>();

                foreach (IStandaloneTable table in allStandaloneTables)
                {
                    // Keys are table names. Dictionary.Add throws on a repeated name, which the
                    // catch turns into an error message and a null result.
                    allAllocationTables.Add(table.Name, table);
                }

                return allAllocationTables;
            }
            catch (Exception ex)
            {
                CVError.ShowError(this,"Error obtaining Standalone Tables: " + ex.Message, ex.StackTrace);
                return null;
            }
        }

        /// <summary>
        /// Get the unique values of the classification attribute
        /// </summary>
        private List<string> GetClassificationValues()
        {
            List<string> uniqueValues = new List<string>();
            try
            {
                DataTable pUnique = new DataTable();
                ArrayList combinedLayers = new ArrayList();
                // The new ArrayList is replaced by the result of GetFeatureLayers, which is null
                // after an error.
                combinedLayers = GetFeatureLayers(); 
                
                if (combinedLayers != null)
                {
                    foreach (object lyr in combinedLayers)
                    {
                        IFeatureLayer featureLayer = lyr as IFeatureLayer;
                        // Unique values are read only when a map layer has the same name as the
                        // chosen allocation layer; GetUniqueValues itself reads that allocation
                        // layer.
                        if (featureLayer.Name == cmbAllocationLayers.Text)
                        {
                            
                            // true makes GetUniqueValues map the combo's text through GetFieldName
                            // before looking up the field.
                            pUnique = GetUniqueValues(cmbClassificationAttribute.Text, "feature layer", String.Empty, true);
                        }
                    }
                }
                // More than 20 distinct values only triggers an informational message; the loop
                // below keeps the first 20.
                if (pUnique.Rows.Count > 20)
                {
                    string message = "Your classification attribute contains more than 20 unique values." +
                        "\nThe first 20 attributes will be used to summarize allocated growth.";
                    MessageBox.Show(this, message, "Unique Value Count Exceeded", MessageBoxButtons.OK, MessageBoxIcon.Asterisk);
                }
                // count limits the list to 20 non-empty values. Empty strings are skipped and not
                // counted, so 25 distinct values with one blank still give 20 entries.
                int count = 0;
                foreach (DataRow dataRow in pUnique.Rows)
                {
                    // Each row has the single column built by GetUniqueValues, so this inner loop
                    // runs once per row.
                    foreach (Object item in dataRow.ItemArray)
                    {
                        if (count < 20 && item.ToString() != String.Empty)
                        {
                            uniqueValues.Add(item.ToString());
                            count++;
                        }
                    }
                }

                // The list order follows the distinct table's first-seen order.
                return uniqueValues;
            }
            catch (Exception ex)
            {
                CVError.ShowError(this, "Error obtaining Standalone Tables: " + ex.Message, ex.StackTrace);
                return null;
            }
        }

        /// <summary>
        /// Checks all fields on the welcome page for required values
        /// </summary>
        private void ValidateWelcomePageInput(EventArgs e)
        {
            // The parameter is plain EventArgs, so this check can be called with arguments that
            // have no Cancel property. Cancel is set only when the runtime type's full name
            // matches the wizard's page cancel arguments.
            if (cmbAllocationLayers.Text == "Not Selected")
            {
                string message = "Please choose an Allocation Layer";
                MessageBox.Show(this, message, "Allocation Layer", MessageBoxButtons.OKCancel, MessageBoxIcon.Asterisk);
                if (e.GetType().FullName == "ActiproSoftware.Wizard.WizardPageCancelEventArgs")
                {
                    (e as ActiproSoftware.Wizard.WizardPageCancelEventArgs).Cancel = true;
                }
                // Without a chosen allocation layer, validation stops here and the remaining
                // checks are skipped.
                return;
            }
            else
            {
                // The subregion checks do not return. The reallocation check below still runs and
                // can show a second message in the same pass.
                if (rdUseSubregions.Checked)
                {
                    if (cmbSubregionAttribute.Text == "Not Selected")
                    {
                        string message = "Please choose an attribute for your subregions.";
                        MessageBox.Show(this, message, "Subregions Attribute", MessageBoxButtons.OKCancel, MessageBoxIcon.Asterisk);
                        if (e.GetType().FullName == "ActiproSoftware.Wizard.WizardPageCancelEventArgs")
                        {
                            (e as ActiproSoftware.Wizard.WizardPageCancelEventArgs).Cancel = true;
                        }
                    }
                    else if (GetUniqueValueCount() > subregionsUniqueValueLimit)
                    {
                        string message = "Your subregion attribute contains more than " + subregionsUniqueValueLimit + " unique values." +
                            "\nPlease reduce the number of subregions before proceeding.";
                        MessageBox.Show(this, message, "Unique Value Count Exceeded", MessageBoxButtons.OKCancel, MessageBoxIcon.Warning);
                        if (e.GetType().FullName == "ActiproSoftware.Wizard.WizardPageCancelEventArgs")
                        {
                            (e as ActiproSoftware.Wizard.WizardPageCancelEventArgs).Cancel = true;
                        }
                    }
                }
                // Reallocation needs at least one subregion selected in the list, whatever
                // subregion mode is chosen.
                if (chkReallocate.Checked && lstSubregionNames.SelectedItems.Count == 0)
                {
                    string message = "Please choose at least one subregion for re-allocation.";
                    MessageBox.Show(this, message, "Re-allocate to Subregion", MessageBoxButtons.OKCancel, MessageBoxIcon.Asterisk);
                    if (e.GetType().FullName == "ActiproSoftware.Wizard.WizardPageCancelEventArgs")
                    {
                        (e as ActiproSoftware.Wizard.WizardPageCancelEventArgs).Cancel = true;
                    }
                }
            }
        }

        /// <summary>
        /// Checks the attribute tables for incorrect fields and/or incorrect field types
        /// </summary>
        private void ValidateTables(ActiproSoftware.Wizard.WizardPageCancelEventArgs e)
        {
            string message = string.Empty;
            string messageTitle = string.Empty;
            // aggregationFields is rebuilt on each call so its required entries are only those
            // added below for the current options.
            aggregationFields = new List<string>();

            // make sure a table is selected
            if ((rdLuSpecific.Checked && cmbLandUseTable.Text == "Not Selected") || 
                (cmbCapacityTable.Text == "Not Selected") ||
                (cmbDesirabilityTable.Text == "Not Selected") ||
                (cmbGrowthTable.Text == "Not Selected") ||
                        (chkAggregateLUsTables.Checked && cmbAggregationTable.Text == "Not Selected"))
            {
                // One message covers every missing table: the land use table when
                // land-use-specific is chosen, the aggregation table when aggregation is checked,
                // and always the capacity, desirability and growth tables.
                messageTitle = "Missing Table(s)";
                message = "All tables are required.";
                MessageBox.Show(this, message, messageTitle, MessageBoxButtons.OKCancel, MessageBoxIcon.Asterisk);
                e.Cancel = true;
                return;   
            }
            else
            {         
                // With land-use-specific, no subregions and aggregation, the growth table must
                // carry TargetType_Alctr instead of LandUse_Alctr, and the aggregation table must
                // carry both. Entries use the "Alias:esriFieldType" form that
                // ValidateFieldsAndTypes splits.
                if (rdLuSpecific.Checked && rdNoSubregions.Checked && chkAggregateLUsTables.Checked)
                {
                    // List.Remove does nothing when the entry is absent, so this line is harmless
                    // on a later pass.
                    growthFields.Remove("LandUse_Alctr:esriFieldTypeString");
                    growthFields.Add("TargetType_Alctr:esriFieldTypeString");
                    aggregationFields.Add("LandUse_Alctr:esriFieldTypeString");
                    aggregationFields.Add("TargetType_Alctr:esriFieldTypeString");
                }
                // allocationTables must be refreshed before ValidateFieldsAndTypes, which indexes
                // it by the names in the table combos.
                allocationTables = GetAllocationTables();
                // Each later validator receives the text found so far and returns it with its own
                // findings added, so all problems appear in one report.
                message = ValidateFieldsAndTypes();
                if (rdLuSpecific.Checked)
                {
                    message = ValidateLandUseCount(message);  
                }
                message = ValidateAllocationLayerAttributes(message);
                if (chkAggregateLUsTables.Checked)
                {
                    message = ValidateTargetTypeAttributes(message);
                }
                // Any collected text means at least one table problem. The report is shown and the
                // page is cancelled.
                if (message.Length > 0)
                {
                    messageTitle = "Table Error";
                    string intro = "One or more of your tables are in an incorrect format.  Please correct the problems " +
                        "listed below and return to table setup";

                    // A custom message box with an added multi-line, vertically scrolling text box
                    // is used so a long list of table errors can be scrolled. The box is forced to
                    // 700 wide, with the 650-wide text box inside.
                    RenmeLix.BasicUI.MessageBox msgBox = new RenmeLix.BasicUI.MessageBox();
                    msgBox.AddButton("Ok",1,false, false);
                    msgBox.DetailsCaption = messageTitle;
                    msgBox.Message = intro;
                    msgBox.Text = messageTitle;
                    msgBox.LeftAlign = true;
                    msgBox.ForceWidth = 700;

                    TextBox msg = new TextBox();
                    msg.Multiline = true;
                    msg.Width = 650;
                    msg.Height = 200;
                    msg.Text = message;
                    msg.ScrollBars = ScrollBars.Vertical;
                    msg.Left = 5;
                    msgBox.AddControl(msg);
                    msgBox.Display(this);
                    e.Cancel = true;
                    return;
                }

            }

        }

        /// <summary>
        /// Validates the Capacity Attributes for land use specific
        /// </summary>
        private void ValidateCapacityPage(ActiproSoftware.Wizard.WizardPageCancelEventArgs e)
        {
            string messageTitle = string.Empty;
            string message = string.Empty;

            // One capacity attribute per land use is required when land-use-specific with
            // subregions is chosen, or when the allocator assigns land uses; otherwise one
            // capacity attribute from the combo is required.
            if ((rdLuSpecific.Checked && rdUseSubregions.Checked) || rdAllocatorAssignsLandUses.Checked)
            {
                // Only counts are compared, against includedLandUses from ValidateLandUsePage. For
                // example, 3 included land uses with 2 capacity entries cancels, while any 3
                // entries pass.
                if (capacityAttributesByLandUse.Count < includedLandUses.Rows.Count)
                {
                    messageTitle = "Capacity Attribute";
                    message = "A capacity attribute is required for each land use.";
                    MessageBox.Show(this, message, messageTitle, MessageBoxButtons.OKCancel, MessageBoxIcon.Asterisk);
                    e.Cancel = true;
                    return;
                }
            }
            else if (cmbCapacityAttribute.Text == "Not Selected")
            {
                messageTitle = "Capacity Attribute";
                message = "Please choose an attribute for capacity.";
                MessageBox.Show(this, message, messageTitle, MessageBoxButtons.OKCancel, MessageBoxIcon.Asterisk);
                e.Cancel = true;
                return;
            }
        }

        /// <summary>
        /// Validates the Desirabiity Attributes for land use specific
        /// </summary>
        private void ValidateDesirabilityPage(ActiproSoftware.Wizard.WizardPageCancelEventArgs e)
        {
            string messageTitle = string.Empty;
            string message = string.Empty;
            // Same rule as the capacity page: one desirability entry per included land use in
            // those modes, otherwise the single combo must be set.
            if ((rdLuSpecific.Checked && rdUseSubregions.Checked) || rdAllocatorAssignsLandUses.Checked)
            {
                // Like the capacity check, this compares counts only, not which land uses have
                // entries.
                if (desirabilityAttributesByLandUse.Count < includedLandUses.Rows.Count)
                {
                    messageTitle = "Desirability Attribute";
                    message = "A desirability attribute is required for each land use.";
                    MessageBox.Show(this, message, messageTitle, MessageBoxButtons.OKCancel, MessageBoxIcon.Asterisk);
                    e.Cancel = true;
                    return;
                }
            }
            else if (cmbDesirabilityAttribute.Text == "Not Selected")
            {
                messageTitle = "Desirability Attribute";
                message = "Please choose an attribute for desirability.";
                MessageBox.Show(this, message, messageTitle, MessageBoxButtons.OKCancel, MessageBoxIcon.Asterisk);
                e.Cancel = true;
                return;
            }
        }

        /// <summary>
        /// Validates land use attributes
        /// </summary>
        private void ValidateLandUsePage(ActiproSoftware.Wizard.WizardPageCancelEventArgs e)
        {
            // A land use attribute is required unless the allocator assigns land uses; that
            // combination is the only case that returns early.
            if (cmbLandUseAttribute.Text == "Not Selected" && !rdAllocatorAssignsLandUses.Checked)
            {
                string messageTitle = "Land Use Attribute";
                string message = "Please choose an attribute for land use.";
                MessageBox.Show(this, message, messageTitle, MessageBoxButtons.OKCancel, MessageBoxIcon.Asterisk);
                e.Cancel = true;
                return;
            }
            // Both collections are rebuilt from the grid on every validation, so land uses
            // unchecked since an earlier visit drop out.
            landUseShortCodes = new Dictionary<string, string>();
            includedLandUses = new DataTable();
            bool missingShortCodes = false;
            string LUalias = string.Empty;
            // LUalias names the single column of includedLandUses, taken from whichever land use
            // attribute applies.
            if (rdAllocatorAssignsLandUses.Checked)
            {
                LUalias = cmbAssignedLandUsesAttribute.Text;
            }
            else
            {
                LUalias = cmbLandUseAttribute.Text;
            }

            foreach (DataGridViewRow row in dgLandUses.Rows)
            {
                DataGridViewTextBoxCell luCell = row.Cells["LandUseColumn"] as DataGridViewTextBoxCell;
                DataGridViewTextBoxCell shortCodeCell = row.Cells["ShortCodeColumn"] as DataGridViewTextBoxCell;
                DataGridViewCheckBoxCell includeCell = row.Cells["IncludeLuColumn"] as DataGridViewCheckBoxCell;
                // Convert.ToBoolean gives false for a null cell value, so rows never ticked count
                // as excluded. Convert.ToString gives "" for a null short code.
                if (Convert.ToBoolean(includeCell.Value) && Convert.ToString(shortCodeCell.Value).Length == 0)
                {
                    missingShortCodes = true;
                }
                else if (Convert.ToBoolean(includeCell.Value) && !landUseShortCodes.ContainsKey(luCell.Value as string))
                {
                    landUseShortCodes.Add(luCell.Value as string, shortCodeCell.Value as string);
                }
                
                // The column is added while reading the first row. An empty grid leaves the table
                // without columns and with zero rows, which the check below reports.
                if (!includedLandUses.Columns.Contains(LUalias))
                {
                    includedLandUses.Columns.Add(LUalias);
                }
                // Included rows are added even when their short code is missing, so
                // includedLandUses can be filled while the short-code error cancels the page.
                if (Convert.ToBoolean(includeCell.Value))
                {
                    includedLandUses.Rows.Add(new object[] {luCell.Value });
                }
           }

            // The short-code check and the at-least-one-land-use check are independent; both
            // messages can appear in one pass.
            if (missingShortCodes)
            {
                string messageTitle = "Short Code Attribute";
                string message = "A short code is required for each land use.";
                MessageBox.Show(this, message, messageTitle, MessageBoxButtons.OKCancel, MessageBoxIcon.Asterisk);
                e.Cancel = true;
            }

            if (includedLandUses.Rows.Count == 0)
            {
                string messageTitle = "Required Land Use";
                string message = "At least one land use is required.";
                MessageBox.Show(this, message, messageTitle, MessageBoxButtons.OKCancel, MessageBoxIcon.Asterisk);
                e.Cancel = true;
            }

        }

        /// <summary>
        /// Validates growth attributes for land use specific
        /// </summary>
        private void ValidateGrowthPage(ActiproSoftware.Wizard.WizardPageCancelEventArgs e)
        {
            // iResult is only the out target for TryParse; the parsed numbers are not used here.
            int iResult = -1;
            // The branches cover the four combinations of the land-use-specific and subregion
            // radio buttons; with neither pair checked, nothing is validated.
            if (rdNotLuSpecific.Checked && rdNoSubregions.Checked)
            {
                // The amount passes if its text contains "Assumption" or "Indicator" or parses as
                // an int. For example, "1500" passes, while "1,500" and "12.5" fail, since
                // int.TryParse rejects separators and decimals.
                if (!cmbGrowthAmount.Text.Contains("Assumption") && !cmbGrowthAmount.Text.Contains("Indicator") && 
                    !int.TryParse(cmbGrowthAmount.Text, out iResult))
                {
                    string messageTitle = "Growth Amount";
                    string message = "An integer, assumption, or indicator is required for the growth amount.";
                    MessageBox.Show(this, message, messageTitle, MessageBoxButtons.OKCancel, MessageBoxIcon.Asterisk);
                    e.Cancel = true;
                    return;
                }
            }
            else if (rdNotLuSpecific.Checked && rdUseSubregions.Checked)
            {
                if (cmbSubregionGrowthTable.Text == "Not Selected" || cmbGrowthTableSubregionAttribute.Text == "Not Selected" ||
                    cmbGrowthTableGrowthAttribute.Text == "Not Selected")
                {
                    string messageTitle = "Growth Data";
                    string message = "All fields on this page are required.";
                    MessageBox.Show(this, message, messageTitle, MessageBoxButtons.OKCancel, MessageBoxIcon.Asterisk);
                    e.Cancel = true;
                    return;
                }
            }
            else if (rdLuSpecific.Checked && rdNoSubregions.Checked)
            {
                // Problems are gathered as flags so one message can list them all.
                bool validateGrowthAmountsForLU = false;
                bool validateTargetTypesForLU = false;
                bool validateCommercialAmount = false;
                bool validateResidentialAmount = false;
                // With aggregate growth, every grid row needs a target type other than "Not
                // Selected". The commercial and residential amounts are tested like the single
                // growth amount above.
                if (rdAggregateGrowth.Checked)
                {
                    foreach (DataGridViewRow row in dgGrowthLandUses.Rows)
                    {
                        DataGridViewComboBoxCell comboBoxCell = row.Cells["TargetTypeColumn"] as DataGridViewComboBoxCell;
                        if ((comboBoxCell.Value as string) == "Not Selected")
                        {
                            validateTargetTypesForLU = true;
                        }
                    }
                    if (!cmbCommercial.Text.Contains("Assumption") && !cmbCommercial.Text.Contains("Indicator") &&
                        !int.TryParse(cmbCommercial.Text, out iResult))
                    {
                        validateCommercialAmount = true;
                    }
                    if (!cmbResidential.Text.Contains("Assumption") && !cmbResidential.Text.Contains("Indicator") &&
                        !int.TryParse(cmbResidential.Text, out iResult))
                    {
                        validateResidentialAmount = true;
                    }
                }
                else if (rdDifferentAmounts.Checked)
                {
                    // With different amounts per land use, there must be at least as many entries
                    // as included land uses, and each entry must parse as an int.
                    if (growthAmountsByLandUse.Count < includedLandUses.Rows.Count)
                    {
                        validateGrowthAmountsForLU = true;
                    }
                    else
                    {
                        foreach (KeyValuePair<string, string> inputs in growthAmountsByLandUse)
                        {
                            if (!int.TryParse(inputs.Value, out iResult))
                            {
                                validateGrowthAmountsForLU = true;
                            }
                        }
                    }
                }
                string message = string.Empty;
                // Each flag adds its own sentence to a single message before the page is cancelled
                // once.
                if (validateGrowthAmountsForLU || validateTargetTypesForLU || 
                    validateCommercialAmount || validateResidentialAmount)
                {
                    if (validateGrowthAmountsForLU)
                    {
                        message = "An integer, assumption, or indicator is required for the growth amount for each land use.";
                    }
                    if (validateTargetTypesForLU)
                    {
		                message += "\r\nA target type is required for each land use.";
                    }
                    if (validateCommercialAmount)
                    {
                        message += "\r\nAn integer is required for commercial growth amount.";
                    }
                    if (validateResidentialAmount)
                    {
                        message += "\r\nAn integer is required for residential growth amount.";
                    }
                    string messageTitle = "Growth Amount";
                    MessageBox.Show(this, message, messageTitle, MessageBoxButtons.OKCancel, MessageBoxIcon.Asterisk);
                    e.Cancel = true;
                    return;
                }
            }
            else if (rdLuSpecific.Checked && rdUseSubregions.Checked)
            {
                // With land-use-specific and subregions, the table, the subregion attribute and
                // the per-land-use growth entries are checked together, and one combined message
                // is shown.
                string message = string.Empty;
                if (cmbGrowthTableLuSubs.Text == "Not Selected")
                {
                    message += "A growth table is required.\r\n";
                }
                if (cmbSubregionAttributeLuSubs.Text == String.Empty || cmbSubregionAttributeLuSubs.Text == "Not Selected")
                {
                    message += "A subregion attribute is required.\r\n";
                }
                // As on the other pages, only the count of growth attribute entries is compared
                // with the included land uses.
                if (growthAttributesByLandUse.Count < includedLandUses.Rows.Count)
                {
                    message += "A growth amount is required for each land use.\r\n";
                }
                if (message.Length > 0)
                {
                    string messageTitle = "Growth Amount";
                    MessageBox.Show(this, message, messageTitle, MessageBoxButtons.OKCancel, MessageBoxIcon.Asterisk);
                    e.Cancel = true;
                }

            }

        }

        /// <summary>
        /// Validates the cycle count and land use count
        /// </summary>
        private void ValidateCyclesPage(ActiproSoftware.Wizard.WizardPageCancelEventArgs e)
        {
            
            // Applies only with land-use-specific and virtual parcels. For example, 4 land uses ×
            // 8 cycles = 32 cancels, while 5 × 6 = 30 is accepted.
            if (rdLuSpecific.Checked && chkVirtualParcels.Checked && 
                (includedLandUses.Rows.Count * GetCycles()) > 30)
            {
                string messageTitle = "Cycles and Land Uses";
                string message = "For performance, the number of land uses times the number of cycles must be less than 30.";
                MessageBox.Show(this, message, messageTitle, MessageBoxButtons.OKCancel, MessageBoxIcon.Asterisk);
                e.Cancel = true;
            }

        }
        
        /// <summary>
        /// Checks the selected tables for missing fields, wrong field types and extra rows
        /// </summary>
        /// <returns>The error messages found, or an empty string</returns>
        private string ValidateFieldsAndTypes()
        {
            // Three report sections are built separately. Each counter adds its section heading
            // when its first error is found.
            string fieldMessage = string.Empty;
            string typeMessage = string.Empty;
            string rowMessage = string.Empty;
            int typeErrorCount = 0;
            int fieldErrorCount = 0;
            int rowErrorCount = 0;
            Dictionary<string, IStandaloneTable> requiredTables = new Dictionary<string, IStandaloneTable>();
            string message = string.Empty;
            IStandaloneTable lutable = null, aggregationTable = null;
            // Tables are taken from allocationTables by the combo text. ValidateTables has already
            // refreshed the dictionary and rejected "Not Selected" before calling this.
            IStandaloneTable capacityTable = allocationTables[cmbCapacityTable.Text];
            IStandaloneTable desirabilityTable = allocationTables[cmbDesirabilityTable.Text];
            IStandaloneTable growthTable = allocationTables[cmbGrowthTable.Text];

            // These keys are the labels the switch statements below test to pick each table's
            // rules.
            requiredTables.Add("capacity", capacityTable);
            requiredTables.Add("desirability", desirabilityTable);
            requiredTables.Add("growth", growthTable);
            if (rdLuSpecific.Checked)
            {
                lutable = allocationTables[cmbLandUseTable.Text];
                requiredTables.Add("land use", lutable);
            }
            if (chkAggregateLUsTables.Checked)
            {
                aggregationTable = allocationTables[cmbAggregationTable.Text];
                requiredTables.Add("aggregation", aggregationTable);
            }

            foreach (KeyValuePair<string, IStandaloneTable>tableVariables in requiredTables)
            {
                IStandaloneTable table = tableVariables.Value;
                IFields fields = table.Table.Fields;
                Dictionary<string, esriFieldType> fieldNames = new Dictionary<string, esriFieldType>();
                // Fields are keyed by alias name, so required entries are matched against aliases,
                // not the fields' physical names.
                for (int j = 0; j < fields.FieldCount; j++)
                {
                    fieldNames.Add(fields.get_Field(j).AliasName, fields.get_Field(j).Type);
                }

                // When neither land uses nor subregions are used, the capacity, desirability and
                // growth tables may hold at most one row. The empty QueryFilter counts every row,
                // so a two-row growth table adds one row error.
                if (rdNotLuSpecific.Checked && rdNoSubregions.Checked)
                {
                    IQueryFilter queryFilter = new QueryFilterClass();
                    switch (tableVariables.Key)
                    {
                        case "capacity":
                        if (capacityTable.Table.RowCount(queryFilter) > 1)
                        {
                            if (rowErrorCount == 0)
                            {
                                rowMessage += "Required Row Count\r\n";
                            }
                            rowMessage += "     Table: " + table.Name + ".  Since you have choosen not to include land uses or subregions, only one row is required in the " 
                                + table.Name + " table.\r\n";
                            rowErrorCount++;
                        }
                        break;
                        case "desirability":
                        if (desirabilityTable.Table.RowCount(queryFilter) > 1)
                        {
                            if (rowErrorCount == 0)
                            {
                                rowMessage += "Required Row Count\r\n";
                            }
                            rowMessage += "     Table: " + table.Name + ".  Since you have choosen not to include land uses or subregions, only one row is required in the " 
                                + table.Name + " table.\r\n";
                            rowErrorCount++;
                        }
                        break;
                        case "growth":
                        if (growthTable.Table.RowCount(queryFilter) > 1)
                        {
                            if (rowErrorCount == 0)
                            {
                                rowMessage += "Required Row Count\r\n";
                            }
                            rowMessage += "     Table: " + table.Name + ".  Since you have choosen not to include land uses or subregions, only one row is required in the " 
                                + table.Name + " table.\r\n";
                            rowErrorCount++;
                        }
                        break;
                    }
                }
                // Each required-field list holds "Alias:esriFieldType" strings kept in fields of
                // the form.
                List<string> testFieldList = new List<string>();
                
                switch (tableVariables.Key)
                {
                    case "land use":
                        testFieldList = landUseFields;
                        break;
                    case "capacity":
                        testFieldList = capacityFields;
                        break;
                    case "desirability":
                        testFieldList = desirabilityFields;
                        break;
                    case "growth":
                        testFieldList = growthFields;
                        break;
                    case "aggregation":
                        testFieldList = aggregationFields;
                        break;
                }

                // testFieldList refers to landUseFields itself, so removing the LUAttr_Alctr
                // entries changes that list for later calls too.
                if (chkAllocatorAssignsLandUses.Checked && tableVariables.Key == "land use")
                {
                    testFieldList.RemoveAll(delegate(string f) { return f.StartsWith("LUAttr_Alctr:"); });
                }

                foreach (string testField in testFieldList)
                {
                    // The entry is split at its first colon.
                    // "TargetType_Alctr:esriFieldTypeString" gives the alias "TargetType_Alctr"
                    // and the type "esriFieldTypeString".
                    int index = testField.IndexOf(":");
                    string alias = testField.Substring(0, index);
                    string type = testField.Substring(index + 1);
                    if (fieldNames.ContainsKey(alias))
                    {
                        // The actual type's enum name is looked for inside the expected text.
                        // Because this is a containment test, an expected part naming several
                        // types accepts any of them.
                        string fieldname = fieldNames[alias].ToString();
                        if (type.IndexOf(fieldname) == -1)
                        {
                            if (typeErrorCount == 0)
                            {
                                typeMessage += "Incorrect Datatypes\r\n";
                            }
                            typeMessage += "     Table: " + table.Name + ".  Incorrect Datatype for Field: " + alias + ".  Expected: " + type + "\r\n";
                            typeErrorCount++;
                        }
                    }
                    else
                    {
                        if (fieldErrorCount == 0)
                        {
                            fieldMessage += "Missing Attributes\r\n";
                        }
                        fieldMessage += "     Table: " + table.Name + ".  Missing Field: " + alias + "\r\n";
                        fieldErrorCount++;
                    }
                }
            }
            
            // The sections are joined in a fixed order: missing fields, then wrong types, then
            // extra rows. An empty result means every check passed.
            if (fieldMessage.Length > 0)
            {
                message += fieldMessage;
            }
            if (typeMessage.Length > 0)
            {
                message += typeMessage;
            }
            if (rowMessage.Length > 0)
            {
                message += rowMessage;
            }
            return message;
        }

    }
}
