/*
 * Works out the names of the allocator's attributes and indicators from the wizard's controls and
 * saved settings, creates those items in the analysis, and resets the new fields on the active
 * scenario's rows. It also copies the allocator attribute values into a separate rollback table in
 * the layer's workspace. The display list and the creation step both take their names from the
 * same builders (GetAllocatorAttributeNames, GetSummaryIndicatorSettings,
 * GetClassificationIndicatorSettings), so the preview matches what gets created.
 * SetRollbackAttributes must fill _attributeNames before CreateRollbackTable reads it. A few
 * helpers convert between generic collections and Hashtable/ArrayList, and SaveData stores the
 * current settings under the allocation layer's id.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.ComponentModel;
using System.Windows.Forms;
using ESRI.ArcGIS.esriSystem;
using ESRI.ArcGIS.ArcMapUI;
using ESRI.ArcGIS.Geodatabase;
using ESRI.ArcGIS.Carto;
using System.Runtime.InteropServices;
using ESRI.ArcGIS.Geometry;
using RenmeLix.Analysis;
using RenmeLix.BasicUI;
using RenmeLix.Utility;

namespace RenmeLix.Allocator5
{
    public partial class Allocator5Wizard : System.Windows.Forms.Form
    {
        #region Utility Methods

        #region Epsilon methods
        /// <summary>
        /// Maps each key to the table's Name rather than to the table itself. A null dictionary
        /// gives an empty Hashtable. A null table value throws when its Name is read.
        /// </summary>
        private Hashtable MakeHashtable(Dictionary<string, IStandaloneTable> tables)
        {
            Hashtable hSettings = new Hashtable();
            if (tables != null)
            {
                foreach (KeyValuePair<string, IStandaloneTable> kvp in tables)
                {
                    IStandaloneTable value = kvp.Value;
                    hSettings.Add(kvp.Key, value.Name);
                }
            }
            return hSettings;
        }
        /// <summary>
        /// Copies the strings in their order. Null input gives an empty ArrayList, and null
        /// elements are copied as null.
        /// </summary>
        private ArrayList MakeArrayList(List<string> strings)
        {
            ArrayList al = new ArrayList();
            if (strings != null)
            {
                foreach (string str in strings)
                {
                    al.Add(str);
                }
            }
            return al;
        }
        /// <summary>
        /// Reverses MakeArrayList. Null input, or input that is not an ArrayList, gives an empty
        /// list. An element that is not a string throws InvalidCastException in the foreach cast.
        /// </summary>
        private List<string> MakeList(object al)
        {
            List<string> list = new List<string>();
            if (al != null)
            {
                ArrayList arrList = al as ArrayList;
                if (arrList != null)
                {
                    foreach (string str in arrList)
                    {
                        list.Add(str);
                    }
                    return list;
                }
                else
                {
                    return list;
                }
            }
            else
            {
                return list;
            }
        }
        /// <summary>
        /// Keys and values are turned into text with ToString, so a null value throws. Two keys
        /// with the same text make Add throw ArgumentException. Null input, or input that is not a
        /// Hashtable, gives an empty dictionary.
        /// </summary>
        private Dictionary<string, string> MakeDictionary(object inObj)
        {
            Dictionary<string, string> dict = new Dictionary<string, string>();
            if (inObj != null)
            {
                Hashtable srcHt = inObj as Hashtable;
                if (srcHt != null)
                {
                    foreach (DictionaryEntry de in srcHt)
                    {
                        dict.Add(de.Key.ToString(), de.Value.ToString());
                    }
                    return dict;
                }
                else
                {
                    return dict;
                }
            }
            else
            {
                return dict;
            }
        }
        #endregion

        /// <summary>
        /// Saves nothing when the layer id is Guid.Empty. Otherwise the id is stamped on the
        /// settings before they are stored, so the stored entry and its key agree. An existing
        /// entry for that layer is replaced, and the layer is recorded as the last allocation.
        /// </summary>
        private void SaveData()
        {
            Guid layerId = GetAllocationLayerId();                      
            if (!Guid.Equals(layerId, Guid.Empty))
            {
                _allocator5Settings.AllocationLayerId = layerId;                        
                _settingsCollection[layerId] = _allocator5Settings;
                _settingsCollection.LastAllocationId = layerId;
            }
        }
        
        #region GetAttributeNames
        /// <summary>
        /// Gets a list of attribute names based on the options in panel 1, used in the allocator attributes panel
        /// </summary>
        List<string> GetAllocatorAttributeNames()
        {                                                
            // Names come out in a fixed order: cycle fields, then the land-use and capacity
            // fields, then the previous-growth fields, then the totals. CreateAllocatorAttributes
            // and the preview list both consume this order.
            List<string> attributeNames = new List<string>();
            List<string> cycleAttributes = GetCycleAllocatedAttributes();
            attributeNames.AddRange(cycleAttributes);
            
            string remCapAtt;
            string ldCd;
            // When the allocator assigns land uses, one capacity field is added per included land
            // use. For example, a short code "RES" gives "Remaining_Capacity_RES". Otherwise a
            // single Remaining_Capacity field is used.
            if (_allocator5Settings.AllocatorAssignsLUs)
            {
               // With virtual parcels the land use comes from per-land-use fields, so the single
               // Assigned_Land_Use string field is added only when that box is unchecked.
               if(!chkVirtualParcels.Checked)
               {   
                    attributeNames.Add("Assigned_Land_Use");
               }
                foreach (string ld in _allocator5Settings.IncludedLandUses)
                {
                    ldCd = _allocator5Settings.LandUseShortCodes[ld];
                    remCapAtt = "Remaining_Capacity_" + ldCd;
                    attributeNames.Add(remCapAtt);
                }
            }
            else
            {
                attributeNames.Add("Remaining_Capacity");
            }

            // Only an incremental run needs previous growth. It gets one field per land use under
            // virtual parcels, otherwise a single AlctdGrowth_Previous.
            if (rdRunIncrement.Checked)
            {                                
                if (chkVirtualParcels.Checked)
                {
                    string attNm;
                    foreach(string ld in _allocator5Settings.IncludedLandUses)
                    {
                        ldCd = _allocator5Settings.LandUseShortCodes[ld];
                        attNm = Allocator5Elements.GetPreviousGrowthByLUAttribute(ldCd);
                        attributeNames.Add(attNm);
                    }                    
                }
                else
                {
                    attributeNames.Add("AlctdGrowth_Previous");
                }
            }            
            // Totals follow the same split: one allocated-growth field per land use for virtual
            // parcels, otherwise AlctdGrowth_Total.
            if (chkVirtualParcels.Checked)
            {                
                attributeNames.AddRange(Allocator5Elements.GetAllocatedGrowthByLUAttributes(_allocator5Settings).Values);               
            }
            else
            {
                attributeNames.Add("AlctdGrowth_Total");
            }                        
            return attributeNames;
        }

        /// <summary>
        /// Per-cycle growth fields exist only for two or more cycles. A saved, unmodified
        /// allocation takes its cycle count from the settings; otherwise the count comes from the
        /// radio buttons. Example without virtual parcels and three cycles: AlctdGrowth_1,
        /// AlctdGrowth_2, AlctdGrowth_3.
        /// </summary>
        List<string> GetCycleAllocatedAttributes()
        {
            List<string> cycleAttributeNames = new List<string>();

            //  Get cycle count (if panel 1 set, stored in temporary field, else get permanent storage field)
            int cycleCount = 1;
            if (allocationExists && !existingAllocationModified)
            {
                cycleCount = _allocator5Settings.Cycles;
            }
            else
            {
                cycleCount = GetCycles();
            }
            
            // if cycleCount <= 1, means no "cycle" fields for this table
            if (cycleCount <= 1)
            {
                return cycleAttributeNames;                
            }    
        
            // loop thru 1-to-cycleCount to get list of cycle fields for this table
            for (int i = 1; i <= cycleCount; i++)
            {
                // Here virtual parcels are detected from either the checkbox or the saved setting.
                // Per cycle, one name is made for each included land use, with the cycle as the
                // outer loop. Codes "RES" and "COM" over two cycles give AlctdGrowth_1_RES,
                // AlctdGrowth_1_COM, AlctdGrowth_2_RES, AlctdGrowth_2_COM.
                if (chkVirtualParcels.Checked || _allocator5Settings.AssignVirtualParcels)                               
                {                    
                    string attNm;
                    string ldCd;
                    foreach (string ld in _allocator5Settings.IncludedLandUses)
                    {
                        ldCd = _allocator5Settings.LandUseShortCodes[ld];
                        string lndUseCode = ldCd;
                        // Spaces in a short code become underscores, so "Multi Fam" yields
                        // "AlctdGrowth_1_Multi_Fam".
                        if (ldCd.IndexOf(" ") > -1)
                        {
                            lndUseCode = ldCd.Replace(" ", "_");
                        }
                        attNm = "AlctdGrowth_";
                        attNm = attNm + i.ToString() + "_" + lndUseCode;
                        cycleAttributeNames.Add(attNm);
                    }
                }
                else
                {                    
                    cycleAttributeNames.Add("AlctdGrowth_" + i.ToString());
                }               
            }
            return cycleAttributeNames;
        }
        #endregion

        #region GetIndicatorSettings
        /// <summary>
        /// Gets indicator names and formulae based on the checkbox options
        /// </summary>
        /// <returns>Dictionary of indicatorName to indicatorFormula</returns>
        Dictionary<string,string> GetSummaryIndicatorSettings(bool luSpecific)
        {                        
            // Returns indicator name to formula. Each name is "Total Amount Allocated_" or
            // "Remaining Capacity_" plus the abbreviated layer name and "_". That prefix is cut to
            // 47 characters before the land-use label is appended and the result goes through
            // GetCleanName. An exception, including a duplicate key from Add, stops the build, and
            // the entries added so far are returned.
            Dictionary<string, string> indNmToFormula = new Dictionary<string, string>();
            string formula = string.Empty;            
            string indNm;  
            string indNmToUse;          
            string abbrLayerNm = Allocator5Elements.GetAbbreviatedName(allocationLayerName);                    

            try
            {
                bool luAssignAtts;
                string luAtt;
                // Both branches read AllocatorAssignsLUs from the settings. Only the land-use
                // attribute differs: the saved one for an unchanged allocation, otherwise the
                // combo box text.
                if (allocationExists && !existingAllocationModified)
                {
                    luAssignAtts = _allocator5Settings.AllocatorAssignsLUs;
                    luAtt = _allocator5Settings.AllocationLayerLandUseAttribute;
                }
                else
                {
                    luAssignAtts = _allocator5Settings.AllocatorAssignsLUs;
                    luAtt = cmbLandUseAttribute.Text;
                }
                //  indicators for allocated growth
                if (chkVirtualParcels.Checked)
                {                    
                    Dictionary<string, string> allocatedGrowthAtts = Allocator5Elements.GetAllocatedGrowthByLUAttributes(_allocator5Settings);
                    string tainm = "Total Amount Allocated_";
                    foreach (KeyValuePair<string, string> kvp in allocatedGrowthAtts)
                    {                        
                        string ldType = kvp.Key;
                        indNm = tainm + abbrLayerNm + "_";
                        indNmToUse = string.Empty;
                        // A prefix longer than 47 characters is cut before the label is added. For
                        // example, a 60-character prefix becomes 47 characters, and a three-letter
                        // code then makes 50.
                        if (indNm.Length > 47)
                        {
                            indNmToUse = indNm.Substring(0, 47);
                        }
                        else
                        {
                            indNmToUse = indNm;
                        }
                        indNmToUse = indNmToUse + ldType;
                        indNmToUse = _analysis.GetCleanName(indNmToUse);
                        formula = "Sum ( [ Attribute:" + allocationLayerName + ":" + kvp.Value + " ] )";
                        indNmToFormula.Add(indNmToUse, formula);
                    }
                }
                else if (luSpecific)
                {
                    string tainm = "Total Amount Allocated_";
                    string allocatedAttribute = "AlctdGrowth_Total";
                    foreach (string ldType in _allocator5Settings.IncludedLandUses)
                    {
                        string shortName = _allocator5Settings.LandUseShortCodes[ldType];
                        indNm = tainm + abbrLayerNm + "_";
                        indNmToUse = string.Empty;
                        if (indNm.Length > 47)
                        {
                            indNmToUse = indNm.Substring(0, 47);
                        }
                        else
                        {
                            indNmToUse = indNm;
                        }
                        indNmToUse = indNmToUse + shortName;
                        indNmToUse = _analysis.GetCleanName(indNmToUse);

                        // When the allocator assigns land uses, the filter tests
                        // Assigned_Land_Use. Otherwise it tests the layer's existing land-use
                        // attribute chosen above.
                        if (luAssignAtts)
                        {
                            formula = "Sum ( [ Attribute:" + allocationLayerName + ":" + allocatedAttribute + 
                                    " ], Where ( [ Attribute:" + allocationLayerName + ":Assigned_Land_Use ] = \"" + ldType + "\" ) )";                                                                        
                        }
                        else
                        {
                            formula = "Sum ( [ Attribute:" + allocationLayerName + ":" + allocatedAttribute +
                                    " ], Where ( [ Attribute:" + allocationLayerName + ":" + luAtt + "] = \"" + ldType + "\" ) )";                            
                        }                        
                        indNmToFormula.Add(indNmToUse, formula);
                    }                    
                }


                //  indicators for remaining capacity
                if (luSpecific)
                {
                    // With land-use assignment each land use has its own capacity attribute, so
                    // the sum needs no filter. The names take the short code looked up from the
                    // attribute dictionary's key.
                    if (luAssignAtts)
                    {
                            Dictionary<string, string> remainingCapacityAtts = Allocator5Elements.GetRemainingCapacityAttributes(_allocator5Settings);
                            string trncpnm = "Remaining Capacity_";
                            foreach (KeyValuePair<string, string> kvp in remainingCapacityAtts)
                            {                                
                                string shortName = _allocator5Settings.LandUseShortCodes[kvp.Key];
                                indNm = trncpnm + abbrLayerNm + "_";
                                indNmToUse = string.Empty;
                                if (indNm.Length > 47)
                                {                                    
                                    indNmToUse = indNm.Substring(0, 47);                              
                                }
                                else
                                {
                                    indNmToUse = indNm;
                                }
                                indNmToUse = indNmToUse + shortName;
                                indNmToUse = _analysis.GetCleanName(indNmToUse);
                                formula = "Sum ( [ Attribute:" + allocationLayerName + ":" + kvp.Value + " ] )";
                                indNmToFormula.Add(indNmToUse, formula);
                            }
                        
                    }
                    else
                    {
                        // Without assignment there is a single Remaining_Capacity field, so each
                        // land use gets a sum of it filtered on the land-use attribute.
                        string trncpnm = "Remaining Capacity_";                        
                        foreach (string ldType in _allocator5Settings.IncludedLandUses)
                        {                            
                            string shortName = _allocator5Settings.LandUseShortCodes[ldType];
                            indNm = trncpnm + abbrLayerNm + "_";
                            indNmToUse = string.Empty;
                            if (indNm.Length > 47)
                            {
                                indNmToUse = indNm.Substring(0, 47);
                            }
                            else
                            {
                                indNmToUse = indNm;
                            }
                            indNmToUse = indNmToUse + shortName;
                            indNmToUse = _analysis.GetCleanName(indNmToUse);

                            formula = "Sum ( [ Attribute:" + allocationLayerName + ":Remaining_Capacity" +
                                    " ], Where ( [ Attribute:" + allocationLayerName + ":" + luAtt + "] = \"" + ldType + "\" ) )";
                            indNmToFormula.Add(indNmToUse, formula);
                        }
                    }                    
                }

            }
            catch (Exception) { }
            return indNmToFormula;                  
        }

        /// <summary>
        /// Returns indicator name to a Where suffix rather than a whole formula, with one entry per
        /// classification value. The caller must join each suffix to a sum expression. An exception
        /// stops the build, and the entries made so far are returned.
        /// </summary>
        Dictionary<string, string> GetClassificationIndicatorSettings()
        {
            Dictionary<string, string> inflGRandCIndNmToSuffix = new Dictionary<string, string>();
            string suffix;  
            string indNm;
            string valAttrNm = cmbClassificationAttribute.Text;
            string abbrLayerNm = Allocator5Elements.GetAbbreviatedName(allocationLayerName);            
            string addQuotes = "";            

            // save time by caching the data type            
            try
            {
                // The data type is read once, before the loop. If the attribute is a string, each
                // compared value is wrapped in double quotes; numeric values are left bare.
                ICVAttribute cat = _analysis.Layers[allocationLayerName].Attributes[_allocator5Settings.ClassificationAttribute];
                if (cat != null && cat.DataType == ecv_FieldType.String)
                {
                    addQuotes = "\"";
                }                
                foreach (string str in _allocator5Settings.ClassificationAttributes)
                {                    
                    string indNmToUse;                    
                    indNm = "Total Amount Allocated_" + abbrLayerNm + "_" + str;
                    indNmToUse = _analysis.GetCleanName(indNm);
                    // If a cleaned name is already a key, StringMod.AppendNumber is applied with
                    // 50 again and again until the name is not a key. Add therefore does not fail
                    // on repeats.
                    while (inflGRandCIndNmToSuffix.ContainsKey(indNmToUse))
                    {
                        indNmToUse = StringMod.AppendNumber(indNmToUse, 50);
                    }                                            
                    // For a string attribute "Class" and value "A" this gives: , Where (
                    // [Attribute:Layer:Class ] = "A").
                    suffix = ", Where ( [Attribute:" + allocationLayerName + ":" + valAttrNm + " ] = " + addQuotes + str + addQuotes + ")";                                       
                    inflGRandCIndNmToSuffix.Add(indNmToUse,suffix);
                }
            }
            catch (Exception) { }                      
            return inflGRandCIndNmToSuffix;            
        }
        #endregion

        #region PopulateLists
        /// <summary>
        /// Builds the preview text in three sections, Attributes, Indicators and Assumptions, each
        /// headed by the title wrapped in _compListSeparator and listing one name per CRLF-ended
        /// line. It uses the same name builders as creation. The text box is cleared first and
        /// filled only at the end, so a failure leaves it empty and shows the error in a dialog.
        /// </summary>
        private void PopulateAllocator5ComponentsList()
        {                        
            ICursor cursor = null;
            try
            {
                txtAllocator5Components.Text = string.Empty;
                
                //  Create Allocator Components String To Display

                //  Get cycles to build attributes
                int cycleCount = GetCycles();

                string allocatorComponentsToDisplay = _compListSeparator + "Attributes" + _compListSeparator + "\r\n";
                List<string> atts = GetAllocatorAttributeNames();                
                foreach (string str in atts)
                {
                    allocatorComponentsToDisplay = allocatorComponentsToDisplay + str + "\r\n";                
                }
                allocatorComponentsToDisplay = allocatorComponentsToDisplay + _compListSeparator + "Indicators" + _compListSeparator + "\r\n";
                // The total amount indicator is listed first in the Indicators section. The
                // summary names follow, in the order their dictionary returns them.
                allocatorComponentsToDisplay = allocatorComponentsToDisplay + (Allocator5Elements.GetTotalAmountIndicatorName(allocationLayerName)) + "\r\n";

                Dictionary<string, string> indicatorSettings = GetSummaryIndicatorSettings(rdLuSpecific.Checked);
                
                foreach (string str in indicatorSettings.Keys)
                {                    
                    allocatorComponentsToDisplay = allocatorComponentsToDisplay + str + "\r\n";                    
                }

                // Classification indicator names appear only when results are summarised, just as
                // CreateSetUpComponents creates them only in that case.
                if (chkSummarizeResults.Checked)
                {
                    allocatorComponentsToDisplay = allocatorComponentsToDisplay + GetClassificationIndicatorNamesString();                    
                }
                
                allocatorComponentsToDisplay = allocatorComponentsToDisplay + _compListSeparator + "Assumptions" + _compListSeparator + "\r\n";
                allocatorComponentsToDisplay = allocatorComponentsToDisplay + (Allocator5Elements.GetAssumptionName(allocationLayerName)) + "\r\n";
                                                
                //  Update the list
                txtAllocator5Components.Text = allocatorComponentsToDisplay;
                // After filling the list, focus moves to the auto-update checkbox.
                chkAutoUpdate.Focus();
            }
            catch (Exception e)
            {
               CVError.ShowError(this, "Error populating components list: " + e.Message, e.StackTrace);
            }
            finally
            {
                if (cursor != null)
                {
                    Marshal.ReleaseComObject(cursor);
                }                
            }
        }
        /// <summary>
        /// Joins the classification indicator names, each followed by CRLF. With none it returns an
        /// empty string.
        /// </summary>
        private string GetClassificationIndicatorNamesString()
        {
            string retStr = "";
            Dictionary<string, string> classificationIndicatorSettings = GetClassificationIndicatorSettings();
            foreach (string str in classificationIndicatorSettings.Keys)
            {                
                retStr = retStr + str + "\r\n";                
            }
            return retStr;
        }
        #endregion 

        #region GetCycles
        /// <summary>
        /// Maps the checked cycle radio button to 1 through 5. If none is checked the default is 1.
        /// </summary>
        private int GetCycles()
        {
            int cycleCount = 1;
            if (rdOneCycle.Checked)
            {
                cycleCount = 1;
            }
            else if (rdTwoCycles.Checked)
            {
                cycleCount = 2;
            }
            else if (rdThreeCycles.Checked)
            {
                cycleCount = 3;
            }
            else if (rdFourCycles.Checked)
            {
                cycleCount = 4;
            }
            else if (rdFiveCycles.Checked)
            {
                cycleCount = 5;
            }
            return cycleCount;
        }
        #endregion

        #region CreateAttributes

        /// <summary>
        /// Creates the components in order: attributes, randomness assumption, total amount
        /// indicator, classification indicators (only when summarising), then summary indicators.
        /// It then sets every returned attribute's field to 0, or to "" for strings, on the rows of
        /// the active scenario. Errors are shown rather than rethrown, and ClearCollections runs
        /// whether or not it succeeds.
        /// </summary>
        void CreateSetUpComponents()
        {
            ICursor cursor = null;            
            try
            {                                                                
                // The list also holds attributes that already existed, so their values are reset
                // along with the new ones.
                List<ICVAttribute> attributesCreated = CreateAllocatorAttributes();   //  Create Allocator attributes
                CreateRandomnessAssumption();  //  Create randomness assumption
                CreateTotalAmountIndicator();      //  Create The Total Amount indicator
                if (chkSummarizeResults.Checked)
                {
                    CreateClassificationIndicators();  //  Create the classification indicators
                }                     
                CreateSummaryIndicators();                
                
                // we now need to insert 0/"" into every one of these fields

                // Find the allocation layer              
                IFeatureClass sourceFC = allMapLayers[cmbAllocationLayers.Text].FeatureClass;                                               
                IQueryFilter qf = new QueryFilter();                                                                
                // Single quotes in the map name are doubled for the SQL literal, so O'Neil becomes
                // 'O''Neil'. A null map name matches the empty string.
                qf.WhereClause = AnalysisWorkspace.ScenarioFieldName + " = '" + (_analysis.ActiveMapName ?? string.Empty).Replace("'", "''") + "'";
                IRow row = null;              
                List<int> intIndexes = new List<int>();
                List<int> strIndexes = new List<int>();
                foreach (ICVAttribute att in attributesCreated)
                {                    
                    // Field indexes are split by data type, so each row is written 0 or ""
                    // according to its field.
                    if (att.DataType == ecv_FieldType.String)
                    {
                        strIndexes.Add(sourceFC.FindField(att.FieldName));
                    }
                    else
                    {
                        intIndexes.Add(sourceFC.FindField(att.FieldName));
                    }
                }
                // Every row is written back through the update cursor with UpdateRow. The cursor
                // is released in finally.
                cursor = sourceFC.Update(qf,false) as ICursor;
                while ((row = cursor.NextRow()) != null)
                {
                    foreach (int valInt in intIndexes)
                    {
                        row.set_Value(valInt, 0);
                    }
                    foreach (int valStr in strIndexes)
                    {
                        row.set_Value(valStr, "");
                    }
                    cursor.UpdateRow(row);
                }                             
            }
            catch (Exception e)
            {
                CVError.ShowError(this, ("Error setting up components: " + e.Message), e.StackTrace);                
            }
            finally
            {
                if (cursor != null)
                {
                    Marshal.ReleaseComObject(cursor);
                }
                ClearCollections();
            }
        }

        /// <summary>
        /// Fills _attributeNames from the saved settings, not from the controls.
        /// CreateRollbackTable copies exactly these names, so this must run first.
        /// </summary>
        private void SetRollbackAttributes()
        {
            _attributeNames = new List<string>();
            _attributeNames = Allocator5Elements.GetAllocatorAttributeNames(_allocator5Settings);            
        }        
        
        /// <summary>
        /// Drops the Allocator5Rollback table from the layer's workspace if it exists. Failures are
        /// shown in a dialog and not passed on.
        /// </summary>
        private void DeleteRollbackTable(ICVLayer allocationLayer)
        {
            try
            {                             
                IWorkspace ws = ArcHelper.GetWorkspace(allocationLayer);
                IWorkspace2 ws2 = (IWorkspace2)ws;
                IDataset rollbackDataset = (IDataset)OpenRollbackTable(ws);
                if (rollbackDataset != null)
                {
                    rollbackDataset.Delete();
                }
            }
            catch (Exception ex)
            {
                CVError.ShowError(this, ("There was a problem deleting the previous rollback table." + ex.Message) , ex.StackTrace);
            }
        }

        /// <summary>
        /// Snapshots the allocator attributes into a new Allocator5Rollback table. The schema is an
        /// OID field plus a copy of the name, alias and type of each _attributeNames field found on
        /// the layer; names the layer lacks are skipped. Any earlier table is deleted first. If no
        /// name matches, no new table is created, but the old one is still gone.
        /// </summary>
        private void CreateRollbackTable(ICVLayer allocationLayer)
        {            
            IFeatureLayer arcFeatureLayer = (IFeatureLayer)allocationLayer.GetArcLayer();
            IFeatureClass featureClass = arcFeatureLayer.FeatureClass;
            IFields origFields = arcFeatureLayer.FeatureClass.Fields;
            IFields newFields = new FieldsClass();

            // add oid
            IFieldEdit oidFldEdit = new FieldClass();
            oidFldEdit.Name_2 = "OID";
            oidFldEdit.AliasName_2 = "OBJECTID";
            oidFldEdit.Type_2 = esriFieldType.esriFieldTypeOID;
            ((IFieldsEdit)newFields).AddField(oidFldEdit);
            
            Dictionary<string, int> newFieldIndexes = new Dictionary<string, int>();
            newFieldIndexes.Add("OID", 0);
            
            Dictionary<string, int> origFieldIndexes = new Dictionary<string, int>();
            // Positions follow the order of _attributeNames after OID at 0. For names A, B, C with
            // B missing, A gets 1 and C gets 2.
            int curInd = 1;
            foreach (string att in _attributeNames)
            {
                if (origFields.FindField(att) > -1)
                {
                    int origIndex = origFields.FindField(att);
                    origFieldIndexes.Add(att, origIndex);
                    IField origField = origFields.get_Field(origIndex);
                    IFieldEdit fieldEdit = new FieldClass();
                    fieldEdit.Name_2 = origField.Name;
                    fieldEdit.AliasName_2 = origField.AliasName;
                    fieldEdit.Type_2 = origField.Type;
                    ((IFieldsEdit)newFields).AddField(fieldEdit);
                    newFieldIndexes.Add(origField.Name,curInd);
                    curInd++;
                }
            }
                        
            IWorkspace ws = ArcHelper.GetWorkspace(allocationLayer);            
            IWorkspace2 ws2 = (IWorkspace2)ws;
            // This delete runs outside the try, so a failure here goes to the caller instead of
            // the error dialog.
            IDataset rollbackDataset = (IDataset)OpenRollbackTable(ws);
            if (rollbackDataset != null)
            {
                rollbackDataset.Delete();
            }
            IObjectClassDescription ocd = (IObjectClassDescription)new ObjectClassDescriptionClass();
            IFeatureCursor featCur = null;            
            try
            {
                if (origFieldIndexes.Count > 0)
                {
                    ITable rollbackTable = ((IFeatureWorkspace)ws).CreateTable("Allocator5Rollback", newFields, ocd.InstanceCLSID,
                                                ocd.ClassExtensionCLSID, null);
                    // A null filter reads every feature of the class, not just the active
                    // scenario's. The progress bar runs from 0 to that same count and steps once
                    // per copied row.
                    featCur = featureClass.Search(null, false);
                    IRow rwOld = null;
                    RenmeLix.BasicUI.ProgressBar.ShowProgressBar("Allocator 5", "Copying Rollback Table", 0, featureClass.FeatureCount(null),
                                                true, false, this.Handle.ToInt32());
                    IFeature feat = null;
                    while ((feat = featCur.NextFeature()) != null)
                    {
                        rwOld = feat;
                        IRow rwNew = rollbackTable.CreateRow();
                        foreach (string att in _attributeNames)
                        {                            
                            // The new row stands for the source row by its place in the
                            // sequence the source cursor returns, not by OID, as a layer's OIDs
                            // may have gaps.
                            if (origFieldIndexes.ContainsKey(att))
                            {
                                object oldValue = rwOld.get_Value(origFieldIndexes[att]);
                                int newIndex = newFieldIndexes[att];
                                rwNew.set_Value(newIndex, oldValue);
                            }                                                        
                        }                        
                        // Each new row is stored on its own as it is copied.
                        rwNew.Store();                        
                        RenmeLix.BasicUI.ProgressBar.Instance.Increment();                        
                    }                    
                }                
            }
            catch (Exception ex)
            {
                CVError.ShowError(this,("There was a problem creating the rollback table." + ex.Message), ex.StackTrace);
            }
            finally
            {
                if (featCur != null)
                {                    
                    Marshal.ReleaseComObject(featCur);
                }
                // The progress bar is hidden in finally, so it closes even when copying fails.
                if (RenmeLix.BasicUI.ProgressBar.IsOpen)
                {
                    RenmeLix.BasicUI.ProgressBar.HideProgressBar();
                }                
            }            
        }
        /// <summary>
        /// Returns the open Allocator5Rollback table, or null when the workspace is null or the
        /// table does not exist. Exceptions are passed on to the caller.
        /// </summary>
        private ITable OpenRollbackTable(IWorkspace ws)
        {
            IWorkspace2 ws2 = (IWorkspace2)ws;
            try
            {
                if (ws2 != null)
                {
                    if (ws2.get_NameExists(esriDatasetType.esriDTTable, "Allocator5Rollback"))
                    {
                        return ((IFeatureWorkspace)ws).OpenTable("Allocator5Rollback");
                    }
                    else
                    {
                        return null;
                    }
                }
                else
                {
                    return null;
                }                                
            }                
            catch (Exception e)
            {                    
                throw e;
            }            
        }
        #endregion                

        #region Attribute / Indicator Creation

        /// <summary>
        /// For a new allocation the cycle count is saved to the settings before names are built, so
        /// cycle fields and stored cycles agree. Each name reuses an existing attribute or creates
        /// one: Assigned_Land_Use as a string defaulting to "", all others as integers defaulting
        /// to 0. Every attribute gets the layer's category.
        /// </summary>
        List<ICVAttribute> CreateAllocatorAttributes()
        {            
            ICVAttribute att = null;
            if (!allocationExists)
            {
                _allocator5Settings.Cycles = GetCycles();                
            }
            List<string> attributeNames = GetAllocatorAttributeNames();
            try
            {                
                List<ICVAttribute> outAtts = new List<ICVAttribute>();
                ecv_FieldType dataType;
                object defaultValue;
                foreach (string attStr in attributeNames)
                {                    
                    att = _analysis.Layers[cmbAllocationLayers.Text]
                                   .Attributes[attStr];
                    if (att == null)
                    {
                        // determine if this is an integer or a string field
                        if (attStr == "Assigned_Land_Use")
                        {
                            dataType = ecv_FieldType.String;
                            defaultValue = "";
                        }
                        else
                        {
                            dataType = ecv_FieldType.Integer;
                            defaultValue = 0;
                        }

                        att = _analysis.Layers[cmbAllocationLayers.Text]
                                       .Attributes
                                       .NewAttribute(attStr,
                                                    dataType,
                                                    defaultValue);

                    }
                    att.Category = Allocator5Elements.GetCategoryName(cmbAllocationLayers.Text);
                    outAtts.Add(att);
                }                
                return outAtts;
            }
            catch (Exception e)
            {
                string excMessage = CreateAttributeException.CreateAttributeMessage(att);                
                throw new Allocator5Exception(excMessage, e, ecv_ErrorLevel.Critical) { DisplayMessage = excMessage };
            }                        
        }

        /// <summary>
        /// Reuses the layer's total amount indicator or creates it, then sets its formula, category
        /// and zero decimals. Only a new or modified allocation gets execution conditions:
        /// AlwaysExecute with auto-update, otherwise FormulaChanged. Errors while setting the
        /// formula happen outside the try and are not wrapped.
        /// </summary>
        ICVIndicator CreateTotalAmountIndicator()
        {
            ICVIndicator ind = null;
            string formula = string.Empty; 
            string tempFormulaString = string.Empty;
            string luFormula = string.Empty;
            string extraFormula = string.Empty;
            string indNm = Allocator5Elements.GetTotalAmountIndicatorName(allocationLayerName);
            try
            {                
                //  Create the indicator
                if (_analysis.Indicators.Contains(_analysis.Indicators[indNm]))
                {
                    ind = _analysis.Indicators[indNm];
                }
                else
                {
                    ind = _analysis.Indicators.NewIndicator(indNm, string.Empty);
                }
            }
            catch (Exception e)
            {
                string excMessage = CreateIndicatorException.CreateIndicatorMessage(ind);
                throw new Allocator5Exception(excMessage, e, ecv_ErrorLevel.Critical) { DisplayMessage = excMessage };
            }
            //  Create the formula            
            string formulaString = CreateIndicatorFormulaString();                    
            ind.SetFormulaString(formulaString, false);

            //  Set the indicator conditions - based on autoupdate being selected..
            if (!allocationExists || existingAllocationModified)
            {
                if (chkAutoUpdate.Checked)
                {
                    ind.FormulaConditions = ecv_FormulaExecutionCondition.AlwaysExecute;
                }
                else
                {
                    ind.FormulaConditions = ecv_FormulaExecutionCondition.FormulaChanged;
                }
            }            
            ind.Category = Allocator5Elements.GetCategoryName(cmbAllocationLayers.Text);
            ind.Decimals = 0;
            return ind;
        }

        /// <summary>
        /// Narrows the total amount indicator to the selected subregions, creates the report, then
        /// sets the formula back. The formula set back is the one with any earlier Where clause
        /// removed, not the text first read.
        /// </summary>
        void UpdateTotalAmountIndicator()
        {
            ICVIndicator ind = null;
            string indNm = Allocator5Elements.GetTotalAmountIndicatorName(allocationLayerName);
            try
            {                
                //  Create the indicator
                if (_analysis.Indicators.Contains(_analysis.Indicators[indNm]))
                {
                    ind = _analysis.Indicators[indNm];                    
                }
                else
                {                    
                    ind = CreateTotalAmountIndicator();
                }
            }
            catch (Exception e)
            {
                string excMessage = CreateIndicatorException.CreateIndicatorMessage(ind);
                throw new Allocator5Exception(excMessage, e, ecv_ErrorLevel.Critical) { DisplayMessage = excMessage };
            }
            string oldFormulaString = ind.FormulaString;
            // if the formula has a where clause... remove it to do the test
            if(oldFormulaString.IndexOf(", Where") > -1)
            {
                int indOf = oldFormulaString.IndexOf(", Where");
                int len = (oldFormulaString.IndexOf(") )",indOf) + 3) - indOf;
                
                oldFormulaString = oldFormulaString.Remove(indOf, len);
            }

            // The new clause is inserted one character before the last ")". So "Sum ( [
            // Attribute:P:F ] )" becomes "Sum ( [ Attribute:P:F ], Where ( ([ Attribute:P:S ] =
            // "x") ) )".
            int formulaStrInd = oldFormulaString.LastIndexOf(")");
            string fieldName = "[ Attribute:" + allocationLayerName + ":" + cmbSubregionAttribute.Text + " ]";
            string appFormulaStr = ", Where ( ";
            int sel = 0;
            // Each selected subregion adds a test in parentheses. They are joined with " OR ", and
            // the last one closes the Where with " )".
            foreach(string selName in lstSubregionNames.SelectedItems)
            {
                sel++;
                if (sel == lstSubregionNames.SelectedItems.Count)
                {
                    appFormulaStr = appFormulaStr + "(" + fieldName + " = \"" + selName + "\") )";
                }
                else
                {
                    appFormulaStr = appFormulaStr + "(" + fieldName + " = \"" + selName + "\") OR ";
                }
            }
            // At this point, appFormulaStr looks something like:
            // ", Where ( ( [ Attribute:LandUse_V1:ID_A ] = "Lake" ) OR ( [ Attribute:LandUse_V1:ID_A ] = "Open" ) )"
            string tempFormulaString = oldFormulaString.Insert(formulaStrInd - 1, appFormulaStr);
            
            ind.SetFormulaString(tempFormulaString, true);
            // Create the actual report ...
            Allocator5Utility.CreateReport(this, _allocator5Settings, _settingsCollection.SuppressMessageBoxTitles, this.Analysis);
            // and then set it back to the old one...
            ind.SetFormulaString(oldFormulaString, false);
        }
        
        #endregion 
        #endregion
    }
}
