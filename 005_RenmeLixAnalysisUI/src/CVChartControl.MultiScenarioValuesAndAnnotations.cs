/*
 * Fills a Windows Forms chart with one series per chart item across several scenarios, and
 * maintains the tooltips, titles, fonts and annotations that go with it. ShowValues_MultiScenarios
 * clears the chart, builds series and legend entries, and for non-attribute items adds one point
 * per included scenario through AddXYPoint and AddPointTooltip, appending a zero-filled array to
 * the caller's list for each such item. LabelChartAreas and SizeText work on the areas, titles and
 * series that exist at the time they run, so they reflect whatever the last rebuild produced.
 * Alert events update a per-scenario AlertStatusCollection kept in _Alerts and redraw, while the
 * Clear* methods strip annotations by kind and name prefix.
 */
using System;
using System.Windows.Forms.DataVisualization.Charting;
using System.Drawing;
using System.Collections;
using System.Text.RegularExpressions;
using System.Collections.Generic;

using RenmeLix.Analysis;
using RenmeLix.BasicUI;

namespace RenmeLix.AnalysisUI
{
    public partial class CVChartControl : System.Windows.Forms.UserControl
    {
        /// <summary>
        /// Rebuilds series, chart areas and legend entries from scratch for the given chart items,
        /// taking one of two paths per item: attribute items get their points from
        /// AddAttributePoints, other items get one point per included scenario. numSeries advances
        /// once per item on both paths and is the index used into _fxChart.Series for that item.
        /// For each non-attribute item a zero-filled array is added to values; its length is 1 for
        /// a Bar chart in ActiveScenario or Scenario mode, otherwise GetScenarioDisplayCount().
        /// </summary>
        private void ShowValues_MultiScenarios(ArrayList items, ref ArrayList values)
        {
            _bSeriesIsScenario = false;

            int numSeries = 0;
            int legendCt = 0;
            // Line markers are four units larger than the default line size, capped at
            // _maxLineMarkerSize; e.g. a line size of 2 with a cap of 10 gives 6.
            int markersize = Math.Min(CVChartDefaultSettings.DefaultLineSize + 4, _maxLineMarkerSize);

            // Everything is cleared first, so the series lookup below can only find series created
            // earlier in this same call.
            _fxChart.Series.Clear();
            _fxChart.ChartAreas.Clear();
            _chartArea = null;

            // The shared area is named after the chart; it is added to the chart only in the
            // non-pie path below, and only when no area exists yet.
            _chartArea = new ChartArea(_Chart.Name);

            Color color = Color.Black;
            LegendItem leg = null;

            foreach (ICVChartItem item in items)
            {
                // define new series object named after chart item label
                Series series = null;
                // Series names combine the label with the running series index, so items with the
                // same label still get separate series, e.g. label "Cost" yields "Cost0" for the
                // first item and "Cost1" for the second.
                if (_fxChart.Series.Count > 0)
                    series = _fxChart.Series.FindByName(item.Label + numSeries);

                if (series == null)
                {
                    series = new Series(item.Label + numSeries);
                    _fxChart.Series.Add(series);
                    series.ChartType = ChartTypeToGallery(_Chart.Type);

                    if (_Chart.Type == ecv_ChartType.Point)
                    {
                        series.MarkerSize = CVChartDefaultSettings.DefaultMarkerSize;
                        // The marker style is picked from the series' position in the collection,
                        // so successive point series get different styles.
                        series.MarkerStyle = CVChartCapturer.IntToMarkerStyle(_fxChart.Series.Count - 1, false);
                    }                    
                }

                double[] blankVal;
                // Pie and doughnut charts in AllByItem mode get one chart area per item, so each
                // item's pie is drawn in its own area.
                if (_ChartMode == ecv_ChartMode.AllByItem &&
                    (_Chart.Type == ecv_ChartType.Pie || _Chart.Type == ecv_ChartType.Doughnut))
                {
                    ChartArea ca2 = new ChartArea(item.Label);
                    ca2.Area3DStyle.Enable3D = _Chart.Chart3D;
                    if (!_fxChart.ChartAreas.Contains(ca2))
                    {
                        // Find unique names for all chart areas in the _fxChart.ChartAreas collection
                        string curName = ca2.Name;
                        // Spaces are appended until the name is free, e.g. a second item labelled
                        // "Sales" gets an area named "Sales " and its series refers to that padded
                        // name.
                        while (_fxChart.ChartAreas.FindByName(curName) != null)
                        {
                            curName = curName + " ";
                        }
                        ca2.Name = curName;
                        _fxChart.ChartAreas.Add(ca2);
                    }

                    // _chartArea is repointed at the first area added to the chart, replacing the
                    // unattached area created above.
                    _chartArea = _fxChart.ChartAreas[0];
                    series.ChartArea = ca2.Name;
                    _fxChart.ChartAreas[ca2.Name].AxisY.Title = item.Label;
                }
                else
                {
                    _chartArea.AxisX.MajorGrid.Enabled = _Chart.XShowGrid;
                    _chartArea.AxisX.MajorGrid.LineColor = Color.LightGray;
                    _chartArea.AxisY.MajorGrid.Enabled = _Chart.YShowGrid;
                    _chartArea.AxisY.MajorGrid.LineColor = Color.LightGray;
                    // An X interval of 1 gives one label per whole x value, matching the integer x
                    // positions given to scenario points below.
                    _chartArea.AxisX.Interval = 1;
                    _chartArea.Area3DStyle.Enable3D = _Chart.Chart3D;

                    // Only the first item adds the shared area; later items just attach their
                    // series to it.
                    if (_fxChart.ChartAreas.Count < 1)
                    {
                        _fxChart.ChartAreas.Add(_chartArea);
                    }
                    series.ChartArea = _chartArea.Name;
                }
                // X values are used as given rather than replaced by point indices, so the
                // explicit x positions passed to AddXYPoint take effect.
                series.IsXValueIndexed = false;

                if (_Chart.Type == ecv_ChartType.Bar &&
                    (_ChartMode == ecv_ChartMode.ActiveScenario ||
                     _ChartMode == ecv_ChartMode.Scenario))
                {
                    blankVal = new double[1];
                }
                else
                {
                    blankVal = new double[GetScenarioDisplayCount()];
                }

                // In AllByItem mode color is not reset here and keeps its previous value: Black
                // for the first item, or the last color assigned by the loops below for an earlier
                // item.
                if (_ChartMode != ecv_ChartMode.AllByItem)
                {
                    color = item.Color;
                }

                if (_Chart.Type == ecv_ChartType.Point)
                {
                    // Applied by index numSeries, so this also covers a series that was found by
                    // name rather than created above.
                    _fxChart.Series[numSeries].MarkerSize = CVChartDefaultSettings.DefaultMarkerSize;
                    _fxChart.Series[numSeries].MarkerStyle = CVChartCapturer.IntToMarkerStyle(_fxChart.Series.Count - 1, false);
                }
                else if (_Chart.Type == ecv_ChartType.Line)
                {
                    _fxChart.Series[numSeries].MarkerStyle = MarkerStyle.Diamond;
                    _fxChart.Series[numSeries].Color = color;
                    _fxChart.Series[numSeries].BorderWidth = CVChartDefaultSettings.DefaultLineSize;
                    _fxChart.Series[numSeries].MarkerSize = markersize;
                }

                // One legend entry per chart item, added only while the legend holds fewer custom
                // items than there are items; pie and doughnut legends are filled per scenario
                // further down instead. Legends[0] must already exist, as nothing here creates it.
                if (_Chart.Type != ecv_ChartType.Pie && 
                    _Chart.Type != ecv_ChartType.Doughnut &&
                    _fxChart.Legends[0].CustomItems.Count < items.Count)
                {
                    // add legend item for this chart item
                    leg = new LegendItem();
                    leg.Name = item.Label;
                    leg.Color = color;
                    leg.BorderColor = Color.White;

                    if (_Chart.Type == ecv_ChartType.Point)
                    {
                        leg.MarkerStyle = _fxChart.Series[numSeries].MarkerStyle;
                        // Legend markers are drawn at twice the series marker size, e.g. a marker
                        // size of 5 shows as 10 in the legend.
                        leg.MarkerSize = _fxChart.Series[numSeries].MarkerSize * 2;
                        leg.ImageStyle = LegendImageStyle.Marker;
                    }
                    else if (_Chart.Type != ecv_ChartType.Line && 
                             _Chart.Chart3D == false)
                    {
                        if (item.IsGradientFill)
                        {
                            leg.BackGradientStyle = CVChartCapturer.IntToGradientStyle(item.ItemPattern);
                        }
                        else
                        {
                            leg.BackHatchStyle = CVChartCapturer.IntToHatchStyle(item.ItemPattern);
                            leg.BackSecondaryColor = Color.White;
                        }
                    }

                    // add the legend item
                    _fxChart.Legends[0].CustomItems.Add(leg);
                }                            

                _fxChart.Legends[0].Enabled = _Chart.ShowLegend;

                // Attribute items hand point creation to AddAttributePoints, passing only the
                // scenarios this mode includes; the legend is rewritten to list those scenarios in
                // order.
                if (item.Element is RenmeLix.Analysis.ICVAttribute)
                {
                    // now add a chart point for each scenario under this chart item 
                    legendCt = 0;

                    IList<ICVScenario> legScenarios = new List<ICVScenario>();

                    foreach (RenmeLix.Analysis.ICVScenario scenario in _Scenarios)
                    {
                        // By Selected Scenario includes only scenarios flagged for display.
                        // By Scenario includes all of them.
                        if ((scenario.DisplayData && _ChartMode == ecv_ChartMode.AllBySelectedScenario) ||
                           (_ChartMode == ecv_ChartMode.AllByScenario))
                        {
                            legScenarios.Add(scenario);
                            color = _colorScheme.GetColor(legendCt);

                            // add legend item for this scenario
                            if (_fxChart.Legends[0].CustomItems.Count <= legendCt)
                            {
                                leg = new LegendItem();
                                _fxChart.Legends[0].CustomItems.Add(leg);
                            }
                            else
                            {
                                leg = _fxChart.Legends[0].CustomItems[legendCt];
                            }

                            leg.Name = scenario.Name;
                            leg.Color = color;
                            leg.BorderColor = Color.White;

                            if (_Chart.Type == ecv_ChartType.Point)
                            {
                                leg.MarkerStyle = _fxChart.Series[numSeries].MarkerStyle;
                                leg.MarkerSize = _fxChart.Series[numSeries].MarkerSize * 2;
                                leg.ImageStyle = LegendImageStyle.Marker;
                            }
                            else if (_Chart.Type != ecv_ChartType.Line && 
                                     _Chart.Chart3D == false)
                            {
                                if (item.IsGradientFill)
                                {
                                    leg.BackGradientStyle = CVChartCapturer.IntToGradientStyle(item.ItemPattern);
                                }
                                else
                                {
                                    leg.BackHatchStyle = CVChartCapturer.IntToHatchStyle(item.ItemPattern);
                                    leg.BackSecondaryColor = Color.White;
                                }
                            }
                            legendCt++;
                        }
                    }
                    // Only non-attribute items add an entry to values, so values can hold fewer
                    // arrays than there are items.
                    AddAttributePoints(item, series, legScenarios, _Chart.XShowValues);

                    series.ToolTip = item.Label;
                    numSeries++;
                }
                else
                {
                    legendCt = 0;
                    foreach (RenmeLix.Analysis.ICVScenario scenario in _Scenarios)
                    {
                        bool prevScenario = false;
                        // Pie and doughnut legends list scenarios, added until the legend holds as
                        // many custom items as _Scenarios has scenarios.
                        if (_Chart.Type == ecv_ChartType.Pie || _Chart.Type == ecv_ChartType.Doughnut) 
                        {
                            color = _colorScheme.GetColor(legendCt);

                            // add legend item for this scenario
                            if (_fxChart.Legends[0].CustomItems.Count < _Scenarios.Count)
                            {
                                leg = new LegendItem();
                                leg.Name = scenario.Name;
                                leg.Color = color;
                                leg.BorderColor = Color.White;
                                _fxChart.Legends[0].CustomItems.Add(leg);
                            }
                        }

                        // In ActiveScenario and Scenario modes only the current scenario, compared
                        // by reference, is plotted.
                        if (_ChartMode == ecv_ChartMode.ActiveScenario ||
                            _ChartMode == ecv_ChartMode.Scenario)
                        {
                            if (scenario == _Scenario)
                            {
                                prevScenario = true;
                            }
                        }

                        if ((scenario.DisplayData && _ChartMode == ecv_ChartMode.AllBySelectedScenario) ||
                            _ChartMode == ecv_ChartMode.AllByItem ||
                            _ChartMode == ecv_ChartMode.AllByScenario
                            || prevScenario)
                        {
                            double[] val;
                            try
                            {
                                // A failure to compute values is absorbed: the point is still
                                // plotted with zeros, two of them for a Range chart, which takes
                                // two Y values, and one otherwise.
                                val = GetChartItemValues(item, scenario);
                            }
                            catch (Exception)
                            {
                                if (_Chart.Type == ecv_ChartType.Range)
                                {
                                    val = new double[2];
                                }
                                else
                                {
                                    val = new double[1];
                                }
                            }
                            // Resetting legendCt puts the single current-scenario point at index
                            // 0, the index used to style it below.
                            if (prevScenario)
                            {
                                legendCt = 0;
                            }

                            _fxChart.Series[numSeries].IsXValueIndexed = false;
                            // A lone point sits at x = 1; otherwise points go at x = 0, 1, 2 in
                            // the order scenarios are included, e.g. scenarios A, B, C in
                            // AllByScenario get x = 0, 1, 2 and axis labels A, B, C.
                            if (_Scenarios.Count == 1 || prevScenario)
                            {
                                AddXYPoint(_fxChart.Series[numSeries].Points, 1, val);
                            }
                            else
                            {
                                AddXYPoint(_fxChart.Series[numSeries].Points, legendCt, val);
                            }

                            // Colors are cached per point index and series index through
                            // GetItemInfo and SetItemInfo, so a color already stored for that slot
                            // is used in place of color; the point is drawn with alpha _transp.
                            ChartItemInfo aci = GetItemInfo(legendCt, numSeries);
                            if (aci == null)
                            {
                                aci = new ChartItemInfo(color);
                                SetItemInfo(legendCt, numSeries, aci);
                            }
                            _fxChart.Series[numSeries].Points[legendCt].Color = Color.FromArgb(_transp, aci.CurrentColor);

                            // Rounding happens after the point was added, so the plotted values
                            // keep full precision while the tooltip and the check below use
                            // rounded ones; e.g. with Decimals 1, 12.34 becomes 12.3.
                            for (int i = 0; i < val.Length; i++)
                            {
                                val[i] = Math.Round(val[i], _Chart.Decimals);
                            }
                            if (_Chart.ShowValues)
                            {
                                // Only the last value is checked, so for a two-value Range point
                                // the second value decides; once a shown value exceeds 999 the Y
                                // axis uses N0, and nothing in this method resets it.
                                if (val[val.Length -1] > 999)
                                {
                                    _chartArea.AxisY.LabelStyle.Format = "N0";
                                }
                            }

                            AddPointTooltip(item.Label, scenario.Name, val, numSeries, legendCt);
                            // The scenario name becomes the axis label at the point's x position.
                            _fxChart.Series[numSeries].Points[legendCt].AxisLabel = scenario.Name;

                            _fxChart.Series[numSeries].Enabled = true;

                            if (item.IsGradientFill)
                            {
                                _fxChart.Series[numSeries].Points[legendCt].BackGradientStyle = CVChartCapturer.IntToGradientStyle(item.ItemPattern);
                            }
                            else
                            {
                                _fxChart.Series[numSeries].Points[legendCt].BackHatchStyle = CVChartCapturer.IntToHatchStyle(item.ItemPattern);
                                _fxChart.Series[numSeries].Points[legendCt].BackSecondaryColor = Color.White;
                            }

                            legendCt++;
                        }
                    }

                    if (_Chart.Type == ecv_ChartType.Pie || _Chart.Type == ecv_ChartType.Doughnut)
                    {
                        _fxChart.Series[numSeries].ToolTip = item.Label;
                    }

                    // These series stay out of the automatic legend because the custom items above
                    // describe them.
                    _fxChart.Series[numSeries].IsVisibleInLegend = false;

                    values.Add(blankVal);
                    numSeries++;
                }
                _fxChart.Legends[0].Enabled = _Chart.ShowLegend;
            }
        }

        /// <summary>
        /// Adds one point at x with one or several Y values and returns its index from AddXY, or -1
        /// without adding anything when y is empty. Several Y values are copied into an object
        /// array for the AddXY overload that takes params object[]; e.g. a Range value {3, 8}
        /// becomes one point with two Y values.
        /// </summary>
        private int AddXYPoint(DataPointCollection pointCollection, double x, params double[] y)
        {
            if (y.Length == 1)
            {
                return pointCollection.AddXY(x, y[0]);
            }
            else if (y.Length > 1)
            {
                object[] dy = new object[y.Length];
                System.Array.Copy(y, dy, y.Length);
                return pointCollection.AddXY(x, dy);                
            }
            return -1;
        }

        /// <summary>
        /// Sets a three-line tooltip of item label, scenario name and value, formatted with the N
        /// specifier at _Chart.Decimals places, e.g. Decimals 2 turns 1234.5 into 1,234.50 under an
        /// English culture. The point must already exist at that series and point index.
        /// </summary>
        private void AddPointTooltip(string itemLabel, string scenarioName, double val, int series, int point)
        {
            string decimalFormat = "N" + _Chart.Decimals;
            _fxChart.Series[series].Points[point].ToolTip = itemLabel + "\n" + scenarioName + "\n" + val.ToString(decimalFormat);
        }

        /// <summary>
        /// Array form of the tooltip: values are joined with " - ", so a Range point {10, 20} with
        /// Decimals 0 reads "10 - 20". val must hold at least one element, since val[0] is read
        /// unconditionally.
        /// </summary>
        private void AddPointTooltip(string itemLabel, string scenarioName, double[] val, int series, int point)
        {
            string decimalFormat = "N" + _Chart.Decimals;

            string vstr = val[0].ToString(decimalFormat);
            for (int i = 1; i < val.Length; i++)
            {
                vstr += " - " + val[i].ToString(decimalFormat);
            }
            _fxChart.Series[series].Points[point].ToolTip = itemLabel + "\n" + scenarioName + "\n" + vstr;
        }

        /// <summary>
        /// Attaches a text annotation carrying the point's tooltip to a point; nothing is added for
        /// pie or doughnut charts. The name label + series + "-" + point, e.g. "Cost0-2",
        /// identifies it, so a repeat call for the same slot re-anchors and updates the existing
        /// annotation instead of adding another.
        /// </summary>
        private void AddTextAnnotLabel(string itemLabel, string scenarioName, double val, int series, int point)
        {
            if (_Chart.Type == ecv_ChartType.Pie ||
                _Chart.Type == ecv_ChartType.Doughnut)
            {
                return;
            }

            string decimalFormat = "N" + _Chart.Decimals;
            string annotName = itemLabel + series + "-" + point;

            // ForeColor below is Transparent, so this text is not visible; it only gives the
            // annotation its extent.
            string displayTxt = "Larger\nText\nHover\n";
            TextAnnotation ta = null;
            Annotation ann = _fxChart.Annotations.FindByName(annotName);

            if (_fxChart.Annotations.Contains(ann))
            {
                ann.AnchorDataPoint = _fxChart.Series[series].Points[point];
                ann.ToolTip = itemLabel + "\n" + scenarioName + "\n" + val.ToString(decimalFormat);
            }
            else
            {
                ta = new TextAnnotation();
                ta.ForeColor = Color.Transparent;
                ta.AnchorDataPoint = _fxChart.Series[series].Points[point];
                ta.Text = displayTxt;
                ta.Name = annotName;
                ta.ToolTip = itemLabel + "\n" + scenarioName + "\n" + val.ToString(decimalFormat);
                ta.AnchorAlignment = ContentAlignment.TopCenter;
                // Smart labels are off so the annotation stays at its anchor instead of being
                // moved to avoid overlaps.
                ta.SmartLabelStyle.Enabled = false;

                _fxChart.Annotations.Add(ta);
            }
        }

        /// <summary>
        /// Replaces per-area titles for pie and doughnut charts: titles tagged with _chartTag are
        /// removed, then each chart area gets a title with its name docked below it, outside the
        /// area. Titles are scanned backwards so RemoveAt does not shift entries still to be
        /// visited; the loop stops before index 0, so the first title is kept even if tagged.
        /// </summary>
        private void LabelChartAreas()
        {
            for (int i = _fxChart.Titles.Count - 1; i > 0; i--)
            {
                if (_fxChart.Titles[i].Tag == _chartTag)
                {
                    _fxChart.Titles.RemoveAt(i);
                }
            }

            if (_Chart.Type == ecv_ChartType.Pie ||
                _Chart.Type == ecv_ChartType.Doughnut)
            {
                // Area titles are only added for pie and doughnut charts outside the
                // single-scenario modes; the removal above happens in every case.
                if (_ChartMode != ecv_ChartMode.ActiveScenario &&
                    _ChartMode != ecv_ChartMode.Scenario)
                {
                    foreach (ChartArea ca in _fxChart.ChartAreas)
                    {
                        // Pie areas are named after item labels, possibly with padding spaces, so
                        // each title shows its item's label.
                        Title title = _fxChart.Titles.Add(ca.Name);
                        title.Tag = _chartTag;
                        title.Alignment = ContentAlignment.BottomCenter;
                        title.DockedToChartArea = ca.Name;
                        title.Docking = Docking.Bottom;
                        title.IsDockedInsideChartArea = false;
                    }
                }
            }
        }

        /// <summary>
        /// Scales title, subtitle, axis and label fonts to the smaller side of ChartControl; any
        /// exception is reported through CVError.ShowError instead of propagating.
        /// </summary>
        private void SizeText()
        {
            try
            {
                // make sure we're looking at the smallest dimension of the control
                int ctlsize = Math.Min(ChartControl.Width, ChartControl.Height);
                if (ctlsize <= 0)
                {
                    return;
                }

                Font f = null;
                Graphics g = null;

                g = ChartControl.CreateGraphics();
                int maxSize = ChartControl.Width;

                // Sizes from 298 to 454 are treated as 295, so mid-sized controls get the same
                // fonts as a 295-pixel one: a title of about 15.7pt and axis fonts at the 8pt
                // floor.
                if (ctlsize > 297 && ctlsize < 455)
                {
                    ctlsize = 295;
                }

                //Title
                if (ChartControl.Titles.Count > 0)
                {
                    maxSize = ctlsize;

                    Title title = ChartControl.Titles.FindByName(_titleTag);
                    if (title != null)
                    {
                        f = title.Font;
                        // Start at ctlsize / 18.75 points, at least 1, e.g. 600 pixels gives 32pt,
                        // then shrink by 2pt while the measured title is wider than ctlsize.
                        f = new Font(f.FontFamily, (float)Math.Max(1, Convert.ToSingle((ctlsize / 18.75))), f.Style, GraphicsUnit.Point);
                        while (g.MeasureString(_Chart.Title, f).Width > maxSize)
                        {

                            float width = g.MeasureString(_Chart.Title, f).Width;
                            float newsize = f.Size - 2;
                            // Shrinking stops before going below 3pt, keeping the current size
                            // even if the title still does not fit.
                            if (newsize < 3)
                            {
                                newsize = f.Size;
                                f = new Font(f.FontFamily, newsize, f.Style, GraphicsUnit.Point);
                                break;
                            }
                            f = new Font(f.FontFamily, newsize, f.Style, GraphicsUnit.Point);
                        }

                        title.Font = f;
                    }

                    // The subtitle derives from the title font just chosen: 8pt smaller when that
                    // font exceeds 16pt, else 2pt smaller unless that would drop below 1pt; e.g. a
                    // 32pt title gives a 24pt subtitle.
                    if (ChartControl.Titles.Count > 1)
                    {
                        title = ChartControl.Titles.FindByName(_subtitleTag);
                        if (title != null)
                        {
                            if (f.Size > 16)
                            {
                                float newSize = f.Size - 8;
                                f = new Font(f.FontFamily, newSize, f.Style, GraphicsUnit.Point);
                            }
                            else
                            {
                                float newSize = f.Size - 2;
                                if (newSize < 1)
                                {
                                    newSize = f.Size;
                                }
                                f = new Font(f.FontFamily, newSize, f.Style, GraphicsUnit.Point);
                            }

                            title.Font = f;
                        }
                    }
                }

                // Axes
                f = ChartArea.AxisX.TitleFont;
                float size = 0;

                // ctlsize / 55 is integer division with a floor of 8, e.g. 600 gives 10pt and 1000
                // gives 18pt.
                if ((ctlsize / 55) < 8)
                {
                    size = Convert.ToSingle(8);
                }
                else
                {
                    size = Convert.ToSingle(ctlsize / 55);
                }

                f = new Font(f.FontFamily, (float)Math.Max(1, size), f.Style, GraphicsUnit.Point);

                ChartArea.AxisX.TitleFont = f;
                ChartArea.AxisY.TitleFont = f;

                // make sure the minimum font size for the x axis lables is not bigger than the new axis font size
                if (ChartArea.AxisX.LabelAutoFitMinFontSize > f.Size)
                {
                    ChartArea.AxisX.LabelAutoFitMinFontSize = Convert.ToInt32(f.Size);
                }

                ChartArea.AxisY.LabelStyle.Font = f;

                // X-axis label fonts are only set when custom labels exist; otherwise the X labels
                // keep their current font.
                if (ChartArea.AxisX.CustomLabels.Count > 0)
                {
                    ChartArea.AxisX.LabelStyle.Font = f;
                }

                // The same axis font is also applied to every series and to the titles tagged with
                // _chartTag, which LabelChartAreas creates.
                for (int i = 0; i < _fxChart.Series.Count; i++)
                {
                    _fxChart.Series[i].Font = f;
                }

                foreach (Title item in _fxChart.Titles)
                {
                    if (item.Tag == _chartTag)
                    {
                        item.Font = f;
                    }
                }

            }
            catch (Exception x)
            {
                CVError.ShowError(this, x.Message, x.StackTrace);
            }
        }

        /// <summary>
        /// Shorthand for splitting without keeping empty lines.
        /// </summary>
        private System.Collections.ArrayList SplitTagString(String s)
        {
            return SplitTagString(s, false);
        }

        /// <summary>
        /// Splits s at Environment.NewLine, trims each piece and keeps it if non-empty or when
        /// bIncludeEmpty is true; e.g. on Windows "a\r\n  \r\nb " gives "a" and "b", or "a", an
        /// empty string and "b" when empties are included.
        /// </summary>
        private System.Collections.ArrayList SplitTagString(String s, Boolean bIncludeEmpty)
        {
            System.Collections.ArrayList strings = new System.Collections.ArrayList();
            String str = null;

            // The newline string is used as a regular-expression pattern; its characters carry no
            // special meaning there, so it matches literally.
            Regex bscre = new Regex(Environment.NewLine);
            String[] aStrings;

            aStrings = bscre.Split(s);
            foreach (String astring in aStrings)
            {
                str = astring.Trim();
                if (str.Length > 0 | bIncludeEmpty == true)
                {
                    strings.Add(str);
                }
            }
            s = Environment.NewLine;
            return strings;
        }
        
        /// <summary>
        /// Acts only if the scenario is the current one or the chart shows several scenarios. Every
        /// alert in Analysis.Alerts is marked inactive for it through
        /// _AnalysisEvents_AlertsActivated with an empty active list, then _AlertX and the alert
        /// image annotations are cleared and the chart is redrawn.
        /// </summary>
        private void _AnalysisEvents_ClearAlerts(RenmeLix.Analysis.ICVScenario scenario)
        {
            if (scenario == _Scenario ||
                _ChartMode == ecv_ChartMode.AllByScenario ||
                _ChartMode == ecv_ChartMode.AllByItem ||
                _ChartMode == ecv_ChartMode.AllBySelectedScenario)
            {
                _AnalysisEvents_AlertsActivated(new ArrayList(), new ArrayList(Analysis.Alerts), scenario);
                _AlertX.Clear();
                ClearAlertAnnotations();
                _fxChart.Refresh();
            }
        }

        /// <summary>
        /// Brings the scenario's AlertStatusCollection in line with the reported alerts, then shows
        /// alerts, recalculates the Y axis and refreshes. _Alerts is read with the scenario as key
        /// and yields null when absent, in which case a new collection is stored first.
        /// </summary>
        private void _AnalysisEvents_AlertsActivated(ArrayList alerts, ArrayList inactiveAlerts, ICVScenario scenario)
        {
            // lookup the alertstatuscollection for this scenario or create one if it doesn't exist
            AlertStatusCollection sc = null;
            AlertStatus alertStatus = null;

            if (_Alerts[scenario] == null)
            {
                _Alerts[scenario] = new AlertStatusCollection(scenario);
            }
            sc = (AlertStatusCollection)_Alerts[scenario];

            // remove all AlertStatus in the collection that do not have a corresponding ICVAlert
            ArrayList deleteThese = new ArrayList();
            foreach (AlertStatus alert in sc)
            {
                if (alert.SourceAlert == null)
                {
                    deleteThese.Add(alert);
                }
            }
            foreach (AlertStatus alert in deleteThese)
            {
                sc.Remove(alert);
            }            

            // make sure we update them first as inactive, legacy issue for alert monitors
            // some alerts appear in both collections, the active toggle prevails
            if (inactiveAlerts != null)
            {
                foreach (ICVAlert alert in inactiveAlerts)
                {
                    // sc[alert] gives the status for that alert or null, in which case a new
                    // status is created and added.
                    alertStatus = sc[alert];
                    if (alertStatus == null)
                    {
                        alertStatus = new AlertStatus(alert, scenario);
                        sc.Add(alertStatus);
                    }
                    alertStatus.AlertIsActive = false;
                }
            }
            if (alerts != null)
            {
                foreach (ICVAlert alert in alerts)
                {
                    alertStatus = sc[alert];
                    if (alertStatus == null)
                    {
                        alertStatus = new AlertStatus(alert, scenario);
                        sc.Add(alertStatus);
                    }
                    alertStatus.AlertIsActive = true;
                }
            }
            ShowAlerts(scenario);

            CalculateYAxis();
            _fxChart.Refresh();
        }

        /// <summary>
        /// Removes every TextAnnotation. The index only advances when nothing was removed, because
        /// removal shifts the next annotation into slot i, and cnt shrinks with each removal so the
        /// loop ends at the new end.
        /// </summary>
        private void ClearTextAnnotations()
        {
            int cnt = _fxChart.Annotations.Count;
            int i = 0;
        
            while (i < cnt)
            {
                Annotation an = _fxChart.Annotations[i];
                if (an is TextAnnotation)
                {
                    _fxChart.Annotations.Remove(an);
                    cnt--;
                }
                else
                {
                    i++;
                }
            }
        }

        /// <summary>
        /// Same walk as ClearTextAnnotations, but only text annotations whose names begin with
        /// "Prev:" are removed.
        /// </summary>
        private void ClearPrevTextAnnotations()
        {
            int cnt = _fxChart.Annotations.Count;
            int i = 0;

            while (i < cnt)
            {
                Annotation an = _fxChart.Annotations[i];
                if ((an is TextAnnotation) && (an.Name.StartsWith("Prev:")))
                {
                    _fxChart.Annotations.Remove(an);
                    cnt--;
                }
                else
                {
                    i++;
                }
            }
        }

        /// <summary>
        /// Removes image annotations whose names begin with "Alert", using the same shift-aware
        /// walk; all other annotations stay.
        /// </summary>
        private void ClearAlertAnnotations()
        {
            int cnt = _fxChart.Annotations.Count;
            int i = 0;

            while (i < cnt)
            {
                Annotation an = _fxChart.Annotations[i];
                if (an is ImageAnnotation)
                {
                    if (an.Name.StartsWith("Alert"))
                    {
                        _fxChart.Annotations.Remove(an);
                        cnt--;
                    }
                    else
                    {
                        i++;
                    }
                }
                else
                {
                    i++;
                }
            }
        }

        /// <summary>
        /// Removes line annotations and annotation groups of any name, with the same shift-aware
        /// walk.
        /// </summary>
        private void ClearLineAnnotations()
        {
            int cnt = _fxChart.Annotations.Count;
            int i = 0;

            while (i < cnt)
            {
                Annotation an = _fxChart.Annotations[i];
                if (an is LineAnnotation || an is AnnotationGroup)
                {
                    _fxChart.Annotations.Remove(an);
                    cnt--;
                }
                else
                {
                    i++;
                }
            }
        }

        /// <summary>
        /// Removes polygon annotations whose names begin with "range"; StartsWith compares
        /// case-sensitively, so names beginning "Range" are kept.
        /// </summary>
        private void ClearRangeMarkers()
        {
            int cnt = _fxChart.Annotations.Count;
            int i = 0;

            while (i < cnt)
            {
                Annotation an = _fxChart.Annotations[i];
                if (an is PolygonAnnotation && an.Name.StartsWith("range"))
                {
                    _fxChart.Annotations.Remove(an);
                    cnt--;
                }
                else
                {
                    i++;
                }
            }
        }

        /// <summary>
        /// Redraws alert markers for the scenarios this mode shows. Single-scenario modes draw only
        /// the current scenario, skip it when null and clear nothing here; the other modes first
        /// clear _AlertX and all alert annotations, then draw each scenario with DisplayData set,
        /// or every scenario in AllByItem and AllByScenario.
        /// </summary>
        private void ShowAlerts()
        {
            if (_ChartMode == ecv_ChartMode.ActiveScenario ||
                _ChartMode == ecv_ChartMode.Scenario)
            {
                if (_Scenario != null)
                {
                    ShowAlerts(_Scenario);
                }
            }
            else
            {
                if (_AlertX != null)
                {
                    _AlertX.Clear();
                }
                ClearAlertAnnotations();
                foreach (RenmeLix.Analysis.ICVScenario s in _Scenarios)
                {
                    if (s.DisplayData || _ChartMode == ecv_ChartMode.AllByItem || _ChartMode == ecv_ChartMode.AllByScenario)
                    {
                        ShowAlerts(s);
                    }
                }
            }
        }
    }
}
