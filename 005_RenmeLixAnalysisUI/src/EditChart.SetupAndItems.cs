/*
 * Sets up the chart-editing form and keeps its chart items and annotation lines in step with the
 * preview chart. Initialize fills in localized control text and combo contents, attaches the
 * preview chart, clears _bIgnoreChanges and then applies the stored defaults. Items added by name
 * or through selection dialogs all go through AddElement, which picks a color and may raise the
 * Y-axis text, and then AddItem. AddItem, moves and removals keep _Items, lstElements and
 * lstTargetLines aligned by index. _isAttrChart, set in SetAttributeChartControlsState, decides
 * which chart types and controls are offered, while _bIgnoreChanges and _bIgnoreColorChange are
 * raised while controls are changed from code.
 */
using System;
using System.Collections;
using System.Diagnostics;
using System.Windows.Forms;
using System.Drawing;
using System.Collections.Generic;

using ESRI.ArcGIS.Carto;
using ESRI.ArcGIS.Geodatabase;
using ESRI.ArcGIS.Geometry;
using ESRI.ArcGIS.Display;

using RenmeLix.Analysis;
using RenmeLix.Utility;
using RenmeLix.BasicUI;
using RenmeLix.TemplateUtil;

using System.Windows.Forms.DataVisualization.Charting;
using System.Diagnostics.CodeAnalysis;

using MessageBox = RenmeLix.BasicUI.MessageBox;
using MessageBoxButtons = System.Windows.Forms.MessageBoxButtons;
using MessageBoxIcon = System.Windows.Forms.MessageBoxIcon;


namespace RenmeLix.AnalysisUI
{
    public partial class EditChart : System.Windows.Forms.Form
    {

        private void Initialize()
        {
            //  set up UI controls
            Icon = CVResourceLoader.LoadIcon("CV.ico");

            this.BackColor = CVResourceLoader.GetColor("formbg");
            tabGeneral.BackColor = this.BackColor;
            tabData.BackColor = this.BackColor;
            tabAxes.BackColor = this.BackColor;
            tabAnnotation.BackColor = this.BackColor;
            cboColorScheme.Initialize();

            _TempChart.Dock = DockStyle.Fill;
            // Each title font is replaced only if that title exists, so a chart with no titles or
            // a single title is left as it is.
            if (_TempChart.Titles.Count > 0)
                _TempChart.Titles[0].Font = new Font(_TempChart.Titles[0].Font.FontFamily, 14);
            // The second title takes the first title's font family at size 10, so both titles
            // share one family and differ only in size (14 and 10).
            if (_TempChart.Titles.Count > 1)
                _TempChart.Titles[1].Font = new Font(_TempChart.Titles[0].Font.FontFamily, 10);
            if (_TempChart.Legends.Count > 0)
                _TempChart.Legends[0].Docking = Docking.Bottom;

            Tabs.BackColor = this.BackColor;

            if (_TempChart != null)
                _TempChart.MouseDown += new MouseEventHandler(this._TempChart_MouseDown);

            //  set English-language UI strings
            tabGeneral.Text = CVResourceLoader.LoadString("title_general");
            tabData.Text = CVResourceLoader.LoadString("title_data");
            tabAxes.Text = CVResourceLoader.LoadString("title_axes");
            tabAnnotation.Text = CVResourceLoader.LoadString("title_thresholdlines");
            tabTargets.Text = CVResourceLoader.LoadString("title_itemlines");
            grpPreview.Text = CVResourceLoader.LoadString("title_preview");

            ChartTips.SetToolTip(btnHelp, CVResourceLoader.LoadString("str_openhelp"));

            lblChartName.Text = CVResourceLoader.LoadString("str_name");
            lblSubtitle.Text = CVResourceLoader.LoadString("str_subtitle");
            lblType.Text = CVResourceLoader.LoadString("str_type");
            lblDecimals.Text = CVResourceLoader.LoadString("str_decimalplaces");
            chkDisplayValues.Text = CVResourceLoader.LoadString("btn_displayvalues");
            chkDisplayLegend.Text = CVResourceLoader.LoadString("btn_displaylegend");
            chk3D.Text = CVResourceLoader.LoadString("str_3d");
            chkVerticalLabels.Text = CVResourceLoader.LoadString("str_VerticalLabels");
            chkOutsideLabels.Text = CVResourceLoader.LoadString("str_OutsideLabels");
            chkRangeMarkers.Text = CVResourceLoader.LoadString("str_rangemarkers");
            lblNote.Text = CVResourceLoader.LoadString("str_chartnote");

            lblElementsInChart.Text = CVResourceLoader.LoadString("str_itemsinchart");
            lblColorScheme.Text = CVResourceLoader.LoadString("str_colorscheme");
            columnName.Text = CVResourceLoader.LoadString("str_name");
            columnType.Text = CVResourceLoader.LoadString("str_type");
            btnAddIndicator.Text = CVResourceLoader.LoadString("btn_addindicator");
            btnAddAssumption.Text = CVResourceLoader.LoadString("btn_addassumption");
            btnRemoveElement.Text = CVResourceLoader.LoadString("btn_remove");
            grpElement.Text = CVResourceLoader.LoadString("str_item");
            lblElementLabel.Text = CVResourceLoader.LoadString("str_name");
            lblElementColor.Text = CVResourceLoader.LoadString("str_color");
            btnAddAttribute.Text = CVResourceLoader.LoadString("btn_addattribute");
            pnlAttributeSort.Visible = false;
            pnlRange.Visible = false;

            grpYAxis.Text = CVResourceLoader.LoadString("str_yaxis");
            grpXAxis.Text = CVResourceLoader.LoadString("str_xaxis");
            chkYLabel.Text = CVResourceLoader.LoadString("str_label");
            lblYMin.Text = CVResourceLoader.LoadString("str_minimum");
            lblYMax.Text = CVResourceLoader.LoadString("str_maximum");
            chkYStep.Text = CVResourceLoader.LoadString("str_increment");
            chkYGrid.Text = CVResourceLoader.LoadString("btn_showgrid");
            chkXLabel.Text = CVResourceLoader.LoadString("str_label");
            chkXGrid.Text = CVResourceLoader.LoadString("btn_showgrid");
            chkShowXLabels.Checked = true; /*  enforcing check always on */

            lblAnnotation.Text = CVResourceLoader.LoadString("str_linesinchart");
            colLineName.Text = CVResourceLoader.LoadString("str_name");
            colLineType.Text = CVResourceLoader.LoadString("str_type");
            btnRemoveAnnotation.Text = CVResourceLoader.LoadString("btn_removeannotation");
            btnAddThresh.Text = CVResourceLoader.LoadString("btn_addthresh");
            btnAddStrip.Text = CVResourceLoader.LoadString("btn_addstrip");
            grpAnnotation.Text = CVResourceLoader.LoadString("title_line");
            lblAnnotPos.Text = CVResourceLoader.LoadString("str_position");
            lblAnnotLabel.Text = CVResourceLoader.LoadString("str_label");
            lblAnnotColor.Text = CVResourceLoader.LoadString("str_color");

            lstTargetLines.ShowItemToolTips = true;
            colTargetType.Text = CVResourceLoader.LoadString("str_itemline_colTargetType");
            colTargetItem.Text = CVResourceLoader.LoadString("str_itemline_colTargetItem");
            lblTargetLines.Text = CVResourceLoader.LoadString("str_itemline_lblTargetLines");
            grpTargetLines.Text = CVResourceLoader.LoadString("str_itemline_grpTargetLines");
            lblTargetPos.Text = CVResourceLoader.LoadString("str_itemline_lblTargetPos");
            lblTargetColor.Text = CVResourceLoader.LoadString("str_itemline_lblTargetColor");

            cboTargetPosition.FormsManager = _FormsMgr;
            cboTargetPosition.ForceNumeric = true;
            // Each target checkbox carries the ecv_ChartItemTarget value it stands for in its Tag,
            // so the kind of target can be read from the control itself.
            chkAddErrorLine.Tag = ecv_ChartItemTarget.ErrorLine;
            chkAddItemLine.Tag = ecv_ChartItemTarget.ItemLine;
            // The target position starts at the numeric value "0". ForceNumeric is set just above,
            // so free text typed in this box is treated as a number.
            cboTargetPosition.SelectValue("0");

            //  populate Type combo box
            foreach (ecv_ChartType iType in CVChartUIHelper.AllChartTypes)
            {
                // cboType holds the enum values themselves, in AllChartTypes order.
                // SetAttributeChartControlsState later swaps this list for AttributeChartTypes, so
                // the same index can mean a different type at different times.
                cboType.Items.Add(iType);
            }

            cboAnnotPos.FormsManager = _FormsMgr;
            cboAnnotPos.ForceNumeric = true;
            cboAnnotPos2.FormsManager = _FormsMgr;
            cboAnnotPos2.ForceNumeric = true;
            cboElementRangePosition.FormsManager = _FormsMgr;
            cboElementRangePosition.ForceNumeric = true;
            cboElementRangePosition.SelectValue("0");

            // ShowChartData runs here, before _Colors is filled and before _TempChart is placed in
            // grpPreview, so this first draw sees whatever items and colors exist at this point.
            ShowChartData();

            //  load graphics
            pctLogo.Image = CVResourceLoader.LoadBitmap("45x45.gif");

            //  fill initial colors collection
            _Colors.AddRange(new Color[] {Color.Red, Color.Blue, Color.Yellow, Color.Green, Color.Purple, Color.Brown, Color.Gray, Color.Pink, Color.LightBlue, Color.LightGreen});

            //  System.Windows.Forms.DataVisualization.Charting.Chart has no designer support
            grpPreview.Controls.Add(_TempChart);

            chkVerticalLabels.Visible = true;

            // The ignore flag is cleared before the defaults are applied, so the control
            // assignments in LoadDefaultSettings are not made under it.
            _bIgnoreChanges = false;
            LoadDefaultSettings();
        }

        /// <summary>
        /// Copies CVChartDefaultSettings into the form's controls. Range markers are always
        /// switched on, whatever the stored defaults say. The chart type is set by index through
        /// IndexOfChartType, because cboType holds enum values in list order.
        /// </summary>
        private void LoadDefaultSettings()
        {
            cboType.SelectedIndex = IndexOfChartType(CVChartDefaultSettings.DefaultChartType);
            txtDecimals.Text = CVChartDefaultSettings.DefaultDecimals.ToString();
            chk3D.Checked = CVChartDefaultSettings.Default3D;
            chkDisplayLegend.Checked = CVChartDefaultSettings.DefaultShowLegend;
            chkAutoAxis.Checked = CVChartDefaultSettings.DefaultAutoYSize;
            chkDisplayValues.Checked = CVChartDefaultSettings.DefaultShowValues;
            chkVerticalLabels.Checked = CVChartDefaultSettings.DefaultShowVerticalLabels;
            chkOutsideLabels.Checked = CVChartDefaultSettings.DefaultShowOutsideLabels;
            chkRangeMarkers.Checked = true;
            cboColorScheme.SelectedScheme = CVChartDefaultSettings.DefaultColorScheme;
            // DefaultFillPattern is one stored number that is read as a GradientStyle or as a
            // ChartHatchStyle, depending on DefaultFillIsGradient. If setting it throws, the
            // pattern combo simply keeps its current selection.
            try
            {
                if (CVChartDefaultSettings.DefaultFillIsGradient)
                    cboPattern.SelectedGradientPattern = (GradientStyle)CVChartDefaultSettings.DefaultFillPattern;
                else
                    cboPattern.SelectedHatchPattern = (ChartHatchStyle)CVChartDefaultSettings.DefaultFillPattern;
            }
            catch (Exception)
            {
                // Leave as is.
            }
        }

        /// <summary>
        /// Read-only access to the analysis held in _Analysis. Every lookup of indicators,
        /// assumptions and scenarios in this class goes through it.
        /// </summary>
        private ICVAnalysis Analysis
        {
            get { return _Analysis; }
        }

        public EditElementMode Mode
        {
            set { _Mode = value; }
            get { return _Mode; }
        }

        public ICVChart Chart
        {
            set { _Chart = value; }
            get { return _Chart; }
        }

        /// <summary>
        /// Write-only; the value is stored in _sInitialName for use elsewhere in the class.
        /// </summary>
        public string InitialName
        {
            set { _sInitialName = value; }
        }

        public string InitialSubTitle
        {
            set { _initialSubtitle = value; }
        }

        /// <summary>
        /// Resolves the scenario once and caches it in _CurrentScenario. On the first read it takes
        /// the active map's scenario when the active map is a scenario, otherwise the base
        /// scenario. Later reads return the cached value even if the active map has changed since.
        /// </summary>
        private ICVScenario DisplayScenario
        {
            get
            {
                if (_CurrentScenario == null)
                {
                    if (Analysis.ActiveMapIsScenario)
                        _CurrentScenario = Analysis.Scenarios[Analysis.ActiveMapName];
                    else
                        _CurrentScenario = Analysis.Scenarios.BaseScenario;
                }
                return _CurrentScenario;
            }
        }

        /// <summary>
        /// Adds the named indicator without selecting it. Any exception from the lookup or from
        /// AddElement is swallowed, so an unknown name or a failed add leaves the form unchanged
        /// and gives no message.
        /// </summary>
        public void AddIndicator(string sName)
        {
            ICVIndicator theIndicator = null;
            try
            {
                theIndicator = Analysis.Indicators[sName];
                if (theIndicator != null)
                    AddElement(theIndicator);
            }
            catch { }
        }

        /// <summary>
        /// Same as AddIndicator(string) but for assumptions. Failures are swallowed and the new
        /// item is not selected.
        /// </summary>
        public void AddAssumption(string sName)
        {
            ICVAssumption theAssumption = null;
            try
            {
                theAssumption = Analysis.Assumptions[sName];
                if (theAssumption != null)
                    AddElement(theAssumption);
            }
            catch { }
        }

        /// <summary>
        /// Lets the user pick one or more numeric assumptions. Each pick is added and selected in
        /// turn. A failure on one name shows an error box with the exception's message and stack
        /// trace, and the loop then carries on with the remaining names.
        /// </summary>
        private void AddAssumption()
        {
            SelectAssumption dlgSelectAssumption = new SelectAssumption(_FormsMgr);
            dlgSelectAssumption.OnlyNumeric = true;
            dlgSelectAssumption.MultiSelect = true;
            if (dlgSelectAssumption.ShowDialog(_FormsMgr.AppWindow) == DialogResult.OK)
            {
                foreach (string name in dlgSelectAssumption.AssumptionNames)
                {
                    try
                    {
                        ICVAssumption theAssumption = null;
                        theAssumption = Analysis.Assumptions[name];
                        if (theAssumption != null)
                            AddElement(theAssumption, true);
                    }
                    catch (Exception exception)
                    {
                        MessageBox.Show(this, "Error adding element", "Error", MessageBoxButtons.OK, MessageBoxIcon.Error, MessageBoxDefaultButton.Button1,
                            exception.Message + Environment.NewLine + exception.StackTrace, 400);
                    }
                }
            }
        }

        private void AddElement(ICVElement element)
        {
            AddElement(element, false);
        }

        /// <summary>
        /// The color comes from the selected scheme at the position the item will take. For
        /// example, with 3 items already in the chart and a 5-color scheme, the new item gets
        /// scheme color 3. Once the count reaches the scheme size, every further item gets
        /// DeepSkyBlue.
        /// </summary>
        private void AddElement(ICVElement element, bool bSelect)
        {
            int iItem = 0;
            Color color = new Color();
            double dMax = 0;
            double dMin = 0;

            CVColorScheme cs = cboColorScheme.SelectedScheme;
            iItem = _Items.Count;
            if (iItem < cs.Count)
                color = cs.GetColor(iItem);
            else
                color = Color.DeepSkyBlue;

            // The Y-axis range is adjusted only when the axis is set by hand and the chart is not
            // an attribute chart. The maximum text is raised when the element's maximum exceeds
            // the current axis maximum, or always for the first item. The minimum text is only
            // ever lowered. _isAttrChart is set inside AddItem, so when the first attribute is
            // added this test still sees the earlier state.
            if (!chkAutoAxis.Checked && !_isAttrChart)
            {
                dMax = GetMaxElementValue(element);
                if (dMax > _TempChartArea.AxisY.Maximum || _Items.Count == 0)
                    txtYMax.Text = dMax.ToString();
                dMin = GetMinElementValue(element);
                if (dMin < _TempChartArea.AxisY.Minimum)
                    txtYMin.Text = dMin.ToString();
            }

            // The Y label takes the element's units for the first item, or whenever the axis title
            // is empty. Otherwise an existing label is kept.
            if (_Items.Count == 0 || _TempChartArea.AxisY.Title.Length == 0)
                txtYLabel.Text = element.Units;
            
            GUIChartItem item = new GUIChartItem(element, color, element.Name);
            AddItem(item);
            AddAlertsForElement(element);
            // iItem was read before AddItem appended the item, so it is exactly the new item's
            // index in _Items and in lstElements.
            if (bSelect)
            {
                SelectElement(iItem);
                lstElements.Select();
            }
        }

        /// <summary>
        /// Lets the user pick several indicators. Names no longer in the analysis are skipped
        /// through the Contains check, and each error is reported without stopping the loop.
        /// </summary>
        private void AddIndicator()
        {
            SelectIndicator dlgSelectIndicator = new SelectIndicator(_FormsMgr);
            dlgSelectIndicator.MultiSelect = true;
            if (dlgSelectIndicator.ShowDialog(_FormsMgr.AppWindow) == DialogResult.OK)
            {
                foreach (string name in dlgSelectIndicator.IndicatorNames)
                {
                    try
                    {
                        if (Analysis.Indicators.Contains(name))
                            AddElement(Analysis.Indicators[name], true);
                    }
                    catch (Exception exception)
                    {
                        MessageBox.Show(this, "Error adding element", "Error", MessageBoxButtons.OK, MessageBoxIcon.Error, MessageBoxDefaultButton.Button1,
                            exception.Message + Environment.NewLine + exception.StackTrace, 400);
                    }
                }
            }
        }

        /// <summary>
        /// Adds a single existing numeric calculated attribute. When a new chart is being built, X
        /// labels are switched off first. Since btnAddAttribute is enabled only while the chart is
        /// empty, the attribute always becomes the first item.
        /// </summary>
        private void AddAttribute()
        {
            SelectCalculatedAttribute dlgSelectAttribute = new SelectCalculatedAttribute(_FormsMgr);
            dlgSelectAttribute.OnlyNumeric = true;
            dlgSelectAttribute.AllowNew = false;
            if (dlgSelectAttribute.ShowDialog(_FormsMgr.AppWindow) == DialogResult.OK)
            {
                ICVAttribute attribute = dlgSelectAttribute.GetElement() as ICVAttribute;
                if (attribute != null)
                {
                    if (_Mode == EditElementMode.NewElement)
                        chkShowXLabels.Checked = false;
                    AddElement(attribute, true);
                }
            }
        }

        /// <summary>
        /// Appends the item to _Items first and then adds matching rows to lstElements and
        /// lstTargetLines, so all three keep the same index. On any exception it removes whatever
        /// was added, resets to the non-attribute state, redraws the preview and rethrows to the
        /// caller.
        /// </summary>
        private void AddItem(GUIChartItem item)
        {
            ListViewItem listItem = null, targetItem = null;
            double yMax = 0;
            ICVScenario currentScenario = null;

            // Picks the scenario the same way as DisplayScenario, but without caching it. Target
            // values shown in the list are therefore read against the active map as it is right
            // now.
            if (Analysis.ActiveMapIsScenario)
                currentScenario = Analysis.Scenarios[Analysis.ActiveMapName];
            else
                currentScenario = Analysis.Scenarios.BaseScenario;

            int iItem = _Items.Count;
            _Items.Add(item);
            ICVAttribute attributeItem = item.Element as ICVAttribute;
            try
            {
                /*
                 * For attribute charts, there is no place where attribute chart-specific configuration
                 * for each item gets tracked; all the configuration is stored at the chart level. The
                 * approach taken here is to set control states when adding the first item. I say "first"
                 * because the charting dialog doesn't allow more than one attribute to be selected.
                 */
                SetAttributeChartControlsState(attributeItem != null);

                string sItemName = item.Element.Name;
                // Attribute rows are shown with their layer name in front. For example, an
                // attribute Area on layer Parcels is listed as "Parcels:Area".
                if (_isAttrChart)
                    sItemName = attributeItem.Layer.Name + ":" + sItemName;
                listItem = lstElements.Items.Add(sItemName);
                listItem.SubItems.Add(GUIHelper.GetElementTypeString(item.Element));
                
                // A new ListViewItem already has one subitem, so after the two additions the row
                // has three. Only indices 0 (name) and 1 (target type) are filled in. Tag keeps
                // the target value for the current scenario as a string.
                targetItem = new ListViewItem();
                targetItem.SubItems.Add("");
                targetItem.SubItems.Add("");
                targetItem.SubItems[0].Text = sItemName;
                targetItem.SubItems[1].Text = item.TargetType_DisplayName;
                targetItem.Tag = item.GetTargetScenarioValue(currentScenario).ToString();
                
                // add tooltip to the item
                if (item.TargetType != ecv_ChartItemTarget.None)
                {
                    // The tooltip is built from Tag, so it shows the same scenario value that was
                    // just stored.
                    targetItem.ToolTipText = CVResourceLoader.LoadString("str_value") + " = " + Convert.ToString(targetItem.Tag);
                }
                else
                {
                    targetItem.ToolTipText = ""; // no tip for the 'None' value row
                }
                lstTargetLines.Items.AddRange(new ListViewItem[] { targetItem });
                if (_isAttrChart)
                {
                    _bIgnoreChanges = true;
                    PopulateSortAttributes(attributeItem.Layer);
                    if (item.SortAttribute != null)
                        cboSortAttribute.SelectedItem = item.SortAttribute.Name;
                    else
                        cboSortAttribute.SelectedIndex = 0;
                    _bIgnoreChanges = false;
                }
                else
                {
                    // For non-attribute items, the item's target maximum can also raise the Y
                    // maximum text, using the same rule as AddElement applies to the element's own
                    // values.
                    yMax = GetTargetMax(item);
                    if (yMax > _TempChartArea.AxisY.Maximum || _Items.Count == 0)
                        txtYMax.Text = yMax.ToString();
                }
            }
            catch (Exception)
            {
                if (listItem != null && lstElements.Items.Contains(listItem))
                    lstElements.Items.Remove(listItem);
                if (targetItem != null && lstTargetLines.Items.Contains(targetItem))
                    lstTargetLines.Items.Remove(targetItem);
                _Items.Remove(item);
                SetAttributeChartControlsState(false);
                ShowChartData();
                _TempChart.Refresh();
                throw;
            }
            ShowChartData();
            _TempChart.Refresh();
        }

        /// <summary>
        /// Switches the form between attribute-chart and normal mode. btnAddAttribute is enabled
        /// only in normal mode with an empty list. The three controls that also AND with their own
        /// Enabled can only be switched off here; this method never turns them back on.
        /// </summary>
        private void SetAttributeChartControlsState(bool isAttrChart)
        {
            _isAttrChart = isAttrChart;

            btnAddAssumption.Enabled = !_isAttrChart;
            btnAddAttribute.Enabled = !_isAttrChart && _Items.Count == 0;
            btnAddIndicator.Enabled = !_isAttrChart;
            chkDisplayValues.Enabled = !_isAttrChart && chkDisplayValues.Enabled;
            chkVerticalLabels.Enabled = !_isAttrChart && chkVerticalLabels.Enabled;
            tabTargets.Enabled = !_isAttrChart && tabTargets.Enabled;

            // The current chart type is read before cboType is rebuilt, so it can be found again
            // in the new list.
            ecv_ChartType currentChartType = ChartTypeOfIndex(cboType.SelectedIndex);
            if (_isAttrChart)
            {
                /*
                 * For attribute charts, the chart type ideally should display just "pie" or "bar",
                 * but we cannot distinguish this clearly in UI or in code, since: the implementation
                 * for DistributionChart (che Pie) returns an assumed "vertical bar" as GetChartType,
                 * and there is no way to distinguish bar from pie without fairly deep inspection of the chart.
                 * 
                 * But we know (or told) that this object is an attribute chart, so we can change the 
                 * list of chart types.
                 */
                if (cboType.Items.Count != CVChartUIHelper.AttributeChartTypes.Length)
                {
                    // The list is rebuilt only when its length differs from AttributeChartTypes,
                    // so repeated calls in attribute mode leave the selection alone.
                    _bIgnoreChanges = true;
                    cboType.Items.Clear();
                    foreach (ecv_ChartType iType in CVChartUIHelper.AttributeChartTypes)
                    {
                        cboType.Items.Add(iType);
                    }
                    // If the current type exists in the attribute list, it is reselected under the
                    // ignore flag. Otherwise the flag is cleared first, so the switch to index 0
                    // is not made under it, and the user is told which type replaced theirs.
                    int selectedIndexForCurrentChartType = cboType.Items.IndexOf(currentChartType);
                    if (selectedIndexForCurrentChartType >= 0)
                    {
                        cboType.SelectedIndex = selectedIndexForCurrentChartType;
                        _bIgnoreChanges = false;
                    }
                    else
                    {
                        _bIgnoreChanges = false;
                        cboType.SelectedIndex = 0; // show the first type
                        string message = "Attribute charts cannot be displayed as a "
                            + currentChartType.ToString()
                            + " chart type; the chart type has been changed to "
                            + ChartTypeOfIndex(0).ToString()
                            ;
                        MessageBox.Show(this, message, 
                            "Chart Type Changed", 
                            MessageBoxButtons.OK, 
                            MessageBoxIcon.Information);
                    }
                }
            }
            else
            {
                if (cboType.Items.Count != CVChartUIHelper.AllChartTypes.Length)
                {
                    _bIgnoreChanges = true;
                    cboType.Items.Clear();
                    foreach (ecv_ChartType iType in CVChartUIHelper.AllChartTypes)
                    {
                        cboType.Items.Add(iType);
                    }
                    // Going back to normal mode restores the full type list and reselects the type
                    // by its position in that list.
                    cboType.SelectedIndex = IndexOfChartType(currentChartType);
                    _bIgnoreChanges = false;
                }
            }
        }

        private void PopulateSortAttributes(ICVLayer layer)
        {
            cboSortAttribute.Items.Clear();
            List<string> sortedNames = new List<string>();
            foreach (ICVAttribute attribute in layer.Attributes)
            {
                if ((string.Compare(attribute.Name, AnalysisWorkspace.ScenarioFieldName, true) != 0)
                    && (attribute.DataType != ecv_FieldType.Geometry))
                {
                    sortedNames.Add(attribute.Name);
                }
            }
            sortedNames.Sort();
            cboSortAttribute.Items.Add("<none>");
            cboSortAttribute.Items.AddRange(sortedNames.ToArray());
        }

        /// <summary>
        /// Adds a threshold line or strip to _Lines and to lstAnnotation, and selects its row. Each
        /// line gets the next value of _lineCounter, which only ever grows, so indexes are not
        /// reused after a removal.
        /// </summary>
        private void AddLine(GUIChartLine line)
        {
            ListViewItem item = new ListViewItem();
            double dMax = 0;
            double dMin = 0;

            _Lines.Add(line);
            line.Index = _lineCounter;
            _lineCounter++;
            try
            {
                // The row count before the add is the index the new row will take, so it becomes
                // the selected line.
                _iSelectedLine = lstAnnotation.Items.Count;
                item.SubItems.Add("");
                item.SubItems.Add("");
                item.SubItems[0].Text = line.Label;
                // Despite its name, dMin ends up holding the largest value across all scenarios,
                // starting from 0. For strips it uses each range's upper bound. For example,
                // scenario values 5, 12 and 8 give 12, while values that are all negative leave it
                // at 0.
                GUIChartStrip strip = line as GUIChartStrip;
                if (strip != null)
                {
                    item.SubItems[1].Text = "Range";
                    double[] exampleRange = strip.GetScenarioValues(DisplayScenario);
                    item.ToolTipText = "Current Range = " + exampleRange[0].ToString() + " - " + exampleRange[1].ToString();
                    foreach (ICVScenario scenario in Analysis.Scenarios)
                    {
                        double[] range = strip.GetScenarioValues(scenario);
                        dMax = range[1];
                        if (dMax > dMin)
                            dMin = dMax;
                    }
                }
                else
                {
                    item.SubItems[1].Text = "Line";
                    item.Tag = line.GetScenarioValue(DisplayScenario).ToString();
                    item.ToolTipText = "Current Value = " + item.Tag.ToString();
                    foreach (ICVScenario scenario in Analysis.Scenarios)
                    {
                        dMax = line.GetScenarioValue(scenario);
                        if (dMax > dMin)
                            dMin = dMax;
                    }
                }
                lstAnnotation.Items.Add(item);
                lstAnnotation.Items[_iSelectedLine].Selected = true;
                // The largest value raises the Y maximum text when it exceeds the current axis
                // maximum, or whenever the chart has no items.
                if (dMin > _TempChartArea.AxisY.Maximum || _Items.Count == 0)
                    txtYMax.Text = dMin.ToString();
            }
            catch (Exception)
            {
                // A failure removes the row and the line again without reporting it. _lineCounter
                // has already been advanced, so that index is skipped.
                if (item != null && lstAnnotation.Items.Contains(item))
                    lstAnnotation.Items.Remove(item);
                _Lines.Remove(line);
            }
        }

        /// <summary>
        /// Returns the lines whose runtime type is exactly T. Subclasses are not included, so a
        /// request for GUIChartLine leaves out every GUIChartStrip.
        /// </summary>
        private ICollection FilterLinesCollection<T>()
        {
            ArrayList newList = new ArrayList();
            foreach (GUIChartLine currentLine in _Lines)
            {
                if (currentLine.GetType() == typeof(T))
                    newList.Add(currentLine);
            }
            return newList;
        }

        /// <summary>
        /// Recolors the items by position from the scheme, writing each color both to the item and
        /// to the matching point in the preview chart. _bIgnoreColorChange is held while the
        /// selected item's color combo is updated.
        /// </summary>
        private void ApplyColorScheme(CVColorScheme scheme)
        {
            Color color = new Color();
            int iItem = 0;

            _bIgnoreColorChange = true;
            foreach (GUIChartItem item in _Items)
            {
                color = scheme.GetColor(iItem);
                item.Color = color;
                // Series layout depends on chart type. A stacked chart has one
                // series per item, coloured through its first point. Every other type has a single
                // series with one point per item.
                if (_ChartType == ecv_ChartType.Stacked)
                    _TempChart.Series[iItem].Points[0].Color = color;
                else
                    _TempChart.Series[0].Points[iItem].Color = color;
                // Only the selected item's color is pushed into cboElementColor, so the detail
                // panel matches the new scheme.
                if (_iSelectedElement == iItem)
                    cboElementColor.SelectedColor = color;
                iItem++;
            }
            _bIgnoreColorChange = false;
            _TempChart.Refresh();
        }

        /// <summary>
        /// Clones the selected scheme and overwrites its first N positions with the current item
        /// colors. The clone then becomes the selected scheme, so item colors set by hand are kept
        /// as a scheme.
        /// </summary>
        private void MakeCustomScheme()
        {
            int iItem = 0;

            _CustomScheme = cboColorScheme.SelectedScheme.Clone();
            foreach (GUIChartItem item in _Items)
            {
                _CustomScheme.SetColor(iItem, item.Color);
                iItem++;
            }
            cboColorScheme.SelectedScheme = _CustomScheme;
        }

        /// <summary>
        /// Swaps the item with the next one in lstElements, lstTargetLines and _Items together. The
        /// caller must pass an index below the last one. SelectElement then works out the move
        /// button states for the new position.
        /// </summary>
        private void MoveItemDown(int iIndex)
        {
            ListViewItem listItem = null, targetItem = null;
            GUIChartItem guiItem = null;

            listItem = lstElements.Items[iIndex];
            targetItem = lstTargetLines.Items[iIndex];
            lstElements.Items.RemoveAt(iIndex);
            lstElements.Items.Insert(iIndex + 1, listItem);
            lstTargetLines.Items.RemoveAt(iIndex);
            lstTargetLines.Items.Insert(iIndex + 1, targetItem);

            guiItem = (GUIChartItem)_Items[iIndex];
            _Items.RemoveAt(iIndex);
            _Items.Insert(iIndex + 1, guiItem);
            btnMoveUp.Enabled = true;
            if (iIndex == lstElements.Items.Count - 1)
            {
                btnMoveDown.Enabled = false;
            }
            ShowChartData();
            SelectElement(iIndex + 1);
        }

        /// <summary>
        /// Mirror of MoveItemDown. The caller must pass an index above 0. When the item arrives at
        /// index 0 (that is, iIndex was 1), moving up is disabled.
        /// </summary>
        private void MoveItemUp(int iIndex)
        {
            ListViewItem listItem = null, targetItem = null;
            GUIChartItem guiItem = null;

            listItem = lstElements.Items[iIndex];
            targetItem = lstTargetLines.Items[iIndex];
            lstElements.Items.RemoveAt(iIndex);
            lstElements.Items.Insert(iIndex - 1, listItem);
            lstTargetLines.Items.RemoveAt(iIndex);
            lstTargetLines.Items.Insert(iIndex - 1, targetItem);

            guiItem = (GUIChartItem)_Items[iIndex];
            _Items.RemoveAt(iIndex);
            _Items.Insert(iIndex - 1, guiItem);
            btnMoveDown.Enabled = true;
            if (iIndex == 1)
            {
                btnMoveUp.Enabled = false;
            }

            ShowChartData();
            SelectElement(iIndex - 1);
        }

        private void OnCancel()
        {
            DialogResult = DialogResult.Cancel;
            Close();
        }

        private void OnHelp(int iTopic)
        {
            CVHtmlHelper.DisplayTopic(iTopic);
        }

        /// <summary>
        /// The dialog closes with OK only when ApplyChanges returns true; otherwise the form stays
        /// open.
        /// </summary>
        private void OnOK()
        {
            if (ApplyChanges())
            {
                DialogResult = DialogResult.OK;
                Close();
            }
        }

        private void RemoveElement(int iIndex)
        {
            GUIChartItem guiItem = null;

            // Alerts for the element are removed before the item leaves _Items, while it can still
            // be reached by index.
            RemoveAlertsForElement(((GUIChartItem)_Items[iIndex]).Element);
            guiItem = (GUIChartItem)_Items[iIndex];

            // If we are creating a new chart and the user is backing out of the configuration,
            // then remove any indicators we added to the analysis so we can possibly clean up after.
            if (_Mode == EditElementMode.NewElement &&
                guiItem.Element.ComponentType == ecv_ComponentType.Indicator &&
                !_AffectedIndicators.Contains(guiItem.Element))
            {
                _AffectedIndicators.Add(guiItem.Element);
            }

            // The rows are removed from both list views and from _Items at the same index, which
            // keeps the three collections aligned.
            lstElements.Items.RemoveAt(iIndex);
            lstTargetLines.Items.RemoveAt(iIndex);
            ClearTargetAnnotations();
            _Items.RemoveAt(iIndex);

            // Removing any item resets the form to non-attribute mode and empties the sort list.
            // An attribute can only be the single first item, so after its removal the chart
            // starts again as a normal chart.
            SetAttributeChartControlsState(false);
            cboSortAttribute.Items.Clear();

            // When items remain, the first one is selected. When the list becomes empty, no
            // selection call is made and the chart is simply redrawn.
            if (_Items.Count > 0)
            {
                SelectElement(0);
            }
            ShowChartData();
        }

        /// <summary>
        /// Changes the list selection and the detail panel in two steps. If the list has no
        /// selection, or a different row is selected, the method only marks row iIndex as selected
        /// and returns, leaving the panel and buttons as they were. The panel is filled only when
        /// the list's first selected index already equals iIndex. A negative index disables the
        /// item group.
        /// </summary>
        private void SelectElement(int iIndex)
        {
            GUIChartItem guiItem = null;

            if (iIndex >= 0)
            {
                if (lstElements.SelectedItems.Count == 0)
                {
                    // programmatically select the item
                    lstElements.Items[iIndex].Selected = true;
                    return;
                }
                else
                {
                    // _iSelectedElement is taken from the list view itself rather than from
                    // iIndex. ApplyColorScheme uses it to decide which color to show.
                    _iSelectedElement = lstElements.SelectedIndices[0];
                    if (_iSelectedElement != iIndex)
                    {
                        // item is selected by the user, show it below in a "getting selected" way
                        lstElements.Items[iIndex].Selected = true;
                        return;
                    }
                    else
                    {
                        guiItem = (GUIChartItem) _Items[iIndex];
                        if (_isAttrChart)
                        {
                            pnlAttributeSort.Visible = true;
                            pnlRange.Visible = false;
                        }
                        else
                        {
                            pnlAttributeSort.Visible = false;
                            pnlRange.Visible = true;
                        }
                        txtElementLabel.Text = guiItem.Label;
                        _bIgnoreColorChange = true;
                        cboElementColor.SelectedColor = guiItem.Color;
                        if (guiItem.IsGradientFill)
                            cboPattern.SelectedGradientPattern = guiItem.Gradient;
                        else
                            cboPattern.SelectedHatchPattern = guiItem.HatchStyle;
                        _bIgnoreColorChange = false;
                        grpElement.Enabled = true;
                        // The range position is shown either as a literal number or as a linked
                        // element, with _bPositionChangeEnabled cleared while the combo is set.
                        // When an item has no range position, the combo keeps its previous value.
                        if (guiItem.RangePosition != null)
                        {
                            _bPositionChangeEnabled = false;
                            if (guiItem.RangePosition.Element == null)
                            {
                                cboElementRangePosition.SelectValue(guiItem.RangePosition.GetValueAsNumber(true).ToString());
                            }
                            else
                            {
                                cboElementRangePosition.SelectElement(guiItem.RangePosition.Element);
                            }
                            _bPositionChangeEnabled = true;
                        }
                    }
                }
            }
            else grpElement.Enabled = false;

            btnRemoveElement.Enabled = grpElement.Enabled;

            // Up is enabled for any index above 0, and down for indexes from 0 to count minus 2.
            // For example, with 3 items and index 2, up is enabled and down is disabled.
            if (iIndex > 0)
            {
                btnMoveUp.Enabled = true;
            }
            else
            {
                btnMoveUp.Enabled = false;
            }
            if ((iIndex < (lstElements.Items.Count - 1)) && (iIndex >= 0))
            {
                btnMoveDown.Enabled = true;
            }
            else
            {
                btnMoveDown.Enabled = false;
            }
        }
    }
}
