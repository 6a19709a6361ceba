/*
 * Renders an ICVChart definition into an off-screen Windows Forms DataVisualization Chart control
 * and exports the result as a Bitmap or an image file. The constructor builds the control, its
 * first chart area, one series, the titles, the legend and an initial Y range. Each GetBitmap call
 * then sizes the control, stores the mode and scenario collection in _Mode and _Scenarios, and
 * runs ShowValues, ShowLines, ShowTargetLines and SizeText in that order before saving to a memory
 * stream. ShowValues can clear and rebuild the series and chart areas, and it sets
 * _bSeriesIsScenario and _transp, which the later steps read when they anchor annotations to
 * points or map points back to items. Threshold lines, strips, target marks, error bars and range
 * markers are annotations or strip lines that are cleared, or looked up by name, before they are
 * drawn again.
 */
using RenmeLix.BasicUI;
using RenmeLix.Utility;
using System;
using System.Collections;
using System.Collections.Generic;

namespace RenmeLix.Analysis
{
    /// <summary>
    /// Renders a chart definition off-screen and captures it as an image
    /// </summary>
	public class CVChartCapturer
	{

        /// <summary>
        /// _Analysis must be set before CreateChart runs. CreateChart calls CalculateYAxis, and
        /// while _Scenarios is still null that method fills it with a synchronized copy of every
        /// scenario in _Analysis.Scenarios. That collection stays in use until the first GetBitmap
        /// call replaces it. Chart must not be null, because its Analysis is read at once.
        /// </summary>
        public CVChartCapturer(ICVChart Chart)
        {
            _bLockReleased = false;
            _Chart = Chart;
            _Analysis = Chart.Analysis;
            CreateChart();
        }

        public bool HasTargets { get { return _bHasTargets; } }

        /// <summary>
        /// Disposes the Chart control and sets the reference to null. Any later SaveImage or
        /// GetBitmap call on this instance then fails with a NullReferenceException when it touches
        /// the control.
        /// </summary>
        public void Dispose()
        {
            _ChartCtrl.Dispose();
            _ChartCtrl = null;
        }
        
        // save chart as an image
        public string SaveImage(ICVScenario Scenario, string FileName, int Width,
                        int Height, System.Drawing.Imaging.ImageFormat Format)
        {
            // Renders one scenario by wrapping it in a one-element array and drawing in Scenario
            // mode. In that mode ShowValues, ShowLines and ShowTargetLines each take the first
            // element of the collection as the scenario to plot.
            return SaveImage(ecv_ChartMode.Scenario, new Object[] { Scenario }, FileName, Width, Height, Format);
        }
        /// <summary>
        /// Writes the rendered bitmap to FileName in the requested format, disposes it, and returns
        /// only the file-name part of the path. For a FileName of C:\out\chart.png the result is
        /// chart.png. Width and Height are passed to GetBitmap unchanged as pixel sizes.
        /// </summary>
        public string SaveImage(ecv_ChartMode Mode, ICollection Scenarios, string FileName, int Width,
                                int Height, System.Drawing.Imaging.ImageFormat Format)
        {
            System.Drawing.Bitmap map = GetBitmap(Mode, Scenarios, Width, Height);
            map.Save(FileName, Format);
            map.Dispose();
            return System.IO.Path.GetFileName(FileName);
        }
        /// <summary>
        /// Renders the chart at Width by Height pixels and returns a new Bitmap that the caller
        /// owns and must dispose. The size is applied first because ShowLines sizes threshold lines
        /// from the control width and SizeText picks every font from the smaller of the two
        /// dimensions. A zero or negative dimension makes SizeText skip font sizing altogether.
        /// </summary>
        public System.Drawing.Bitmap GetBitmap(ecv_ChartMode Mode, ICollection Scenarios, int Width, int Height)
        {
            // The stream is left open here, because a Bitmap built from a stream needs that stream
            // to stay open for the Bitmap's whole lifetime.
            System.IO.MemoryStream stream = new System.IO.MemoryStream();
            _ChartCtrl.Size = new System.Drawing.Size(Width, Height);
            // These are stored for helpers that are not handed them as arguments. ShowStrips,
            // LabelChartAreas and AddTargetDashLineAnnot read _Mode, while ShowValues and
            // CalculateYAxis read _Scenarios.
            _Scenarios = Scenarios;
            _Mode = Mode;
            // The order matters. ShowValues rebuilds series, points and chart areas and, when
            // there are items, ends by rescaling the Y axis. ShowLines then clears every line
            // annotation, target dashes and error groups included, and draws thresholds and strips
            // against the new axes. ShowTargetLines anchors its annotations to the points
            // ShowValues created. SizeText fits fonts last, once all titles exist.
            ShowValues(Mode, Scenarios);
            ShowLines(Mode, Scenarios);
            ShowTargetLines(Mode, Scenarios);
            SizeText();
            // The chart is drawn as BMP into the stream, and the stream is rewound to its start so
            // the Bitmap constructor reads the whole image.
            _ChartCtrl.SaveImage(stream, System.Windows.Forms.DataVisualization.Charting.ChartImageFormat.Bmp);
            stream.Seek(0, System.IO.SeekOrigin.Begin);
            return new System.Drawing.Bitmap(stream);
        }

        /// <summary>
        /// Maps a stored pattern number to a GradientStyle. A value of -1 gives None, and any other
        /// value is cast to the enum, so 1 becomes the member whose underlying value is 1. The
        /// fallback to CVChartDefaultSettings.DefaultFillPattern, and after that to None, runs only
        /// if the cast throws.
        /// </summary>
        public static System.Windows.Forms.DataVisualization.Charting.GradientStyle IntToGradientStyle(int value)
        {
            System.Windows.Forms.DataVisualization.Charting.GradientStyle style = System.Windows.Forms.DataVisualization.Charting.GradientStyle.LeftRight;
            bool errorState = false;

            // if the user set default to none (value of -1) use none
            if (value == -1)
            {
                style = System.Windows.Forms.DataVisualization.Charting.GradientStyle.None;
            }
            else
            {
                try
                {
                    style = (System.Windows.Forms.DataVisualization.Charting.GradientStyle)value;
                }
                catch (Exception)
                {
                    errorState = true;
                }

                if (errorState)
                {
                    try
                    {
                        style = (System.Windows.Forms.DataVisualization.Charting.GradientStyle)CVChartDefaultSettings.DefaultFillPattern;
                    }
                    catch (Exception)
                    {
                        style = System.Windows.Forms.DataVisualization.Charting.GradientStyle.None;
                    }
                }

            }
            return style;
        }
        
        /// <summary>
        /// Performs the same mapping as IntToGradientStyle, but to ChartHatchStyle: -1 gives None,
        /// other values are cast, and the fallback reads the same DefaultFillPattern setting.
        /// Callers choose between the two methods by the item's IsGradientFill flag, so one
        /// ItemPattern number is read as either a gradient or a hatch depending on that flag.
        /// </summary>
        public static System.Windows.Forms.DataVisualization.Charting.ChartHatchStyle IntToHatchStyle(int value)
        {
            System.Windows.Forms.DataVisualization.Charting.ChartHatchStyle style = System.Windows.Forms.DataVisualization.Charting.ChartHatchStyle.None;
            bool errorState = false;

            // if the user set default to none (value of -1) use none
            if (value == -1)
            {
                style = System.Windows.Forms.DataVisualization.Charting.ChartHatchStyle.None;
            }
            else
            { 
                try
                {
                    style = (System.Windows.Forms.DataVisualization.Charting.ChartHatchStyle)value;
                }
                catch (Exception)
                {
                    errorState = true;
                }

                if (errorState)
                {
                    try
                    {
                        style = (System.Windows.Forms.DataVisualization.Charting.ChartHatchStyle)CVChartDefaultSettings.DefaultFillPattern;
                    }
                    catch (Exception)
                    {
                        style = System.Windows.Forms.DataVisualization.Charting.ChartHatchStyle.None;
                    }
                }
            }
            return style;
        }
        
        /// <summary>
        /// Picks a marker style by position rather than by enum value. Enum.GetValues lists the
        /// MarkerStyle members in ascending value order, None is dropped unless includeNone is set,
        /// and value indexes that list. A negative value gives the first entry, and a value past
        /// the end wraps, so with n entries the value n + 2 gives entry 2. ShowValues passes a
        /// series index, which gives each series its own marker and cycles once the list runs out.
        /// If anything throws, Square is returned.
        /// </summary>
        public static System.Windows.Forms.DataVisualization.Charting.MarkerStyle IntToMarkerStyle(int value, bool includeNone)
        {
            System.Windows.Forms.DataVisualization.Charting.MarkerStyle style = System.Windows.Forms.DataVisualization.Charting.MarkerStyle.Square;
            try
            {
                List<System.Windows.Forms.DataVisualization.Charting.MarkerStyle> list = new List<System.Windows.Forms.DataVisualization.Charting.MarkerStyle>();
                foreach (System.Windows.Forms.DataVisualization.Charting.MarkerStyle mStyle in Enum.GetValues(typeof(System.Windows.Forms.DataVisualization.Charting.MarkerStyle)))
                {
                    if (includeNone || mStyle != System.Windows.Forms.DataVisualization.Charting.MarkerStyle.None)
                    {
                        list.Add(mStyle);
                    }
                }
                if (value < 0)
                {
                    style = list[0];
                }
                else if (value < list.Count)
                {
                    style = list[value];
                }
                else
                {
                    int desiredValue = value % list.Count;
                    style = list[desiredValue];
                }
            }
            catch (Exception) { }

            return style;
        }

        /// <summary>
        /// Turns a raw attribute value into label text according to its field type. DBNull gives
        /// the literal text null. SmallInteger, Integer and OID values are converted and printed
        /// without numberFormat, while Single, Double and Date use it, so a Double of 1234.5 with
        /// N1 prints 1,234.5 under an en-US culture. A field type not listed here leaves an empty
        /// string. If a conversion throws, for example Convert.ToInt16 overflowing on 40000, the
        /// value's own ToString result is used instead.
        /// </summary>
        public static string FormatValue(object value, ecv_FieldType type, string numberFormat)
        {
            string strval = "";
            try
            {
                if (value is System.DBNull)
                {
                    strval = "null";
                }
                else
                {

                    switch (type)
                    {
                        case ecv_FieldType.SmallInteger:
                            strval = Convert.ToInt16(value).ToString();
                            break;
                        case ecv_FieldType.Integer:
                        case ecv_FieldType.OID:
                            strval = Convert.ToInt32(value).ToString();
                            break;
                        case ecv_FieldType.Single:
                            strval = Convert.ToSingle(value).ToString(numberFormat);
                            break;
                        case ecv_FieldType.Double:
                            strval = Convert.ToDouble(value).ToString(numberFormat);
                            break;
                        case ecv_FieldType.String:
                            strval = value.ToString();
                            break;
                        case ecv_FieldType.Date:
                            strval = Convert.ToDateTime(value).ToString(numberFormat);
                            break;
                    }
                }
            }
            catch (Exception)
            {
                strval = value.ToString();
            }
            return strval;
        }

        // make bitmap
        System.Drawing.Bitmap MakeBitmap()
        {
            System.Drawing.Bitmap map = null;
            System.Drawing.Rectangle rec = new System.Drawing.Rectangle(0, 0, 8, 8);
            _ChartCtrl.DrawToBitmap(map, rec);
            return map;
        }
        
        // create the chart
        private void CreateChart()
        {
            // Builds the chart control once for the capturer's lifetime: one chart area and one
            // series, both named from _Chart.Name, then the title and subtitle, the axis titles,
            // an initial Y range and a single legend docked at the bottom. ShowValues later clears
            // or replaces series and areas. _ChartArea keeps pointing at this first area unless
            // ShowValues reassigns it.
            _ChartCtrl = new System.Windows.Forms.DataVisualization.Charting.Chart();

            // create the chart
            _ChartCtrl.Name = _Chart.Name;
            _ChartCtrl.CreateControl();
            
            // create the area
            _ChartArea = new System.Windows.Forms.DataVisualization.Charting.ChartArea(_Chart.Name);
            _ChartArea.AxisX.MajorGrid.Enabled = _Chart.XShowGrid;
            _ChartArea.AxisY.MajorGrid.Enabled = _Chart.YShowGrid;
            _ChartArea.AxisX.MajorGrid.LineColor = System.Drawing.Color.LightGray;
            _ChartArea.AxisY.MajorGrid.LineColor = System.Drawing.Color.LightGray;
            // An interval of 1 puts a label at every whole X position, which matches the integer X
            // values that AddXYPoint gives each item or scenario.
            _ChartArea.AxisX.Interval = 1;

            // try to fit each label
            _ChartArea.AxisX.IsLabelAutoFit = true;

            // Auto-fit is allowed to grow or shrink the label font, stagger the labels, angle them
            // in 30-degree steps and wrap words, so long category labels can still fit under the
            // axis.
            _ChartArea.AxisX.LabelAutoFitStyle = System.Windows.Forms.DataVisualization.Charting.LabelAutoFitStyles.IncreaseFont |
                                              System.Windows.Forms.DataVisualization.Charting.LabelAutoFitStyles.DecreaseFont |
                                              System.Windows.Forms.DataVisualization.Charting.LabelAutoFitStyles.StaggeredLabels |
                                              System.Windows.Forms.DataVisualization.Charting.LabelAutoFitStyles.LabelsAngleStep30 |
                                              System.Windows.Forms.DataVisualization.Charting.LabelAutoFitStyles.WordWrap;

            _ChartCtrl.ChartAreas.Add(_ChartArea);

            // create the series
            if (_ChartCtrl.Series.Count == 0)
            {
                _ChartCtrl.Series.Add(new System.Windows.Forms.DataVisualization.Charting.Series(_Chart.Name));
            }
            _ChartCtrl.Series[0].ChartArea = _ChartArea.Name;
            _ChartCtrl.Series[0].ChartType = ChartTypeToGallery(_Chart.Type);
            System.Windows.Forms.DataVisualization.Charting.Series series = new System.Windows.Forms.DataVisualization.Charting.Series();

            _ChartCtrl.Series[0].AxisLabel = _Chart.YLabel;
             
            // title
            if (_Chart.Title != "")
            {
                System.Windows.Forms.DataVisualization.Charting.Title title;
                if (_ChartCtrl.Titles.Count == 0)
                {
                    title = _ChartCtrl.Titles.Add(_Chart.Title);
                }
                else
                {
                    _ChartCtrl.Titles[0].Text = _Chart.Title;
                    title = _ChartCtrl.Titles[0];
                }
                title.Name = _titleTag;
                title.Tag = _titleTag;
                title.Position.Auto = true;
            }

            // The subtitle is looked up by name so that an existing one is updated in place. When
            // the subtitle text is empty, an existing subtitle is removed rather than kept.
            System.Windows.Forms.DataVisualization.Charting.Title subTitle = _ChartCtrl.Titles.FindByName(_subtitleTag);
            if (_Chart.Subtitle != "")
            {
                if (null == subTitle)
                {
                    subTitle = _ChartCtrl.Titles.Add(_Chart.Subtitle);
                }
                subTitle.Text = _Chart.Subtitle;
                subTitle.Name = _subtitleTag;
                subTitle.Tag = _subtitleTag;
                subTitle.Position.Auto = true;
            }
            else if (null != subTitle)
            {
                _ChartCtrl.Titles.Remove(subTitle);
            }

            // axis titles
            _ChartArea.AxisX.Title = _Chart.XLabel;
            
            // axis sizes
            _ChartArea.AxisY.Title = _Chart.YLabel;
            // CalculateYAxis runs here before any GetBitmap call, so _Scenarios is still null and
            // the scan covers every scenario of the analysis. SetMax and SetMin then write the
            // configured YMax and YMin straight onto the axis. When AutoYSize is set and the scan
            // succeeded, ScaleYAxis has just replaced both values with NaN, so NaN is what reaches
            // the axis.
            CalculateYAxis();
            SetMax(_Chart.YMax);
            SetMin(_Chart.YMin);

            // legend 
            _ChartCtrl.Legends.Clear();
            _ChartCtrl.Legends.Add(new System.Windows.Forms.DataVisualization.Charting.Legend(_Chart.Title));
            _ChartCtrl.Legends[0].Alignment = System.Drawing.StringAlignment.Center;
            _ChartCtrl.Legends[0].Enabled = _Chart.ShowLegend;
            _ChartCtrl.Legends[0].Docking = System.Windows.Forms.DataVisualization.Charting.Docking.Bottom;
            _ChartCtrl.Legends[0].IsTextAutoFit = false;
            _ChartCtrl.Series[0].IsVisibleInLegend = false;
         
            _ChartCtrl.Legends[0].Enabled = _Chart.ShowLegend;
            // 3D is set on the first area here. ShowValues sets it again on every area it creates
            // or reuses.
            _ChartArea.Area3DStyle.Enable3D = _Chart.Chart3D;
        }
 
        // Clear lines that mark the value of our line chart items.
        private void ClearLineAnnotations()
        {
            int i = 0;
            int nAnnot = _ChartCtrl.Annotations.Count; // Number of annotations; changes on removal
            System.Windows.Forms.DataVisualization.Charting.Annotation annotation;

            // The index advances only past kept annotations, because a removal shifts the next
            // annotation into slot i. For [line, polygon, group]: the line is removed, the polygon
            // moves to slot 0 and is kept, i becomes 1, the group is removed, and the loop ends
            // with only the polygon left.
            while (i < nAnnot)
            {
                annotation = _ChartCtrl.Annotations[i];
                if (annotation is System.Windows.Forms.DataVisualization.Charting.LineAnnotation || annotation is System.Windows.Forms.DataVisualization.Charting.AnnotationGroup)
                {
                    _ChartCtrl.Annotations.Remove(annotation);
                    nAnnot--;
                }
                else
                {
                    i++;
                }
            }
        }

        // Clear rangeMarkers
        private void ClearRangeMarkers()
        {
            int i = 0;
            int nAnnot = _ChartCtrl.Annotations.Count; // Number of annotations; changes on removal
            System.Windows.Forms.DataVisualization.Charting.Annotation annotation;

            while (i < nAnnot)
            {
                annotation = _ChartCtrl.Annotations[i];
                if (annotation is System.Windows.Forms.DataVisualization.Charting.PolygonAnnotation && annotation.Name.StartsWith("range"))
                {
                    _ChartCtrl.Annotations.Remove(annotation);
                    nAnnot--;
                }
                else
                {
                    i++;
                }
            }
        }

        // shows or removes lines marking the values of our line chart items.
        private void ShowLines(ecv_ChartMode Mode, ICollection scenarios)
        {
            // Draws one horizontal threshold annotation per chart-line value, then the strips. In
            // the single-scenario modes each ICVChartLine gets one annotation at its value for the
            // chosen scenario. In the all-scenario modes each line gets one annotation per
            // distinct value across the scenarios, with the scenario names in the tooltip.
            // Annotations are named threshold: n, where n counts up across every annotation this
            // call handles.
            ArrayList list = null;
            ArrayList drawnList = new ArrayList();
            Hashtable value_scenarios = new Hashtable();
            int iLine = 0;
            int iScenario = 0;
            ICVScenario activeScenario = null;

            string sValue = null;

            ClearLineAnnotations();

            // Can't be done in 3D, not for these types
            if (_Chart == null || _Chart.Chart3D || _Chart.Type == ecv_ChartType.Doughnut || _Chart.Type == ecv_ChartType.Pie)
            {
                return;
            }

            iLine = 0;

            switch (Mode)
            {
                case ecv_ChartMode.ActiveScenario:
                case ecv_ChartMode.Scenario:
                    // get active scenario
                    if (Mode == ecv_ChartMode.ActiveScenario)
                    {
                        // ActiveScenario mode plots the scenario named after the active map when
                        // that map is a scenario, and otherwise plots the base scenario.
                        // ShowStrips, ShowTargetLines and ShowValues repeat the same choice.
                        if (_Analysis.ActiveMapIsScenario)
                            activeScenario = _Analysis.Scenarios[_Analysis.ActiveMapName];
                        else
                            activeScenario = _Analysis.Scenarios.BaseScenario;
                    }
                    // scenario passed in
                    else
                    {
                        // Scenario mode uses only the first element of the collection. An empty
                        // collection leaves activeScenario null.
                        foreach (ICVScenario item in scenarios)
                        {
                            activeScenario = item;
                            break;
                        }
                    }
                    foreach (ICVChartLine cvLine in _Chart.Lines)
                    {
                        sValue = "";

                        list = new ArrayList();

                        iScenario = 0;

                        System.Windows.Forms.DataVisualization.Charting.LineAnnotation line;
                        string sLineAnnotName = "threshold: " + iLine;
                        // Contains is false when FindByName finds nothing, so a missing name leads
                        // to a new annotation. Line annotations were all cleared just before, so a
                        // match can only be an annotation of another kind. In that case line stays
                        // null and this chart line is skipped, though it still uses up its index.
                        System.Windows.Forms.DataVisualization.Charting.Annotation annotation = _ChartCtrl.Annotations.FindByName(sLineAnnotName);
                        if (_ChartCtrl.Annotations.Contains(annotation))
                        {
                            if (annotation is System.Windows.Forms.DataVisualization.Charting.LineAnnotation)
                                line = (System.Windows.Forms.DataVisualization.Charting.LineAnnotation)annotation;
                            else
                            {
                                line = null;
                            }
                        }
                        else
                        {
                            line = new System.Windows.Forms.DataVisualization.Charting.LineAnnotation();
                            line.Name = sLineAnnotName;
                            // Binding the annotation to the area's axes lets the X, Y, Width and
                            // Height values below be read in axis units once IsSizeAlwaysRelative
                            // is false.
                            line.AxisX = _ChartArea.AxisX;
                            line.AxisY = _ChartArea.AxisY;
                            _ChartCtrl.Annotations.Add(line);
                        }
                        if (line != null)
                        {
                            line.LineColor = cvLine.Color;
                            line.Height = 0;
                            // The line runs from X = -25 to well past the last category. Its width
                            // is the control width plus 50, or the point count plus 50 when there
                            // are more points than that. For a 600-pixel-wide control with 12
                            // points it spans X from -25 to 625 in axis units, and clipping to the
                            // chart area cuts it down to the plot.
                            line.Width = _ChartCtrl.Width + 50;
                            int count = _ChartCtrl.Series[0].Points.Count;
                            if (count > line.Width)
                            {
                                line.Width = count + 50;
                            }
                            line.X = -25;
                            // Y is the line's value for the chosen scenario, so the line sits at
                            // that value on the Y axis. CalculateYAxis has already widened the
                            // axis to include every chart-line value.
                            line.Y = cvLine.GetScenarioValue(activeScenario);
                            line.IsSizeAlwaysRelative = false;
                            line.ClipToChartArea = _ChartCtrl.Name;

                            // No duplicates
                            if (drawnList.Count <= 0 || !drawnList.Contains(cvLine))
                            {
                                foreach (ICVChartLine matching in _Chart.Lines)
                                {
                                    // matched it with the scenario; don't match myself
                                    if (matching != cvLine && matching.GetScenarioValue(activeScenario) == cvLine.GetScenarioValue(activeScenario))
                                    {
                                        list.Add(matching.Label);
                                        drawnList.Add(matching);
                                    }
                                    iScenario++;
                                }
                                if (list.Count <= 0)
                                {
                                    line.ToolTip = cvLine.Label;
                                }
                                else
                                {
                                    sValue = cvLine.Label;
                                    foreach (string s in list)
                                    {
                                        sValue = sValue + ", " + s;
                                    }
                                    line.ToolTip = sValue;
                                }
                                drawnList.Add(cvLine);
                            }
                        }
                        iLine++;
                    }
                    break;

                case ecv_ChartMode.AllByItem:
                case ecv_ChartMode.AllByScenario:
                    // The all-scenario modes need a collection to group by. With null the method
                    // returns here, before ShowStrips.
                    if (scenarios == null)
                    {
                        return;
                    }
                    foreach (ICVChartLine cvLine in _Chart.Lines)
                    {
                        // value_scenarios maps each distinct value, as text from ToString, to a
                        // comma-separated list of scenario names. A line worth 5 in Base and S1
                        // and 7 in S2 gives the keys 5 with Base, S1 and 7 with S2, so two
                        // annotations are drawn. Hashtable key order is unspecified, so threshold
                        // numbering follows hash order rather than scenario order.
                        value_scenarios.Clear();
                        foreach (ICVScenario scen in scenarios)
                        {
                            activeScenario = scen;
                            // matched it with the scenario
                            if (value_scenarios.ContainsKey(cvLine.GetScenarioValue(scen).ToString()))
                            {
                                value_scenarios[cvLine.GetScenarioValue(scen).ToString()] = Convert.ToString(value_scenarios[cvLine.GetScenarioValue(scen).ToString()]) + ", " + scen.Name;
                            }
                            else
                            {
                                value_scenarios.Add(cvLine.GetScenarioValue(scen).ToString(), scen.Name);
                            }
                        }
                        foreach (string key in value_scenarios.Keys)
                        {

                            System.Windows.Forms.DataVisualization.Charting.LineAnnotation line;
                            string sLineAnnotName = "threshold: " + iLine;
                            System.Windows.Forms.DataVisualization.Charting.Annotation annotation = _ChartCtrl.Annotations.FindByName(sLineAnnotName);
                            if (_ChartCtrl.Annotations.Contains(annotation))
                            {
                                if (annotation is System.Windows.Forms.DataVisualization.Charting.LineAnnotation)
                                    line = (System.Windows.Forms.DataVisualization.Charting.LineAnnotation)annotation;
                                else
                                    line = null;
                            }
                            else
                            {
                                line = new System.Windows.Forms.DataVisualization.Charting.LineAnnotation();
                                line.Name = sLineAnnotName;
                                line.AxisX = _ChartArea.AxisX;
                                line.AxisY = _ChartArea.AxisY;
                                _ChartCtrl.Annotations.Add(line);
                            }
                            if (line != null)
                            {
                                line.LineColor = cvLine.Color;
                                line.Height = 0;
                                line.Width = _ChartCtrl.Width + 50;
                                int count = _ChartCtrl.Series[0].Points.Count;
                                if (count > line.Width)
                                {
                                    line.Width = count + 50;
                                }
                                line.X = -25;
                                line.Y = Convert.ToDouble(key);
                                line.IsSizeAlwaysRelative = false;
                                line.ToolTip = Convert.ToString(value_scenarios[key]);
                                line.ClipToChartArea = _ChartCtrl.Name;
                            }
                            iLine++;
                        }
                    }
                    break;
                // Mode None returns without drawing strips. A mode not named in this switch, such
                // as AllBySelectedScenario, falls through to ShowStrips with no threshold lines
                // drawn.
                case ecv_ChartMode.None:
                    return;
            }

            // show the strips
            ShowStrips(scenarios);
        }

        // shows strips that mark the values of our line chart strips.
        private void ShowStrips(ICollection scenarios)
        {
            // clear the strips
            _ChartArea.AxisY.StripLines.Clear();

            // no strips, nothing to do here
            if (_Chart.Strips.Count > 0)
            {

                // get the active scenario
                var activeScenario = default(ICVScenario);
                // Strips use one scenario. In ActiveScenario mode it is the active-map choice;
                // otherwise it is the first element of scenarios; if that leaves nothing, the base
                // scenario is used. This choice reads _Mode rather than a mode argument. Each
                // ICVChartStrip becomes one StripLine on the Y axis, and all strip lines were
                // cleared above, so strips from the previous render do not pile up.
                if (_Mode == ecv_ChartMode.ActiveScenario)
                {
                    if (_Analysis.ActiveMapIsScenario)
                        activeScenario = _Analysis.Scenarios[_Analysis.ActiveMapName];
                    else
                        activeScenario = _Analysis.Scenarios.BaseScenario;
                }
                else
                {
                    foreach (ICVScenario s in scenarios)
                    {
                        activeScenario = s;
                        break;
                    }
                }
                if (activeScenario == null)
                    activeScenario = _Analysis.Scenarios.BaseScenario;

                // add them
                System.Windows.Forms.DataVisualization.Charting.StripLine stripLine;
                foreach (ICVChartStrip strip in _Chart.Strips)
                {
                    stripLine = new System.Windows.Forms.DataVisualization.Charting.StripLine();
                    // GetScenarioValues is read as two bounds, values[0] and values[1], which may
                    // come in either order.
                    double[] values = strip.GetScenarioValues(activeScenario);
                    // A strip starts at the smaller value and is as wide as the gap between the two
                    // values.
                    double stripWidth = System.Math.Abs(values[0] - values[1]);

                    // strip width
                    stripLine.Interval = 0;
                    // Interval 0 makes the strip draw once instead of repeating along the axis.
                    // The offset is the lower bound, so values of 40 and 25 give a band from 25 to
                    // 40 that is 15 units wide.
                    stripLine.IntervalOffset = System.Math.Min(values[0], values[1]);
                    stripLine.StripWidth = stripWidth;

                    stripLine.ToolTip = strip.Label;

                    // Color
                    int transp = _stripTransp;
                    // The strip colour is drawn partly transparent, with alpha _stripTransp out of
                    // 255.
                    stripLine.BackColor = System.Drawing.Color.FromArgb(transp, strip.Color);
      
                    _ChartArea.AxisY.StripLines.Add(stripLine);
                }
            }
        }


        // shows or removes lines marking the values of our line chart items.
        private void ShowTargetLines(ecv_ChartMode Mode, ICollection scenarios)
        {
            // Adds target annotations for items that have a target, walking every series and every
            // point that ShowValues created. When _bSeriesIsScenario is set, the point index picks
            // the item, and in the all-scenario modes the series index picks the scenario.
            // Otherwise the series index picks the item, and in those modes the point index picks
            // the scenario. ItemLine targets become short dashed horizontal marks, and ErrorLine
            // targets become error bars.
            bool bTrgtUsedOnce = false;
            ArrayList usedColors = new ArrayList();
            double dTrgtValue = 0;
            ICVChartItem item = null;
            ArrayList items = null;
            int iSeries = 0;
            int iPoint = 0;
            ICVScenario activeScenario = null;

            // clear the target lines
            if (_TargetLines != null)
                _TargetLines.Clear();

            // nothing to mark without a chart or items
            if (_Chart == null || _Chart.Items.Count == 0)
                return;

            // targets don't show anywhere else
            switch (_Chart.Type)
            {
                // Only Bar, Line, Point and Range charts get targets. Column, Stacked, pie and
                // doughnut charts return here.
                case ecv_ChartType.Bar:
                case ecv_ChartType.Line:
                case ecv_ChartType.Point:
                case ecv_ChartType.Range:
                    break;
                default:
                    return;
            }

            items = new ArrayList(_Chart.Items);

            if (items.Count <= 0)
            {
                return;
            }

            // for finding if datapoint has same color
            foreach (var item2 in items)
            {
                item = item2 as ICVChartItem;
                usedColors.Add(item.Color);
            }

            // sets up a color scheme
            
            RenmeLix.BasicUI.CVColorSchemes.FindMatch(new RenmeLix.BasicUI.CVColorScheme("~TEMP", usedColors));

            switch (Mode)
            {
                case ecv_ChartMode.ActiveScenario:
                case ecv_ChartMode.Scenario:
                case ecv_ChartMode.AllByItem:
                case ecv_ChartMode.AllByScenario:
                    // The scenario chosen here is only the starting one. In the all-scenario modes
                    // it is replaced per series or per point below.
                    if (Mode == ecv_ChartMode.ActiveScenario)
                    {
                        if (_Analysis.ActiveMapIsScenario)
                            activeScenario = _Analysis.Scenarios[_Analysis.ActiveMapName];
                        else
                            activeScenario = _Analysis.Scenarios.BaseScenario;
                    }
                    else
                    {
                        // explicitly set the active scenario
                        foreach (ICVScenario s in scenarios)
                        {
                            activeScenario = s;
                            break;
                        }
                    }

                    iSeries = 0;
                    for (; iSeries < _ChartCtrl.Series.Count; iSeries++)
                    {
                        if (!_bSeriesIsScenario)
                        {
                            // items[iSeries] relies on there being one series per item, which is
                            // how the per-item layout of ShowValues builds them.
                            item = items[iSeries] as ICVChartItem;
                        }

                        else if (Mode == ecv_ChartMode.AllByItem | Mode == ecv_ChartMode.AllByScenario)
                        {
                            activeScenario = GetScenarioItem(iSeries, scenarios);
                        }
                        iPoint = 0;
                        for (; iPoint < _ChartCtrl.Series[iSeries].Points.Count; iPoint++)
                        {
                            if (_bSeriesIsScenario)
                            {
                                if (items.Count > iPoint)
                                {
                                    // The bounds check keeps the previous item when a series has
                                    // more points than there are items, as happens after an
                                    // attribute item adds many points.
                                    item = items[iPoint] as ICVChartItem;
                                }
                            }
                            else if (Mode == ecv_ChartMode.AllByItem | Mode == ecv_ChartMode.AllByScenario)
                            {
                                activeScenario = GetScenarioItem(iPoint, scenarios);
                            }

                            if (item.TargetType == ecv_ChartItemTarget.ItemLine)
                            {
                                bTrgtUsedOnce = true;  // Set to true and turn off if incorrect.

                                item.Element.GetValue(activeScenario).AsNumber();
                                dTrgtValue = item.GetTargetScenarioValue(activeScenario);

                                // Targets outside the current Y-axis range are not drawn. If an
                                // axis bound is NaN, both comparisons are false and the target is
                                // kept.
                                if (dTrgtValue > _ChartArea.AxisY.Maximum || dTrgtValue < _ChartArea.AxisY.Minimum)
                                {
                                    bTrgtUsedOnce = false; // Do not show out-of-range targets
                                }

                                if (bTrgtUsedOnce)
                                {
                                    AddTargetDashLineAnnot(iPoint, dTrgtValue, iSeries, item);
                                }
                            }
                            else if (item.TargetType == ecv_ChartItemTarget.ErrorLine)
                            {
                                // Error bars are drawn only on Bar, Line and Point charts, so a
                                // Range chart with an ErrorLine target gets none.
                                if (_Chart.Type == ecv_ChartType.Bar || _Chart.Type == ecv_ChartType.Line || _Chart.Type == ecv_ChartType.Point)
                                {
                                    dTrgtValue = item.GetTargetScenarioValue(activeScenario);    // This is NOT used to show the target, only where the actual value fell.
                                    // The sign is dropped, so a target of -3 draws the same bar as
                                    // 3: three units either side of the point.
                                    dTrgtValue = Math.Abs(dTrgtValue);
                                    AddTargetErrorLineAnnot(iPoint, iSeries, dTrgtValue, item);
                                }
                            }
                        }
                    }
                    break;
            }

        }

        // Predicate if there are any targets defined for this chart
        private bool FindTargets(ecv_ChartMode Mode)
        {
            // Walks the same series-and-point grid as ShowTargetLines and reports whether any
            // visited item has a target. The break leaves only the inner point loop, but the
            // result stays true once it is set. With no items, or with a mode other than the four
            // listed, the result is false.
            bool bHasTargets = false;

            ICVChartItem item = null;
            ArrayList items = null;
            int iSeries = 0;
            int iPoint = 0;

            items = new ArrayList(_Chart.Items);

            if (items.Count <= 0)
            {
                return false;
            }

            switch (Mode)
            {
                case ecv_ChartMode.ActiveScenario:
                case ecv_ChartMode.Scenario:
                case ecv_ChartMode.AllByItem:
                case ecv_ChartMode.AllByScenario:

                    iSeries = 0;
                    for (; iSeries < _ChartCtrl.Series.Count; iSeries++)
                    {
                        if (!_bSeriesIsScenario)
                        {
                            item = items[iSeries] as ICVChartItem;
                        }

                        iPoint = 0;
                        for (; iPoint < _ChartCtrl.Series[iSeries].Points.Count; iPoint++)
                        {
                            if (_bSeriesIsScenario)
                            {
                                item = items[iPoint] as ICVChartItem;
                            }

                            if (item.HasTarget)
                            {
                                bHasTargets = true;
                                break;
                            }
                        }
                    }
                    break;
            }
            return bHasTargets;
        }

        // creates the values from the scenarios and items
        private void ShowValues(ecv_ChartMode Mode, ICollection Scenarios)
        {
            // Rebuilds the plotted data for one render using one of three layouts. Single-scenario
            // modes that are not Stacked put every item as a point in series 0. AllByItem with
            // bar, line, point, stacked or range types, and AllByScenario with pie or doughnut,
            // make one series per scenario with one point per item. Every other case makes one
            // series per item with one point per scenario. _bSeriesIsScenario records which of
            // these shapes was built. Afterwards the method adds range markers, value labels, axis
            // labels and pie area titles, then rescales the Y axis.
            ICVChartItem item = null;
            ICollection items = null;
            int i = 0, j = 0;
            double[] values = new double[1];
            System.Drawing.Color iFillColor = default(System.Drawing.Color);
            ArrayList usedColors = new ArrayList();
            RenmeLix.BasicUI.CVColorScheme colorScheme = null;
            ICVScenario scenario = null;

            items = _Chart.Items;
            // The items' own colours are collected and passed to CVColorSchemes.FindMatch, which
            // supplies per-index colours below. Only the single-scenario layout checks for a null
            // result and falls back to the item colour.
            foreach (var item2 in items)
            {
                item = item2 as ICVChartItem;
                usedColors.Add(item.Color);
            }

            // 3D charts fill with alpha _3DTransp (200) and flat charts are fully opaque at 255.
            // AddAttributePoints also reads _transp.
            _transp = (_Chart.Chart3D ? _3DTransp : 255);

            // sets up a color scheme
            colorScheme = new RenmeLix.BasicUI.CVColorScheme("~TEMP", usedColors);
            colorScheme = RenmeLix.BasicUI.CVColorSchemes.FindMatch(colorScheme);

            items = _Chart.Items;

            // no values yet
            if (items.Count == 0)
            {
                // With no items, series 0 keeps a single point at X 1, Y 0. Every chart area
                // except the first is dropped, and _ChartArea and series 0 are pointed at that
                // area. This path skips range markers, value labels and the Y-axis rescale. It
                // needs series 0 and at least one chart area to exist, either from CreateChart or
                // from an earlier render.
                _ChartCtrl.Annotations.Clear();
                _ChartCtrl.Series[0].IsXValueIndexed = false;
                _ChartCtrl.Series[0].Points.Clear();
                AddXYPoint(_ChartCtrl.Series[0].Points, 1, (new double[1]));
                for (int k = _ChartCtrl.ChartAreas.Count - 1; k > 0; k--)
                {
                    _ChartCtrl.ChartAreas.RemoveAt(k);
                }
                if (!_ChartCtrl.ChartAreas.Contains(_ChartArea))
                {
                   _ChartArea = _ChartCtrl.ChartAreas[0];
                }
                _ChartArea.Area3DStyle.Enable3D = _Chart.Chart3D;
                _ChartCtrl.Series[0].ChartArea = _ChartArea.Name;
            }
            // some values
            else
            {
                // The line marker size is the default line size plus 4, capped at 10. A line size
                // of 3 gives markers of 7, and a line size of 8 gives 10.
                int markerSize = Math.Min(CVChartDefaultSettings.DefaultLineSize + 4, 10);

                //  By Item chart will have multiple series with multiple points
                // no big deal as the default is to have multiple series, 1 point each
                i = 0;
                // Single-scenario layout: series 0 is the one scenario, and each item is one point
                // on it. Stacked charts are excluded here and take the per-item layout below,
                // where each item gets its own series so that the columns can stack.
                if ((Mode == ecv_ChartMode.ActiveScenario || Mode == ecv_ChartMode.Scenario) && _Chart.Type != ecv_ChartType.Stacked)
                {
                    _bSeriesIsScenario = true;
                    _ChartArea.Area3DStyle.Enable3D = _Chart.Chart3D;
                    if (Mode == ecv_ChartMode.ActiveScenario)
                    {
                        if (_Analysis.ActiveMapIsScenario)
                            scenario = _Analysis.Scenarios[_Analysis.ActiveMapName];
                        else
                            scenario = _Analysis.Scenarios.BaseScenario;
                    }
                    // use the scenario passed in
                    else
                    {
                        // use the single scenario passed in.
                        foreach (ICVScenario s in Scenarios)
                        {
                            scenario = s;
                            break;
                        }
                    }
                    if (_Chart.Type == ecv_ChartType.Point)
                    {
                        // Point charts take the default marker size and the first marker style
                        // after None.
                        _ChartCtrl.Series[0].MarkerSize = CVChartDefaultSettings.DefaultMarkerSize;
                        _ChartCtrl.Series[0].MarkerStyle = IntToMarkerStyle(0, false);
                    }
                    System.Windows.Forms.DataVisualization.Charting.LegendItem lItem = null;
                    // Points and custom legend items are cleared first because series 0 and the
                    // legend persist from one render to the next.
                    _ChartCtrl.Series[0].Points.Clear();
                    _ChartCtrl.Legends[0].CustomItems.Clear();
                    foreach (var item2 in items)
                    {
                        item = item2 as ICVChartItem;

                        if (colorScheme == null)
                        {
                            iFillColor = item.Color;
                        }
                        else
                        {
                            iFillColor = colorScheme.GetColor(i);
                        }
                        // Attribute chart.
                        if (item.Element is ICVAttribute)
                        {
                            // Attribute items add their whole value column to series 0 through
                            // AddAttributePoints, with sort-attribute X labels when XShowValues is
                            // set.
                            AddAttributePoints(item, _ChartCtrl.Series[0], scenario, _Chart.XShowValues);
                            _ChartCtrl.Series[0].ToolTip = item.Label;
                        }
                        // Regular chart.
                        else
                        {
                            try
                            {
                                // If reading the values throws, the point is drawn from a zero
                                // array instead: two zeros for Range charts, which take a low and
                                // a high Y, and one zero otherwise.
                                values = GetChartItemValues(item, (ICVScenario)scenario);
                            }
                            catch (Exception)
                            {
                                if (_Chart.Type == ecv_ChartType.Range)
                                    values = new double[2];
                                else
                                    values = new double[1];
                            }
                            _ChartCtrl.Series[0].IsXValueIndexed = false;

                            // A lone item is placed at X 1; otherwise item i sits at X i, counting
                            // from 0. Points[i] below relies on each earlier item having added
                            // exactly one point.
                            if (items.Count == 1)
                            {
                                AddXYPoint(_ChartCtrl.Series[0].Points, 1, values);
                            }
                            else
                            {
                                AddXYPoint(_ChartCtrl.Series[0].Points, i, values);
                            }
                            
                            // Each point's colour is the item's colour at alpha _transp.
                            _ChartCtrl.Series[0].Points[i].Color = System.Drawing.Color.FromArgb(_transp, item.Color);

                            // gradient or hatch fill for points
                            if (item.IsGradientFill)
                            {
                                // IsGradientFill decides whether ItemPattern is read as a gradient
                                // or as a hatch. Hatches use white as the secondary colour.
                                _ChartCtrl.Series[0].Points[i].BackGradientStyle = IntToGradientStyle(item.ItemPattern);
                            }
                            else
                            {
                                _ChartCtrl.Series[0].Points[i].BackHatchStyle = IntToHatchStyle(item.ItemPattern);
                                _ChartCtrl.Series[0].Points[i].BackSecondaryColor = System.Drawing.Color.White;
                            }
                            

                            // for pie charts
                            if (_Chart.Type == ecv_ChartType.Doughnut || _Chart.Type == ecv_ChartType.Pie)
                            {
                                _ChartCtrl.Series[0].ToolTip = scenario.Name;
                            }

                            if (item.Label == "")
                            {
                                // An empty label becomes two spaces, so the point still carries a
                                // non-empty axis label that prints as blank.
                                _ChartCtrl.Series[0].Points[i].AxisLabel = "  ";
                            }
                            else
                            {
                                _ChartCtrl.Series[0].Points[i].AxisLabel = item.Label;
                            }
                        }
                        // show the legend
                        lItem = new System.Windows.Forms.DataVisualization.Charting.LegendItem();
                        // Each item, including an attribute item, adds one custom legend entry in
                        // its own colour.
                        lItem.Color = item.Color;
                        lItem.Name = item.Label;
                        _ChartCtrl.Legends[0].CustomItems.Add(lItem);

                        if (_Chart.Type == ecv_ChartType.Line)
                        {
                            _ChartCtrl.Series[0].MarkerStyle = System.Windows.Forms.DataVisualization.Charting.MarkerStyle.Diamond;
                            // For Line charts the single series takes each item's colour in turn,
                            // so the line is drawn in the last item's colour.
                            _ChartCtrl.Series[0].Color = item.Color;
                            _ChartCtrl.Series[0].BorderWidth = CVChartDefaultSettings.DefaultLineSize;
                            _ChartCtrl.Series[0].MarkerSize = markerSize;
                        }
                        else if (_Chart.Type == ecv_ChartType.Point)
                        {
                            _ChartCtrl.Series[0].MarkerSize = CVChartDefaultSettings.DefaultMarkerSize;
                            _ChartCtrl.Series[0].MarkerStyle = IntToMarkerStyle(0, false);
                            lItem.MarkerStyle = _ChartCtrl.Series[0].MarkerStyle;
                            // Legend markers are drawn at twice the series marker size.
                            lItem.MarkerSize = _ChartCtrl.Series[0].MarkerSize * 2;
                            lItem.ImageStyle = System.Windows.Forms.DataVisualization.Charting.LegendImageStyle.Marker;
                        }
                        else if (_Chart.Chart3D == false)
                        {
                            // Flat charts other than line and point charts copy the item's
                            // gradient or hatch onto the legend swatch. 3D charts keep plain
                            // colour swatches.
                            if (item.IsGradientFill)
                            {
                                lItem.BackGradientStyle = IntToGradientStyle(item.ItemPattern);
                            }
                            else
                            {
                                lItem.BackHatchStyle = IntToHatchStyle(item.ItemPattern);
                                lItem.BackSecondaryColor = System.Drawing.Color.White;
                            }
                        }

                        if (_Chart.ShowValues)
                        {
                            // When value labels are on and the item's last value is over 999,
                            // Y-axis labels switch to whole numbers with group separators, so
                            // 1500.25 prints as 1,500 under an en-US culture. For a Range item the
                            // last value is the second Y.
                            if (values[values.Length - 1] > 999)
                            {
                                _ChartArea.AxisY.LabelStyle.Format = "N0";
                            }
                        }
                        i++;
                    }
                    _ChartCtrl.Series[0].IsVisibleInLegend = false;
                }


                // by item chart compares all scenarios
                //  If not a valid type per above, just do regular
                else if (Mode == ecv_ChartMode.AllByItem && (
                    _Chart.Type == ecv_ChartType.Bar || _Chart.Type == ecv_ChartType.Line || _Chart.Type == ecv_ChartType.Point ||
                    _Chart.Type == ecv_ChartType.Stacked || _Chart.Type == ecv_ChartType.Range)
                    || Mode == ecv_ChartMode.AllByScenario && (_Chart.Type == ecv_ChartType.Doughnut || _Chart.Type == ecv_ChartType.Pie))
                {
                    // Per-scenario layout: each scenario becomes a series named after it and holds
                    // one point per item. Series names must be unique in the collection, so two
                    // scenarios with the same name cannot both be added.
                    _bSeriesIsScenario = true;
                    j = 0;

                    // legend item
                    System.Windows.Forms.DataVisualization.Charting.LegendItem lItem = null;

                    // Areas and series are cleared so that only this render's scenarios remain.
                    // The shared _ChartArea object is re-added below when it is needed.
                    _ChartCtrl.ChartAreas.Clear();
                    _ChartCtrl.Series.Clear();

                    foreach (ICVScenario s in Scenarios)
                    {
                        scenario = s; // our cur scenario
                        _ChartCtrl.Series.Add(new System.Windows.Forms.DataVisualization.Charting.Series(scenario.Name));
                        if (Mode == ecv_ChartMode.AllByScenario || Mode == ecv_ChartMode.AllBySelectedScenario)
                        {
                            // AllByScenario pie and doughnut charts get one chart area per
                            // scenario, named after that scenario, so each scenario draws its own
                            // pie. LabelChartAreas later docks a title with that name under each
                            // area.
                            if (_Chart.Type == ecv_ChartType.Doughnut || _Chart.Type == ecv_ChartType.Pie)
                            {
                                System.Windows.Forms.DataVisualization.Charting.ChartArea area;
                                area = new System.Windows.Forms.DataVisualization.Charting.ChartArea(scenario.Name);
                                _ChartCtrl.ChartAreas.Add(area);
                                area.Area3DStyle.Enable3D = _Chart.Chart3D;
                                _ChartCtrl.Series[scenario.Name].ChartArea = area.Name;
                                _ChartCtrl.ChartAreas[area.Name].AxisY.Title = scenario.Name;
                            }
                            else
                            {
                                // area props
                                _ChartArea.AxisX.MajorGrid.Enabled = _Chart.XShowGrid;
                                _ChartArea.AxisX.MajorGrid.LineColor = System.Drawing.Color.LightGray;
                                _ChartArea.AxisY.MajorGrid.Enabled = _Chart.YShowGrid;
                                _ChartArea.AxisY.MajorGrid.LineColor = System.Drawing.Color.LightGray;
                                _ChartArea.AxisX.Interval = 1;
                                _ChartArea.Area3DStyle.Enable3D = _Chart.Chart3D;
                                // The shared _ChartArea is added only once, by the first scenario,
                                // because the areas were cleared above.
                                if (_ChartCtrl.ChartAreas.Count < 1)
                                {
                                    _ChartCtrl.ChartAreas.Add(_ChartArea);
                                }
                                _ChartCtrl.Series[scenario.Name].ChartArea = _ChartArea.Name;
                            }
                        }
                        else
                        {
                            // area props
                            _ChartArea.AxisX.MajorGrid.Enabled = _Chart.XShowGrid;
                            _ChartArea.AxisX.MajorGrid.LineColor = System.Drawing.Color.LightGray;
                            _ChartArea.AxisY.MajorGrid.Enabled = _Chart.YShowGrid;
                            _ChartArea.AxisY.MajorGrid.LineColor = System.Drawing.Color.LightGray;
                            _ChartArea.AxisX.Interval = 1;
                            _ChartArea.Area3DStyle.Enable3D = _Chart.Chart3D;
                            if (_ChartCtrl.ChartAreas.Count < 1)
                            {
                                _ChartCtrl.ChartAreas.Add(_ChartArea);
                            }
                            _ChartCtrl.Series[scenario.Name].ChartArea = _ChartArea.Name;
                        }
                        _ChartCtrl.Series[scenario.Name].ChartType = ChartTypeToGallery(_Chart.Type);
                        _ChartCtrl.Series[scenario.Name].IsXValueIndexed = false;

                        if (_Chart.Type == ecv_ChartType.Point)
                        {
                            _ChartCtrl.Series[scenario.Name].MarkerSize = CVChartDefaultSettings.DefaultMarkerSize;
                            // Each scenario series gets its own marker, picked by that series'
                            // index.
                            _ChartCtrl.Series[scenario.Name].MarkerStyle = IntToMarkerStyle(_ChartCtrl.Series.Count - 1, false);
                        }
                        else if (_Chart.Type == ecv_ChartType.Line)
                        {
                            _ChartCtrl.Series[scenario.Name].MarkerStyle = System.Windows.Forms.DataVisualization.Charting.MarkerStyle.Diamond;
                            _ChartCtrl.Series[scenario.Name].Color = System.Drawing.Color.FromArgb(_transp, iFillColor);
                            _ChartCtrl.Series[scenario.Name].BorderWidth = CVChartDefaultSettings.DefaultLineSize;
                            _ChartCtrl.Series[scenario.Name].MarkerSize = markerSize;
                        }

                        // AllByItem colours by scenario: one scheme colour per scenario index j,
                        // which is applied to the whole series once its points are in.
                        if (Mode == ecv_ChartMode.AllByItem)
                        {
                            iFillColor = colorScheme.GetColor(j);
                        }

                        // legend item
                        if (_ChartCtrl.Legends[0].CustomItems.Count < _Scenarios.Count)
                        {
                            // Legend entries, one per scenario in its scheme colour, stop being
                            // added once the legend holds as many custom items as _Scenarios has
                            // elements.
                            lItem = new System.Windows.Forms.DataVisualization.Charting.LegendItem();
                            lItem.Name = scenario.Name;
                            lItem.Color = iFillColor;
                            if (_Chart.Type == ecv_ChartType.Point)
                            {
                                lItem.MarkerStyle = _ChartCtrl.Series[scenario.Name].MarkerStyle;
                                lItem.MarkerSize = _ChartCtrl.Series[scenario.Name].MarkerSize * 2;
                                lItem.ImageStyle = System.Windows.Forms.DataVisualization.Charting.LegendImageStyle.Marker;
                            }
                            _ChartCtrl.Legends[0].CustomItems.Add(lItem);
                        }
                        i = 0;

                        foreach (ICVChartItem item2 in items)
                        {
                            // Each item is one point at X i, or at X 1 for a lone item. Item
                            // positions therefore line up across the scenario series, and the
                            // columns group by item.
                            item = item2 as ICVChartItem;

                            // Attribute chart.
                            if (item.Element is ICVAttribute)
                            {
                                // Attribute items append their value column to this scenario's
                                // series, and an X interval of 0 returns the axis to automatic
                                // spacing.
                                AddAttributePoints(item, _ChartCtrl.Series[j], scenario, false);
                                _ChartArea.AxisX.Interval = 0;
                                _ChartCtrl.Series[j].ToolTip = item.Label + ": " + scenario.Name;
                            }
                            else
                            {

                                // AllByScenario colours by item instead, with one scheme colour
                                // per item index i.
                                if (Mode == ecv_ChartMode.AllByScenario)
                                {
                                    iFillColor = colorScheme.GetColor(i);
                                }
                                try
                                {
                                    values = GetChartItemValues(item, (ICVScenario)scenario);
                                }
                                catch (Exception)
                                {
                                    if (_Chart.Type == ecv_ChartType.Range)
                                        values = new double[2];
                                    else
                                        values = new double[1];
                                }
                                _ChartCtrl.Series[j].IsXValueIndexed = false;
                                if (items.Count == 1)
                                {
                                    AddXYPoint(_ChartCtrl.Series[j].Points, 1, values);
                                }
                                else
                                {
                                    AddXYPoint(_ChartCtrl.Series[j].Points, i, values);
                                }

                                _ChartCtrl.Series[j].Points[i].Color = System.Drawing.Color.FromArgb(_transp, iFillColor);

                                if (item.IsGradientFill)
                                {
                                    _ChartCtrl.Series[j].Points[i].BackGradientStyle = IntToGradientStyle(item.ItemPattern);
                                }
                                else
                                {
                                    _ChartCtrl.Series[j].Points[i].BackHatchStyle = IntToHatchStyle(item.ItemPattern);
                                    _ChartCtrl.Series[j].Points[i].BackSecondaryColor = System.Drawing.Color.White;
                                }

                                if (_Chart.ShowValues)
                                {
                                    if (values[values.Length - 1] > 999)
                                    {
                                        _ChartArea.AxisY.LabelStyle.Format = "N0";
                                    }
                                }

                                if (item.Label == "")
                                {
                                    _ChartCtrl.Series[j].Points[i].AxisLabel = "  ";
                                }
                                else
                                {
                                    _ChartCtrl.Series[j].Points[i].AxisLabel = item.Label;
                                }
                            }
                            i++;
                        } // end scenario for
                        if (Mode == ecv_ChartMode.AllByItem)
                        {
                            // The series colour is set after its points, so the series' own line
                            // and markers use the scenario's scheme colour.
                            _ChartCtrl.Series[j].Color = System.Drawing.Color.FromArgb(_transp, iFillColor);
                        }

                        // for pie charts
                        if (_Chart.Type == ecv_ChartType.Doughnut || _Chart.Type == ecv_ChartType.Pie)
                        {
                            _ChartCtrl.Series[j].ToolTip = scenario.Name;
                        }

                        // turn off legend
                        _ChartCtrl.Series[j].IsVisibleInLegend = false;
                        j++;
                    }
                    _ChartCtrl.Legends[0].Enabled = _Chart.ShowLegend;

                }
                else
                {
                    // Normal chart each item has unique axis item
                    _bSeriesIsScenario = false;
                    // Per-item layout: each item gets its own series, and the scenarios become its
                    // points. Series and areas are cleared first, so every series here is new.
                    _ChartCtrl.Series.Clear();
                    _ChartCtrl.ChartAreas.Clear();

                    // legend item
                    System.Windows.Forms.DataVisualization.Charting.LegendItem lItem = null;
                    j = 0;
                    i = 0;
                    foreach (var item2 in items)
                    {
                        item = item2 as ICVChartItem;
                        // The series name is the label followed by the item's index, so two items
                        // labelled Sales become Sales0 and Sales1 and do not clash.
                        System.Windows.Forms.DataVisualization.Charting.Series series = new System.Windows.Forms.DataVisualization.Charting.Series(item.Label + i);

                        // series
                        System.Windows.Forms.DataVisualization.Charting.Series retEx = null;
                        if (_ChartCtrl.Series.Count > 0)
                        {
                            retEx = _ChartCtrl.Series.FindByName(item.Label + i);
                        }
                        if (retEx == null)
                        {
                            _ChartCtrl.Series.Add(series);
                            series.ChartType = ChartTypeToGallery(_Chart.Type);

                            // Set marker style for points
                            if (_Chart.Type == ecv_ChartType.Point)
                            {
                                series.MarkerSize = CVChartDefaultSettings.DefaultMarkerSize;
                                // Each item series gets its own marker by its position among the
                                // series.
                                series.MarkerStyle = IntToMarkerStyle(_ChartCtrl.Series.Count - 1, false);
                            }
                        }

                        if (Mode == ecv_ChartMode.AllByItem)
                        {
                            // AllByItem pie and doughnut charts get one area per item, named after
                            // the item label. _ChartArea is pointed at the first area so that
                            // later axis and label settings go to it.
                            if (_Chart.Type == ecv_ChartType.Doughnut  || _Chart.Type == ecv_ChartType.Pie)
                            {
                                System.Windows.Forms.DataVisualization.Charting.ChartArea area;
                                area = new System.Windows.Forms.DataVisualization.Charting.ChartArea(item.Label);
                                area.Area3DStyle.Enable3D = _Chart.Chart3D;
                                if (!_ChartCtrl.ChartAreas.Contains(area))
                                {
                                    _ChartCtrl.ChartAreas.Add(area);
                                }
                                _ChartArea = _ChartCtrl.ChartAreas[0];
                                series.ChartArea = area.Name;
                                _ChartCtrl.ChartAreas[area.Name].AxisY.Title = item.Label;
                            }
                            else
                            {
                                // area props
                                _ChartArea.AxisX.MajorGrid.Enabled = _Chart.XShowGrid;
                                _ChartArea.AxisX.MajorGrid.LineColor = System.Drawing.Color.LightGray;
                                _ChartArea.AxisY.MajorGrid.Enabled = _Chart.YShowGrid;
                                _ChartArea.AxisY.MajorGrid.LineColor = System.Drawing.Color.LightGray;
                                _ChartArea.AxisX.Interval = 1;
                                _ChartArea.Area3DStyle.Enable3D = _Chart.Chart3D;
                                if (_ChartCtrl.ChartAreas.Count < 1)
                                {
                                    _ChartCtrl.ChartAreas.Add(_ChartArea);
                                }
                                series.ChartArea = _ChartArea.Name;
                            }
                        }
                        else
                        {
                            // area props
                            _ChartArea.AxisX.MajorGrid.Enabled = _Chart.XShowGrid;
                            _ChartArea.AxisX.MajorGrid.LineColor = System.Drawing.Color.LightGray;
                            _ChartArea.AxisY.MajorGrid.Enabled = _Chart.YShowGrid;
                            _ChartArea.AxisY.MajorGrid.LineColor = System.Drawing.Color.LightGray;
                            _ChartArea.AxisX.Interval = 1;
                            _ChartArea.Area3DStyle.Enable3D = _Chart.Chart3D;
                            if (_ChartCtrl.ChartAreas.Count < 1)
                            {
                                _ChartCtrl.ChartAreas.Add(_ChartArea);
                            }
                            series.ChartArea = _ChartArea.Name;
                        }

                        series.IsXValueIndexed = false;

                        // by item - fills come from the color scheme, otherwise from the item
                        if (Mode == ecv_ChartMode.AllByItem)
                        {
                            // AllByItem colours each item series from the scheme by j; other modes
                            // keep the item's own colour.
                            iFillColor = colorScheme.GetColor(j);
                        }
                        else
                        {
                            iFillColor = item.Color;
                        }

                        // line props
                        if (_Chart.Type == ecv_ChartType.Line)
                        {
                            // Series[i] is the series just added for this item, because the series
                            // were cleared and one is added per item.
                            _ChartCtrl.Series[i].MarkerStyle = System.Windows.Forms.DataVisualization.Charting.MarkerStyle.Diamond;
                            _ChartCtrl.Series[i].Color = iFillColor;
                            _ChartCtrl.Series[i].BorderWidth = CVChartDefaultSettings.DefaultLineSize;
                            _ChartCtrl.Series[i].MarkerSize = markerSize;
                        }

                        // legend item
                        if (_Chart.Type != ecv_ChartType.Pie && _Chart.Type != ecv_ChartType.Doughnut && _ChartCtrl.Legends[0].CustomItems.Count < items.Count)
                        {
                            // Non-pie charts get one legend entry per item, up to the item count.
                            // Pie and doughnut charts list scenarios instead, and those entries
                            // are added in the value loop below.
                            lItem = new System.Windows.Forms.DataVisualization.Charting.LegendItem();
                            lItem.Name = item.Label;
                            lItem.Color = iFillColor;
                            lItem.BorderColor = System.Drawing.Color.White;
                            if (_Chart.Type == ecv_ChartType.Point)
                            {
                                lItem.MarkerStyle = _ChartCtrl.Series[i].MarkerStyle;
                                lItem.MarkerSize = _ChartCtrl.Series[i].MarkerSize * 2;
                                lItem.ImageStyle = System.Windows.Forms.DataVisualization.Charting.LegendImageStyle.Marker;
                            }
                            else if (_Chart.Type != ecv_ChartType.Line && _Chart.Chart3D == false)
                            {
                                if (item.IsGradientFill)
                                {
                                    lItem.BackGradientStyle = IntToGradientStyle(item.ItemPattern);
                                }
                                else
                                {
                                    lItem.BackHatchStyle = IntToHatchStyle(item.ItemPattern);
                                    lItem.BackSecondaryColor = System.Drawing.Color.White;
                                }
                            }
                            _ChartCtrl.Legends[0].CustomItems.Add(lItem);
                        }
                        _ChartCtrl.Legends[0].Enabled = _Chart.ShowLegend;

                        // Stacked charts in a single-scenario mode land in this layout. For them
                        // every scenario value goes to X 1, so each item series contributes one
                        // segment and the segments stack into one column.
                        bool shouldLoopScenarios = (Mode == ecv_ChartMode.ActiveScenario || Mode == ecv_ChartMode.Scenario) && _Chart.Type == ecv_ChartType.Stacked;

                        // attribute chart
                        if (item.Element is ICVAttribute)
                        {
                            // No values for scenarios
                            j = 0;
                            // Attribute items plot one block per scenario on the item's single
                            // series. Only AllByScenario, or AllBySelectedScenario for scenarios
                            // marked DisplayData, take part. Each taking-part scenario gets a
                            // scheme colour and a legend entry at slot j, reusing the existing
                            // custom item when the legend already has one in that slot.
                            System.Collections.Generic.IList<ICVScenario> scens = new System.Collections.Generic.List<ICVScenario>();
                            foreach (ICVScenario s in _Scenarios)
                            {
                                // ignore data
                                // when ShowScenarios, stack all scenarios
                                if (((s.DisplayData && Mode == ecv_ChartMode.AllBySelectedScenario) || Mode == ecv_ChartMode.AllByScenario))
                                {
                                    scens.Add(s);
                                    iFillColor = colorScheme.GetColor(j);

                                    if (_ChartCtrl.Legends[0].CustomItems.Count <= j)
                                    {
                                        lItem = new System.Windows.Forms.DataVisualization.Charting.LegendItem();
                                        System.Windows.Forms.DataVisualization.Charting.LegendItem tempItem = lItem;
                                        _ChartCtrl.Legends[0].CustomItems.Add(tempItem);
                                    }
                                    else
                                    {
                                        lItem = _ChartCtrl.Legends[0].CustomItems[j];
                                    }
                                    lItem.Name = s.Name;
                                    lItem.Color = iFillColor;
                                    lItem.BorderColor = System.Drawing.Color.White;
                                    if (_Chart.Type == ecv_ChartType.Point)
                                    {
                                        lItem.MarkerStyle = _ChartCtrl.Series[i].MarkerStyle;
                                        lItem.MarkerSize = _ChartCtrl.Series[i].MarkerSize * 2;
                                        lItem.ImageStyle = System.Windows.Forms.DataVisualization.Charting.LegendImageStyle.Marker;
                                    }
                                    else if (_Chart.Type != ecv_ChartType.Line && _Chart.Chart3D == false)
                                    {
                                        if (item.IsGradientFill)
                                        {
                                            lItem.BackGradientStyle = IntToGradientStyle(item.ItemPattern);
                                        }
                                        else
                                        {
                                            lItem.BackHatchStyle = IntToHatchStyle(item.ItemPattern);
                                            lItem.BackSecondaryColor = System.Drawing.Color.White;
                                        }
                                    }
                                    j += 1;
                                }
                            }
                            // The collected scenarios and the scheme go to AddAttributePoints,
                            // which colours each scenario's block and spaces the blocks apart.
                            AddAttributePoints(item, series, scens, colorScheme, _Chart.XShowValues);
                            series.ToolTip = item.Label;
                        }
                        // non-atribute
                        else
                        {
                            // value series
                            j = 0;
                            // Each taking-part scenario adds one point to this item's series,
                            // labelled with the scenario name, at X j, where j counts taking-part
                            // scenarios from 0. With a single scenario the point goes at X 1. With
                            // items A and B and scenarios S1 and S2 in a bar chart, series A0 and
                            // B1 each have points at X 0 and X 1, so the columns group by
                            // scenario.
                            foreach (ICVScenario s in Scenarios)
                            {
                                scenario = s;

                                // Pie and doughnut charts colour by scenario and list scenarios in
                                // the legend, one entry each, up to the size of _Scenarios.
                                if (_Chart.Type == ecv_ChartType.Pie || _Chart.Type == ecv_ChartType.Doughnut)
                                {
                                    iFillColor = colorScheme.GetColor(j);
                                    if (_ChartCtrl.Legends[0].CustomItems.Count < _Scenarios.Count)
                                    {
                                        lItem = new System.Windows.Forms.DataVisualization.Charting.LegendItem();
                                        lItem.Name = scenario.Name;
                                        lItem.Color = iFillColor;
                                        lItem.BorderColor = System.Drawing.Color.White;
                                        _ChartCtrl.Legends[0].CustomItems.Add(lItem);
                                    }
                                }

                                // ignore data
                                // when ShowScenarios, stack all scenarios, which shouldLoopScenarios would
                                // blow in the face of.
                                if (((scenario.DisplayData && Mode == ecv_ChartMode.AllBySelectedScenario) || Mode == ecv_ChartMode.AllByItem || Mode == ecv_ChartMode.AllByScenario) || shouldLoopScenarios)
                                {
                                    try
                                    {
                                        values = GetChartItemValues(item, (ICVScenario)scenario);
                                    }
                                    catch (Exception)
                                    {
                                        if (_Chart.Type == ecv_ChartType.Range)
                                            values = new double[2];
                                        else
                                            values = new double[1];
                                    }
                                    if (shouldLoopScenarios)
                                    {   // Only used in Stacked graphs. Stacked via scenario makes all series 1 and stacks scenarios as points.
                                        j = 0;
                                    }
                                    _ChartCtrl.Series[i].IsXValueIndexed = false;
                                    if (_Scenarios.Count == 1 || shouldLoopScenarios)
                                    {
                                        AddXYPoint(_ChartCtrl.Series[i].Points, 1, values);
                                    }
                                    else
                                    {
                                        AddXYPoint(_ChartCtrl.Series[i].Points, j, values);
                                    }
                                    _ChartCtrl.Series[i].Points[j].Color = iFillColor;

                                    if (_Chart.ShowValues)
                                    {
                                        if (values[values.Length - 1] > 999)
                                        {
                                            _ChartArea.AxisY.LabelStyle.Format = "N0";
                                        }
                                    }

                                    // The axis label under each point is the scenario name, so in
                                    // this layout the X axis reads by scenario.
                                    _ChartCtrl.Series[i].Points[j].AxisLabel = scenario.Name;

                                    _ChartCtrl.Series[i].Enabled = true;

                                    if (item.IsGradientFill)
                                    {
                                        _ChartCtrl.Series[i].Points[j].BackGradientStyle = IntToGradientStyle(item.ItemPattern);
                                    }
                                    else
                                    {
                                        _ChartCtrl.Series[i].Points[j].BackHatchStyle = IntToHatchStyle(item.ItemPattern);
                                        _ChartCtrl.Series[i].Points[j].BackSecondaryColor = System.Drawing.Color.White;
                                    }

                                    // for pie charts
                                    if (_Chart.Type == ecv_ChartType.Doughnut || _Chart.Type == ecv_ChartType.Pie)
                                    {
                                        _ChartCtrl.Series[i].ToolTip = item.Label;
                                    }

                                    _ChartCtrl.Series[i].IsVisibleInLegend = false;
                                    j++;
                                }
                            }
                        }
                        i++;
                   } // next item
                }

                // Every chart can have range markers and if nothing gets put here it gets erased anyway
                AddRangeMarkers();

                // labels
                string numFormat = "";
                // This should only change Doughnut and Pie charts to percentages.
                if (_Chart.Type == ecv_ChartType.Doughnut || _Chart.Type == ecv_ChartType.Pie)
                {
                    // Pie and doughnut labels show percentages. With Decimals 2 the label becomes
                    // #PERCENT{P2}, each slice's share of the whole with two decimals. Other
                    // charts use N2, a number with group separators and two decimals.
                    numFormat = "{P" + _Chart.Decimals + "}";
                }
                else
                {
                    numFormat = "N" + _Chart.Decimals;
                }

                // Label settings are applied to every series, whichever layout built them.
                foreach (System.Windows.Forms.DataVisualization.Charting.Series series in _ChartCtrl.Series)
                {

                    if (_Chart.OutsideLabels)
                    {
                        // PieLabelStyle, PieLineColor and 3DLabelLineSize are custom properties
                        // that pie and doughnut series read.
                        series["PieLabelStyle"] = "Outside";
                        series["PieLineColor"] = "Black";
                        series["3DLabelLineSize"] = "30";
                    }
                    else
                    {
                        series["PieLabelStyle"] = "Inside";
                    }
                    // Value labels are off for attribute charts even when ShowValues is set.
                    series.IsValueShownAsLabel = (_Chart.ShowValues && !_Chart.IsAttributeChart);
                    if (series.IsValueShownAsLabel)
                    {
                        if (_Chart.Type == ecv_ChartType.Doughnut || _Chart.Type == ecv_ChartType.Pie)
                        {
                            series.Label = "#PERCENT" + numFormat;
                        }
                        else if (_Chart.Type == ecv_ChartType.Range && series.YValuesPerPoint == 2)
                        {
                            // Range series with two Y values show both values, the first Y
                            // followed by the second on a new line, each in the chosen number
                            // format.
                            series.Label = "#VALY{" + numFormat + "} - \n#VALY2{" + numFormat + "}";
                        }
                        else
                        {
                            // An empty Label lets the chart print the Y value using LabelFormat.
                            series.Label = "";
                        }
                        series.LabelFormat = numFormat;
                        // Smart labels may move labels partly outside the plot to avoid overlaps,
                        // and they draw no callout lines.
                        series.SmartLabelStyle.Enabled = true;
                        series.SmartLabelStyle.AllowOutsidePlotArea = System.Windows.Forms.DataVisualization.Charting.LabelOutsidePlotAreaStyle.Partial;
                        series.SmartLabelStyle.CalloutLineAnchorCapStyle = System.Windows.Forms.DataVisualization.Charting.LineAnchorCapStyle.Arrow;
                        series.SmartLabelStyle.CalloutLineColor = System.Drawing.Color.FromArgb(25,25,25);
                        series.SmartLabelStyle.CalloutLineWidth = 1;
                        series.SmartLabelStyle.CalloutStyle = System.Windows.Forms.DataVisualization.Charting.LabelCalloutStyle.None;
                        series.SmartLabelStyle.MovingDirection = series.SmartLabelStyle.MovingDirection | System.Windows.Forms.DataVisualization.Charting.LabelAlignmentStyles.Center;
                    }
                    else
                    {
                        series.IsValueShownAsLabel = false;
                        series.Label = "";
                        series["PieLabelStyle"] = "Disabled";
                    }

                } // next series

                // axis labels
                _ChartArea.AxisX.Title = _Chart.XLabel;
                _ChartArea.AxisY.Title = _Chart.YLabel;

                // axis values
                _ChartArea.AxisX.LabelStyle.IsEndLabelVisible = true;
                // X tick marks and labels follow XShowValues, except that labels are turned off
                // for attribute charts in AllByItem mode.
                _ChartArea.AxisX.MajorTickMark.Enabled = _Chart.XShowValues;

                bool bLabelsVisible = _Chart.XShowValues;

                // for attribute charts by item, turn the labels off
                if (_Chart.IsAttributeChart && Mode == ecv_ChartMode.AllByItem)
                    bLabelsVisible = false;
                
                _ChartArea.AxisX.LabelStyle.Enabled = bLabelsVisible;

                // Pie area titles are redone, and the Y axis is rescaled over _Scenarios, which is
                // now this render's collection, before the control is refreshed.
                LabelChartAreas();
                CalculateYAxis();
                _ChartCtrl.Refresh();
          }
        }

        // Creates points from an attribute for Item and Scenario charts
        private void AddAttributePoints(ICVChartItem item, System.Windows.Forms.DataVisualization.Charting.Series chartSeries, ICVScenario scenario, bool showLabels)
        {
            // Single-scenario form. With one scenario and no scheme, the series is drawn in the
            // item's own colour.
            System.Collections.Generic.IList<ICVScenario> scenarios = new System.Collections.Generic.List<ICVScenario>();
            scenarios.Add(scenario);

            AddAttributePoints(item, chartSeries, scenarios, null, showLabels);
        }

        // Creates points from an attribute for Item and for all selected scenario charts
        private void AddAttributePoints(ICVChartItem item, System.Windows.Forms.DataVisualization.Charting.Series chartSeries, 
                                        System.Collections.Generic.IList<ICVScenario> scenarios, RenmeLix.BasicUI.CVColorScheme colorScheme, bool showLabels)
        {
            // Plots an attribute item's value column for each scenario, one after another on a
            // single series, with empty gap points between the scenarios. It can also label the X
            // axis with sort-attribute values or with scenario names. Items whose element is not
            // an attribute are ignored.
            if (!(item.Element is ICVAttribute)) return;
            ArrayList labels = null;

            Dictionary<string, ICollection> values;
            ArrayList valuesArray;
            int dataPos;
            bool nullValue;

            ICVAttribute sortAttribute = item.SortAttribute;
            System.Collections.Generic.IList<int> itemCounts = new System.Collections.Generic.List<int>();

            // Sort-attribute labels need labels on, a sort attribute and exactly one scenario.
            // Scenario-name labels need labels on and more than one scenario, so the two kinds of
            // label cannot both apply.
            bool showXLabels = (showLabels && null != sortAttribute && scenarios.Count == 1);
            bool showScenarioLabels = (showLabels && scenarios.Count > 1);

            // Set initial colors and fills
            if (scenarios.Count == 1 || colorScheme == null)
            {
                // The series colour is the item's colour, or the scheme's first colour when
                // several scenarios share the series. It also colours the first scenario's points,
                // which get no colour of their own.
                chartSeries.Color = System.Drawing.Color.FromArgb(_transp, item.Color);
            }
            else
            {
                chartSeries.Color = System.Drawing.Color.FromArgb(_transp, colorScheme.GetColor(0));
            }
            if (item.IsGradientFill)
            {
                chartSeries.BackGradientStyle = IntToGradientStyle(item.ItemPattern);
            }
            else
            {
                chartSeries.BackHatchStyle = IntToHatchStyle(item.ItemPattern);
                chartSeries.BackSecondaryColor = System.Drawing.Color.White;
            }
            chartSeries.IsVisibleInLegend = false;

            // Add the points for the one and only series. This involves going through each scenario
            // and attaching the series.
            int scenarioIndex = 0;
            System.Drawing.Color currentItemColor;
            foreach (ICVScenario currentScenario in scenarios)
            {
                // For the one scenario we want the labels.
                values = item.GetAttributeValues(currentScenario);
                // A scenario without attribute values ends the loop, so later scenarios add no
                // points.
                if (values == null) break;

                // GetAttributeValues returns columns keyed by attribute name. The sort attribute's
                // column supplies the labels, and the item element's column supplies the values.
                if (showXLabels && values.ContainsKey(sortAttribute.Name))
                {
                    labels = (ArrayList)values[sortAttribute.Name];
                }

                valuesArray = (ArrayList)values[item.Element.Name];
                // An empty column gets a single 0 added, and that point is marked empty, so the
                // scenario still occupies one slot.
                if (valuesArray.Count == 0)
                {
                    nullValue = true;
                    valuesArray.Add(0);
                }
                else
                {
                    nullValue = false;
                }

                // Stuff the values in there. 
                if (chartSeries.Points.Count == 0)
                {
                    // The first scenario binds its values with DataBindY as the series' first
                    // points. Later scenarios are appended with AddY, and each point is coloured
                    // with the scheme colour for that scenario's position, or with the series
                    // colour when there is no scheme.
                    chartSeries.Points.DataBindY(valuesArray);

                    if (nullValue)
                    {
                        chartSeries.Points[0].IsEmpty = true;
                    }
                }
                else
                {
                    if (colorScheme != null)
                    {
                        currentItemColor = System.Drawing.Color.FromArgb(_transp, colorScheme.GetColor(scenarioIndex));
                    }
                    else
                    {
                        currentItemColor = chartSeries.Color;
                    }
                    foreach (var val in valuesArray)
                    {
                        dataPos = chartSeries.Points.AddY(val);
                        if (nullValue)
                        {
                            chartSeries.Points[dataPos].IsEmpty = true;
                        }
                        else
                        {
                            chartSeries.Points[dataPos].Color = currentItemColor;
                        }
                    }
                }
                // itemCounts records each scenario's point count, including a single empty point,
                // for placing the gaps and labels below.
                itemCounts.Add(valuesArray.Count);
                scenarioIndex++;
            }

            // Calculate offsets for labels
            int xLabel = chartSeries.Points.Count / 5;   // Labels as fractions of item points
            xLabel = Math.Max(xLabel, 1);                    // at least (too small for too many points)
            int markWidth = 10;                         // for the separator (1 dense for attribute labels)
            markWidth = Math.Min(xLabel, markWidth);         // but not too wide for too few items
            int offset = 0;

            // Put spaces between scenarios and adjust tick marks and grid lines
            // When we run across Scenario labels, calculate where the tick goes
            // for the next scenario so it lines up with the data.
            if (showScenarioLabels)
            {
                // Scenario labels replace the automatic ones. Ticks repeat every
                // total-points-plus-all-gaps, which is 60 + 30 = 90 in the example, and a blank
                // row-0 label spans from -5 to the point count before any gaps are inserted.
                _ChartArea.AxisX.Interval = 0;
                _ChartArea.AxisX.MajorTickMark.Interval = chartSeries.Points.Count + (markWidth * (scenarios.Count));
                _ChartArea.AxisX.CustomLabels.Clear();
                _ChartArea.AxisX.CustomLabels.Add(-5d, (double)chartSeries.Points.Count, "", 0, System.Windows.Forms.DataVisualization.Charting.LabelMarkStyle.None);
            }
            // Gaps are inserted as empty points after each earlier block, which shifts later
            // blocks to the right. In the three-by-20 example the blocks end up at 0–19, 30–49 and
            // 60–79, and the scenario labels in row 1 span 1–20, 31–50 and 61–80.
            for (int s = 0; s < scenarios.Count; s++)
            {
                if (s > 0)
                {
                    offset += itemCounts[s - 1];
                    for (int i = 0; i < markWidth; i++)
                    {
                        // Note: underlying array is 0 based
                        chartSeries.Points.InsertY(offset, 0);
                        chartSeries.Points[offset].IsEmpty = true;
                        offset++;
                    }
                }

                if (showScenarioLabels)
                {
                    _ChartArea.AxisX.CustomLabels.Add((double)offset + 1d, (double)offset + (double)itemCounts[s], scenarios[s].Name, 1, System.Windows.Forms.DataVisualization.Charting.LabelMarkStyle.None);
                }
            }

            if (showLabels)
            {
                if (showXLabels)
                {
                    // For sort-attribute labels, the interval and tick spacing become the label
                    // step with a fixed count, and labels are set on chosen points only.
                    _ChartArea.AxisX.Interval = xLabel;
                    _ChartArea.AxisX.MajorTickMark.Interval = xLabel;
                    _ChartArea.AxisX.IntervalAutoMode = System.Windows.Forms.DataVisualization.Charting.IntervalAutoMode.FixedCount;

                    if (labels != null && labels.Count > 0)
                    {
                        // Dates use the short date format, strings use no format, and numbers use
                        // N with the smaller of the chart's and the attribute's decimals, so 4 and
                        // 2 give N2.
                        string format;
                        if (sortAttribute.DataType == ecv_FieldType.Date)
                        {
                            format = "d";
                        }
                        else if (sortAttribute.DataType == ecv_FieldType.String)
                        {
                            format = "";
                        }
                        else
                        {
                            format = "N" + Math.Min(_Chart.Decimals, sortAttribute.Decimals).ToString();
                        }
                        // The first point, every step-th point starting at step - 1, and the last
                        // point get labels, as far as the labels reach. With 23 points and a step
                        // of 4, points 0, 3, 7, 11, 15, 19 and 22 are labelled.
                        chartSeries.Points[0].AxisLabel = FormatValue(labels[0], sortAttribute.DataType, format);
                        dataPos = xLabel - 1;
                        while (dataPos < chartSeries.Points.Count)
                        {
                            if (labels.Count <= dataPos) break;
                            chartSeries.Points[dataPos].AxisLabel = FormatValue(labels[dataPos], sortAttribute.DataType, format);
                            dataPos += xLabel;
                        }
                        if (labels.Count > chartSeries.Points.Count - 1)
                        {
                            chartSeries.Points[chartSeries.Points.Count - 1].AxisLabel = FormatValue(labels[chartSeries.Points.Count - 1], sortAttribute.DataType, format);
                        }
                    }
                }
                // Auto-fit is turned back on with the same style flags as in CreateChart, after
                // the fixed intervals set above.
                _ChartArea.AxisX.IsLabelAutoFit = true;

                _ChartArea.AxisX.LabelAutoFitStyle = System.Windows.Forms.DataVisualization.Charting.LabelAutoFitStyles.IncreaseFont |
                                                   System.Windows.Forms.DataVisualization.Charting.LabelAutoFitStyles.DecreaseFont |
                                                   System.Windows.Forms.DataVisualization.Charting.LabelAutoFitStyles.StaggeredLabels |
                                                   System.Windows.Forms.DataVisualization.Charting.LabelAutoFitStyles.LabelsAngleStep30 |
                                                   System.Windows.Forms.DataVisualization.Charting.LabelAutoFitStyles.WordWrap;


            }


        }


        // Add a point to a series
        private int AddXYPoint(System.Windows.Forms.DataVisualization.Charting.DataPointCollection pointCollection, double x, params double[] y)
        {
            // Adds one point at X x and returns its index. A single Y value uses the plain
            // overload. Several values, as Range charts need, are boxed into an object array for
            // the params overload. An empty array adds nothing and returns -1.
            if (y.Length == 1)
            {
                return pointCollection.AddXY(x, y[0]);
            }
            else if (y.Length > 1)
            {
                object[] yObj = new object[y.Length];
                Array.Copy(y, yObj, y.Length);
                return pointCollection.AddXY(x, yObj);
            }
            return -1;
        }

        // gets the values from an item from the scenario
        private double[] GetChartItemValues(ICVChartItem chartItem, ICVScenario scenario)
        {
            // NaN and infinite values are set to 0 in the returned array itself, so [NaN, 5]
            // becomes [0, 5].
            double[] retvalues = chartItem.GetScenarioValues(scenario, true);
            for (int i = 0; i < retvalues.Length; i++)
            {
                if (Double.IsInfinity(retvalues[i]) || Double.IsNaN(retvalues[i]))
                {
                    retvalues[i] = 0;
                }
            }
            return retvalues;
        }

        // converts the chart type to a chart style
        private System.Windows.Forms.DataVisualization.Charting.SeriesChartType ChartTypeToGallery(ecv_ChartType ChartType)
        {
            // Bar and Column both map to vertical Column series, Stacked maps to StackedColumn and
            // Range to RangeColumn. Any other type falls back to Point.
            switch (ChartType)
            {
                case ecv_ChartType.Bar:
                case ecv_ChartType.Column:
                    return System.Windows.Forms.DataVisualization.Charting.SeriesChartType.Column;

                case ecv_ChartType.Pie:
                    return System.Windows.Forms.DataVisualization.Charting.SeriesChartType.Pie;

                case ecv_ChartType.Doughnut:
                    return System.Windows.Forms.DataVisualization.Charting.SeriesChartType.Doughnut;

                case ecv_ChartType.Line:
                    return System.Windows.Forms.DataVisualization.Charting.SeriesChartType.Line;

                case ecv_ChartType.Point:
                    return System.Windows.Forms.DataVisualization.Charting.SeriesChartType.Point;

                case ecv_ChartType.Stacked:
                    return System.Windows.Forms.DataVisualization.Charting.SeriesChartType.StackedColumn;

                case ecv_ChartType.Range:
                    return System.Windows.Forms.DataVisualization.Charting.SeriesChartType.RangeColumn;

                default:
                    return System.Windows.Forms.DataVisualization.Charting.SeriesChartType.Point;
            }
        }

        // gets a scenario value
        private double GetValue(ICVElement Element, ICVScenario Scenario)
        {
            // Reads an element's scenario value as a number when the element is an assumption or
            // an indicator. Any other component type gives 0.
            double value = 0;
            if (Element.ComponentType == ecv_ComponentType.Assumption)
            {
                value = ((ICVAssumption)Element).GetValue(Scenario).AsNumber();
            }
            else if (Element.ComponentType == ecv_ComponentType.Indicator)
            {
                value = ((ICVIndicator)Element).GetValue(Scenario).AsNumber();
            }
            else
            {
                value = 0;
            }
            return value;
        }

        // sets the point labels
        private void SetPointLabelAxis()
        {
            // Sets point-label orientation on all series, judged from series 0. With
            // VerticalLabels set and series 0 a Column series, every series' labels turn 90
            // degrees with smart labels off. Otherwise labels are horizontal with smart labels on.
            // Nothing happens while series 0 has no points, and exceptions are caught and ignored.
            try
            {
                ArrayList items = null;
                items = new ArrayList(_Chart.Items);
                if (_ChartCtrl.Series.Count > 0)
                {
                    if (_ChartCtrl.Series[0].Points.Count > 0)
                    {
                        if (_Chart.VerticalLabels && _ChartCtrl.Series[0].ChartType == System.Windows.Forms.DataVisualization.Charting.SeriesChartType.Column)
                        {
                            if (items.Count > 0)
                            {
                                foreach (System.Windows.Forms.DataVisualization.Charting.Series series in _ChartCtrl.Series)
                                {
                                    series.LabelAngle = 90;
                                    series.SmartLabelStyle.Enabled = false;
                                }
                            }
                        }
                        else
                        {
                            for (int i = 0; i < _ChartCtrl.Series.Count; i++)
                            {
                                _ChartCtrl.Series[i].SmartLabelStyle.Enabled = true;
                                _ChartCtrl.Series[i].LabelAngle = 0;
                            }
                        }
                    }
                }
            }
            catch (Exception) { }
        }
        
        /// <summary>
        /// Removes earlier per-area titles. For pie and doughnut charts outside the single-scenario
        /// modes, it then docks a title below each chart area showing the area's name, which is the
        /// scenario or item label the area was made for. The removal loop walks backwards, so
        /// removals do not shift titles it has not yet visited, and it never checks index 0. Tag is
        /// typed object, so == compares references; titles match because they carry this same
        /// _chartTag string instance.
        /// </summary>
        private void LabelChartAreas()
        {

            // clear other tmp titles
            for (int i = _ChartCtrl.Titles.Count - 1; i > 0; i--)
            {
                if (_ChartCtrl.Titles[i].Tag == _chartTag)
                {
                    _ChartCtrl.Titles.RemoveAt(i);
                }
            }

            if (_Chart.Type == ecv_ChartType.Pie || _Chart.Type == ecv_ChartType.Doughnut)
            {
                if (_Mode != ecv_ChartMode.ActiveScenario && _Mode != ecv_ChartMode.Scenario)
                 {
                     foreach (System.Windows.Forms.DataVisualization.Charting.ChartArea ca in _ChartCtrl.ChartAreas)
                     {
                         System.Windows.Forms.DataVisualization.Charting.Title title =  _ChartCtrl.Titles.Add(ca.Name);
                         title.Tag = _chartTag;
                         title.Alignment = System.Drawing.ContentAlignment.BottomCenter;
                         title.DockedToChartArea = ca.Name;
                         title.Docking = System.Windows.Forms.DataVisualization.Charting.Docking.Bottom;
                         title.IsDockedInsideChartArea = false;
                     }
                }
            }
        } 

        // Size text by the chartCtrl size
        private void SizeText()
        {
            // get it's smallest dimension
            try
            {
                // Fits title, axis and label fonts to the smaller of the control's width and
                // height. Above 300 pixels the sizes scale with that dimension; at 300 or less,
                // fixed sizes of 14, 10 and 8 points are used. Titles that still measure wider
                // than the control shrink in 5% steps, stopping at 1 point. Failures are shown in
                // a message box over the application window.
                System.Drawing.Font font = null;
                double realfontscale = 0;
                System.Drawing.Graphics chartgraph = null;

                int min = System.Math.Min(_ChartCtrl.Width, _ChartCtrl.Height);

                if (min <= 0)
                    return;

                // set the title fonts
                chartgraph = _ChartCtrl.CreateGraphics();

                if (min > 300)   // From 300 and up
                {
                    // main title
                    if (_ChartCtrl.Titles.Count > 0 && _ChartCtrl.Titles[0] != null)
                    {
                        System.Windows.Forms.DataVisualization.Charting.Title title = _ChartCtrl.Titles.FindByName(_titleTag);
                        if (null != title)
                        {
                            font = title.Font;
                            // The title starts at min / 21.5 points, so 400 gives 18.6. While the
                            // text measures wider than the control width less 4 pixels, the size
                            // drops to that start times 0.95, then 0.9025, and so on. Reaching the
                            // 1-point floor ends the loop even if the text still does not fit.
                            font = new System.Drawing.Font(font.FontFamily, Convert.ToSingle(min / 21.5), font.Style, System.Drawing.GraphicsUnit.Point);
                            realfontscale = 0.95;
                            while (chartgraph.MeasureString(_Chart.Title, font).Width > _ChartCtrl.Width - 4)
                            {
                                font = new System.Drawing.Font(font.FontFamily, System.Math.Max(1.0f, Convert.ToSingle(min / 21.5 * realfontscale)), font.Style, System.Drawing.GraphicsUnit.Point);
                                if (System.Math.Max(1.0f, Convert.ToSingle(min / 21.5 * realfontscale)) == 1.0f)
                                    break;
                                realfontscale *= 0.95;
                            }
                            title.Font = font;
                        }
                    }
                        
                    // main subtitle
                    if (_ChartCtrl.Titles.Count > 1)
                    {
                        System.Windows.Forms.DataVisualization.Charting.Title title = _ChartCtrl.Titles.FindByName(_subtitleTag);
                        if (null != title)
                        {
                            font = title.Font;
                            // min / 29 is integer division, so a 400-pixel minimum starts the
                            // subtitle at 13 points rather than 13.79. The fit uses the control
                            // width less 16 pixels and the same 5% steps.
                            font = new System.Drawing.Font(font.FontFamily, Convert.ToSingle(min / 29), font.Style, System.Drawing.GraphicsUnit.Point);
                            realfontscale = 0.95;
                            while (chartgraph.MeasureString(_Chart.Subtitle, font).Width > _ChartCtrl.Width - 16)
                            {
                                font = new System.Drawing.Font(font.FontFamily, System.Math.Max(1.0f, Convert.ToSingle(min / 29 * realfontscale)), font.Style, System.Drawing.GraphicsUnit.Point);
                                if (System.Math.Max(1.0f, Convert.ToSingle(min / 29 * realfontscale)) == 1.0f)
                                    break;
                                realfontscale *= 0.95;
                            }
                            title.Font = font;
                        }
                    }
                    
                    // axis fonts and series font, need to do  after making fonts for st and et
                    font = _ChartCtrl.Series[0].Font;
                    float fontutils = 0;
                    // The chart type is judged from series 0. Pie, doughnut and stacked charts use
                    // min / 55, computed in integer division, and the others use min / 37.5; both
                    // are floored at 8 points. At 400 pixels that gives 7, raised to 8, for pies
                    // and 10.67 for other charts.
                    if (_ChartCtrl.Series[0].ChartType == System.Windows.Forms.DataVisualization.Charting.SeriesChartType.Pie ||
                        _ChartCtrl.Series[0].ChartType == System.Windows.Forms.DataVisualization.Charting.SeriesChartType.Doughnut ||
                        _ChartCtrl.Series[0].ChartType == System.Windows.Forms.DataVisualization.Charting.SeriesChartType.StackedColumn)
                    {
                        if (min / 55 < 8)
                        {
                            fontutils = Convert.ToSingle(8);
                        }
                        else
                        {
                            fontutils = Convert.ToSingle(min / 55);
                        }
                    }
                    else
                    {
                        if (min / 37.5 < 8)
                        {
                            fontutils = Convert.ToSingle(8);
                        }
                        else
                        {
                            fontutils = Convert.ToSingle(min / 37.5);
                        }
                    }
                    font = new System.Drawing.Font(font.FontFamily, System.Math.Max(1.0f, fontutils), font.Style, System.Drawing.GraphicsUnit.Point);
                    _ChartArea.AxisX.TitleFont = font;
                    _ChartArea.AxisY.TitleFont = font;
                    // The X-label auto-fit minimum is lowered to this size when it was larger, so
                    // auto-fit is allowed to go down to the chosen size.
                    if (_ChartArea.AxisX.LabelAutoFitMinFontSize > font.Size)
                    {
                        _ChartArea.AxisX.LabelAutoFitMinFontSize = Convert.ToInt32(font.Size);
                    }
                    _ChartArea.AxisY.LabelStyle.Font = font;
                    // X-label fonts are set directly only when custom labels exist; otherwise
                    // auto-fit sizes them.
                    if (_ChartArea.AxisX.CustomLabels.Count > 0)
                    {
                        _ChartArea.AxisX.LabelStyle.Font = font;
                    }
                    for (int i = 0; i < _ChartCtrl.Series.Count; i++)
                    {
                        _ChartCtrl.Series[i].Font = font;
                    }

                    // other properites that need the size
                    SetPointLabelAxis();

                    // other text
                    foreach (System.Windows.Forms.DataVisualization.Charting.Title title in _ChartCtrl.Titles)
                    {
                        // The per-area pie titles that LabelChartAreas added during ShowValues
                        // take the axis font, matched by the same reference-equal tag.
                        if (title.Tag == _chartTag)
                            title.Font = font;
                    }

                }
                else if (min <= 300 && min > 0) // From less than 300 - use 8,10, and 14 as fonts
                {
                    // main title
                    if (_ChartCtrl.Titles.Count > 0 && _ChartCtrl.Titles[0] != null)
                    {
                        System.Windows.Forms.DataVisualization.Charting.Title title = _ChartCtrl.Titles.FindByName(_titleTag);
                        if (null != title)
                        {
                            font = title.Font;
                            // Small charts resize only when the current size differs from the
                            // fixed value, so a title already at 14 points is neither changed nor
                            // re-measured. When 14 points is too wide, the retries use min / 18.75
                            // times 0.95, then 0.9025, and so on; a 250-pixel chart first retries
                            // at 12.67 points.
                            if (font.Size != 14)
                            {
                                font = new System.Drawing.Font(font.FontFamily, Convert.ToSingle(14), font.Style, System.Drawing.GraphicsUnit.Point);
                                realfontscale = 0.95;
                                while (chartgraph.MeasureString(_Chart.Title, font).Width > _ChartCtrl.Width - 4)
                                {
                                    font = new System.Drawing.Font(font.FontFamily, System.Math.Max(1.0f, Convert.ToSingle(min / 18.75 * realfontscale)), font.Style, System.Drawing.GraphicsUnit.Point);
                                    if (System.Math.Max(1.0f, Convert.ToSingle(min / 18.75 * realfontscale)) == 1.0f)
                                        break;
                                    realfontscale *= 0.95;
                                }
                                title.Font = font;
                            }
                        }
                    }

                    // main subtitle
                    if (_ChartCtrl.Titles.Count > 1)
                    {
                        System.Windows.Forms.DataVisualization.Charting.Title title = _ChartCtrl.Titles.FindByName(_subtitleTag);
                        if (null != title)
                        {
                            font = title.Font;
                            // The subtitle follows the same pattern at 10 points, and its retries
                            // also scale from min / 18.75.
                            if (font.Size != 10)
                            {
                                font = new System.Drawing.Font(font.FontFamily, Convert.ToSingle(10), font.Style, System.Drawing.GraphicsUnit.Point);
                                realfontscale = 0.95;
                                while (chartgraph.MeasureString(_Chart.Subtitle, font).Width > _ChartCtrl.Width - 16)
                                {
                                    font = new System.Drawing.Font(font.FontFamily, System.Math.Max(1.0f, Convert.ToSingle(min / 18.75 * realfontscale)), font.Style, System.Drawing.GraphicsUnit.Point);
                                    if (System.Math.Max(1.0f, Convert.ToSingle(min / 18.75 * realfontscale)) == 1.0f)
                                        break;
                                    realfontscale *= 0.95;
                                }
                                title.Font = font;
                            }
                        }
                    }
                    // axis fonts and series font, need to do  after making fonts for st and et
                    font = _ChartCtrl.Series[0].Font;
                    // Axis titles, axis labels and series text are all set to 8 points unless
                    // series 0 is already at 8, in which case none of them is changed.
                    if (font.Size != 8)
                    {
                        font = new System.Drawing.Font(font.FontFamily, Convert.ToSingle(8), font.Style, System.Drawing.GraphicsUnit.Point);
                        _ChartArea.AxisX.TitleFont = font;
                        _ChartArea.AxisY.TitleFont = font;
                        _ChartArea.AxisX.LabelStyle.Font = font;
                        _ChartArea.AxisY.LabelStyle.Font = font;
                        for (int i = 0; i < _ChartCtrl.Series.Count; i++)
                        {
                            _ChartCtrl.Series[i].Font = font;
                        }
                    }

                    // other properites that need the size
                    SetPointLabelAxis();

                    // other text
                    foreach (System.Windows.Forms.DataVisualization.Charting.Title title in _ChartCtrl.Titles)
                    {
                        if (title.Tag == _chartTag)
                            title.Font = font;
                    }
                }
            }
            catch (Exception e)
            {
                // A sizing error is shown with its stack trace, and rendering carries on with
                // whatever fonts had been set so far.
                RenmeLix.BasicUI.MessageBox.Show(_Chart.Analysis.Application.FormsManager.AppWindow, "Error sizing text in chart display: " + e.Message, "Error", System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Error, System.Windows.Forms.MessageBoxDefaultButton.Button1, e.StackTrace, 400);
            }
        }

        /// <summary>
        /// Returns the scenario at a zero-based position in the collection's enumeration order. A
        /// position past the end returns the last scenario, because the loop leaves scen at the
        /// final element. A null or empty collection gives the base scenario. With S1, S2 and S3,
        /// position 1 gives S2 and position 5 gives S3.
        /// </summary>
        private ICVScenario GetScenarioItem(int iScenario, ICollection scenarios)
        {
            int cnt = 0;
            ICVScenario scen = null;

            if (scenarios == null)
                return _Analysis.Scenarios.BaseScenario;

            foreach (ICVScenario s in scenarios)
            {
                scen = s;
                if (cnt == iScenario)
                {
                    break;
                }
                cnt++;
            }
            if (scen == null)
                return _Analysis.Scenarios.BaseScenario;

            return scen;
        }

        /// <summary>
        /// Adds or updates a short dashed horizontal mark at the target value for one data point,
        /// returning true on success and false if anything throws. The name includes the series,
        /// the point and the target value, so a changed target produces a different name and a new
        /// annotation rather than moving the old one.
        /// </summary>
        private bool AddTargetDashLineAnnot(int iPoint, double y, int iSeries, ICVChartItem item)
        {
            try
            {
                string sLineAnnotName = "targetitem: " + iSeries + ":" + iPoint + " " + y;

                System.Windows.Forms.DataVisualization.Charting.Annotation annotation = _ChartCtrl.Annotations.FindByName(sLineAnnotName);
                System.Windows.Forms.DataVisualization.Charting.HorizontalLineAnnotation line = null;
                if (_ChartCtrl.Annotations.Contains(annotation))
                {
                    // A reused mark is re-anchored and its tooltip updated. Its width becomes 0.5
                    // in the single-scenario modes and 0.3 otherwise, while its colour and
                    // IsSizeAlwaysRelative setting stay as they were.
                    if (annotation is System.Windows.Forms.DataVisualization.Charting.HorizontalLineAnnotation)
                    {
                        line = (System.Windows.Forms.DataVisualization.Charting.HorizontalLineAnnotation)annotation;
                        line.AnchorDataPoint = this._ChartCtrl.Series[iSeries].Points[iPoint];
                        line.AnchorY = y;
                        line.Alignment = System.Drawing.ContentAlignment.MiddleCenter;
                        line.AnchorAlignment = System.Drawing.ContentAlignment.MiddleCenter;
                        line.ToolTip = item.Label + "\nItem Target: " + y;
                        if (_Mode == ecv_ChartMode.ActiveScenario || _Mode == ecv_ChartMode.Scenario)
                        {
                            line.Width = .5;
                        }
                        else
                        {
                            line.Width = .30;
                        }
                    }
                }
                else
                {
                    line = new System.Windows.Forms.DataVisualization.Charting.HorizontalLineAnnotation();
                    line.LineColor = item.TargetColor;
                    line.Name = sLineAnnotName;
                    line.LineDashStyle = System.Windows.Forms.DataVisualization.Charting.ChartDashStyle.Dash;
                    line.LineWidth = 2;
                    line.Alignment = System.Drawing.ContentAlignment.MiddleCenter;
                    line.AnchorAlignment = System.Drawing.ContentAlignment.MiddleCenter;
                    // The mark is anchored to the data point but placed at AnchorY, the target
                    // value, and centred on the point's X position.
                    line.AnchorDataPoint = this._ChartCtrl.Series[iSeries].Points[iPoint];
                    line.AnchorY = y;
                    line.ToolTip = item.Label + "\nItem Target: " + y;

                    line.ClipToChartArea = _ChartCtrl.Name;
                    // With one series, or with a one-point series, sizing is absolute and the
                    // width is 0.3 in axis units. Otherwise relative sizing stays on and the width
                    // is 4% of the chart.
                    if (this._ChartCtrl.Series.Count == 1 || _ChartCtrl.Series[iSeries].Points.Count == 1)
                    {
                        line.IsSizeAlwaysRelative = false;
                        line.Width = .3;
                    }
                    else
                    {
                        line.Width = 4;
                    }
                    line.SmartLabelStyle.Enabled = true;
                    line.SmartLabelStyle.IsOverlappedHidden = false;
                    line.SmartLabelStyle.IsMarkerOverlappingAllowed = false;
                    // MaxMovingDistance 0 stops smart labelling from shifting the mark away from
                    // its anchor.
                    line.SmartLabelStyle.MaxMovingDistance = 0;



                    _ChartCtrl.Annotations.Add(line);
                }
                return true;
            }
            catch (Exception) { }
            return false;
        }

        /// <summary>
        /// Adds, updates or removes an error bar of plus and minus x around one data point. The bar
        /// is an AnnotationGroup named by series and point.
        /// </summary>
        private void AddTargetErrorLineAnnot(int iPoint, int iSeries, double x, ICVChartItem item)
        {
            try
            {
 
                string sLineAnnotName = "targeterror: " + iSeries + ":" + iPoint;

                System.Windows.Forms.DataVisualization.Charting.Annotation annotation = _ChartCtrl.Annotations.FindByName(sLineAnnotName);

                System.Windows.Forms.DataVisualization.Charting.AnnotationGroup group = null;
                // A zero error removes any existing bar for this point and draws nothing.
                if (x == 0)
                {
                    // remove if exists for some reason & return
                    if (annotation != null)
                    {
                        _ChartCtrl.Annotations.Remove(annotation);
                    }
                    return;
                }
 
                // An existing group is emptied and refilled. An annotation of another kind under
                // this name is replaced by a new group.
                if (_ChartCtrl.Annotations.Contains(annotation))
                {
                    // reuse
                    if (annotation is System.Windows.Forms.DataVisualization.Charting.AnnotationGroup)
                    {
                        group = (System.Windows.Forms.DataVisualization.Charting.AnnotationGroup)annotation;
                        group.Annotations.Clear();
                    }
                    // replace with a group
                    else
                    {
                        _ChartCtrl.Annotations.Remove(annotation);
                        group = new System.Windows.Forms.DataVisualization.Charting.AnnotationGroup();
                        group.Name = sLineAnnotName;
                        _ChartCtrl.Annotations.Add(group);
                    }
                }
                else
                {
                    group = new System.Windows.Forms.DataVisualization.Charting.AnnotationGroup();
                    group.Name = sLineAnnotName;
                    _ChartCtrl.Annotations.Add(group);
                }

                // For magnitudes of 145000000 or more the group stays empty; CalculateYAxis skips
                // the same magnitudes when it widens the axis.
                if (Math.Abs(x) < 145000000)
                {
                    // With absolute sizing the group's height is 2x in Y-axis units, and
                    // MiddleCenter centres it on the point, so it spans value - x to value + x.
                    // For example, x = 3 at a value of 10 covers 7 to 13. The width is 0.4 X-axis
                    // units.
                    group.IsSizeAlwaysRelative = false;

                    group.AnchorAlignment = System.Drawing.ContentAlignment.MiddleCenter;
                    group.AnchorDataPoint = this._ChartCtrl.Series[iSeries].Points[iPoint];
                    group.Height = x * 2;
                    group.Width = .4;
                    group.SmartLabelStyle.Enabled = true;
                    group.SmartLabelStyle.IsOverlappedHidden = false;
                    group.SmartLabelStyle.MaxMovingDistance = 0;
                    group.ToolTip = item.Label + "\n+/- " + x;
                    group.ClipToChartArea = _ChartCtrl.Name;

                    // Inside the group, child positions run from 0 to 100. A vertical line down
                    // the middle and two caps spanning 25 to 75 across, one at the top and one at
                    // the bottom, draw the I-shaped bar.
                    System.Windows.Forms.DataVisualization.Charting.VerticalLineAnnotation line = new System.Windows.Forms.DataVisualization.Charting.VerticalLineAnnotation();
                    line.LineDashStyle = System.Windows.Forms.DataVisualization.Charting.ChartDashStyle.Solid;
                    line.LineWidth = 1;
                    line.LineColor = item.TargetColor;
                    line.X = 50;
                    line.Y = 0;
                    line.Height = 100;
                    group.Annotations.Add(line);

                    System.Windows.Forms.DataVisualization.Charting.HorizontalLineAnnotation line1 = new System.Windows.Forms.DataVisualization.Charting.HorizontalLineAnnotation();
                    line1.LineDashStyle = System.Windows.Forms.DataVisualization.Charting.ChartDashStyle.Solid;
                    line1.LineWidth = 1;
                    line1.LineColor = item.TargetColor;
                    line1.Width = 50;
                    line1.X = 25;
                    line1.Y = 0;
                    group.Annotations.Add(line1);

                    System.Windows.Forms.DataVisualization.Charting.HorizontalLineAnnotation line2 = new System.Windows.Forms.DataVisualization.Charting.HorizontalLineAnnotation();
                    line2.LineDashStyle = System.Windows.Forms.DataVisualization.Charting.ChartDashStyle.Solid;
                    line2.LineWidth = 1;
                    line2.LineColor = item.TargetColor;
                    line2.Width = 50;
                    line2.X = 25;
                    line2.Y = 100;
                    group.Annotations.Add(line2);
                }
            }
            catch (Exception) { }
        }

        // Adds range markers to a range chart
        private void AddRangeMarkers()
        {
            // Old markers are removed first, so they disappear once the chart is no longer a flat
            // Range chart with RangeMarkers set.
            ClearRangeMarkers();

            if ( _Chart.Type != ecv_ChartType.Range || !_Chart.RangeMarkers || _Chart.Chart3D)
                return;
            
            try
            {
                string annotImgName;
                System.Windows.Forms.DataVisualization.Charting.PolygonAnnotation line;
                // Each point gets two small triangles, six by three percent of the chart, in
                // _rangeMarkerColor. range1 is anchored at the lower of the point's two Y values
                // with BottomCenter alignment, and range2 is anchored at the point with TopCenter
                // alignment. Names are range1: or range2: followed by series and point, which
                // ClearRangeMarkers matches by prefix.
                for (int iSeries = 0; iSeries < _ChartCtrl.Series.Count; iSeries++)
                {
                    for (int iPoint = 0; iPoint < _ChartCtrl.Series[iSeries].Points.Count; iPoint++)
                    {
                        annotImgName = "range1:" + iSeries + ":" + iPoint;
                        line = new System.Windows.Forms.DataVisualization.Charting.PolygonAnnotation();
                        line.Name = annotImgName;
                        line.AnchorDataPoint = this._ChartCtrl.Series[iSeries].Points[iPoint];
                        // A point with fewer than two Y values throws here, and the catch below
                        // ends the loop, keeping the markers added so far.
                        line.AnchorY = Math.Min(this._ChartCtrl.Series[iSeries].Points[iPoint].YValues[0], this._ChartCtrl.Series[iSeries].Points[iPoint].YValues[1]);
                        line.BackColor = this._rangeMarkerColor;
                        line.LineColor = this._rangeMarkerColor;
                        line.LineDashStyle = System.Windows.Forms.DataVisualization.Charting.ChartDashStyle.Solid;
                        line.Width = 6;
                        line.Height = 3;
                        line.IsSizeAlwaysRelative = true;
                        // Polygon coordinates run from 0 to 100 within the annotation box. The
                        // first triangle has its apex at y 100 and the second at y 0. The array is
                        // refilled only after the first AddPolygon has added its points to that
                        // annotation's path.
                        System.Drawing.PointF[] points = new System.Drawing.PointF[3];
                        points[0].X = 0;
                        points[0].Y = 0;
                        points[1].X = 100;
                        points[1].Y = 0;
                        points[2].X = 50;
                        points[2].Y = 100;
                        line.GraphicsPath.AddPolygon(points);
                        line.SmartLabelStyle.Enabled = true;
                        line.SmartLabelStyle.IsOverlappedHidden = false;
                        line.SmartLabelStyle.MaxMovingDistance = 0;
                        line.AnchorAlignment = System.Drawing.ContentAlignment.BottomCenter;
                        _ChartCtrl.Annotations.Add(line);

                        line = new System.Windows.Forms.DataVisualization.Charting.PolygonAnnotation();
                        line.Name = "range2:" + iSeries + ":" + iPoint;
                        line.AnchorDataPoint = this._ChartCtrl.Series[iSeries].Points[iPoint];
                        line.BackColor = this._rangeMarkerColor;
                        line.LineColor = this._rangeMarkerColor;
                        line.LineDashStyle = System.Windows.Forms.DataVisualization.Charting.ChartDashStyle.Solid;
                        line.Width = 6;
                        line.Height = 3;
                        line.IsSizeAlwaysRelative = true;
                        points[0].X = 0;
                        points[0].Y = 100;
                        points[1].X = 100;
                        points[1].Y = 100;
                        points[2].X = 50;
                        points[2].Y = 0;
                        line.GraphicsPath.AddPolygon(points);
                        line.AnchorAlignment = System.Drawing.ContentAlignment.TopCenter;
                        _ChartCtrl.Annotations.Add(line);
                    }
                }
            }
            catch (Exception) { }
        }


        // recalculates the max and min for all items in the chart and resizes the chart and y axis accordingly.
        public void CalculateYAxis(ICVScenario scenario)
        {
            // Both shorter forms pass null for the element. This form uses the given scenario only
            // for strip bounds, and the no-argument form falls back to the first element of
            // _Scenarios.
            CalculateYAxis(scenario, null);
        }
        public void CalculateYAxis()
        {
            CalculateYAxis(null, null);
        }
        // recalculates the max and min for all items in the chart and resizes the chart and y axis accordingly.
        public void CalculateYAxis(ICVScenario scenario, ICVElement element)
        {
            // Finds the lowest and highest values the chart must show and hands them to
            // ScaleYAxis. It checks every scenario in _Scenarios against every item value, item
            // target and chart line, then checks the strips for one scenario: the one passed in,
            // or the first of _Scenarios. With no configured bounds, item values 20 and 50, an
            // ItemLine target of 60 and a chart line at 10 give a min of 10 and a max of 60.
            try
            {
                if (_Chart != null)
                {
                    // need to recalculate
                    double tempTargetValue = 0;
                    double tempValue = 0;
                    // The scan starts from the configured YMax and YMin, so the extremes found
                    // never fall inside a configured bound: with YMax 100 and data up to 80, max
                    // stays 100. An unset NaN bound starts at the opposite extreme, so the first
                    // value replaces it.
                    double tempMax = _Chart.YMax;
                    double tempMin = _Chart.YMin;

                    // initialize values
                    if (Double.IsNaN(tempMax)) tempMax = Double.MinValue;
                    if (Double.IsNaN(tempMin)) tempMin = Double.MaxValue;
                    if (_Scenarios == null)
                    {
                        // Before the first render _Scenarios is null. It is filled here with a
                        // synchronized copy of all analysis scenarios and kept, so later scans
                        // reuse it until GetBitmap sets a collection of its own.
                        _Scenarios = ArrayList.Synchronized(new ArrayList(_Analysis.Scenarios));
                    }
                    foreach (ICVScenario Scenario in _Scenarios)
                    {
                        foreach (ICVChartItem item in _Chart.Items)
                        {
                            if (item.Element != null)
                            {
                                // Element values that are NaN or infinite count as 0.
                                tempValue = item.Element.GetValue(Scenario).AsNumber();
                                if (Double.IsInfinity(tempValue) || Double.IsNaN(tempValue)) tempValue = 0;
                                if (tempMax < tempValue)
                                    tempMax = tempValue;
                                if (tempMin > tempValue)
                                    tempMin = tempValue;
                            }
                            if (item.HasTarget)
                            {
                                tempTargetValue = item.GetTargetScenarioValue(Scenario);
                                // ItemLine targets count at their own value. Other target types
                                // widen the range by the target's magnitude on either side of the
                                // last item value read, the same way the error bars are drawn,
                                // unless that magnitude is 145000000 or more. A value of 50 with a
                                // target of 5 makes sure 45 to 55 fits.
                                if (item.TargetType == ecv_ChartItemTarget.ItemLine)
                                {
                                    if (tempMax < tempTargetValue)
                                        tempMax = tempTargetValue;
                                    if (tempMin > tempTargetValue)
                                        tempMin = tempTargetValue;
                                }
                                else
                                {
                                    tempTargetValue = Math.Abs(tempTargetValue);
                                    if (tempTargetValue < 145000000)        // root 2^64 POS X64
                                    {
                                        tempMax = Math.Max(tempMax, tempValue + tempTargetValue);
                                        tempMin = Math.Min(tempMin, tempValue - tempTargetValue);
                                    }
                                }
                            }

                            // Chart lines use their element's value for the scenario when they
                            // have an element, and their fixed Value otherwise. They are checked
                            // again for every item, which yields the same extremes each time.
                            foreach (ICVChartLine cvLine in _Chart.Lines)
                            {
                                // get value
                                if (cvLine.Element != null)
                                {
                                    tempTargetValue = cvLine.Element.GetValue(Scenario).AsNumber();
                                }
                                else
                                {
                                    tempTargetValue = cvLine.Value;
                                }
                                if (Double.IsInfinity(tempTargetValue) || Double.IsNaN(tempTargetValue)) tempTargetValue = 0;
                                if (tempMax < tempTargetValue)
                                    tempMax = tempTargetValue;
                                if (tempMin > tempTargetValue)
                                    tempMin = tempTargetValue;
                            }
                        }
                    }

                    // strips
                    if (scenario == null)
                    {
                        foreach (var scen in _Scenarios)
                        {
                            scenario = scen as ICVScenario;
                            break;
                        }
                    }

                    // Strip bounds widen the range as well, for the one chosen scenario only.
                    if (scenario != null)
                    {
                        foreach (ICVChartStrip item in _Chart.Strips)
                        {
                            foreach (ICVChartPositionValue val in item.Values)
                            {
                                tempTargetValue = val.GetScenarioValue(scenario);
                                if (tempMax < tempTargetValue)
                                    tempMax = tempTargetValue;
                                if (tempMin > tempTargetValue)
                                    tempMin = tempTargetValue;
                            }
                        }
                    }
                    
                    // scale the axis and chart
                    ScaleYAxis(tempMin, tempMax);
                }
            }
            catch (Exception e)
            {
                // Failures are reported through CVError with a resource string, and the axis keeps
                // its previous scale.
                CVError.ShowError(_Analysis.Application.FormsManager.AppWindow, CVResourceLoader.LoadString("err_CVChartCapturer_CalculateYAxis"), e);
            }
        }
        
        // gets the default step
        private double GetDefaultStep(double theValue, int Divisions)
        {
            // Rounds a span to one significant digit and divides it into steps. The loop finds the
            // power of ten above the value, then (fraction + 0.01) × 10 is rounded by
            // Convert.ToInt32 and scaled back. For 370 the powers go 10, 100, 1000, giving 0.37;
            // 3.8 rounds to 4, which gives 400, and with 10 divisions a step of 40. For 0.5 the
            // loop is skipped and the step is 0.05. When rounding gives 0, as for 0, the raw value
            // is divided instead.
            try
            {
                double theMax = 0;
                double tempValue;
                double ax1 = 0;
                int cnt = 0;

                tempValue = theValue;
                cnt = 0;
                theMax = 1;

                while (tempValue >= 1)
                {
                    cnt += 1;
                    theMax = System.Math.Pow(10, cnt);
                    tempValue = theValue / theMax;
                }
                ax1 = Convert.ToDouble(Convert.ToInt32((tempValue + 0.01) * 10));
                if (ax1 == 0)
                    ax1 = theValue;
                else
                    ax1 = ax1 * theMax/ 10;
                return (ax1 / Divisions);
            }
            catch (Exception e)
            {
                CVError.ShowError(_Analysis.Application.FormsManager.AppWindow, CVResourceLoader.CreateString("err_GetDefaultStep", new string[] { Convert.ToString(theValue) }), e);
            }
            return 0;
        }

        // sets the max and min of the chart
        private void ScaleYAxis(double min, double max)
        {
            // Sets the Y range from the data extremes. With AutoYSize off, it pads the configured
            // range by 15% of the data span above positive data or below negative data, then picks
            // a step. With AutoYSize on, it clears the configured bounds on the chart definition,
            // lets the control compute a scale, and pads only where the data touches or crosses
            // that scale.
            bool areaChanged = false;

            // all values are considered before setting chart.  This lets us control how the spaces work correctly.
            double chartCtrlValue;
            double stepWidth;

            if (!_Chart.AutoYSize)
            {
                // The branch is chosen from the axis bounds as they currently stand, not from YMax
                // and YMin. If either bound is NaN the comparison is false and the swapped branch
                // below runs.
                if (_ChartArea.AxisY.Maximum >= _ChartArea.AxisY.Minimum)
                {

                    stepWidth = max - min;

                    // 15 percent space on max (only if above 0)
                    chartCtrlValue = max + (.15 * stepWidth); // lets us compare the values set to our chart and not those set by the user

                    // Positive data gets 15% of the span added above its maximum: min -20 and max
                    // 80 give a span of 100 and a top of 95. That top is set when it differs from
                    // YMax. A data maximum of zero restores YMax, and a negative maximum leaves
                    // the top unchanged.
                    if (max > 0)
                    {
                        // if new values are different then the cur chart then mark that chart has changed
                        if (chartCtrlValue != _Chart.YMax)
                        {
                            areaChanged = true;
                            SetMax(chartCtrlValue);
                        }
                    }
                    else if (max == 0)
                    {

                        SetMax(_Chart.YMax);
                    }

                    // 15 percent space on min (only if below 0)
                    chartCtrlValue = min - (.15 * stepWidth);

                    // Negative data extends the bottom by 15% of the span only when that goes
                    // below YMin, so the same example gives -35 unless YMin is lower still. A NaN
                    // YMin fails the comparison and is written back. A zero minimum restores YMin,
                    // and a positive minimum leaves the bottom unchanged.
                    if (min < 0)
                    {
                        // if new values are different then the cur chart then mark that chart has changed
                        // and if we need space make sure there's room to draw it - otherwise revert to config settings
                        if (chartCtrlValue < _Chart.YMin) // negative so less than - only do extra whitespace if it's not too much
                        {
                            areaChanged = true;
                            SetMin(chartCtrlValue);
                        }
                        else
                        {
                            SetMin(_Chart.YMin);
                        }
                    }

                    else if (min == 0)
                    {
                        SetMin(_Chart.YMin);
                    }
                }
                else   // YMax < YMin (user set) - should do similar to the above test
                {
                    // When the axis maximum is below its minimum the roles swap. The padded top is
                    // written as the axis minimum and compared with YMin, and the padded bottom is
                    // written as the axis maximum and compared with YMax.
                    double stepWidthR;
                    stepWidthR = max - min;

                    // 15 percent space on max (only if above 0)
                    chartCtrlValue = max + (.15 * stepWidthR); // lets us compare the values set to our chart and not those set by the user

                    if (max > 0)
                    {
                        // if new values are different then the cur chart then mark that chart has changed
                        if (chartCtrlValue > _Chart.YMin)
                        {
                            areaChanged = true;
                            SetMin(chartCtrlValue);
                        }
                        else
                        {
                            SetMin(_Chart.YMin);
                        }
                    }
                    else if (max == 0)
                    {
                        SetMin(_Chart.YMin);
                    }

                    // 15 percent space on min (only if below 0)
                    chartCtrlValue = min - (.15 * stepWidthR);

                    if (min < 0)
                    {
                        // if new values are different then the cur chart then mark that chart has changed
                        // and if we need space make sure there's room to draw it - otherwise revert to config settings
                        if (chartCtrlValue < _Chart.YMax) // negative so less than - only do extra whitespace if it's not too much
                        {
                            areaChanged = true;
                            SetMax(chartCtrlValue);
                        }
                        else
                        {
                            SetMax(_Chart.YMax);
                        }
                    }
                    else
                    {
                        SetMax(_Chart.YMax);
                    }
                }
                // set step since min/max is set
                if (areaChanged)
                {
                    // The configured step is kept if it exceeds the span divided by 11.5 when the
                    // range changed, or the span divided by 10 otherwise.
                    SetStep(_Chart.YStep, 11.5);

                }
                else
                {
                    SetStep(_Chart.YStep, 10);
                }
            }
            else   // auto-values let the graphing sizeing occur itself.
            {
                // Auto sizing writes NaN into the chart definition's YMax, YMin and YStep, which
                // clears the configured values on the ICVChart itself, and then asks the area to
                // compute its own scale.
                _Chart.YMax = Double.NaN;
                _Chart.YMin = Double.NaN;
                _Chart.YStep = Double.NaN;
                _ChartArea.RecalculateAxesScale();


                // this part below is a simple extension to asure we can see our point of data - only in for the case where our min/max is set

                bool scaleSizeChanged = false; // prevents us from adjusting number as we don't need to.

                // The pad is the larger of 20% of the major tick interval and 2% of the data span.
                // Ticks of 20 with data from 0 to 100 give max(4, 2) = 4, so a computed top of 100
                // becomes 104.
                double pad = Math.Max(_ChartArea.AxisY.MajorTickMark.Interval * .20, (max - min) * 0.02);

                // The top moves only when the data reaches or passes it. The bottom moves when the
                // data is below it, or sits exactly on a non-zero bottom, so a zero baseline is
                // kept.
                if (_ChartArea.AxisY.Maximum <= max)
                {
                    // lets us compare the values set to our chart and not those set by the user
                    _ChartArea.AxisY.Maximum = max + pad;
                    scaleSizeChanged = true;
                }

                if (_ChartArea.AxisY.Minimum > min || (_ChartArea.AxisY.Minimum == min && min != 0))
                {
                    // lets us compare the values set to our chart and not those set by the user
                    _ChartArea.AxisY.Minimum = min - pad;
                    scaleSizeChanged = true;
                }
                // sizing
                if (scaleSizeChanged)
                {
                    // After padding, bounds beyond ±999 switch the Y labels to whole numbers.
                    // Otherwise the chart's Decimals set the format, so Decimals 2 gives N2.
                    if ((System.Math.Abs(_ChartArea.AxisY.Maximum) > 999) || (System.Math.Abs(_ChartArea.AxisY.Minimum) > 999))
                    {
                        _ChartArea.AxisY.LabelStyle.Format = "N0";
                    }
                    else
                    {
                        _ChartArea.AxisY.LabelStyle.Format = "N" + _Chart.Decimals.ToString();
                    }
                }
            }
        }
        
        // sets the chart max from the double
        private void SetMax(double max)
        {
            // Writes the bound as given, NaN included, while layout is suspended.
            _ChartCtrl.SuspendLayout();
            _ChartArea.AxisY.Maximum = max;
            _ChartCtrl.ResumeLayout();
        }
        
        // sets the chart min from the double
        private void SetMin(double min)
        {
            _ChartCtrl.SuspendLayout();
            _ChartArea.AxisY.Minimum = min;
            _ChartCtrl.ResumeLayout();
        }

        // sets the step, min, max of the chart when the chart size changes
        private void SetStep(double ystep, double maxdivisions)
        {
            // Keeps the configured step when it exceeds the current span divided by maxdivisions,
            // and otherwise uses GetDefaultStep over 10 divisions. With a span of 130 and 11.5
            // divisions the threshold is about 11.3, so a step of 20 is kept and a step of 5
            // becomes 10. A NaN step fails the comparison and gets the default.
            double TempY;
            TempY = System.Math.Abs(_ChartArea.AxisY.Maximum - _ChartArea.AxisY.Minimum);

            _ChartCtrl.SuspendLayout();
            if (ystep > (TempY / maxdivisions))
            {
                _ChartArea.AxisY.Interval = ystep;
            }
            else
            {
                _ChartArea.AxisY.Interval = GetDefaultStep(TempY, 10);
            }
            _ChartCtrl.ResumeLayout();
        }

        /// <summary>
        /// The chart definition being rendered. Its settings are read on every render, and auto Y
        /// sizing writes NaN back into its YMax, YMin and YStep.
        /// </summary>
        private ICVChart _Chart;
        /// <summary>
        /// The off-screen control that every render draws into; it is null after Dispose.
        /// </summary>
        private System.Windows.Forms.DataVisualization.Charting.Chart _ChartCtrl;
        System.Windows.Forms.DataVisualization.Charting.AnnotationCollection _TargetLines;
        /// <summary>
        /// The primary chart area. It is created in CreateChart, used for axes, strips and
        /// threshold lines, and reassigned by ShowValues when areas are rebuilt.
        /// </summary>
        private System.Windows.Forms.DataVisualization.Charting.ChartArea _ChartArea;
        /// <summary>
        /// The scenarios of the current render, set by GetBitmap. Until then, CalculateYAxis fills
        /// it with every scenario of the analysis.
        /// </summary>
        private ICollection _Scenarios;
        private ICVAnalysis _Analysis;
        /// <summary>
        /// The mode of the current render, read by steps that are not passed the mode as an
        /// argument.
        /// </summary>
        private ecv_ChartMode _Mode;
        private bool _bLockReleased;
        private bool _bHasTargets;
        /// <summary>
        /// True when each series stands for a scenario and its points for items, and false when
        /// each series is an item. ShowTargetLines and FindTargets read it to map series and point
        /// indices back to items.
        /// </summary>
        private bool _bSeriesIsScenario;
        /// <summary>
        /// The fill alpha for the current render: _3DTransp for 3D charts and 255 otherwise.
        /// </summary>
        private int _transp;
        private int _3DTransp = 200;
        /// <summary>
        /// The alpha given to strip colours.
        /// </summary>
        private int _stripTransp = 150;
        /// <summary>
        /// Used for both the fill and the outline of every range-marker triangle.
        /// </summary>
        private System.Drawing.Color _rangeMarkerColor = System.Drawing.Color.FromArgb(0xAF, System.Drawing.Color.Black);
        /// <summary>
        /// The name and tag of the main title, which SizeText uses to find it.
        /// </summary>
        private string _titleTag = "chartTitle";
        /// <summary>
        /// The name and tag of the subtitle, which CreateChart and SizeText use to find it.
        /// </summary>
        private string _subtitleTag = "chartSubtitle";
        /// <summary>
        /// The tag on per-area pie titles. LabelChartAreas removes, and SizeText restyles, titles
        /// whose tag is this same string instance.
        /// </summary>
        private string _chartTag = "chartArea";
	}
}
