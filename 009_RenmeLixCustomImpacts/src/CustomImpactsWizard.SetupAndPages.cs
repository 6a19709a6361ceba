/*
 * Sets up the Custom Impacts wizard form and moves the user between its pages. Initialize loads
 * icons, colors, the editable classify table and the formula tools, and OnLoad picks the starting
 * layers and the distance units from the base scenario's map. The page handlers cancel the
 * wizard's own navigation and jump to pages by hand. On the model-type page the checked radio
 * button enables one input page and fills its combo boxes; each input page's Next records
 * _PreviousPage, builds the output summary and opens the outputs page, whose Back clears the
 * summary lists and returns to the enabled input page. QueryForDistinctAttributeValues fills
 * _DistinctAttr with an attribute's distinct values or equal-interval class breaks, and
 * AddSummaryRow adds summary lines and marks charts to draw.
 */
using System;
using System.Drawing;
using System.Collections;
using System.Collections.Generic;
using System.ComponentModel;
using System.Windows.Forms;
using System.Data;

using ESRI.ArcGIS.Geodatabase;
using ESRI.ArcGIS.Carto;
using ESRI.ArcGIS.esriSystem;

using RenmeLix.Analysis;
using RenmeLix.BasicUI;

using ActiproSoftware.Wizard;

namespace RenmeLix.CustomImpacts
{
    public partial class CustomImpactsWizard : System.Windows.Forms.Form
    {
        /// <summary>
        /// Prepares the form's look, the classify grid, the tooltip timer, and the formula parser
        /// and error collector from the analysis's formula engine. A failure at any step shows one
        /// error dialog and skips every step after it.
        /// </summary>
        void Initialize()
        {
            try {
                Icon = CIResourceLoader.LoadIcon("CV.ico");
                // The title is the loaded title text followed directly by the analysis component's
                // name; no separator is added here.
                lblScreenTitle.Text = CIResourceLoader.LoadString("title_CustomImpactsIn") + ((ICVAnalysisComponent)Analysis).Name;
                BackColor = CIResourceLoader.GetColor("formbg");
                wzdCImpacts.BackColor = BackColor;
                wzdCImpacts.HeaderImage = CIResourceLoader.LoadBitmap("45x45_new.gif");
                btnHelp.Image = CIResourceLoader.LoadBitmap("Help-16.gif");
                wzdCImpacts.PageCaptionOffset = 50;
                wzdCImpacts.PageDescriptionOffset = 66;
                pctReport.Image = CIResourceLoader.LoadBitmap("CustomImpact-32.gif");
                pctReport.Visible = true;
                pctReport.BringToFront();

                // The returned table is ignored here, because CreateDataTable itself stores it in
                // _ClassifyDataTable and binds it to dgClassify.
                CreateDataTable();

                // AutoReset is false, so the timer fires once, 6000 ms after each start, and its
                // handler clears the remembered tooltip row.
                _ToolTipTimer.Elapsed += new System.Timers.ElapsedEventHandler(_ToolTipTimer_Elapsed);
                _ToolTipTimer.Interval = 6000;
                _ToolTipTimer.AutoReset = false;
                
                _Parser = _Analysis.FormulaEngine.CreateFormulaParser();
                _Errors = _Analysis.FormulaEngine.CreateErrorCollector();
            }
            catch(Exception ex) {
                RenmeLix.BasicUI.CVError.ShowError(this, "Error loading Custom Impacts Wizard", ex);
            }
        }
    
        void _ToolTipTimer_Elapsed(object sender, System.Timers.ElapsedEventArgs e)
        {
            // Resets the tooltip row to -1 once the tooltip time has run out.
            _iTipRow = -1;
        }

        /// <summary>
        /// Builds the two-column "Classify" table, with attribute values as the key and an editable
        /// class name, and binds it to dgClassify. It then adds a table style that widens both grid
        /// columns. It returns the table, or null if building threw before the table was created,
        /// after showing an error dialog.
        /// </summary>
        private DataTable CreateDataTable()
        {
            DataTable table = null;
            DataColumn column = null;
            DataColumn classColumn = null;

            System.Type type = null;

            try{
                // string datatype 
                type = System.Type.GetType("System.String");
            
                // Attribute Values
                column = new DataColumn("Attribute Values", type);
                // The value column is the primary key and is read-only and unique, so each
                // distinct attribute value has exactly one row and the grid cannot change it; only
                // the class name beside it is editable.
                column.AllowDBNull = false;
                column.Caption = "Attribute Values";
                column.DefaultValue = "";
                column.ReadOnly = true;
                column.Unique = true;

                List<DataColumn> columns = new List<DataColumn>();

                classColumn = new DataColumn("Name of Class", type);
                classColumn.AllowDBNull = false;
                classColumn.Caption = "Name of Class";
                classColumn.DefaultValue = "";
                classColumn.ReadOnly = false;
                classColumn.Unique = false;

                table = new DataTable("Classify");

                table.Columns.Add(column);
                foreach (DataColumn col in columns)
                    table.Columns.Add(col);
                table.Columns.Add(classColumn);

                // With AllowNew false the grid offers no blank row for typing new values, so rows
                // come only from code.
                table.DefaultView.AllowNew = false;
                table.PrimaryKey = new DataColumn[] { table.Columns["Attribute Values"] };

                _ClassifyDataTable = table;
                // Tag reads DISABLED only while the data source is being swapped, and reads
                // ENABLED again once binding is done.
                dgClassify.Tag = "DISABLED";
                dgClassify.DataSource = _ClassifyDataTable;
                dgClassify.Tag = "ENABLED";
                dgClassify.Refresh();

                // Create a DataGrid table style.
                DataGridTableStyle myTableStyle = new DataGridTableStyle();
                // The style's MappingName must equal the table name "Classify" for the grid to
                // apply it, and the width settings below look the style up by that same name.
                myTableStyle.MappingName = "Classify";

                // Set other properties.
                dgClassify.TableStyles.Clear();
                dgClassify.TableStyles.Add(myTableStyle);

                DataGridLabelNameColumn textColumn = new DataGridLabelNameColumn(_FormsMgr);
                textColumn.HeaderText = "Attribute Values";
                textColumn.MappingName = "Attribute Values";
                textColumn.Width = 80;
                
                DataGridLabelNameColumn classifyColumn = new DataGridLabelNameColumn(_FormsMgr);
                classifyColumn.HeaderText = "Name of Class";
                classifyColumn.MappingName = "Name of Class";
                classifyColumn.Width = 80;

                // Both visible columns end up 180 pixels wide; the column styles are found by
                // mapping names that match the table's column names.
                dgClassify.TableStyles["Classify"].GridColumnStyles["Attribute Values"].Width = 180;
                dgClassify.TableStyles["Classify"].GridColumnStyles["Name of Class"].Width = 180;
            }
            catch (Exception ex){
                RenmeLix.BasicUI.CVError.ShowError(this, "Error with Creating Classify Data Table", ex);
            }

            return table;
        }

        /// <summary>
        /// The name of the layer the impact is computed on. Setting it also pushes the same name to
        /// every CILayerItem in _colLyrs_SLand, so those items stay in step.
        /// </summary>
        internal string BuildingsLayer
        {
            get
            {
                return _BuildingsLayer;
            }
            set
            {
                _BuildingsLayer = value;
                // Apply changes to production layers

                foreach (CILayerItem cili in _colLyrs_SLand)
                {
                    cili.BuildingsLayer = _BuildingsLayer;

                }
            }
               
        }

        private void btnHelp_Click(object sender, System.EventArgs e)
        {
            // Shows help on the topic currently held in _HelpTopic.
            OnHelp(_HelpTopic);
        }

        /// <summary>
        /// Runs as the form loads: it sets the starting layers, then the distance units, then help.
        /// The units box starts with _sDEFAULTUNITS and is switched to the map's own units when
        /// they are one of the five handled kinds, so a map in meters shows "meters". A map in feet
        /// gets _sDEFAULTUNITS again, and any other unit leaves _sMAPUNITS as it was.
        /// </summary>
        protected override void OnLoad(EventArgs e)
        {
            try
            {
                SetStartingLayers();

                cboPOI_Units.Text = _sDEFAULTUNITS;

                // Set the initial distance units
                switch (((IMap)this.Analysis.Scenarios.BaseScenario.Map).MapUnits)
                {
                    case esriUnits.esriFeet:
                        _sMAPUNITS = _sDEFAULTUNITS;
                        break;
                    case esriUnits.esriKilometers:
                        _sMAPUNITS = "kilometers";
                        break;
                    case esriUnits.esriMeters:
                        _sMAPUNITS = "meters";
                        break;
                    case esriUnits.esriMiles:
                        _sMAPUNITS = "miles";
                        break;
                    case esriUnits.esriYards:
                        _sMAPUNITS = "yards";
                        break;
                }
                
                // An empty _sMAPUNITS keeps the default units already placed in the box.
                if (_sMAPUNITS != "")
                {
                    cboPOI_Units.Text = _sMAPUNITS;
                }

                SetHelp();
            }
            catch(Exception ex) {
                RenmeLix.BasicUI.CVError.ShowError(this, CIResourceLoader.LoadString("err_OnLoad"), ex);
            }
        }

        private void wzdCImpacts_AfterPageSelect(object sender, EventArgs e)
        {
            // SetHelp runs after every page change, as it does in OnLoad, so help follows the page
            // now shown.
            SetHelp();
        }
        
        /// <summary>
        /// Runs the impact processing between the decision tool's start and finish calls. If
        /// processing throws, the finish call is skipped and an error dialog is shown instead.
        /// </summary>
        private void wzdCImpacts_FinishButtonClick(object sender, EventArgs e)
        {
            try
            {
                _Analysis.DecisionToolStart(CustomImpactsDecisionTool.ToolName);
                ProcessCustomImpacts();
                _Analysis.DecisionToolFinish(CustomImpactsDecisionTool.ToolName, true);

            }
            catch (Exception ex)
            {
                RenmeLix.BasicUI.CVError.ShowError(this, CIResourceLoader.LoadString("err_wzdCImpacts_FinishButtonClick"), ex);
            }

        }

        /// <summary>
        /// Acts only while the first page is selected: it enables the model-type page, cancels the
        /// wizard's default step and moves straight to that page.
        /// </summary>
        private void wzdIndexPage_NextButtonClick(object sender, WizardPageCancelEventArgs e)
        {
            if (wzdCImpacts.SelectedIndex == 0) 
            {
                wzdModelType.Enabled = true;
                e.Cancel = true;
                wzdCImpacts.SelectedPage = wzdModelType;

            }
        }

        private void layerComboBox_SelectedIndexChanged(object sender, EventArgs e)
        {
            try
            {
                // Null, blank or whitespace-only text is ignored, so the buildings layer and the
                // layer items it is pushed to keep the last real name.
                if (layerComboBox.Text != null)
                {
                    if (layerComboBox.Text.Trim() != "")
                    {
                        this.BuildingsLayer = layerComboBox.Text;
                    }
                }
            }
            catch (Exception ex)
            {
                RenmeLix.BasicUI.CVError.ShowError(this, CIResourceLoader.LoadString("err_layerComboBox_SelectedIndexChanged"), ex);
            }
        }

        /// <summary>
        /// Acts only when the wizard reports index 0. The page labels get the current impact name,
        /// then all six input pages are disabled and only the page matching the checked radio
        /// button is enabled, filled and shown. The outputs page's Back relies on this to find its
        /// way back. If no radio button is checked, the move is still cancelled and the page stays.
        /// </summary>
        private void wzdModelType_NextButtonClick(object sender, WizardPageCancelEventArgs e)
        {
            if (wzdCImpacts.SelectedIndex == 0)
            {
                setCustomImpactLabel();
                wzdCountFeaturesLoc.Enabled = false;
                wzdCountItems.Enabled = false;
                wzdAddAmtsPerFeature.Enabled = false;
                wzdAddAmts2.Enabled = false;
                wzdClassifyAndCount.Enabled = false;
                wzdClassifyAndCountBy.Enabled = false;

                try
                {
                    e.Cancel = true;

                    if (featuresBasedRadioBtn.Checked == true)
                    {
                        setUpComboBoxLayers(_alAssumptions, assumptionComboBox);
                        layerIntersectcomboBox.SelectedIndex = 0;
                        wzdCountFeaturesLoc.Enabled = true;
                        wzdCImpacts.SelectedPage = wzdCountFeaturesLoc;
                    }
                    else if (itemsRadioBtn.Checked == true)
                    {
                        setUpComboBoxLayers(_alDynamicLayers, featureComboBox);
                        setUpComboBoxLayers(_alAssumptions, assumpComboBox2);
                        // Item counting starts from the exact-number option with a count of 1.
                        useExactNumRadioBtn.Checked = true;
                        useExactNumTextBox.Text = "1";
                        wzdCountItems.Enabled = true;
                        wzdCImpacts.SelectedPage = wzdCountItems;
                    }
                    else if (perFeatureAttrRadioBtn.Checked == true)
                    {
                        setUpComboBoxLayers(_alDynamicLayers, layerComboBox_addAmts);
                        setUpComboBoxLayers(_alAssumptions, assumptionComboBox_addAmts);
                        exactNumRadioBtn_addAmts.Checked = true;
                        exactNumTextBox_addAmts.Text = "1";
                        PromptConversions();
                        wzdAddAmts2.Enabled = true;
                        wzdCImpacts.SelectedPage = wzdAddAmts2;
                    }
                    else if (classifyByAttrRadioBtn.Checked == true)
                    {
                        setUpComboBoxLayers(_alDynamicLayers, layerComboBox_classify);
                        // Class counts 1 to 20 are offered, and on the first pass index 4 selects
                        // 5 classes.
                        for (int i = 1; i <= 20; i++)
                        {
                            numClasses_ComboBox.Items.Add(i);
                        }
                        numClasses_ComboBox.SelectedIndex = 4;
                        classifyExistingAttrRadioBtn.Checked = true;
                        wzdClassifyAndCount.Enabled = true;
                        wzdCImpacts.SelectedPage = wzdClassifyAndCount;
                    }
                    else if (classifyByProxRadioBtn.Checked == true)
                    {
                        setUpComboBoxLayers(_alDynamicLayers, layerComboBox_classifyProx);
                        // The layer to classify comes from _alDynamicLayers, and the layer it is
                        // classified by nearness to comes from _alLayers.
                        setUpComboBoxLayers(_alLayers, layerComboBox_classifyNear);
                        wzdClassifyAndCountBy.Enabled = true;
                        wzdCImpacts.SelectedPage = wzdClassifyAndCountBy;

                    }
                }
                catch (Exception ex)
                {
                    RenmeLix.BasicUI.CVError.ShowError(this, CIResourceLoader.LoadString("err_wzdModelType_NextButtonClick"), ex);
                }

            }
        }

        /// <summary>
        /// Fills the combo box from the given list through ListComponents and selects the first
        /// entry. If the list is empty it clears the text instead, so no stale name stays in the
        /// box.
        /// </summary>
        private void setUpComboBoxLayers(ArrayList layers,System.Windows.Forms.ComboBox comboBox)
        {
            ListComponents(layers, comboBox, true);
           
            if (comboBox.Items.Count > 0)
                comboBox.SelectedIndex = 0;
            else
                comboBox.Text = "";

        }

        private void wzdModelType_BackButtonClick(object sender, WizardPageCancelEventArgs e)
        {
            // Cancelling without choosing a page keeps the user on the model-type page.
            e.Cancel = true;
        }

        /// <summary>
        /// Copies the impact name typed on the model-type page to seven page labels, the last of
        /// them on the outputs page.
        /// </summary>
        private void setCustomImpactLabel()
        {
            lblCustomImpactPg1.Text = _CustomImpactName;
            lblCustomImpactPg2.Text = _CustomImpactName;
            lblCustomImpactPg3.Text = _CustomImpactName;
            lblCustomImpactPg4.Text = _CustomImpactName;
            lblCustomImpactPg5.Text = _CustomImpactName;
            lblCustomImpactPg6.Text = _CustomImpactName;
            lblCustomImpactOutputPg.Text = _CustomImpactName;
        }

        private void MakeLayerDynamic()
        {
        }



        /// <summary>
        /// Checks and tidies a numeric box. After VerifyNumeric, a lone minus becomes 0, a negative
        /// value is made positive, and the text is rewritten in the double's own string form, so
        /// "-2.50" becomes "2.5". A box left blank is reset to 1. Parsing and formatting use the
        /// current culture.
        /// </summary>
        private void VerifyNumericTextEntries2(object sender, System.EventArgs e)
        {

            VerifyNumeric((TextBox)sender);
            if (((TextBox)sender).Text.Trim() != "")
            {
                if (((TextBox)sender).Text.Trim() == "-")
                {
                    ((TextBox)sender).Text = "0";
                }
                if (Convert.ToDouble(((TextBox)sender).Text)< 0)
                {
                    ((TextBox)sender).Text = Convert.ToString(Convert.ToDouble(((TextBox)sender).Text) * -1);
                }
                ((TextBox)sender).Text = Convert.ToString(Convert.ToDouble(((TextBox)sender).Text));
            }
            else
            {
                ((TextBox)sender).Text = "1";
            }

         }

        private void customImpactTextBox_TextChanged(object sender, EventArgs e)
        {
            // Keeps _CustomImpactName in step with each change to the box, so setCustomImpactLabel
            // copies the latest name.
            _CustomImpactName = customImpactTextBox.Text;

        }

        private void wzdCountFeaturesLoc_NextButtonClick(object sender, WizardPageCancelEventArgs e)
        {
            try
            {
                e.Cancel = true;
                if (exactNumTextBox.Text != "")
                {
                    _DISTNEAR.Units = cboPOI_Units.Text;
                    _DISTNEAR.MaxValue = Convert.ToDouble(exactNumTextBox.Text);
                    _DISTNEAR.MaxLabel = exactNumTextBox.Text;
                }
                _PreviousPage = "wzdCountFeaturesLoc";
                GenerateOutputSummary();
                wzdCImpacts.SelectedPage = wzdOutputs;
            }
            catch (Exception ex)
            {
                RenmeLix.BasicUI.CVError.ShowError(this, CIResourceLoader.LoadString("err_wzdCountFeaturesLoc_NextButtonClick"), ex);
            }
        }

        private void wzdCountFeaturesLoc_BackButtonClick(object sender, WizardPageCancelEventArgs e)
        {
            e.Cancel = true;
            // Going back re-enables the model-type page before showing it.
            wzdModelType.Enabled = true;
            wzdCImpacts.SelectedPage = wzdModelType;

        }

        private void wzdCountItems_NextButtonClick(object sender, WizardPageCancelEventArgs e)
        {
            try
            {
                e.Cancel = true;
                // Item counting stores no values here; it records the page and goes straight to
                // the summary.
                _PreviousPage = "wzdCountItems";
                GenerateOutputSummary();
                wzdCImpacts.SelectedPage = wzdOutputs;
            }
            catch (Exception ex)
            {
                RenmeLix.BasicUI.CVError.ShowError(this, CIResourceLoader.LoadString("err_wzdCountItems_NextButtonClick"), ex);
            }
        }

        private void wzdCountItems_BackButtonClick(object sender, WizardPageCancelEventArgs e)
        {
            e.Cancel = true;
            wzdCImpacts.SelectedPage = wzdModelType;

        }

        private void wzdAddAmtsPerFeature_NextButtonClick(object sender, WizardPageCancelEventArgs e)
        {
            e.Cancel = true;
            _PreviousPage = "wzdAddAmtsPerFeature";
            GenerateOutputSummary();
            wzdCImpacts.SelectedPage = wzdOutputs;
        }

        private void wzdAddAmtsPerFeature_BackButtonClick(object sender, WizardPageCancelEventArgs e)
        {
            e.Cancel = true;
            wzdCImpacts.SelectedPage = wzdModelType;
        }

        private void wzdAddAmts2_NextButtonClick(object sender, WizardPageCancelEventArgs e)
        {
            e.Cancel = true;
            _PreviousPage = "wzdAddAmts2";
            GenerateOutputSummary();
             wzdCImpacts.SelectedPage = wzdOutputs;
        }

        private void wzdAddAmts2_BackButtonClick(object sender, WizardPageCancelEventArgs e)
        {
            e.Cancel = true;
            // The to-units list is emptied on the way back to the model-type page.
            cboAddAmts_ToUnits.Items.Clear();
            wzdCImpacts.SelectedPage = wzdModelType;
        }

        /// <summary>
        /// Builds the class values before the summary. In distribution mode they are the class
        /// names the user typed in the classify table. Otherwise the distinct values are queried;
        /// when the source reports more than 20, the user is asked, and any answer but Yes keeps
        /// the wizard on this page. The flag is cleared before asking, so a later pass starts
        /// clear.
        /// </summary>
        private void wzdClassifyAndCount_NextButtonClick(object sender, WizardPageCancelEventArgs e)
        {
            e.Cancel = true;
            _PreviousPage = "wzdClassifyAndCount";
            if (classifyDistributionRadioBtn.Checked == true)
            {
              
                _DistinctAttr.Clear();
                foreach(DataRow dr in _ClassifyDataTable.Rows)
                {
                    // ItemArray[1] is the Name of Class column, the second column added to the
                    // table.
                    _DistinctAttr.Add(dr.ItemArray[1]);
                }
            }
            else
            {
                QueryForDistinctAttributeValues(_BuildingsLayer, attributeComboBox_classify.Text);
                if (over20values == true)
                {
                    over20values = false;
                    if (RenmeLix.BasicUI.MessageBox.Show(
                            this,
                            CIResourceLoader.CreateString("msg_msg_over20", System.Environment.NewLine),
                            CIResourceLoader.LoadString("msg_title_over20"),
                            MessageBoxButtons.YesNo,
                            MessageBoxIcon.Asterisk,
                            MessageBoxDefaultButton.Button1
                        ) != DialogResult.Yes)
                    {
                            e.Cancel = true;
                            return;
                    }
                }
            }
            GenerateOutputSummary();
            wzdCImpacts.SelectedPage = wzdOutputs;
        }

        private void wzdClassifyAndCount_BackButtonClick(object sender, WizardPageCancelEventArgs e)
        {
            e.Cancel = true;

            wzdCImpacts.SelectedPage = wzdModelType;
        }

        private void wzdClassifyAndCountBy_NextButtonClick(object sender, WizardPageCancelEventArgs e)
        {
            e.Cancel = true;
            // _PreviousPage must be set before the query, because the query checks it to keep the
            // raw distinct values instead of turning them into equal-interval breaks.
            _PreviousPage = "wzdClassifyAndCountBy";
            QueryForDistinctAttributeValues(_SecondLayer, attrComboBox_classify.Text);
            GenerateOutputSummary();
            wzdCImpacts.SelectedPage = wzdOutputs;
        }

        private void wzdClassifyAndCountBy_BackButtonClick(object sender, WizardPageCancelEventArgs e)
        {
            e.Cancel = true;
            wzdCImpacts.SelectedPage = wzdModelType;
        }

        /// <summary>
        /// Clears and refills _DistinctAttr for the named layer's attribute. Boolean attributes
        /// give "Yes" and "No". String attributes, and any attribute in distribution mode, are read
        /// row by row through a cursor, as are numeric attributes of feature classes. Numeric
        /// attributes of other sources use the unique-value helper capped at 20, with a second call
        /// capped at 21 only to tell whether more than 20 values exist.
        /// </summary>
        private void QueryForDistinctAttributeValues(string layerName, string attributeName)
        {
            int count = 0;
            int index = 0;
            object obj = null;
            ICursor cursor = null;
            IRow row = null;
            ICollection icollect20 = null;
            ICollection icollect21 = null;
            _DistinctAttr.Clear();
            _Attribute = Analysis.Layers[layerName].Attributes[attributeName];
            if (_Attribute != null)
            {
                if (_Attribute.IsBoolean == true)
                {
                    _DistinctAttr.Add("Yes");
                    _DistinctAttr.Add("No");
                }
                else
                {
                    if (_Attribute.DataType == ecv_FieldType.String || classifyDistributionRadioBtn.Checked == true)
                    {
                        cursor = RenmeLix.Analysis.ArcHelper.QueryDataset(_Attribute.Layer.GetArcLayer(), "", _Attribute.FieldName, true);
                    }
                    else if (_Attribute.Layer.SourceType != ecv_DatasetType.FeatureClass)
                    {
                        icollect20 = RenmeLix.Analysis.ArcHelper.GetUniqueValues((ITable)_Attribute.Layer.GetArcLayer(), _Attribute.FieldName, 20);
                        icollect21 = RenmeLix.Analysis.ArcHelper.GetUniqueValues((ITable)_Attribute.Layer.GetArcLayer(), _Attribute.FieldName, 21);
                    }
                    else
                    {
                        cursor = RenmeLix.Analysis.ArcHelper.QueryDataset(_Attribute.Layer.GetArcLayer(), "", _Attribute.FieldName, true);
                    }
                    // _NumericAttr is only cleared here; this method never sets it back to true.
                    if (_Attribute.DataType == ecv_FieldType.String)
                    {
                        _NumericAttr = false;
                    }

                    // The attribute's decimal count is used below to round values from the
                    // unique-value helper.
                    int decimals = _Attribute.Decimals;
                    
                    // Nulls and database nulls are skipped. After the last row, the cursor is
                    // released through Marshal.ReleaseComObject, so the COM cursor does not wait
                    // for garbage collection.
                    if (cursor != null)
                    {
                        index = cursor.FindField(_Attribute.FieldName);
                        row = cursor.NextRow();
                        while (row != null)
                        {
                            obj = row.get_Value(index);
                            // Duplicates are found by string form, so the values are kept as
                            // strings, as the summary's class names are read.
                            if (obj != null &&  ! DBNull.Value.Equals(obj) && ! _DistinctAttr.Contains(obj.ToString()))
                            {
                                _DistinctAttr.Add(obj.ToString());
                                count = count + 1;
                            }
                            row = cursor.NextRow();
                        }

                        System.Runtime.InteropServices.Marshal.ReleaseComObject(cursor);

                    }
                    else if (icollect20 != null) //cursor == null
                    {
                        
                        // Unique values are added as they come. When _NumericAttr is set, each one
                        // is rounded to the attribute's decimals and stored as a string, so
                        // 3.14159 with 2 decimals becomes "3.14".
                        foreach(object o in icollect20)
			            {		
                            object objValue = o;
                            if (_NumericAttr)
                            {
                                double dValue = Convert.ToDouble(o);
                                dValue = Math.Round(dValue, decimals);
                                objValue = dValue.ToString();
                            }
                            _DistinctAttr.Add(objValue);
                            

                        }
                    

                    }
                }

                //For large numbers of values (only available for those sources that have this far to supply this kind of information) ask for confirmation to proceed)
                if (classifyExistingAttrRadioBtn.Checked == true || _PreviousPage == "wzdClassifyAndCountBy")
                {
                    // In existing-attribute mode, and for the proximity page, the raw distinct
                    // values are kept and the method returns here. over20values is set only when
                    // the call capped at 21 returned 21 values, so at least 21 exist. Sources read
                    // by cursor leave icollect21 null and return without touching the flag.
                    if (icollect21 != null)
                    {
                        if (icollect21.Count == 21)
                        {
                            over20values = true;
                          
                            return;
                        }
                        else
                        {
                            over20values = false;
                            return;
                        }
                    }
                    else
                        return;
                        
                }

            }

            // Cases that reach this point turn the values into equal-interval class breaks. After
            // sorting with DoubleComparer, the first and last entries serve as minimum and
            // maximum, and each break is min + interval × i for i from 1 to the class count.
            // Values from 10 to 50 with 4 classes give an interval of 10 and breaks "20", "30",
            // "40", "50"; the minimum itself is not a break.
            _DistinctAttr.Sort(new CustomImpacts.DoubleComparer());
            double interval = 0;
            // The class count is read from the text of numClasses_ComboBox. With 0 the interval
            // stays 0 and the loop adds nothing, leaving an empty list.
            int nclasses = Convert.ToInt32(numClasses_ComboBox.Text);
            if (_DistinctAttr.Count > 0)
            {
                if (nclasses != 0)
                    interval = (((Convert.ToDouble(_DistinctAttr[_DistinctAttr.Count - 1])) - (Convert.ToDouble(_DistinctAttr[0]))) / nclasses);
                ArrayList newDistinctAttr = new ArrayList();
                for (int i = 1; i <= nclasses; i++)
                {
                    double val = ((Convert.ToDouble(_DistinctAttr[0]) + (interval * i)));
                    newDistinctAttr.Add(val.ToString());
                }
                _DistinctAttr.Clear();
                _DistinctAttr = newDistinctAttr;
            }
        
        }

        /// <summary>
        /// Clears the four summary lists before leaving the outputs page. It then returns to the
        /// first input page still enabled, checked in a fixed order; the model-type page's Next
        /// enables only one of them.
        /// </summary>
        private void wzdOutputs_BackButtonClick(object sender, WizardPageCancelEventArgs e)
        {
            e.Cancel = true;
            foreach (ListViewItem lvi in lstvwAssumptionsOut.Items)
            {
                lstvwAssumptionsOut.Items.Remove(lvi);
            }
            foreach (ListViewItem lvi in lstvwAttributesOut.Items)
            {
                lstvwAttributesOut.Items.Remove(lvi);
            }
            foreach (ListViewItem lvi in lstvwChartsOut.Items)
            {
                lstvwChartsOut.Items.Remove(lvi);
            }
            foreach (ListViewItem lvi in lstvwIndicators.Items)
            {
                lstvwIndicators.Items.Remove(lvi);
            }
            if (wzdCountFeaturesLoc.Enabled == true)
            {
                wzdCImpacts.SelectedPage = wzdCountFeaturesLoc;
            }
            else if (wzdCountItems.Enabled == true)
            {
                wzdCImpacts.SelectedPage = wzdCountItems;
            }
            else if (wzdAddAmtsPerFeature.Enabled == true)
            {
                wzdCImpacts.SelectedPage = wzdAddAmtsPerFeature;
            }
            else if (wzdAddAmts2.Enabled == true)
            {
                wzdCImpacts.SelectedPage = wzdAddAmts2;
            }
            else if (wzdClassifyAndCount.Enabled == true)
            {
                wzdCImpacts.SelectedPage = wzdClassifyAndCount;
            }
            else if (wzdClassifyAndCountBy.Enabled == true)
            {
                wzdCImpacts.SelectedPage = wzdClassifyAndCountBy;
            }
        }

        private string AddSummaryRow(string sLookupName, ListView theListView)
        {
          // Shorthand for the three-argument form with no substitution text.
          return AddSummaryRow(sLookupName, theListView, "");
        }

        /// <summary>
        /// Adds one line to the given summary list and returns its description. With no sub name
        /// the resource text is loaded as is; otherwise the resource is formatted with sSubName.
        /// The "CustomImpact Assumption - " prefix is stripped, and lines in lstvwAttributesOut are
        /// written as "layer:description" using _BuildingsLayer. The returned description never
        /// carries that layer prefix.
        /// </summary>
        private string AddSummaryRow(string sLookupName, ListView theListView, string sSubName)
        {
            string sDescr = null;
            try
            {
                if (sSubName == "")
                {
                    sDescr = CIResourceLoader.LoadString(sLookupName);
                }
                else
                {
                    sDescr = CIResourceLoader.CreateString(sLookupName,sSubName);
                }

                sDescr = sDescr.Replace("CustomImpact Assumption - ", "");
                

                string attrOut = "";
                if (theListView.Name == "lstvwAttributesOut")
                {
                    attrOut = _BuildingsLayer + ":" + sDescr;
                }

                ListViewItem lvItem;
                if (attrOut != "")
                {
                    lvItem = new ListViewItem(attrOut);
                }
                else
                {
                    lvItem = new ListViewItem(sDescr);
                }
                theListView.Items.AddRange(new ListViewItem[] { lvItem });

                // Both sides of & are evaluated. The key test uses the stripped description, so a
                // chart is marked to draw only when its key matches the text without the prefix
                // and the target is the charts list.
                if (_htCharts.ContainsKey(sDescr) & theListView.Name == lstvwChartsOut.Name)
                {   
                    ((ChartProps)_htCharts[sDescr]).Draw = true;                     
                }

            }
            catch (Exception ex)
            {
                // On error the dialog is shown and whatever description was built so far is
                // returned, which is null if the lookup itself failed.
                RenmeLix.BasicUI.CVError.ShowError(this, CIResourceLoader.LoadString("err_AddSummaryRow"), ex);
            }


            return sDescr;
            
        }

         /// <summary>
         /// Works like the single sub-name form, but formats the resource with an array of
         /// substitution values.
         /// </summary>
         private string AddSummaryRow(string sLookupName, ListView theListView, string[] sSubNames)
        {
            string sDescr = null;
            try
            {
                if (sSubNames.Length < 0)
                {
                    sDescr = CIResourceLoader.LoadString(sLookupName);
                }
                else
                {
                    sDescr = CIResourceLoader.CreateString(sLookupName, sSubNames);
                }

                sDescr = sDescr.Replace("CustomImpact Assumption - ", "");


                string attrOut = "";
                if (theListView.Name == "lstvwAttributesOut")
                {
                    attrOut = _BuildingsLayer + ":" + sDescr;
                }

                ListViewItem lvItem;
                if (attrOut != "")
                {
                    lvItem = new ListViewItem(attrOut);
                }
                else
                {
                    lvItem = new ListViewItem(sDescr);
                }
                theListView.Items.AddRange(new ListViewItem[] { lvItem });

                if (_htCharts.ContainsKey(sDescr) & theListView.Name == lstvwChartsOut.Name)
                {
                    ((ChartProps)_htCharts[sDescr]).Draw = true;
                }

            }
            catch (Exception ex)
            {
                RenmeLix.BasicUI.CVError.ShowError(this, CIResourceLoader.LoadString("err_AddSummaryRow"), ex);
            }

            return sDescr;
        }

        private void ApplySavedSettings()
        {
            try
            {
            }
            catch (Exception ex)
            {
                RenmeLix.BasicUI.CVError.ShowError(this, CIResourceLoader.LoadString("err_ApplySavedSettings"), ex);
            }

        }
    }
}
