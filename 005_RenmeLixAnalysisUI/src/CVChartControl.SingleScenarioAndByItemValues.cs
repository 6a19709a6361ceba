/*
 * Fills the control's chart either with one scenario's values or with one series per scenario,
 * using the chart items as categories. ShowValues_SingleScenario and ShowValues_ByItem each clear
 * and rebuild _fxChart's series and chart areas. For each item they read values through
 * GetChartItemValues, keep per-point colour state through GetItemInfo and SetItemInfo keyed by
 * series and item index, and pass attribute items to AddAttributePoints. Legend entries are added
 * as custom items to Legends[0] while every series is hidden from the legend. Both append to the
 * caller's values list: one array per non-attribute item for a single scenario, or one array of
 * last values per scenario by item. AddAttributePoints writes axis settings to _chartArea, so the
 * calling method must set that field before calling it.
 */
using RenmeLix.Analysis;
using RenmeLix.BasicUI;
using System;
using System.Collections;
using System.Collections.Generic;
using System.Drawing;
using System.Windows.Forms;
using System.Windows.Forms.DataVisualization.Charting;

namespace RenmeLix.AnalysisUI
{
    #region "ScenarioForm Methods"

    public partial class CVChartControl : UserControl
    {
        /// <summary>
        /// Rebuilds the chart for _Scenario alone. The series and area are recreated in every case,
        /// but a null _Scenario returns right after that, leaving an empty chart and values
        /// untouched. Points are addressed by numItems, the item's position in items, so each
        /// non-attribute item is expected to add exactly one point.
        /// </summary>
        private void ShowValues_SingleScenario(ArrayList items, ref ArrayList values)
        {
            int numItems;

            double[] oValues;
            LegendItem customItem;
            Color oColor;
            ChartItemInfo itemInfo;
            int lineMarkerSize;

            numItems = 0;
            // The marker is four units larger than the default line size but capped by
            // _maxLineMarkerSize; for example a default of 3 with a cap of 6 gives min(7, 6) = 6.
            lineMarkerSize = Math.Min(CVChartDefaultSettings.DefaultLineSize + 4, _maxLineMarkerSize);

            // Clearing series and areas drops the previous rendering; legend custom items are not
            // cleared here and are added to further down.
            _fxChart.Series.Clear();
            _fxChart.Series.Add(new Series(_Chart.Name));
            _fxChart.Series[0].ChartType = ChartTypeToGallery(_Chart.Type);

            _fxChart.ChartAreas.Clear();
            _chartArea = null;
            _chartArea = new ChartArea(_Chart.Name);

            _chartArea.AxisX.MajorGrid.Enabled = _Chart.XShowGrid;
            _chartArea.AxisX.MajorGrid.LineColor = System.Drawing.Color.LightGray;

            _chartArea.AxisY.MajorGrid.Enabled = _Chart.YShowGrid;
            _chartArea.AxisY.MajorGrid.LineColor = System.Drawing.Color.LightGray;

            // Attribute charts keep the automatic interval because AddAttributePoints may add many
            // points per item and sets its own interval; all other charts are pinned to 1 so each
            // category can take a label.
            _chartArea.AxisX.IntervalAutoMode = IntervalAutoMode.VariableCount;
            _chartArea.AxisX.MajorTickMark.Interval = 0;

            if (!_Chart.IsAttributeChart)
            {
                _chartArea.AxisX.Interval = 1;
            }

            _fxChart.ChartAreas.Add(_chartArea);
            _chartArea.Area3DStyle.Enable3D = _Chart.Chart3D;

            // Series are linked to areas by name, here the chart's name given to the new area.
            _fxChart.Series[0].ChartArea = _chartArea.Name;

            if (_Scenario == null)
            {
                return;
            }

            // Set only once a scenario exists, so the early return above leaves the flag as it
            // was.
            _bSeriesIsScenario = true;

            foreach (ICVChartItem item in items)
            {
                oColor = item.Color;

                // Colour state is stored per (series, item) pair, and series 0 is the only series
                // here. A stored entry is reused, so its CurrentColor can differ from item.Color;
                // a missing entry is created from the item's own colour.
                itemInfo = GetItemInfo(0, numItems);
                if (itemInfo == null)
                {
                    itemInfo = new ChartItemInfo(oColor);
                    SetItemInfo(0, numItems, itemInfo);
                }

                // For pie and doughnut charts the series tooltip names the scenario; an attribute
                // item overwrites it with its own label just below.
                if (_Chart.Type == ecv_ChartType.Doughnut || _Chart.Type == ecv_ChartType.Pie)
                {
                    _fxChart.Series[0].ToolTip = _Scenario.Name;
                }

                // Attribute items add a run of points through AddAttributePoints and skip the
                // value, tooltip and label steps, so they add nothing to values.
                if (item.Element is ICVAttribute)
                {
                    AddAttributePoints(item, _fxChart.Series[0], _Scenario, _Chart.XShowValues);
                    _fxChart.Series[0].ToolTip = item.Label;
                }
                else
                {
                    // A failing value lookup is not reported: the item gets zeros instead, two
                    // values for point charts and one for the others, so a point is still drawn
                    // for it.
                    try
                    {
                        oValues = GetChartItemValues(item, _Scenario);
                    }
                    catch (Exception)
                    {
                        if (_Chart.Type == ecv_ChartType.Point)
                        {
                            oValues = new double[2];
                        }
                        else
                        {
                            oValues = new double[1];
                        }
                    }
                    // The array is stored by reference, so the rounding done further down also
                    // changes the array the caller sees in values.
                    values.Add(oValues);

                    _fxChart.Series[0].IsXValueIndexed = false;

                    // A lone item is passed 1 instead of its index 0; with several items, item n
                    // is passed n.
                    if (items.Count == 1)
                    {
                        AddXYPoint(_fxChart.Series[0].Points, 1, oValues);
                    }
                    else
                    {
                        AddXYPoint(_fxChart.Series[0].Points, numItems, oValues);
                    }

                    //  color code each point
                    _fxChart.Series[0].Points[numItems].Color = System.Drawing.Color.FromArgb(_transp, itemInfo.CurrentColor);
                    // Gradient items get a gradient style taken from ItemPattern; the others get a
                    // hatch of that pattern over a white secondary colour.
                    if (item.IsGradientFill)
                    {
                        _fxChart.Series[0].Points[numItems].BackGradientStyle = CVChartCapturer.IntToGradientStyle(item.ItemPattern);
                    }
                    else
                    {
                        _fxChart.Series[0].Points[numItems].BackHatchStyle = CVChartCapturer.IntToHatchStyle(item.ItemPattern);
                        _fxChart.Series[0].Points[numItems].BackSecondaryColor = Color.White;
                    }
                    // Rounding comes after AddXYPoint, so it affects the array held in values and
                    // the values passed to AddPointTooltip.
                    for (int i = 0; i < oValues.Length; i++)
                    {
                        oValues[i] = Math.Round(oValues[i], _Chart.Decimals);
                    }
                    // Only the last value is tested. Once any item's last value exceeds 999, the Y
                    // axis switches to whole numbers with group separators, so 1234.5 shows as
                    // 1,235. Nothing in this method resets the format.
                    if (_Chart.ShowValues && oValues[oValues.Length - 1] > 999)
                    {
                        _chartArea.AxisY.LabelStyle.Format = "N0";
                    }
                    AddPointTooltip(item.Label, _Scenario.Name, oValues, 0, numItems);

                    // An empty label is replaced by two spaces so the point still carries a
                    // non-empty axis label.
                    if (item.Label == "")
                    {
                        _fxChart.Series[0].Points[numItems].AxisLabel = "  ";
                    }
                    else
                    {
                        _fxChart.Series[0].Points[numItems].AxisLabel = item.Label;
                    }
                }

                // One legend entry is made for each item, attribute or not, because the series
                // itself is hidden from the legend at the end.
                customItem = new LegendItem();
                // Point charts reset the series marker to style 0 on every item, and the legend
                // marker is drawn at twice the series marker size.
                if (_Chart.Type == ecv_ChartType.Point)
                {
                    _fxChart.Series[0].MarkerSize = CVChartDefaultSettings.DefaultMarkerSize;
                    _fxChart.Series[0].MarkerStyle = CVChartCapturer.IntToMarkerStyle(0, false);

                    customItem.MarkerStyle = _fxChart.Series[0].MarkerStyle;
                    customItem.MarkerSize = _fxChart.Series[0].MarkerSize * 2;
                    customItem.ImageStyle = LegendImageStyle.Marker;
                }
                else if (_Chart.Type == ecv_ChartType.Line)
                {
                    // Line charts recolour the whole series with each item's CurrentColor, so
                    // after the loop the series colour is the last item's.
                    _fxChart.Series[0].MarkerStyle = MarkerStyle.Diamond;

                    _fxChart.Series[0].Color = itemInfo.CurrentColor;
                    _fxChart.Series[0].BorderWidth = CVChartDefaultSettings.DefaultLineSize;
                    _fxChart.Series[0].MarkerSize = lineMarkerSize;
                }
                else if (!_Chart.Chart3D)
                {
                    // Flat charts copy the item's fill pattern into the legend swatch; 3D charts
                    // keep a plain colour swatch.
                    if (item.IsGradientFill)
                    {
                        customItem.BackGradientStyle = CVChartCapturer.IntToGradientStyle(item.ItemPattern);
                    }
                    else
                    {
                        customItem.BackHatchStyle = CVChartCapturer.IntToHatchStyle(item.ItemPattern);
                        customItem.BackSecondaryColor = Color.White;
                    }
                }

                // The swatch uses the item's own colour, not the stored CurrentColor used for the
                // point.
                customItem.Color = oColor;
                customItem.Name = item.Label;

                _fxChart.Legends[0].CustomItems.Add(customItem);

                ++numItems;
            }

            _fxChart.Series[0].IsVisibleInLegend = false;
        }

        /// <summary>
        /// Wraps one scenario in a list for the overload below; with a single scenario no gap
        /// points or scenario-name labels are added.
        /// </summary>
        private void AddAttributePoints(ICVChartItem item, Series chartSeries, ICVScenario scenario, bool showLabels)
        {
            IList<ICVScenario> scenarios = new List<ICVScenario>();
            scenarios.Add(scenario);
            AddAttributePoints(item, chartSeries, scenarios, showLabels);
        }
        /// <summary>
        /// Adds the attribute's raw values for each scenario as consecutive Y points of chartSeries
        /// and separates scenario groups with empty gap points. The X axis is then labelled with
        /// sort-attribute values when there is one scenario, or with scenario names when there are
        /// several. It changes _chartArea, so that field must already hold the area chartSeries is
        /// drawn in.
        /// </summary>
        private void AddAttributePoints(ICVChartItem item, Series chartSeries, IList<ICVScenario> scenarios, bool showLabels)
        {
            if (!(item.Element is ICVAttribute))
            {
                return;
            }
            ArrayList sortValues = null;
            Dictionary<string, ICollection> attributeValues;
            ArrayList values;
            int index;
            bool isEmpty;
            ICVAttribute sortAttr = item.SortAttribute;
            IList<int> scenarioIndices = new List<int>();
            // Sort-value labels need a sort attribute and exactly one scenario, and scenario-name
            // labels need more than one scenario; showLabels false turns off both.
            bool showLabelAxis = showLabels && sortAttr != null && scenarios.Count == 1;
            bool showScenarioLabelAxis = showLabels && scenarios.Count > 1;

            // A single scenario takes the item's colour. With several, the series starts from
            // scheme colour 0, which the first scenario's points keep, while later scenarios
            // colour their points individually.
            if (scenarios.Count == 1)
            {
                chartSeries.Color = Color.FromArgb(_transp, item.Color);
            }
            else
            {
                chartSeries.Color = Color.FromArgb(_transp, _colorScheme.GetColor(0));
            }

            if (item.IsGradientFill)
            {
                chartSeries.BackGradientStyle = CVChartCapturer.IntToGradientStyle(item.ItemPattern);
            }
            else
            {
                chartSeries.BackHatchStyle = CVChartCapturer.IntToHatchStyle(item.ItemPattern);
                chartSeries.BackSecondaryColor = Color.White;
            }

            chartSeries.IsVisibleInLegend = false;

            int numScenario = 0;
            Color scenarioColor;
            foreach (ICVScenario scenario in scenarios)
            {
                attributeValues = item.GetAttributeValues(scenario);
                // A null result ends the whole loop, not just this scenario, so later scenarios
                // are dropped and scenarioIndices ends up shorter than scenarios.
                if (attributeValues == null)
                {
                    break;
                }

                // sortValues comes from the last scenario that has the key, which under
                // showLabelAxis is the only scenario.
                if (showLabelAxis && attributeValues.ContainsKey(sortAttr.Name))
                {
                    sortValues = (ArrayList)attributeValues[sortAttr.Name];
                }
                // The dictionary must hold an ArrayList under the attribute's own name; the
                // Dictionary indexer throws KeyNotFoundException when the key is missing, and the
                // cast fails for any other collection type.
                values = (ArrayList)attributeValues[item.Element.Name];
                // An empty list gets a placeholder 0, marked as an empty point, so every scenario
                // occupies at least one slot; this adds to the very list GetAttributeValues
                // returned.
                if (values.Count == 0)
                {
                    isEmpty = true;
                    values.Add(0);
                }
                else
                {
                    isEmpty = false;
                }
                // Need at least one point to set DataBind properly
                if (chartSeries.Points.Count == 0)
                {
                    // DataBindY creates one point per list entry, in list order.
                    chartSeries.Points.DataBindY(values);
                    if (isEmpty)
                    {
                        chartSeries.Points[0].IsEmpty = true;
                    }
                }
                else  // Add new y values for teams within current series
                {
                    // Scenario n's points take scheme colour n, and placeholder points stay empty
                    // and uncoloured. This branch also runs for the first scenario whenever the
                    // series already held points from earlier items.
                    scenarioColor = Color.FromArgb(_transp, _colorScheme.GetColor(numScenario));
                    foreach (object obj in values)
                    {
                        index = chartSeries.Points.AddY(obj);

                        if (isEmpty)
                        {
                            chartSeries.Points[index].IsEmpty = true;
                        }
                        else
                        {
                            chartSeries.Points[index].Color = scenarioColor;
                        }
                    }

                }
                // Records how many points this scenario added, placeholder included; the gap
                // insertion below steps over these counts.
                scenarioIndices.Add(values.Count);
                ++numScenario;
            }
            // Aims at about one label per fifth of the points, but at least one per point. For
            // example, 37 points give offset 7 and numLabels 7, while 120 give offset 24 with
            // numLabels capped at 10. numLabels is also the number of empty gap points placed
            // between scenario groups.
            int offset = chartSeries.Points.Count / 5;
            offset = Math.Max(offset, 1);
            int numLabels = Math.Min(offset, 10);

            // Add Scenario Labels
            int teamPositionOffset = 0; 
            if (showScenarioLabelAxis)
            {
                // Interval 0 returns X spacing to automatic. The tick interval counts the gap
                // points still to be inserted: for 7 points over two scenarios with numLabels 1,
                // it is 7 + 1 * 2 = 9.
                _chartArea.AxisX.Interval = 0;
                _chartArea.AxisX.MajorTickMark.Interval = chartSeries.Points.Count + (numLabels * scenarios.Count);
                _chartArea.AxisX.CustomLabels.Clear();
                // The empty row-0 label spans from -5 to the current point count, below the
                // scenario names placed in row 1.
                _chartArea.AxisX.CustomLabels.Add(-5, chartSeries.Points.Count, "", 0, LabelMarkStyle.None); //  Add a dummy value
            }
            for (int i = 0; i < scenarios.Count; ++i)
            {
                // Stops at the scenarios skipped when the fetch loop broke on a null result.
                if (scenarioIndices.Count <= i)
                {
                    break;
                }
                // Before every scenario but the first, numLabels empty zero points are inserted
                // right after the previous group. For example, groups of 3 and 4 points with
                // numLabels 1 put a gap at index 3, which moves the second group to indices 4 to
                // 7.
                if (i > 0)
                {
                    teamPositionOffset += scenarioIndices[i - 1];
                    for (int k=0; k<numLabels; ++k)
                    {
                        chartSeries.Points.InsertY(teamPositionOffset, 0);
                        chartSeries.Points[teamPositionOffset].IsEmpty = true;
                        teamPositionOffset++;
                    }
                }
                if (showScenarioLabelAxis)
                {
                    // Each scenario name spans its group in one-based positions; in that example
                    // the labels cover 1 to 3 and 5 to 8.
                    _chartArea.AxisX.CustomLabels.Add(teamPositionOffset + 1, scenarioIndices[i] + teamPositionOffset, scenarios[i].Name, 1, LabelMarkStyle.None);
                }
                
            }
            
            // Add Labels
            if (showLabels)
            {
                if (showLabelAxis)
                {
                    // A fixed count of intervals, each offset points wide, matches the labels
                    // placed every offset points below.
                    _chartArea.AxisX.Interval = offset;
                    _chartArea.AxisX.MajorTickMark.Interval = offset;
                    _chartArea.AxisX.IntervalAutoMode = IntervalAutoMode.FixedCount;

                    if (sortValues != null && sortValues.Count > 0)
                    {
                        string numFormat;
                        // Dates use the short date pattern and strings pass an empty format.
                        // Numbers get the smaller of the chart's and the attribute's decimal
                        // places, so 3 and 1 give N1.
                        if (sortAttr.DataType == ecv_FieldType.Date)
                        {
                            numFormat = "d";
                        }
                        else if (sortAttr.DataType == ecv_FieldType.String)
                        {
                            numFormat = "";
                        }
                        else
                        {
                            numFormat = "N" + Math.Min(_Chart.Decimals, sortAttr.Decimals);
                        }

                        // Labels go on the first point, then on every offset-th point from index
                        // offset - 1, then on the last point; with 12 points and offset 2 that is
                        // 0, 1, 3, 5, 7, 9 and 11. Indices past the end of sortValues get no
                        // label.
                        chartSeries.Points[0].AxisLabel = CVChartCapturer.FormatValue(sortValues[0], sortAttr.DataType, numFormat);
                        for (int i = offset - 1; i < chartSeries.Points.Count; i += offset)
                        {
                            if (sortValues.Count <= i)
                            {
                                break;
                            }
                            chartSeries.Points[i].AxisLabel = CVChartCapturer.FormatValue(sortValues[i], sortAttr.DataType, numFormat);
                        }
                        if (sortValues.Count > chartSeries.Points.Count - 1)
                        {
                            chartSeries.Points[chartSeries.Points.Count - 1].AxisLabel = CVChartCapturer.FormatValue(
                                sortValues[chartSeries.Points.Count - 1], sortAttr.DataType, numFormat);
                        }
                    }
                }
                // Auto-fit may grow or shrink the font, stagger the labels, angle them in
                // 30-degree steps or wrap them so they fit.
                _chartArea.AxisX.IsLabelAutoFit = true;
                 _chartArea.AxisX.LabelAutoFitStyle = LabelAutoFitStyles.IncreaseFont | LabelAutoFitStyles.DecreaseFont |
                    LabelAutoFitStyles.StaggeredLabels | LabelAutoFitStyles.LabelsAngleStep30 | LabelAutoFitStyles.WordWrap;

            }
        }
        
        /// <summary>
        /// Builds one series per included scenario, each holding one point per item in items order.
        /// For each scenario it appends to values an array of each item's last rounded value.
        /// iIndex counts only included scenarios, so Series[iIndex] is the series just added for
        /// oScenario.
        /// </summary>
        private void ShowValues_ByItem(ArrayList items, ref ArrayList values)
        {
            int iIndex = 0;
            Color oColor = new Color();

            _fxChart.ChartAreas.Clear();
            _fxChart.Series.Clear();

            _chartArea = null;
            // This area is configured and added on the first pass outside the pie and doughnut
            // by-scenario layout; in that layout _chartArea is replaced by the first per-scenario
            // area, and this area is never added.
            _chartArea = new ChartArea(_Chart.Name);
            _bSeriesIsScenario = true;
            LegendItem customItem = null;
            ChartItemInfo itemInfo;
            double[] oValues;

            // The same capped marker size as in the single-scenario layout.
            int lineMarkerSize = Math.Min(CVChartDefaultSettings.DefaultLineSize + 4, _maxLineMarkerSize);

            foreach (ICVScenario s in _Scenarios)
            {
                ICVScenario oScenario = s;

                // By Item and by Scenario draw every scenario, even those not marked for display.
                if (s.DisplayData || _ChartMode == ecv_ChartMode.AllByItem || _ChartMode == ecv_ChartMode.AllByScenario)
                {
                    // Series are looked up by the scenario's name below, so each included scenario
                    // is expected to have a distinct name.
                    _fxChart.Series.Add(new Series(oScenario.Name));

                    // Pie and doughnut charts by scenario get one chart area per scenario, titled with
                    // its name. _chartArea points to the first of these areas.
                    if ((_ChartMode == ecv_ChartMode.AllBySelectedScenario || _ChartMode == ecv_ChartMode.AllByScenario)
                        && (_Chart.Type == ecv_ChartType.Doughnut || _Chart.Type == ecv_ChartType.Pie))
                    {
                        ChartArea chartArea = new ChartArea(oScenario.Name);
                        _fxChart.ChartAreas.Add(chartArea);
                        // Pointing _chartArea back at the first area on every pass keeps later
                        // axis settings, such as the N0 format, on that one area.
                        _chartArea = _fxChart.ChartAreas[0];
                        chartArea.Area3DStyle.Enable3D = _Chart.Chart3D;
                        _fxChart.Series[oScenario.Name].ChartArea = chartArea.Name;
                        _fxChart.ChartAreas[chartArea.Name].AxisY.Title = oScenario.Name;
                    }
                    else
                    {
                        _chartArea.AxisX.MajorGrid.Enabled = _Chart.XShowGrid;
                        _chartArea.AxisX.MajorGrid.LineColor = System.Drawing.Color.LightGray;

                        _chartArea.AxisY.MajorGrid.Enabled = _Chart.YShowGrid;
                        _chartArea.AxisY.MajorGrid.LineColor = System.Drawing.Color.LightGray;

                        _chartArea.AxisX.Interval = 1;
                        _chartArea.Area3DStyle.Enable3D = _Chart.Chart3D;

                        // _chartArea is added only once; later scenarios reuse it and just attach
                        // their series to it.
                        if (_fxChart.ChartAreas.Count < 1)
                        {
                            _fxChart.ChartAreas.Add(_chartArea);
                        }

                        _fxChart.Series[oScenario.Name].ChartArea = _chartArea.Name;
                    }

                    _fxChart.Series[oScenario.Name].ChartType = ChartTypeToGallery(_Chart.Type);
                    _fxChart.Series[oScenario.Name].IsXValueIndexed = false;

                    if (_Chart.Type == ecv_ChartType.Point)
                    {
                        _fxChart.Series[oScenario.Name].MarkerSize = CVChartDefaultSettings.DefaultMarkerSize;
                        // Point markers follow the series index, so each scenario gets the marker
                        // style of its position among the included series.
                        _fxChart.Series[oScenario.Name].MarkerStyle = CVChartCapturer.IntToMarkerStyle(_fxChart.Series.Count - 1, false);
                    }
                    else if (_Chart.Type == ecv_ChartType.Line)
                    {
                        _fxChart.Series[oScenario.Name].MarkerStyle = MarkerStyle.Diamond;
                        _fxChart.Series[oScenario.Name].BorderWidth = CVChartDefaultSettings.DefaultLineSize;
                        _fxChart.Series[oScenario.Name].MarkerSize = lineMarkerSize;
                    }

                    // One slot per item; attribute items never write theirs, so their slot stays
                    // 0.
                    double[] scenarioValues = new double[items.Count];
                    // The scenario colour is taken from the scheme by the scenario's position
                    // among included scenarios.
                    oColor = _colorScheme.GetColor(iIndex);

                    // Outside pie and doughnut charts, each scenario gets a legend entry while the
                    // legend holds fewer custom items than there are scenarios. The count covers
                    // every custom item in Legends[0], including item entries added below.
                    if (_Chart.Type != ecv_ChartType.Pie
                        && _Chart.Type != ecv_ChartType.Doughnut
                        && _fxChart.Legends[0].CustomItems.Count < _Scenarios.Count)
                    {
                        customItem = new LegendItem();

                        customItem.Name = oScenario.Name;
                        customItem.Color = oColor;

                        if (_Chart.Type == ecv_ChartType.Point)
                        {
                            customItem.MarkerStyle = _fxChart.Series[oScenario.Name].MarkerStyle;
                            customItem.MarkerSize = _fxChart.Series[oScenario.Name].MarkerSize * 2;
                            customItem.ImageStyle = LegendImageStyle.Marker;
                        }

                        _fxChart.Legends[0].CustomItems.Add(customItem);
                    }

                    int numItem = 0;
                    foreach (ICVChartItem item in items)
                    {
                        if (item.Element is ICVAttribute)
                        {
                            // Attribute items are drawn with labels off, so no sort or scenario
                            // labels are added, and they skip the point colouring below.
                            AddAttributePoints(item, _fxChart.Series[iIndex], oScenario, false);
                            ChartArea.AxisX.Interval = 0;
                            _fxChart.Series[iIndex].ToolTip = item.Label + ": " + oScenario.Name;
                        }
                        else
                        {
                            if (_ChartMode == ecv_ChartMode.AllBySelectedScenario || _ChartMode == ecv_ChartMode.AllByScenario)
                            {
                                // In by-scenario modes each item takes scheme colour numItem, so
                                // an item has the same colour in every scenario.
                                oColor = _colorScheme.GetColor(numItem);

                                // By Scenario and by Selected Scenario the legend lists items, not scenarios,
                                // capped at the item count so each item appears once.
                                if (_fxChart.Legends[0].CustomItems.Count < items.Count)
                                {
                                    customItem = new LegendItem();

                                    customItem.Name = item.Label;
                                    customItem.Color = oColor;

                                    if (_Chart.Type == ecv_ChartType.Point)
                                    {
                                        // The marker is built from index numItem, the same way each
                                        // series got its marker style from its own index.
                                        customItem.MarkerStyle = CVChartCapturer.IntToMarkerStyle(numItem, false);
                                        customItem.MarkerSize = CVChartDefaultSettings.DefaultMarkerSize * 2;
                                        customItem.ImageStyle = LegendImageStyle.Marker;
                                    }
                                    else if (!_Chart.Chart3D)
                                    {
                                        if (item.IsGradientFill)
                                        {
                                            customItem.BackGradientStyle = CVChartCapturer.IntToGradientStyle(item.ItemPattern);
                                        }
                                        else
                                        {
                                            customItem.BackHatchStyle = CVChartCapturer.IntToHatchStyle(item.ItemPattern);
                                            customItem.BackSecondaryColor = Color.White;
                                        }
                                    }

                                    _fxChart.Legends[0].CustomItems.Add(customItem);
                                }
                            }

                            // Colour state is kept per (scenario series, item) pair. A new entry
                            // starts from oColor, which is the scenario's colour in by-item mode
                            // and the item's colour in the by-scenario modes.
                            itemInfo = GetItemInfo(iIndex, numItem);
                            if (itemInfo == null)
                            {
                                itemInfo = new ChartItemInfo(oColor);
                                SetItemInfo(iIndex, numItem, itemInfo);
                            }

                            // As in the single-scenario layout, a failed lookup falls back to
                            // zeros: two values for point charts and one for the others.
                            try
                            {
                                oValues = GetChartItemValues(item, oScenario);
                            }
                            catch (Exception)
                            {
                                if (_Chart.Type == ecv_ChartType.Point)
                                {
                                    oValues = new double[2];
                                }
                                else
                                {
                                    oValues = new double[1];
                                }
                            }

                            _fxChart.Series[iIndex].IsXValueIndexed = false;

                            // A lone item is passed 1 and the others their index, as in the
                            // single-scenario layout.
                            if (items.Count == 1)
                            {
                                AddXYPoint(_fxChart.Series[iIndex].Points, 1, oValues);
                            }
                            else
                            {
                                AddXYPoint(_fxChart.Series[iIndex].Points, numItem, oValues);
                            }
                            //  color code each point
                            _fxChart.Series[iIndex].Points[numItem].Color = System.Drawing.Color.FromArgb(_transp, itemInfo.CurrentColor);
                            if (item.IsGradientFill)
                            {
                                _fxChart.Series[iIndex].Points[numItem].BackGradientStyle = CVChartCapturer.IntToGradientStyle(item.ItemPattern);
                            }
                            else
                            {
                                _fxChart.Series[iIndex].Points[numItem].BackHatchStyle = CVChartCapturer.IntToHatchStyle(item.ItemPattern);
                                _fxChart.Series[iIndex].Points[numItem].BackSecondaryColor = Color.White;
                            }
                            for (int i = 0; i < oValues.Length; i++)
                            {
                                oValues[i] = Math.Round(oValues[i], _Chart.Decimals);
                            }
                            // Only the last rounded value is kept for the caller; with a two-value
                            // point array that is the second value.
                            scenarioValues[numItem] = oValues[oValues.Length - 1];
                            if (_Chart.ShowValues && oValues[oValues.Length - 1] > 999)
                            {
                                _chartArea.AxisY.LabelStyle.Format = "N0";
                            }
                            // Tooltips are keyed by scenario series index and item index, matching
                            // the keys used for the item info.
                            AddPointTooltip(item.Label, oScenario.Name, oValues, iIndex, numItem);

                            if (item.Label == "")
                            {
                                _fxChart.Series[iIndex].Points[numItem].AxisLabel = "  ";
                            }
                            else
                            {
                                _fxChart.Series[iIndex].Points[numItem].AxisLabel = item.Label;
                            }
                        }

                        ++numItem;
                    } // end of foreach

                    // values gets one array per included scenario, in series order.
                    values.Add(scenarioValues);

                    // By Item the whole series takes the scenario's scheme colour, since
                    // oColor is only replaced per item by Scenario and by Selected Scenario.
                    if (_ChartMode == ecv_ChartMode.AllByItem)
                    {
                        _fxChart.Series[iIndex].Color = Color.FromArgb(_transp, oColor);
                    }

                    if (_Chart.Type == ecv_ChartType.Doughnut || _Chart.Type == ecv_ChartType.Pie)
                    {
                        _fxChart.Series[iIndex].ToolTip = oScenario.Name;
                    }

                    // The legend switch is reapplied for each included scenario; when no scenario
                    // is included it is left unchanged.
                    _fxChart.Legends[0].Enabled = _Chart.ShowLegend;
                    _fxChart.Series[iIndex].IsVisibleInLegend = false;
                    iIndex++;
                }
            }
        }
    }

    #endregion


}
