/*
 * Decorates the chart with alert icons and colors, alert threshold lines, item target lines with ±
 * error bars, triangle markers on range charts, and ghost points showing previous values.
 * ShowAlerts walks a scenario's inactive and then active alerts and matches them to chart items by
 * element. It keeps per-item color and icon state in ChartItemInfo through
 * GetItemInfo/SetItemInfo, and keeps the icons it creates in _AlertX. Annotations are named from
 * their series and point indexes, so later calls can find them by name and reuse or replace them.
 * ShowPrevValues marks the ghost points it inserts with the custom property PreVal=1, and
 * ClearPreviousValues removes points carrying that mark.
 */
using System;
using System.Collections;
using System.Windows.Forms;
using System.Diagnostics;
using System.Drawing;
using System.Collections.Generic;

using RenmeLix.BasicUI;
using RenmeLix.Analysis;
using System.Windows.Forms.DataVisualization.Charting;
using RenmeLix.Utility;
using System.Collections.ObjectModel;

namespace RenmeLix.AnalysisUI {
    ///<summary>
    /// CVChartControl.cs
    /// This class hosts the Microsoft chart control and encapsulates the behaviors of setting
    /// chart properties, titles, loading the data, changing the series types, etc.
    /// </summary>
    public partial class CVChartControl : System.Windows.Forms.UserControl {

        /// <summary>
        /// Restores base colors and drops icons for inactive alerts, then applies icons and colors
        /// for active alerts of the given scenario. It returns early when there is no item info,
        /// when the chart is an attribute chart, or, in single-scenario modes, when the scenario is
        /// not the current one. Each item is wrapped in its own try, so an exception on one item
        /// does not stop the rest.
        /// </summary>
        private void ShowAlerts(ICVScenario scenario) {
            ArrayList ia = null;
            ChartItemInfo itemInfo = null;
            int iScenario = 0;
            int iReal = 0;

            if (_itemsInfo == null || _itemsInfo.Count == 0) {
                return;
            }
            if (_Chart.IsAttributeChart) {
                return;
            }
            // In single-scenario modes the item-info row is always 0. Otherwise the row is the
            // scenario's position in _Scenarios, which is -1 when the scenario is not in the list.
            if (_ChartMode == ecv_ChartMode.ActiveScenario || _ChartMode == ecv_ChartMode.Scenario) {
                if (scenario != this._Scenario) {
                    return;
                }
                iScenario = 0;
            } else {
                iScenario = _Scenarios.IndexOf(scenario);
            }
            // Only scenarios with DisplayData count here, and a row past that count falls back to
            // 0. Example: with four scenarios of which two are displayed, a scenario at index 3
            // gives displayed = 2, so iScenario becomes 0.
            if (_ChartMode == ecv_ChartMode.AllBySelectedScenario) {
                int displayed = 0;
                foreach (ICVScenario sc in _Scenarios) {
                    if (sc.DisplayData) {
                        displayed++;
                    }
                }
                if (iScenario >= displayed) {
                    iScenario = 0;
                }
            }
            // The item list is copied into an ArrayList so that the running iReal matches each
            // item's position and IndexOf can be used below.
            ia = new ArrayList(_Chart.Items);
            // Only single-scenario modes clear every alert icon before rebuilding. In the other
            // modes, icons placed for other scenarios stay in _AlertX.
            if (_ChartMode == ecv_ChartMode.ActiveScenario || _ChartMode == ecv_ChartMode.Scenario) { // single scenario
                if (_AlertX != null) {
                    _AlertX.Clear();
                }

            }
            // A missing entry, or one of another type, yields null through the as-cast, and then
            // nothing on the chart changes.
            AlertStatusCollection alertStatus = _Alerts[scenario] as AlertStatusCollection;
            if (alertStatus != null) {
                // Inactive alerts are handled before active ones. An item touched by both
                // therefore ends with the active alert's icon and color.
                foreach (AlertStatus ash in alertStatus.InactiveAlerts) {
                    ICVAlert alert = ash.SourceAlert;
                    iReal = 0;
                    foreach (ICVChartItem item in ia) {
                        try {
                            if (alert.LinkElement == item.Element) {
                                // Item info that does not exist yet is created from the item's
                                // base color and stored, so the active pass and later calls get
                                // the same object.
                                itemInfo = GetItemInfo(iScenario, iReal);
                                if (itemInfo == null) {
                                    itemInfo = new ChartItemInfo(item.Color);
                                    SetItemInfo(iScenario, iReal, itemInfo);
                                }
                                if (itemInfo != null) {
                                    // The icon is taken out of the tracked collection and its
                                    // reference is cleared, and then the item is painted back to
                                    // its stored base color.
                                    if (itemInfo.AlertAnnot != null) {
                                        if (_AlertX.Contains(itemInfo.AlertAnnot)) {
                                            _AlertX.Remove(itemInfo.AlertAnnot);
                                        }
                                        itemInfo.AlertAnnot = null;
                                    }
                                    this.SetItemColor(iScenario, iReal, itemInfo.ItemColor);
                                    itemInfo.CurrentColor = itemInfo.ItemColor;
                                }
                            }
                        } catch (System.Exception) { }
                        iReal++;
                    }

                }
                foreach (AlertStatus ash in alertStatus.ActiveAlerts) {
                    ICVAlert alert = ash.SourceAlert;
                    iReal = 0;
                    foreach (ICVChartItem item in ia) {
                        try {
                            if (item.Element == alert.LinkElement) {
                                itemInfo = GetItemInfo(iScenario, iReal);
                                if (itemInfo == null) {
                                    itemInfo = new ChartItemInfo(item.Color);
                                    SetItemInfo(iScenario, iReal, itemInfo);
                                }
                                // Any earlier icon for this item is removed from _AlertX before a
                                // new one is made, so each item keeps at most one tracked icon.
                                // ShowAlert returns null for unsupported chart types, which leaves
                                // AlertAnnot null.
                                if (alert.IconOn) {
                                    if (itemInfo.AlertAnnot != null && _AlertX.Contains(itemInfo.AlertAnnot)) {
                                        _AlertX.Remove(itemInfo.AlertAnnot);
                                    }
                                    // ia.IndexOf(item) returns the first position of the item,
                                    // which equals iReal unless the same item appears earlier in
                                    // the list.
                                    itemInfo.AlertAnnot = ShowAlert(alert, ia.IndexOf(item), scenario);
                                }
                                // The alert color is stored as the current color before painting.
                                // The inactive pass later resets it to ItemColor.
                                if (alert.ColorOn) {
                                    itemInfo.CurrentColor = alert.Color;
                                    this.SetItemColor(iScenario, iReal, itemInfo.CurrentColor);
                                }
                            }
                        } catch (System.Exception) { }
                        iReal++;
                    }

                }
            }
        }

        /// <summary>
        /// Places an alert icon on the data point for the item. This happens only for bar, line,
        /// histogram and pie charts; for other types it returns null. Which index is the series
        /// depends on the mode: by Scenario and by Selected Scenario each item is a series and each
        /// scenario is a point, so the indexes are swapped.
        /// </summary>
        private Annotation ShowAlert(ICVAlert alert, int iItem, ICVScenario scenario) {

            System.Windows.Forms.DataVisualization.Charting.DataPoint dp = null;
            System.Windows.Forms.DataVisualization.Charting.Annotation aa = null;
            // For modes that match none of the branches below, iSeries stays 0 and iPoint stays
            // iItem.
            int iScenario = _Scenarios.IndexOf(scenario);
            int iSeries = 0;
            int iPoint = iItem;
            if (_Chart.Type == ecv_ChartType.Bar || _Chart.Type == ecv_ChartType.Line || _Chart.Type == ecv_ChartType.Column || _Chart.Type == ecv_ChartType.Pie) {
                if (_ChartMode == ecv_ChartMode.ActiveScenario || _ChartMode == ecv_ChartMode.Scenario) { // single scenario
                    iSeries = 0;
                } else if (_ChartMode == ecv_ChartMode.AllByItem) { // multiple scenarios
                    iSeries = iScenario;
                } else if (_ChartMode == ecv_ChartMode.AllByScenario || _ChartMode == ecv_ChartMode.AllBySelectedScenario) { // Changes
                    iSeries = iItem;
                    iPoint = iScenario;
                }
                dp = this.GetDataPoint(iSeries, iPoint);
                aa = this.CreateAlertAnnot(dp);
                // The annotation's Tag holds the alert and its scenario as a two-element object
                // array.
                aa.Tag = new object[] { alert, scenario };
                _AlertX.Add(aa);
            }
            return aa;
        }

        /// <summary>
        /// Builds or reuses an 8 by 8 alert image annotation anchored to the data point. The name
        /// is built from the point's X value and first Y value, so two points with equal X and Y
        /// share one annotation instead of getting a second one.
        /// </summary>
        private Annotation CreateAlertAnnot(DataPoint dataPoint) {
            string id = "alert_image";
            ImageAnnotation ia = new ImageAnnotation();
            string name = "Alert:" + dataPoint.XValue + "," + dataPoint.YValues[0];
            Annotation aa = this._fxChart.Annotations.FindByName(name);
            if (aa == null) {
                this._fxChart.Annotations.Add(ia);
                ia.Name = name;
            } else {
                ia = (ImageAnnotation)aa;
            }
            // The bitmap is loaded from resources and registered under the shared id only the
            // first time. Every later annotation refers to the same named image.
            if (this._fxChart.Images.FindByName(id) == null) {
                this._fxChart.Images.Add(new NamedImage(id, CVResourceLoader.LoadBitmap("alert.png")));
                ia.Image = id;
            } else {
                ia.Image = id;
            }
            ia.Width = 8;
            ia.Height = 8;

            ia.AnchorDataPoint = dataPoint;
            ia.AllowMoving = true;
            ia.AllowSelecting = true;
            ia.AllowTextEditing = false;
            // Smart labels let the chart shift the icon up, down or to the center so that it does
            // not cover data-point markers.
            ia.SmartLabelStyle.Enabled = true;
            ia.SmartLabelStyle.IsMarkerOverlappingAllowed = false;
            ia.SmartLabelStyle.IsOverlappedHidden = false;
            ia.SmartLabelStyle.MovingDirection = (LabelAlignmentStyles.Top | LabelAlignmentStyles.Bottom | LabelAlignmentStyles.Center);
            ia.BackColor = Color.FromArgb(255, 255, 192);
            ia.BringToFront();
            return ia;
        }

        /// <summary>
        /// Draws red horizontal threshold lines for an alert's range. A discrete number range gets
        /// one line per choice, and a continuous range gets at most one line, at the maximum if
        /// possible and otherwise at the minimum. Other range types draw no line, but ShowChart
        /// still runs.
        /// </summary>
        private void AddAlertLine(ICVAlert alert) {
            ICVRange range = null;
            ICVContinuousRange cr = null;
            range = alert.Range;
            if (range.Type == ecv_RangeType.ChoiceNumber) {
                foreach (int b in (((ICVDiscreteRange)range).Choices)) {
                    _Chart.NewLine(alert, alert.Name, Color.Red, (double)b);
                }
            } else if (range.Type == ecv_RangeType.Continuous) {
                cr = (ICVContinuousRange)range;
                // The maximum is used when it is active and either it is not exactly one increment
                // above the minimum or MaxInRange is set. Example: Min 10, Increment 5, Max 15 and
                // MaxInRange false fail this test, so if MinActive is set a line is drawn at 10.
                if (cr.MaxActive && (cr.Maximum != cr.Minimum + cr.Increment || cr.MaxInRange)) {
                    _Chart.NewLine(alert, alert.Name, Color.Red, cr.Maximum);
                } else if (cr.MinActive) {
                    _Chart.NewLine(alert, alert.Name, Color.Red, cr.Minimum);
                }
            }
            ShowChart();
        }

        /// <summary>
        /// Draws or updates a dashed horizontal target line at y, anchored to the point, and
        /// returns false if anything throws. The name contains series, point and y, so a lookup
        /// only finds a line drawn earlier with the same y value.
        /// </summary>
        private bool AddTargetDashLineAnnot(int iPoint, double y, int iSeries, double volume, ICVChartItem item, Collection<Annotation> annotx) {
            try {
                string name = "targetitem: " + iSeries + ":" + iPoint + " " + y;
                Annotation aa = this._fxChart.Annotations.FindByName(name);
                HorizontalLineAnnotation target = null;
                // FindByName returns null when there is no match, and Contains(null) is false, so
                // a missing line is created here.
                if (!_fxChart.Annotations.Contains(aa)) {
                    target = new HorizontalLineAnnotation();
                    target.LineColor = item.TargetColor;
                    target.Name = name;
                    target.LineDashStyle = ChartDashStyle.Dash;
                    target.LineWidth = 2;
                    target.Alignment = ContentAlignment.MiddleCenter;
                    target.AnchorAlignment = ContentAlignment.MiddleCenter;
                    target.AnchorDataPoint = this._fxChart.Series[iSeries].Points[iPoint];
                    target.AnchorY = y;
                    target.ToolTip = item.Label + "\nItem Target: " + y;
                    target.ClipToChartArea = this._fxChart.Name;
                    // With a single series or a single point the width is set in axis units, 0.3,
                    // because IsSizeAlwaysRelative is false. Otherwise the width is 4 in relative
                    // units.
                    if (_fxChart.Series.Count == 1 || _fxChart.Series[iSeries].Points.Count == 1) {
                        target.IsSizeAlwaysRelative = false;
                        target.Width = 0.3;
                    } else {
                        target.Width = 4;
                    }

                    target.SmartLabelStyle.Enabled = true;
                    target.SmartLabelStyle.IsOverlappedHidden = false;
                    target.SmartLabelStyle.IsMarkerOverlappingAllowed = false;
                    // A maximum moving distance of 0 keeps the smart-label logic from shifting the
                    // line off its point.
                    target.SmartLabelStyle.MaxMovingDistance = 0;
                    _fxChart.Annotations.Add(target);
                } else {
                    if (aa is HorizontalLineAnnotation) {
                        target = (HorizontalLineAnnotation)aa;
                        target.AnchorDataPoint = this._fxChart.Series[iSeries].Points[iPoint];
                        target.AnchorY = y;
                        target.Alignment = ContentAlignment.MiddleCenter;
                        target.AnchorAlignment = ContentAlignment.MiddleCenter;
                        target.ToolTip = item.Label + "\nItem Target: " + y;
                        // On update, only the width changes by mode. IsSizeAlwaysRelative keeps
                        // whatever value was set when the line was created.
                        if (_ChartMode == ecv_ChartMode.ActiveScenario || _ChartMode == ecv_ChartMode.Scenario) {
                            target.Width = 0.5;
                        } else {
                            target.Width = 0.3;
                        }
                    }
                }
                return true;
            } catch (System.Exception) {
                return false;
            }
        }

        /// <summary>
        /// Accepts only magnitudes strictly below 1.45e+08. Example: 2e8 or -2e8 returns false.
        /// </summary>
        private bool ValidateErrorBarValue(double value) {
            return System.Math.Abs(value) < 1.45e+08;
        }

        /// <summary>
        /// Draws a ± x error bar on the point as an annotation group named per series and point.
        /// When x is 0, any existing bar is removed and nothing is drawn. An existing group is
        /// emptied and refilled, and an annotation of another type with the same name is replaced.
        /// </summary>
        private void AddTargetErrorLineAnnot(int iPoint, int iSeries, double x, ICVChartItem item) {
            try {
                string name = "targeterror: " + iSeries + ":" + iPoint;
                Annotation aa = this._fxChart.Annotations.FindByName(name);
                AnnotationGroup erroranchorpt = null;
                if (x == 0) {
                    if (aa != null) {
                        _fxChart.Annotations.Remove(aa);
                    }
                    return;
                }
                if (!_fxChart.Annotations.Contains(aa)) {
                    erroranchorpt = new AnnotationGroup();
                    erroranchorpt.Name = name;
                    this._fxChart.Annotations.Add(erroranchorpt);
                } else {
                    if (aa is AnnotationGroup) {
                        erroranchorpt = (AnnotationGroup)aa;
                        erroranchorpt.Annotations.Clear();
                    } else {
                        _fxChart.Annotations.Remove(aa);
                        erroranchorpt = new AnnotationGroup();
                        erroranchorpt.Name = name;
                        this._fxChart.Annotations.Add(erroranchorpt);
                    }
                }

                // When x fails validation the group stays in the chart but has no children, so
                // nothing is drawn for this point.
                if (ValidateErrorBarValue(x)) {
                    erroranchorpt.IsSizeAlwaysRelative = false;
                    erroranchorpt.AnchorAlignment = ContentAlignment.MiddleCenter;
                    erroranchorpt.AnchorDataPoint = this._fxChart.Series[iSeries].Points[iPoint];
                    // The height is in axis units because relative sizing is off, so the bar spans
                    // from -x to +x around the anchor. Example: x = 3 gives a height of 6.
                    erroranchorpt.Height = x * 2;
                    erroranchorpt.Width = 0.4;
                    erroranchorpt.SmartLabelStyle.Enabled = true;
                    erroranchorpt.SmartLabelStyle.IsOverlappedHidden = false;
                    erroranchorpt.SmartLabelStyle.MaxMovingDistance = 0;
                    erroranchorpt.ToolTip = item.Label + "\n+/- " + x;
                    erroranchorpt.ClipToChartArea = this._fxChart.Name;
                    // The child lines are placed on a 0 to 100 scale across the group. The
                    // vertical line runs down the middle at X 50. The two caps are half the
                    // group's width, centered at X 25 with width 50, and sit at the top (Y 0) and
                    // the bottom (Y 100).
                    VerticalLineAnnotation line = new VerticalLineAnnotation();
                    line.LineDashStyle = ChartDashStyle.Solid;
                    line.LineWidth = 1;
                    line.LineColor = item.TargetColor;
                    line.X = 50;
                    line.Y = 0;
                    line.Height = 100;
                    erroranchorpt.Annotations.Add(line);
                    HorizontalLineAnnotation cap1 = new HorizontalLineAnnotation();
                    cap1.LineDashStyle = ChartDashStyle.Solid;
                    cap1.LineWidth = 1;
                    cap1.LineColor = item.TargetColor;
                    cap1.Width = 50;
                    cap1.X = 25;
                    cap1.Y = 0;
                    erroranchorpt.Annotations.Add(cap1);
                    HorizontalLineAnnotation cap2 = new HorizontalLineAnnotation();
                    cap2.LineDashStyle = ChartDashStyle.Solid;
                    cap2.LineWidth = 1;
                    cap2.LineColor = item.TargetColor;
                    cap2.Width = 50;
                    cap2.X = 25;
                    cap2.Y = 100;
                    erroranchorpt.Annotations.Add(cap2);
                }
            } catch (System.Exception) { 
                
            }

        }

        /// <summary>
        /// Rebuilds triangle markers for every point of a 2D range chart that has range markers
        /// enabled. Clearing happens first, so repeated calls do not stack markers, and other chart
        /// types end up with none. An exception stops the loop, and markers already added stay.
        /// </summary>
        private void AddRangeMarkers() {
            ClearRangeMarkers();
            if (_Chart.Type != ecv_ChartType.Range || !_Chart.RangeMarkers || _Chart.Chart3D) {
                return;
            }
            try {

                for (int iSeries = 0; iSeries < _fxChart.Series.Count; iSeries++) {
                    for (int iPoint = 0; iPoint < _fxChart.Series[iSeries].Points.Count; iPoint++) {
                        string name = "range1:" + iSeries + ":" + iPoint;
                        PolygonAnnotation range = new PolygonAnnotation();
                        range.Name = name;
                        range.AnchorDataPoint = _fxChart.Series[iSeries].Points[iPoint];
                        // The first triangle's base is along the top of its box and its tip points
                        // down. It is anchored at the lower of the point's two Y values, and its
                        // path points span 0 to 100 within the annotation's box.
                        range.AnchorY = Math.Min(_fxChart.Series[iSeries].Points[iPoint].YValues[0], _fxChart.Series[iSeries].Points[iPoint].YValues[1]);
                        range.BackColor = this._rangeMarkerColor;
                        range.LineColor = this._rangeMarkerColor;
                        range.LineDashStyle = ChartDashStyle.Solid;
                        range.Width = 6;
                        range.Height = 3;
                        range.IsSizeAlwaysRelative = true;
                        PointF[] tri = new PointF[3];
                        tri[0].X = 0;
                        tri[0].Y = 0;
                        tri[1].X = 100;
                        tri[1].Y = 0;
                        tri[2].X = 50;
                        tri[2].Y = 100;
                        range.GraphicsPath.AddPolygon(tri);
                        range.SmartLabelStyle.Enabled = true;
                        range.SmartLabelStyle.IsOverlappedHidden = false;
                        range.SmartLabelStyle.MaxMovingDistance = 0;
                        range.AnchorAlignment = ContentAlignment.BottomCenter;
                        _fxChart.Annotations.Add(range);

                        // The second triangle points up and sets no AnchorY. The same tri array is
                        // rewritten for its corners.
                        range = new PolygonAnnotation();
                        range.Name = "range2:" + iSeries + ":" + iPoint;
                        range.AnchorDataPoint = _fxChart.Series[iSeries].Points[iPoint];
                        range.BackColor = this._rangeMarkerColor;
                        range.LineColor = this._rangeMarkerColor;
                        range.LineDashStyle = ChartDashStyle.Solid;
                        range.Width = 6;
                        range.Height = 3;
                        range.IsSizeAlwaysRelative = true;
                        tri[0].X = 0;
                        tri[0].Y = 100;
                        tri[1].X = 100;
                        tri[1].Y = 100;
                        tri[2].X = 50;
                        tri[2].Y = 0;
                        range.GraphicsPath.AddPolygon(tri);

                        range.AnchorAlignment = ContentAlignment.TopCenter;
                        _fxChart.Annotations.Add(range);

                    }
                }
            } catch (System.Exception) { 
            
            
            }

        }

        ///<summary>
        ///ClearPreviousValues
        ///</summary>
        ///<returns>void</returns>
        public void ClearPreviousValues() {
            // The flag and the original point count are reset before the attribute-chart return,
            // so they are cleared even when no points are removed.
            this._bPrevValues = false;
            _originalPtCount = 0;
            int iSeries = 0;
            int iPoint = 0;

            if (_Chart.IsAttributeChart) {
                return;
            }
            for (iSeries = 0; iSeries < this._fxChart.Series.Count; iSeries++) {
                int iPtCount = this._fxChart.Series[iSeries].Points.Count;
                iPoint = 0;
                // Removing at iPoint shifts later points down, so the index only advances past
                // kept points. Example: with [A, P, P, B], where P is a ghost, index 1 is checked
                // twice and the result is [A, B].
                while (iPoint < iPtCount) {
                    if (this._fxChart.Series[iSeries].Points[iPoint]["PreVal"] == "1") {
                        this._fxChart.Series[iSeries].Points.RemoveAt(iPoint);
                        iPtCount--;
                    } else {
                        iPoint++;
                    }
                }
            }
            // Previous-value text annotations go too. The Y axis is recalculated because the
            // removed ghosts may have set its range.
            ClearPrevTextAnnotations();
            CalculateYAxis();
            this._fxChart.Refresh();
        }

        /// <summary>
        /// Inserts a ghost point at each previous value from _PrevValues[iSeries], which holds one
        /// ArrayList per series, and adds an invisible text annotation carrying a tooltip. Stacked,
        /// point, doughnut and range charts only clear existing ghosts. When _bSeriesIsScenario is
        /// set the item is chosen by point index, and otherwise by series index.
        /// </summary>
        private void ShowPrevValues() {
            int iSeries = 0;
            int iPoint = 0;
            int p = 0;
            double dCurrVal = 0.0;
            double dPrevVal = 0.0;
            String sPrevVal = null;
            String sDeltaVal = null;
            String sCurVal = null;
            ICVChartItem item = null;
            ArrayList itemsx = null;

            itemsx = new ArrayList(_Chart.Items);
            DataPoint[] datapoints;
            List<ChartDashStyle> barLines = new List<ChartDashStyle>();
            int iLines = 1;
            if (_Chart.Type == ecv_ChartType.Stacked || _Chart.Type == ecv_ChartType.Point || _Chart.Type == ecv_ChartType.Doughnut || _Chart.Type == ecv_ChartType.Range) {
                ClearPreviousValues();
                return;
            } else if (_Chart.Type == ecv_ChartType.Column) {
                barLines.Add(ChartDashStyle.Solid);
                foreach (ChartDashStyle dashStyle in Enum.GetValues(typeof(ChartDashStyle))) {
                    if (!dashStyle.Equals(ChartDashStyle.Solid) && !dashStyle.Equals(ChartDashStyle.NotSet)) {
                        barLines.Add(dashStyle);
                    }
                }
                iLines = barLines.Count;
            }
            try {
                for (iSeries = 0; iSeries < this._fxChart.Series.Count; iSeries++) {
                    if (!_bSeriesIsScenario) {
                        item = (ICVChartItem)itemsx[iSeries];
                    }
                    // Current values are read from this snapshot by their original indexes,
                    // because inserting ghosts shifts the live series.
                    datapoints = new DataPoint[this._fxChart.Series[iSeries].Points.Count];
                    this._fxChart.Series[iSeries].Points.CopyTo(datapoints, 0);
                    // If a previous-value list is longer than the snapshot, the inner try catches
                    // the error, shows it, and moves on.
                    for (iPoint = 0; iPoint < ((ArrayList)this._PrevValues[iSeries]).Count; iPoint++) {
                        if (_bSeriesIsScenario) {
                            item = (ICVChartItem)itemsx[iPoint];
                        }
                        try {
                            dCurrVal = (double)datapoints[iPoint].YValues[0];
                            dPrevVal = Convert.ToDouble(((ArrayList)this._PrevValues[iSeries])[iPoint]);
                            // A ghost is added when the values differ and either the previous
                            // value is non-zero or the chart is not a Bar chart, and always on
                            // Column charts. Example: a Bar chart with previous 0 and current 5 is
                            // skipped, a Line chart with the same values gets a ghost, and a
                            // Column chart with 5 and 5 gets one.
                            if ((dCurrVal != dPrevVal && (dPrevVal != 0.0 || _Chart.Type != ecv_ChartType.Bar)) || _Chart.Type == ecv_ChartType.Column) {
                                if (this._fxChart.Series[iSeries].ChartType == SeriesChartType.Column || this._fxChart.Series[iSeries].ChartType == SeriesChartType.Point || this._fxChart.Series[iSeries].ChartType == SeriesChartType.Line) {
                                    DataPoint dp = new DataPoint(datapoints[iPoint].XValue, dPrevVal);
                                    dp.IsValueShownAsLabel = false;
                                    if (_fxChart.Series[iSeries].ChartType == SeriesChartType.Column) {
                                        dp.BackHatchStyle = ChartHatchStyle.LightUpwardDiagonal;
                                        dp.BorderColor = Color.DimGray;
                                        dp.Color = Color.Transparent;
                                        dp.BackSecondaryColor = Color.DimGray;
                                    } else
                                        dp.Color = Color.DarkGray;
                                    dp.CustomProperties = "PreVal=1";
                                    dp.IsValueShownAsLabel = false;
                                    // Turning off X indexing makes points sit at their X values,
                                    // so the ghost shares its X with the current point.
                                    _fxChart.Series[iSeries].IsXValueIndexed = false;
                                    // On Column charts the ghost is inserted at iPoint with a
                                    // border one pixel thinner than the series and the series'
                                    // dash style. A ghost whose value equals the current one gets
                                    // marker size 0.
                                    if (_Chart.Type == ecv_ChartType.Column) {
                                        if (_fxChart.Series[iSeries].BorderWidth > 1) {
                                            dp.BorderWidth = _fxChart.Series[iSeries].BorderWidth - 1;
                                        }
                                        dp.BorderDashStyle = barLines[iSeries % iLines];
                                        _fxChart.Series[iSeries].Points.Insert(iPoint, dp);
                                        if (dPrevVal == dCurrVal) {
                                            dp.MarkerSize = 0;
                                        }
                                        if (iPoint == datapoints.Length - 1) {
                                            datapoints[0].BorderWidth = 0;
                                        }
                                    } else if (_Chart.Type == ecv_ChartType.Bar && Math.Abs(dPrevVal) < Math.Abs(dCurrVal)) {
                                        _fxChart.Series[iSeries].Points.Add(dp);
                                    } else {
                                        _fxChart.Series[iSeries].Points.Insert(iPoint, dp);
                                    }
                                    dp.AxisLabel = datapoints[iPoint].AxisLabel;

                                    try {
                                        // sDeltaVal is formatted from the current value and
                                        // sCurVal from the difference, and the tooltip below uses
                                        // them in that order. Any formatting exception sets all
                                        // three strings to "0".
                                        sDeltaVal = GUIHelper.MakeValueString(dCurrVal, item.Element);
                                        sPrevVal = GUIHelper.MakeValueString(dPrevVal, item.Element);
                                        sCurVal = GUIHelper.MakeValueString(dCurrVal - dPrevVal, item.Element);
                                    } catch (System.Exception) {
                                        sPrevVal = "0";
                                        sCurVal = "0";
                                        sDeltaVal = "0";
                                    }
                                    string sTip = "";
                                    // When the difference formats as "0", the text passed to
                                    // ResetChartTag is empty. The returned string becomes the
                                    // tooltip.
                                    if (sCurVal != "0") {
                                        sTip = ResetChartTag("PREVIOUS", this._fxChart.Series[iSeries].Points[iPoint].Tag, "Current: " + sDeltaVal + System.Environment.NewLine +
                                          "Prev Value: " + sPrevVal + System.Environment.NewLine +
                                          "Delta: " + sCurVal);
                                    } else {
                                        sTip = ResetChartTag("PREVIOUS", this._fxChart.Series[iSeries].Points[iPoint].Tag, "");
                                    }
                                    // The text is drawn in a transparent color, so the annotation
                                    // shows nothing and mainly carries the tooltip over the area
                                    // its three lines occupy.
                                    string label = "Larger\nText\n";
                                    string annoName = "Prev:" + iSeries + "-" + iPoint;
                                    Annotation sl = _fxChart.Annotations.FindByName(annoName);
                                    // An existing annotation for this series and point is
                                    // re-anchored to the new ghost and given the new tooltip. A
                                    // new one is created only when the values differ.
                                    if (_fxChart.Annotations.Contains(sl)) {
                                        sl.AnchorDataPoint = dp;
                                        sl.ToolTip = sTip;
                                    } else if (dPrevVal != dCurrVal) {
                                        TextAnnotation textAnno = new TextAnnotation();
                                        textAnno.ForeColor = Color.Transparent;
                                        textAnno.AnchorDataPoint = dp;
                                        textAnno.Text = label;
                                        textAnno.Name = annoName;
                                        textAnno.ToolTip = sTip;
                                        // A negative previous value aligns the annotation at
                                        // BottomCenter, and all other values at TopCenter. The Y
                                        // offset is -3 on Bar charts and -5 otherwise.
                                        if (dPrevVal < 0) {
                                            textAnno.AnchorAlignment = ContentAlignment.BottomCenter;
                                        } else {
                                            textAnno.AnchorAlignment = ContentAlignment.TopCenter;
                                        }
                                        if (_Chart.Type == ecv_ChartType.Bar) {
                                            textAnno.AnchorOffsetY = -3;
                                        } else {
                                            textAnno.AnchorOffsetY = -5;
                                        }
                                        textAnno.SmartLabelStyle.Enabled = false;
                                        this._fxChart.Annotations.Add(textAnno);
                                        textAnno.BringToFront();
                                    }
                                }
                            }
                        } catch (System.Exception ex) {
                            CVError.ShowError(this, ex.Message, ex.StackTrace);
                            continue;
                        }
                    }
                    // If the series showed value labels, they are switched off for the series and
                    // switched back on for each point except the ghosts, so only real values keep
                    // a label.
                    if (this._fxChart.Series[iSeries].IsValueShownAsLabel) {
                        this._fxChart.Series[iSeries].IsValueShownAsLabel = false;
                        foreach (DataPoint dp in this._fxChart.Series[iSeries].Points) {
                            if (dp.CustomProperties.Contains("PreVal")) {
                                dp.IsValueShownAsLabel = false;
                            } else
                                dp.IsValueShownAsLabel = true;
                        }

                    }
                }
            } catch (System.Exception) { }
        }
    }
}
