/*
 * Fills an edit-chart form from a stored chart, draws a live preview on a charting control, and
 * checks the user's input before it is accepted. ShowChart copies the settings of _Chart into the
 * controls and rebuilds _Items and _Lines through AddItem and AddLine. It then calls
 * ShowChartLines, ShowChartStrips and ShowChartTargets to draw the preview, and finishes with
 * CalculateYAxis. ShowChartData rebuilds the preview's series points from _Items for the active
 * scenario, then refreshes range markers, targets, displayed values and the Y axis. The validation
 * methods return false after showing a message and switching to the tab that holds the bad input.
 */
using System;
using System.Drawing;
using System.Drawing.Drawing2D;
using System.Collections.Generic;
using System.Data;
using System.Windows.Forms;
using RenmeLix.Analysis;
using RenmeLix.Utility;
using RenmeLix.BasicUI;
using RenmeLix.TemplateUtil;
using MessageBoxButtons = System.Windows.Forms.MessageBoxButtons;
using MessageBoxIcon = System.Windows.Forms.MessageBoxIcon;

namespace RenmeLix.AnalysisUI
{
	public partial class EditChart : System.Windows.Forms.Form
	{

	    /// <summary>
	    /// Two passes. The first sets the title texts and defaults by mode: a new element or a
	    /// missing chart gets the "new chart" texts, and anything else gets the edit texts. The
	    /// second runs only when _Chart exists and copies every stored property into the controls.
	    /// An initial name or subtitle passed to the form is applied last, so it overrides the
	    /// stored title and subtitle.
	    /// </summary>
	    private void ShowChart()
        {
            // if new add 'untitled' to name; change labels on some screens
            if(_Mode == EditElementMode.NewElement || _Chart == null)
            {
                // The default name is built from a resource string and passed through the chart
                // collection's GetValidName before it is shown.
                txtChartName.Text = Analysis.Charts.GetValidName(CVResourceLoader.LoadString("str_newchart"));
                this.Text = CVResourceLoader.LoadString("title_newchart");
                lblScreenTitle.Text = CVResourceLoader.CreateString("title_newchartin", Analysis.Name);

                // The "open charts" option can be used only while the Charts form is not already
                // visible.
                if (_FormsMgr.IsFormVisible(ecv_Form.Charts))
                    chkOpenCharts.Enabled = false;
                else
                    chkOpenCharts.Enabled = true;
                
                // New charts start with automatic Y scaling on.
                chkAutoAxis.Checked = true;

                // make sure YStep is created so the Y Axis scale won't relay on some divide by 0
                chkYStep.Checked = true;
            }
            else            
            {
                // Raises MaxLength so it is never below the length of the text the box already
                // holds. At this point that is the text held before the stored title is assigned
                // further down.
                txtChartName.MaxLength = Math.Max(txtChartName.MaxLength, txtChartName.Text.Length);

                this.Text = CVResourceLoader.LoadString("title_editchart");
                lblScreenTitle.Text = this.Text;
                // The "open charts" option is hidden in edit mode rather than disabled.
                chkOpenCharts.Visible = false;
            }

            // This branch also runs in new mode when a chart object was supplied, so a new chart
            // can start from an existing chart's settings.
            if(_Chart != null)
            {
                //load basic params

                // fill in chart type specific things
                this.txtChartName.Text = _Chart.Title;
                this.txtSubtitle.Text = _Chart.Subtitle;

                // Decimals is stored as text. ShowChartData reads this box back as the number of
                // decimal places for label formats.
                this.txtDecimals.Text = Convert.ToString(_Chart.Decimals);

                this.chkDisplayLegend.Checked = _Chart.ShowLegend;
            
                this.chk3D.Checked = _Chart.Chart3D;
                // IndexOfChartType maps the chart type to a combo position. The bar test below
                // compares combo positions rather than enum values.
                this.cboType.SelectedIndex = IndexOfChartType(_Chart.Type);

                // Vertical labels can be used only on a bar chart that is not an attribute chart.
                if (this.cboType.SelectedIndex == IndexOfChartType( ecv_ChartType.Bar) && 
                    !_Chart.IsAttributeChart)
                {
                    chkVerticalLabels.Enabled = true;
                }
                else
                {
                    chkVerticalLabels.Enabled = false;
                }

                // Outside labels apply only to pie and stacked charts, and range markers only to
                // range charts. The enabled state follows the stored type, not the combo.
                chkOutsideLabels.Enabled = (_Chart.Type == ecv_ChartType.Pie ||
                    _Chart.Type == ecv_ChartType.Stacked) ? true : false;

                chkRangeMarkers.Enabled = (_Chart.Type == ecv_ChartType.Range) ? true : false;

                this.chkAutoAxis.Checked = _Chart.AutoYSize;

                // CalculateYAxis runs here with _bShowChart set to true. The flag is reset right
                // afterwards, so later calls see false.
                _bShowChart = true;
                CalculateYAxis();
                _bShowChart = false;

                // Both the backing list and the list views are cleared before items are re-added,
                // so calling ShowChart again does not duplicate rows.
                _Items.Clear();
                this.lstElements.Items.Clear();
                this.lstTargetLines.Items.Clear();
                foreach(ICVChartItem item in _Chart.Items)
                {
                    // Each stored item gets its own try. An item that fails to convert is skipped
                    // and the rest still load.
                    try
                    {
                        GUIChartItem guiItem = new GUIChartItem(item.Element, item.Color, item.Label, item.IsGradientFill, item.ItemPattern); 
                        guiItem.SetRangePosition(item.RangePosition.GetValueAsElement(), item.RangePosition.GetValueAsNumber());
                        // The target is set up in a nested try. If the target fails, the item is
                        // still added, just without a target.
                        try
                        {
                            if (item.HasTarget == true)
                            {
                                guiItem.SetTargetPosition(item.TargetType, item.TargetElement, item.TargetValue);
                                guiItem.TargetColor = item.TargetColor;
                            }
                        }
                        catch (Exception)
                        {
                            //create no target
                        }
                        guiItem.SortAttribute = item.SortAttribute;

                        AddItem(guiItem);
                    }
                    catch(Exception)
                    {
                        // do nothing - just don't add the item
                    }
                }

                // Stored lines become display lines. With no element, the line is a fixed value
                // with its own label and alert. An assumption or an indicator gives a line that
                // follows that element. Elements of any other kind match no branch, so no line is
                // added for them.
                _Lines.Clear();
                this.lstAnnotation.Items.Clear();
                foreach(ICVChartLine lineItem in _Chart.Lines)
                {
                    try
                    {
                        if(lineItem.Element == null)
                        {
                            AddLine(new GUIChartLine(lineItem.Value, lineItem.Label, lineItem.Color, lineItem.Alert));
                        }
                        else if (lineItem.Element is ICVAssumption)
                        {
                            AddLine(new GUIChartLine(lineItem.Color, (ICVAssumption) lineItem.Element));
                        }
                        else if (lineItem.Element is ICVIndicator)
                        {
                            AddLine(new GUIChartLine(lineItem.Color, (ICVIndicator) lineItem.Element));
                        }
                    }
                    catch(Exception)
                    {
                        // do nothing - just don't add the line
                    }
                }

                ShowChartLines();

                // Each stored strip is rebuilt position by position. Position i keeps its element
                // when it has one; otherwise it keeps its number.
                GUIChartStrip guiStrip;
                foreach(ICVChartStrip strip in _Chart.Strips)
                {
                    // The strip is created with two zero positions, and each one is overwritten by
                    // SetValue in the loop.
                    guiStrip = new GUIChartStrip(0, 0);
                    guiStrip.Label = strip.Label;
                    guiStrip.Color = strip.Color;

                    for(int i = 0; i < strip.Values.Count; i++)
                    {
                        if (strip.Values[i].GetValueAsElement() != null)
                            guiStrip.SetValue(i, strip.Values[i].GetValueAsElement());
                        else
                            guiStrip.SetValue(i, strip.Values[i].GetValueAsNumber());
                    }	
                    // Strips go into the same _Lines list as lines. ShowChartLines and
                    // ShowChartStrips separate them by type through FilterLinesCollection.
                    AddLine(guiStrip);
                }

                // Strips and targets are drawn only after both _Items and _Lines have been fully
                // rebuilt.
                ShowChartStrips();
                ShowChartTargets();

                // these come here because they depend on the ShowChart calls that set the chart up
                if (_Chart.YStep == 0)
                {
                    this.txtYStep.Text = (Math.Abs(_Chart.YMax - _Chart.YMin) / 10).ToString();
                    // The suggested step is taken from the text just written, so _YStep matches
                    // what the box shows.
                    this._YStep = double.Parse(this.txtYStep.Text);
                    this.chkYStep.Checked = false;
                    chkYGrid.Enabled = false;
                }
                else
                {
                    this.chkYStep.Checked = true;
                    this.txtYStep.Text = Convert.ToString(_Chart.YStep);
                    this._YStep = _Chart.YStep;
                    chkYGrid.Enabled = true;
                }

                // Chart resizing is switched off while the min and max boxes are written, and
                // switched back on right after.
                _bAllowChartResize = false;
                this.txtYMin.Text = Convert.ToString(_Chart.YMin);
                this.txtYMax.Text = Convert.ToString(_Chart.YMax);
                _bAllowChartResize = true;

                this.txtYLabel.Text = _Chart.YLabel;
                this.chkYGrid.Checked = _Chart.YShowGrid;
                // Each label checkbox is ticked when its label text is not empty. The change
                // handlers are then called directly, so the dependent controls update even when
                // Checked did not change.
                this.chkYLabel.Checked = _Chart.YLabel.Length > 0;

                this.txtXLabel.Text = _Chart.XLabel;
                this.chkXGrid.Checked = _Chart.XShowGrid;
                this.chkXLabel.Checked = _Chart.XLabel.Length > 0;
                chkXLabel_CheckedChanged(chkXLabel, new EventArgs());
                chkYLabel_CheckedChanged(chkXLabel, new EventArgs());

                this.chkShowXLabels.Checked = _Chart.XShowValues;
                this.chkDisplayValues.Checked = _Chart.ShowValues;
                this.chkVerticalLabels.Checked = _Chart.VerticalLabels;
                this.chkOutsideLabels.Checked = _Chart.OutsideLabels;

                this.chkRangeMarkers.Checked = _Chart.RangeMarkers;
                // AddRangeMarkers runs after the range-marker checkbox has taken its stored value.
                AddRangeMarkers();

                // A custom colour scheme is built and selected as the scheme for this chart.
                MakeCustomScheme();
                this.cboColorScheme.SelectedScheme = _CustomScheme;

                // A second CalculateYAxis runs with _bRescaleYAxis set, now that the axis boxes
                // and step hold their final values.
                _bRescaleYAxis = true;
                CalculateYAxis();
            }

            // An empty _sInitialName means no name was passed in. The subtitle uses IsNullOrEmpty,
            // so null is also treated as none there.
            if (_sInitialName != "")
            {
                txtChartName.MaxLength = Math.Max(txtChartName.MaxLength, _sInitialName.Length);
                this.txtChartName.Text = _sInitialName;
            }

            if (!string.IsNullOrEmpty(_initialSubtitle))
            {
                this.txtSubtitle.Text = _initialSubtitle;
            }
        }

        /// <summary>
        /// Rebuilds the preview points. Data comes from the active map when it is a scenario,
        /// otherwise from the base scenario. The first series is kept or created, and any extra
        /// series from an earlier stacked layout are removed. Points are then added per item,
        /// either from attribute values or from one scenario value per item.
        /// </summary>
        private void ShowChartData()
        {
            int i = 0;
            ICVScenario scen = null;
            if (this.Analysis.ActiveMapIsScenario)
            {
                scen = this.Analysis.Scenarios[Analysis.ActiveMapName];
            }
            else
            {
                scen = this.Analysis.Scenarios.BaseScenario;
            }

            // With no series yet, one is added whose gallery type comes from the current chart
            // type. Otherwise every series after the first is removed, so the stacked branch below
            // can add its own again.
            if (_TempChart.Series.Count == 0)
            {
                _TempChart.Series.Add(new System.Windows.Forms.DataVisualization.Charting.Series());
                _TempChart.Series[0].ChartType = GalleryOfIndex(IndexOfChartType(_ChartType));
            }
            else
            {
                while (_TempChart.Series.Count > 1)
                    _TempChart.Series.RemoveAt(_TempChart.Series.Count - 1);
            }
            
            if (_ChartType == ecv_ChartType.Line)
            {
                _TempChart.Series[0].MarkerSize = CVChartDefaultSettings.DefaultMarkerSize;
            }

            // Column charts get the default line size as border width, and a marker size four
            // larger capped at 10. With a default size of 3 the marker is 7; with 8 it is 10.
            if (_ChartType == ecv_ChartType.Column)
            {
                _TempChart.Series[0].BorderWidth = CVChartDefaultSettings.DefaultLineSize;
                _TempChart.Series[0].MarkerSize = Math.Min(CVChartDefaultSettings.DefaultLineSize + 4, 10);
            }

            i = 0;
            double[] vals;
            // The decimal count defaults to 2 when the decimals box is not numeric. It builds
            // format strings such as "N2", or "{P2}" for stacked and pie charts.
            int xLabelType = 2;
            int s = 0;
            if (Microsoft.VisualBasic.Information.IsNumeric(txtDecimals.Text))
            {
                xLabelType = Convert.ToInt32(txtDecimals.Text);
            }
            string format = "N" + xLabelType;

            if (_ChartType == ecv_ChartType.Stacked || _ChartType == ecv_ChartType.Pie)
            {
                format = "{P" + xLabelType + "}";
            }

            // Only the first series is cleared here, because the extra series were already removed
            // above.
            _TempChart.Series[0].Points.Clear();

            foreach (GUIChartItem item in _Items)
            {
                // Attribute charts bind a whole collection of attribute values as the Y values of
                // the first series. Colour and fill apply to the series as a whole, not to single
                // points.
                if (_isAttrChart)
                {
                    // Bound to power the attribute chart display
                    System.Collections.Generic.Dictionary<string, System.Collections.ICollection> attrVals = item.GetAttributeValues(scen);

                    
                    System.Collections.ArrayList sortVals = null;
                    // Sort values are used only when the item has a sort attribute and that
                    // attribute's name is a key in the returned values.
                    if (item.SortAttribute != null && attrVals.ContainsKey(item.SortAttribute.Name))
                    {   
                        sortVals = (System.Collections.ArrayList)attrVals[item.SortAttribute.Name];
                    }

                    // Standard attribute page chart display
                    _TempChart.Series[0].Points.DataBindY(new System.Collections.IEnumerable[] { attrVals[item.Element.Name] });
                    _TempChart.Series[0].Color = item.Color;

                    // Axis labels are taken from the sort values only when there is exactly one
                    // sort value per point.
                    if (sortVals != null && sortVals.Count == _TempChart.Series[0].Points.Count)
                    {
                        _TempChart.ChartAreas[0].RecalculateAxesScale();

                        // A date sort attribute is shown with the short date format; any other
                        // type uses the chosen number of decimals.
                        if (item.SortAttribute.DataType == ecv_FieldType.Date)
                            format = "d";
                        else
                            format = "N" + xLabelType;

                        // get 6 elements
                        int pointGap = 6;
                        // Picks a label spacing of roughly a fifth of the point count, never below
                        // 1. With 23 points, skip is 4, and labels go on points 0, 3, 7, 11, 15,
                        // 19 and the last point, 22. With 3 points skip becomes 1, so every point
                        // gets a label.
                        int skip = (_TempChart.Series[0].Points.Count / (pointGap - 1));
                        skip = Math.Max(skip, 1);
                        _TempChartArea.AxisX.Interval = skip;
                        _TempChartArea.AxisX.MajorTickMark.Interval = skip;
                        _TempChartArea.AxisX.IntervalAutoMode = System.Windows.Forms.DataVisualization.Charting.IntervalAutoMode.FixedCount;

                        _TempChart.Series[0].Points[0].AxisLabel = CVChartCapturer.FormatValue(sortVals[0],
                            item.SortAttribute.FieldProps.DataType,
                            format);
                        int j;
                        for(j = skip - 1; j < _TempChart.Series[0].Points.Count; j+= skip)
                        {
                            _TempChart.Series[0].Points[j].AxisLabel = CVChartCapturer.FormatValue(sortVals[j],
                            item.SortAttribute.FieldProps.DataType,
                            format);
                        }

                        // The last point always gets a label, even when the loop step did not land
                        // on it.
                        j = _TempChart.Series[0].Points.Count - 1;
                        _TempChart.Series[0].Points[j].AxisLabel = CVChartCapturer.FormatValue(sortVals[j],
                            item.SortAttribute.FieldProps.DataType,
                            format);

                        _TempChartArea.AxisX.LabelStyle.IsEndLabelVisible = true;
                    }

                    // The series uses either a gradient or a hatch pattern with a white secondary
                    // colour.
                    if (item.IsGradientFill)
                    {
                        _TempChart.Series[0].BackGradientStyle = item.Gradient;
                    }
                    else
                    {
                        _TempChart.Series[0].BackHatchStyle = item.HatchStyle;
                        _TempChart.Series[0].BackSecondaryColor = Color.White;
                    }

                }
                else
                {   // Bound to power the scenario chart display
                    // Scenario charts add one point per item, and range charts ask for several
                    // values per item. For stacked charts, every item after the first gets its own
                    // new stacked-column series with i reset to 0. For other types, s returns to
                    // 0, so every item becomes point i of the first series. Three stacked items
                    // give three series with one point each; three bar items give one series with
                    // points 0, 1 and 2.
                    vals = item.GetScenarioValues(scen, _ChartType == ecv_ChartType.Range);
                    if (_ChartType == ecv_ChartType.Stacked && s > 0)
                    {
                        System.Windows.Forms.DataVisualization.Charting.Series series2 = new System.Windows.Forms.DataVisualization.Charting.Series();
                        series2.ChartType = System.Windows.Forms.DataVisualization.Charting.SeriesChartType.StackedColumn;
                        _TempChart.Series.Add(series2);
                        i = 0;
                    }
                    else
                    {
                        s = 0;
                    }

                    // A single value is an ordinary point at X 0. Several values form one point
                    // that carries multiple Y values, as range charts need.
                    if (vals.Length == 1)
                    {
                        // Normal bound
                        _TempChart.Series[s].Points.AddXY(0, vals[0]);
                    }
                    else if (vals.Length > 1)
                    {
                        // Range bound
                        object[] vals2 = new object[vals.Length];
                        // The values are copied into an object array so AddXY receives them as
                        // separate Y values rather than as one array argument.
                        System.Array.Copy(vals, vals2, vals.Length);
                        _TempChart.Series[s].Points.AddXY(0, vals2);
                    }

                    // LNCS-5167 Sometimes the axis labels are set too close together and will not 
                    // show labels for all data points because there isn't enough space.
                    if (vals[vals.Length - 1] > 999)
                    {
                        // The Y axis drops decimals once the item's last value is above 999. No
                        // shown path sets this format back.
                        _TempChartArea.AxisY.LabelStyle.Format = "N0";
                    }

                    // Colour and fill are set per point at index i, which matches the point just
                    // added to series s.
                    _TempChart.Series[s].Points[i].Color = item.Color;
                    if (item.IsGradientFill)
                    {
                        _TempChart.Series[s].Points[i].BackGradientStyle = item.Gradient;
                    }
                    else if (item.HatchStyle == (System.Windows.Forms.DataVisualization.Charting.ChartHatchStyle)(-1))
                    {
                        _TempChart.Series[s].Points[i].BackHatchStyle = System.Windows.Forms.DataVisualization.Charting.ChartHatchStyle.None;
                        _TempChart.Series[s].Points[i].BackSecondaryColor = System.Drawing.Color.White;
                    }
                    else
                    {
                        _TempChart.Series[s].Points[i].BackHatchStyle = item.HatchStyle;
                        _TempChart.Series[s].Points[i].BackSecondaryColor = Color.White;
                    }
                    // Stacked charts label each point with the scenario name; other types use the
                    // item's label.
                    if (_ChartType == ecv_ChartType.Stacked)
                    {
                        _TempChart.Series[s].Points[i].AxisLabel = scen.Name;
                    }
                    else
                    {
                        _TempChart.Series[s].Points[i].AxisLabel = item.Label;
                    }

                    i++;
                    s++;
                }
            }

            // Range markers, targets and displayed values are refreshed after every point exists,
            // and then the Y axis is recalculated.
            AddRangeMarkers();

            ShowChartTargets();
            UpdateDisplayValues();

            // changed in 5.1.1 - this was overriding the user settings
            _bRescaleYAxis = true;
            CalculateYAxis();
        }
        /// <summary>
        /// Removes every line annotation and annotation group. The index moves forward only when
        /// nothing was removed, because a removal shifts the later annotations down. The count is
        /// decremented so the loop stops at the new end.
        /// </summary>
        private void ClearLineAnnotations()
        {
            int count = _TempChart.Annotations.Count;
            int i = 0;

            while (i < count)
            {
                System.Windows.Forms.DataVisualization.Charting.Annotation a = _TempChart.Annotations[i];
                if (a is System.Windows.Forms.DataVisualization.Charting.LineAnnotation || a is System.Windows.Forms.DataVisualization.Charting.AnnotationGroup)
                {
                    _TempChart.Annotations.Remove(a);
                    count--;
                }
                else
                    i++;
            }
        }
        /// <summary>
        /// Uses the same removal walk as ClearLineAnnotations, but selects annotations whose name
        /// begins with "targetitem".
        /// </summary>
        private void ClearTargetAnnotations()
        {
            int count = _TempChart.Annotations.Count;
            int i = 0;

            while (i < count)
            {
                System.Windows.Forms.DataVisualization.Charting.Annotation a = _TempChart.Annotations[i];
                if (a.Name.StartsWith("targetitem"))
                {
                    _TempChart.Annotations.Remove(a);
                    count--;
                }
                else
                    i++;
            }
        }
        /// <summary>
        /// Draws one horizontal line annotation per display line at its value for DisplayScenario.
        /// The old line annotations are cleared first, so when the chart is 3D, pie or stacked the
        /// return below leaves no lines on the chart. Each line is clipped to the chart area and
        /// placed in axis units.
        /// </summary>
        private void ShowChartLines()
        {
            // remove old lines 
            ClearLineAnnotations();

            // don't do 3d
            if (_TempChartArea.Area3DStyle.Enable3D || _ChartType == ecv_ChartType.Pie || _ChartType == ecv_ChartType.Stacked)
                return;

            string linename = "";
            System.Windows.Forms.DataVisualization.Charting.Annotation temp;
            System.Windows.Forms.DataVisualization.Charting.LineAnnotation flatAnnotation;
            foreach (GUIChartLine line in FilterLinesCollection<GUIChartLine>())
            {
                linename = line.ChartLineName;

                flatAnnotation = null;
                // The lookup goes by the line's name. A found annotation is reused only if it is a
                // line annotation; if nothing is found, or the match has another type, a new line
                // annotation with that name is added.
                temp = _TempChart.Annotations.FindByName(linename);
                if (_TempChart.Annotations.Contains(temp) && temp is System.Windows.Forms.DataVisualization.Charting.LineAnnotation)
                {
                    flatAnnotation = (System.Windows.Forms.DataVisualization.Charting.LineAnnotation)temp;
                    flatAnnotation.Visible = true;
                }

                if (flatAnnotation == null)
                {   // didn't find the annotation as a lines, so let's get the other stuff out of the way
                    flatAnnotation = new System.Windows.Forms.DataVisualization.Charting.LineAnnotation();
                    flatAnnotation.Name = linename;
                    _TempChart.Annotations.Add(flatAnnotation);
                }

                flatAnnotation.AxisX = _TempChartArea.AxisX;
                flatAnnotation.AxisY = _TempChartArea.AxisY;

                // this is a horizontal line
                flatAnnotation.LineColor = line.Color;
                flatAnnotation.Visible = true;
                flatAnnotation.IsSizeAlwaysRelative = false;

                flatAnnotation.ClipToChartArea = _TempChartArea.Name;

                // horixontal line forced at 0.  width must be large enough that when the full width of the chart is full
                // the line will always extend beyond both ends of the chart.  Width is in axis units
                flatAnnotation.Height = 0;
                // The width is in axis units and starts at -25. By default the line spans -25 to
                // 25. With more than 24 points it becomes the point count plus 25: 30 points give
                // a width of 55, spanning -25 to 30.
                flatAnnotation.Width = 50;
                flatAnnotation.X = -25;
                if (_TempChart.Series.Count > 0 && _TempChart.Series[0].Points.Count > 24)
                    flatAnnotation.Width = _TempChart.Series[0].Points.Count + 25;

                flatAnnotation.Y = line.GetScenarioValue(DisplayScenario);
            }
            // Threshold labels are updated after every line has its final position.
            UpdateThresholdLabels();
        }
        /// <summary>
        /// Draws item targets on the preview. It does nothing when there is no chart, no items, no
        /// display scenario, or when the first series is not a point, line, column or range-column
        /// type. Point i of each series is paired with item i. A target that is another element
        /// becomes a dash line; an error target becomes error lines only on bar, line and column
        /// charts. Every other case removes the point's target line. Any exception is reported in
        /// an error dialog instead of being thrown.
        /// </summary>
        private void ShowChartTargets()
        {
            bool bOk = false;
            double v1 = 0;  // scenario value 1 for item
            double v2 = 0;  // scenario value 2 for item, for error bars
            GUIChartItem item = null;
            int s = 0;
            int i = 0;

            try
            {
            if(_TempChart == null || _Items.Count == 0)
                return;

            // 4.2 - only use these near start of hte end - could be..
            // Target element (vertical to line)
            // Target value (vertical to line)
            // Error bars (for line, area, and bar only)
            System.Windows.Forms.DataVisualization.Charting.SeriesChartType chartType = _TempChart.Series[0].ChartType;
            if(chartType != System.Windows.Forms.DataVisualization.Charting.SeriesChartType.Point
                && chartType != System.Windows.Forms.DataVisualization.Charting.SeriesChartType.Line
                && chartType != System.Windows.Forms.DataVisualization.Charting.SeriesChartType.Column
                && chartType != System.Windows.Forms.DataVisualization.Charting.SeriesChartType.RangeColumn)
                return;

            if (DisplayScenario == null)
            	return;

                for (s = 0; s < _TempChart.Series.Count; s++)
                {
                    for (i = 0; i < _TempChart.Series[s].Points.Count; i++)
                    {
                        // Points beyond the number of items have no item to pair with and are
                        // skipped.
                        if (i < _Items.Count)
                        {
                            item = (GUIChartItem)_Items[i];

                            if (item.TargetType == ecv_ChartItemTarget.ItemLine)
                            {   // checking only when the target is some other element
                            bOk = true;
                            ICVScenario scen;

                            scen = DisplayScenario;
                            // LNCS-5537 - we hada problem where we were using the base scenario when it should have been
                            // the target scenario used

                            ICVValue dataValue = item.Element.GetValue(scen);
                            v1 = dataValue.AsNumber();
                            v2 = item.GetTargetScenarioValue(scen);

                            // A target outside the current Y axis range gets no dash line. With an
                            // axis of 0 to 100, a target of 120 is not drawn.
                            if (v2 > _TempChartArea.AxisY.Maximum || v2 < _TempChartArea.AxisY.Minimum)
                                bOk = false;

                            if(bOk)
                            {
                                AddTargetDashLineAnnot(i, v2, s, item.TargetColor, item.Label);
                            }
                            }
                            else if(item.TargetType == ecv_ChartItemTarget.ErrorLine)
                            {
                                // Error lines are drawn only for bar, line and column charts; any
                                // other type removes the target line for that point.
                                if(_ChartType == ecv_ChartType.Bar || _ChartType == ecv_ChartType.Line || _ChartType == ecv_ChartType.Column)
                                {   // we just remove Target bars for the chart types not mapped to tartget line element end points
                                    v2 = item.GetTargetScenarioValue(DisplayScenario);

                                    // LNCS-9273: 'abs' any error bars; there's no meaningful concept past -/+ the data point.
                                    v2 = Math.Abs(v2);

                                    AddTargetErrorLineAnnot(i, s, v2, item.TargetColor, item.Label);
                                }	
                                else
                                    RemoveTargetLineAnnot(i, s);
                            }
                            else
                                RemoveTargetLineAnnot(i, s);

                        }
                    }
                }
            }
            catch (System.Exception exc)
            {
                CVError.ShowError(this, CVResourceLoader.LoadString("err_EditChart_ShowChartTargets"), exc);
            }
        }
        /// <summary>
        /// Places one Y-axis strip per display strip, spanning its two positions for
        /// DisplayScenario. On pie, stacked or 3D charts every strip line is removed instead. An
        /// existing strip is found by its Tag, which holds the strip's name, so repeated refreshes
        /// update it rather than adding a duplicate.
        /// </summary>
        private void ShowChartStrips()
        {
            // only do this bar, line, and area chart
            if (_ChartType == ecv_ChartType.Pie || _ChartType == ecv_ChartType.Stacked || _TempChartArea.Area3DStyle.Enable3D)
            {
                _TempChartArea.AxisY.StripLines.Clear();
                return;
            }

            System.Windows.Forms.DataVisualization.Charting.StripLine strip = null;
            
            // match up old strips and new strips
            // remove all from chart
            // add returned strips
            string stripName;
            foreach(GUIChartStrip chartStrip in FilterLinesCollection<GUIChartStrip>())
            {
                stripName = chartStrip.ChartLineName;
                strip = null;
                strip = FindChartStripLine(chartStrip.ChartLineName);
                if (strip == null)
                {
                    strip = new System.Windows.Forms.DataVisualization.Charting.StripLine();
                    strip.Tag = stripName;
                    _TempChartArea.AxisY.StripLines.Add(strip);
                }
                double[] vs = chartStrip.GetScenarioValues(DisplayScenario);
                // The strip starts at the lower position and its width is the distance to the
                // other. For example, positions 40 and 10 give an offset of 10 and a width of 30.
                double dWidth = Math.Abs(vs[0] - vs[1]);
                // adding a strip makes the y axis autofit which causes flicker - we want to be able to figure this
                // out somehow.

                // for some reason timer triggering this multiple times
                strip.Interval = 0;
                strip.IntervalOffset = Math.Min(vs[0], vs[1]);
                strip.StripWidth = dWidth;
                // The band colour gets _stripTransp as its alpha, so the data behind it stays
                // visible.
                strip.BackColor = Color.FromArgb(_stripTransp, chartStrip.Color);
                strip.ToolTip = chartStrip.Label;
            }
        }
        /// <summary>
        /// Returns the first Y-axis strip line whose Tag text equals the name, or null if there is
        /// none. Every strip line on that axis must carry a non-null Tag, because the comparison
        /// converts it to a string.
        /// </summary>
        private System.Windows.Forms.DataVisualization.Charting.StripLine FindChartStripLine(string stripName)
        {
            System.Windows.Forms.DataVisualization.Charting.StripLine returnVal = null;
            foreach (System.Windows.Forms.DataVisualization.Charting.StripLine sl in _TempChartArea.AxisY.StripLines)
            {
                if (sl.Tag.ToString() == stripName)
                {
                    returnVal = sl;
                    break;
                }
            }
            return returnVal;
        }

        // these routines below use the tabs to get the user back to the correct place on the screen

        // Axis Range - Tab 5
        private bool EvalAxisValues()
        {
            // try is used because correct validation of min, max, y step is complicated; this is simpler
            try
            {
                if (chkAutoAxis.Checked == false)
                {
                    if (txtYMin.Text.Length == 0 || txtYMax.Text.Length == 0)
                    {
                        string msg = "Since you have choosen to scale the Y axis yourself, please add valid minimum and maximum values.\n" +
                            "If you would like Scenario 360 to scale the Y axis, please check the Auto Axis check box and no changes are needed.";
                        RenmeLix.BasicUI.MessageBox.Show(this, msg, "Y Axis", MessageBoxButtons.OK, MessageBoxIcon.Asterisk);
                        return false;
                    }

                    if (double.Parse(txtYMin.Text) >= double.Parse(txtYMax.Text))
                    {
                        string msg2 = "The minimum Y value is equal to or higher than the maximum Y Value. Please adjust your minimum and/or maximum values.";
                        RenmeLix.BasicUI.MessageBox.Show(this, msg2, "Minimum Value", MessageBoxButtons.OK, MessageBoxIcon.Asterisk);
                        return false;
                    }

                    // A bound typed as NaN fails the comparison above, because NaN >= x is false,
                    // so it is caught here instead. A minimum of "NaN" with a maximum of 10
                    // reaches this message.
                    if (double.IsNaN(double.Parse(txtYMin.Text)) || double.IsNaN(double.Parse(txtYMax.Text)))
                    {
                        string msg = "Since you have choosen to scale the Y axis yourself, please add valid minimum and maximum values.\n" +
                            "If you would like Scenario 360 to scale the Y axis, please check the Auto Axis check box and no changes are needed.";
                        RenmeLix.BasicUI.MessageBox.Show(this, msg, "Y Axis", MessageBoxButtons.OK, MessageBoxIcon.Asterisk);
                        return false;
                    }

                    if (chkYStep.Checked == true)
                    {
                        if (txtYStep.Text.Length == 0 || double.IsNaN(double.Parse(txtYStep.Text)))
                        {
                            string msg = "Since you have choosen to scale the Y axis yourself, please add a valid increment value.\n" +
                                "If you would like Scenario 360 to scale the Y axis, please check the Auto Axis check box and no changes are needed.";
                            RenmeLix.BasicUI.MessageBox.Show(this, msg, "Y Axis", MessageBoxButtons.OK, MessageBoxIcon.Asterisk);
                            return false;
                        }
                    }
                }
                return true;
            }
            catch (Exception exc)
            {
                CVError.ShowError(this, "There is a problem with your minimum, maximum, or increment values.  Please make sure they are numeric.", exc);
                return false;
            }
        }
        
        /// <summary>
        /// Accepts only values whose magnitude is strictly below 145,000,000. For example,
        /// 144,999,999 passes, while -145,000,000 fails.
        /// </summary>
        private bool ValidateErrorBarValue(double value)
        {
            return (Math.Abs(value) < 1.45e+08);
        }
	    
		// Items data Tab 1
        private bool ValidateItems()
        {
            this.ActiveControl = btnOK; // makes sure any currently edited text box is properly committed to the target item

            GUIChartItem item;
            for (int i = 0; i < _Items.Count; i++)
            {
                item = (GUIChartItem)_Items[i];
                // LNCS-8418
                if (_ChartType == ecv_ChartType.Range && item.RangePosition.Element == null
                    && double.IsNaN(item.RangePosition.Value))
                {
                    RenmeLix.BasicUI.MessageBox.Show(this,
	                    "Because you have chosen a range chart, please set a valid range position (number, assumption or indicator) for each data item.",
	                    "Data Item - Range Position", MessageBoxButtons.OK, MessageBoxIcon.Asterisk);
					// activate null items
                    Tabs.SelectedTab = tabData;
                    this.lstElements.SelectedIndices.Clear();
                    this.lstElements.SelectedIndices.Add(i);
                    return false;
                }

                // At the first out-of-range error value the user is asked whether to continue.
                // Answering Yes returns true at once, so the items after it are not checked.
                if (_ignoreBadErrorValue == false)
                {
                    if (item.TargetType == ecv_ChartItemTarget.ErrorLine)
                    {
                        if ((_ChartType == ecv_ChartType.Bar || _ChartType == ecv_ChartType.Line || _ChartType == ecv_ChartType.Column))
                        {
                            // check scenarios that they are within allowed range
                            foreach (ICVScenario scen in _Analysis.Scenarios)
                            {
                                {
                                    if (!ValidateErrorBarValue(item.GetTargetScenarioValue(scen)))
                                    {
                                        DialogResult result = RenmeLix.BasicUI.MessageBox.Show(this,
                                            "One or more error values are outside the allowed range of -145,000,000 to 145,000,000; error lines will not be displayed in these cases.  Do you want to continue?",
                                            "Data Item - Error Position", MessageBoxButtons.YesNo, MessageBoxIcon.Warning);
                                        if (result == DialogResult.No)
                                        {
                                            Tabs.SelectedTab = tabTargets;
                                            this.lstTargetLines.SelectedIndices.Clear();
                                            // The target list row is chosen by the item's index,
                                            // which relies on that list having one row per item in
                                            // the same order.
                                            this.lstTargetLines.SelectedIndices.Add(i);
                                            return false;
                                        }
                                        else
                                        {
                                            return true;
                                        }
                                    }
                                }
                            }
                        }
                    }
                }
            }
            return true;
        }

        // Add Annotation - Tab 4
        private bool ValidateLines()
        {
            GUIChartStrip strip;
            for (int i = 0; i < _Lines.Count; i++)
            {
                strip = _Lines[i] as GUIChartStrip;

                if (strip != null)
                {
                    // The elements are compared by reference, and a first position with no element
                    // falls through to the number comparison below.
                    if (strip.Values[0].Element != null &&
                        strip.Values[0].Element == strip.Values[1].Element)
                    {
                        RenmeLix.BasicUI.MessageBox.Show(this, "You have chosen the same element for both positions of the " +
                            "reference range " + strip.Label + "; please choose different elements.",
                            "Range Positions", MessageBoxButtons.OK, MessageBoxIcon.Asterisk);

                        Tabs.SelectedTab = tabAnnotation;

                        this.lstAnnotation.Items[i].Selected = true;

                        return false;
                    }
                    else if (strip.Values[0].Element == null &&
                        strip.Values[0].Value == strip.Values[1].Value)
                    {
                        RenmeLix.BasicUI.MessageBox.Show(this, "You have entered the same value for both positions of the " +
                            "reference range " + strip.Label + "; please enter different values.",
                            "Range Positions", MessageBoxButtons.OK, MessageBoxIcon.Asterisk);

                        Tabs.SelectedTab = tabAnnotation;

                        this.lstAnnotation.Items[i].Selected = true;

                        return false;
                    }
                }
            }

            return true;
        }

	}
}
