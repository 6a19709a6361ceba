/*
 * Maps the dialog's chart-type list to chart types and MS Chart series types, fits the preview's Y
 * axis, fills the line and target controls from the selected list row, and writes the edited chart
 * into the analysis. The value scans read through ElementValue, which turns a missing value or a
 * failure into NaN so that each scan can skip it. CalculateYAxis works on _TempChartArea from
 * _Items and _Lines at DisplayScenario and clears _bRescaleYAxis. ResetChartStep keeps a valid
 * typed step in _YStep, which ApplyChanges later saves. ApplyChanges validates first, then either
 * creates a chart or clears the existing one and rebuilds it from the same lists.
 */
using System;
using System.Collections;
using System.Drawing;
using System.Windows.Forms;
using System.Windows.Forms.DataVisualization.Charting;

using RenmeLix.Analysis;
using RenmeLix.BasicUI;
using RenmeLix.Utility;

using MessageBoxButtons = System.Windows.Forms.MessageBoxButtons;
using MessageBoxIcon = System.Windows.Forms.MessageBoxIcon;

namespace RenmeLix.AnalysisUI
{
    /// <summary>
    /// The chart-type list, Y axis scaling, line and target selection, and writing the edited
    /// chart back to the analysis.
    /// </summary>
    public partial class EditChart
    {
        #region Chart types
        /// <summary>
        /// The position of a chart type in the type list (the types offered, see
        /// CVChartUIHelper); 0 when the type is not offered.
        /// </summary>
        private int IndexOfChartType(ecv_ChartType type)
        {
            // The type is ANDed with No3DMask before the lookup, so bits outside that mask don't
            // affect which list entry matches.
            ecv_ChartType baseType = (ecv_ChartType)((int)type & (int)ecv_ChartType.No3DMask);
            int index = cboType.Items.IndexOf(baseType);
            // A type that is not in the list falls back to the first entry, the same index
            // ChartTypeOfIndex uses for a bad position.
            return index < 0 ? 0 : index;
        }

        /// <summary>
        /// The chart type at a position of the type list; the first type for no selection.
        /// </summary>
        private ecv_ChartType ChartTypeOfIndex(int index)
        {
            // An empty list gives the default type instead of throwing on the indexer below.
            if (cboType.Items.Count == 0) return CVChartDefaultSettings.DefaultChartType;
            // A position of -1 (no selection) or one past the end reads the first entry.
            if (index < 0 || index >= cboType.Items.Count) index = 0;
            return (ecv_ChartType)cboType.Items[index];
        }

        /// <summary>
        /// The MS Chart series type drawn for the chart type at a position of the type list.
        /// </summary>
        private SeriesChartType GalleryOfIndex(int index)
        {
            // Bar and Column share the column gallery; any type not listed here, including the
            // list default, is drawn as points.
            switch (ChartTypeOfIndex(index))
            {
                case ecv_ChartType.Bar:
                case ecv_ChartType.Column:
                    return SeriesChartType.Column;
                case ecv_ChartType.Stacked:
                    return SeriesChartType.StackedColumn;
                case ecv_ChartType.Pie:
                    return SeriesChartType.Pie;
                case ecv_ChartType.Doughnut:
                    return SeriesChartType.Doughnut;
                case ecv_ChartType.Line:
                    return SeriesChartType.Line;
                case ecv_ChartType.Range:
                    return SeriesChartType.RangeColumn;
            }
            return SeriesChartType.Point;
        }
        #endregion

        #region Y axis
        /// <summary>
        /// The highest value of an element in the analysis's scenarios.
        /// </summary>
        private double GetMaxElementValue(ICVElement element)
        {
            // Starts below every real value so the first non-NaN value always replaces it.
            double dMax = double.MinValue;
            foreach (ICVScenario scenario in Analysis.Scenarios)
            {
                double d = ElementValue(element, scenario);
                // NaN values are skipped, so values 3, NaN and 7 give 7.
                if (!double.IsNaN(d) && d > dMax) dMax = d;
            }
            // No scenarios, or only NaN values, leaves the start value, which is reported as 0.
            return dMax == double.MinValue ? 0 : dMax;
        }

        /// <summary>
        /// The lowest value of an element in the analysis's scenarios.
        /// </summary>
        private double GetMinElementValue(ICVElement element)
        {
            // Mirror of the maximum scan: it starts above every value and reports 0 when nothing
            // was found.
            double dMin = double.MaxValue;
            foreach (ICVScenario scenario in Analysis.Scenarios)
            {
                double d = ElementValue(element, scenario);
                if (!double.IsNaN(d) && d < dMin) dMin = d;
            }
            return dMin == double.MaxValue ? 0 : dMin;
        }

        /// <summary>
        /// Turns every way of not getting a number into NaN, so the scans never throw and they skip
        /// the scenario.
        /// </summary>
        private static double ElementValue(ICVElement element, ICVScenario scenario)
        {
            try
            {
                ICVValue value = element.GetValue(scenario);
                // A null value gives NaN, the same as a thrown exception below.
                return value == null ? double.NaN : value.AsNumber();
            }
            catch (Exception)
            {
                return double.NaN;
            }
        }

        /// <summary>
        /// The highest value an item reaches with its target in the analysis's scenarios (an
        /// error line reaches above the item's value by the error).
        /// </summary>
        private double GetTargetMax(GUIChartItem item)
        {
            double dMax = double.MinValue;
            foreach (ICVScenario scenario in Analysis.Scenarios)
            {
                double dTarget = item.GetTargetScenarioValue(scenario);
                // For an error line the target is a distance from the item's value: value 10 with
                // target -2 reaches 12, since the sign of the target is dropped.
                if (item.TargetType == ecv_ChartItemTarget.ErrorLine)
                    dTarget = ElementValue(item.Element, scenario) + Math.Abs(dTarget);
                // A NaN target, or an error line on an item whose value is NaN, is left out of the
                // maximum.
                if (!double.IsNaN(dTarget) && dTarget > dMax) dMax = dTarget;
            }
            return dMax == double.MinValue ? 0 : dMax;
        }

        /// <summary>
        /// Fits the preview's Y axis. With the automatic axis the chart scales itself to the
        /// values, lines, strips and targets drawn; otherwise the minimum and maximum typed are
        /// applied. _bRescaleYAxis asks for the scale to be worked out again.
        /// </summary>
        private void CalculateYAxis()
        {
            // Nothing to scale until the preview chart area exists.
            if (_TempChartArea == null) return;
            Axis axisY = _TempChartArea.AxisY;
            if (chkAutoAxis.Checked)
            {
                // NaN bounds and a zero interval hand the scale back to the chart, which is then
                // widened below when anything was collected.
                axisY.Minimum = double.NaN;
                axisY.Maximum = double.NaN;
                axisY.Interval = 0;
                // Lines, strips and targets are annotations and strip lines, which the automatic
                // scale does not see, so the scale is widened to hold them.
                double dMin = double.MaxValue, dMax = double.MinValue, dTotal = 0;
                // Only the scenario on display is scanned, not all scenarios as in the Get…Value
                // methods.
                ICVScenario scenario = DisplayScenario;
                foreach (GUIChartItem item in _Items)
                {
                    double d = ElementValue(item.Element, scenario);
                    // A stacked chart draws each item on the ones before it, up to the items' total.
                    if (_ChartType == ecv_ChartType.Stacked && !double.IsNaN(d)) d = dTotal += d;
                    if (!double.IsNaN(d)) { dMin = Math.Min(dMin, d); dMax = Math.Max(dMax, d); }
                    if (item.TargetType != ecv_ChartItemTarget.None)
                    {
                        double t = item.GetTargetScenarioValue(scenario);
                        // An error line spans value ± |target|, so value 10 with error 2 widens
                        // the range to 8 and 12; without a value it adds nothing.
                        if (item.TargetType == ecv_ChartItemTarget.ErrorLine && !double.IsNaN(d))
                        {
                            dMin = Math.Min(dMin, d - Math.Abs(t));
                            dMax = Math.Max(dMax, d + Math.Abs(t));
                        }
                        else if (!double.IsNaN(t)) { dMin = Math.Min(dMin, t); dMax = Math.Max(dMax, t); }
                    }
                }
                foreach (GUIChartLine line in _Lines)
                {
                    double d = line.GetScenarioValue(scenario);
                    // Infinite line values are skipped along with NaN so they cannot drive the
                    // bounds to infinity.
                    if (!double.IsNaN(d) && !double.IsInfinity(d)) { dMin = Math.Min(dMin, d); dMax = Math.Max(dMax, d); }
                }
                // True only when at least one value was collected; otherwise the bounds stay NaN
                // and the chart scales itself.
                if (dMax >= dMin && dMax != double.MinValue)
                {
                    double dSpan = dMax - dMin;
                    // A single value still gets a margin: all values at 5 give span 5 and bounds 0
                    // to 5.5; all at 0 uses span 1.
                    if (dSpan == 0) dSpan = Math.Abs(dMax) > 0 ? Math.Abs(dMax) : 1;
                    // Bounds include zero on the side that needs it and add 10% of the span on the
                    // other side: 10..50 gives 0..54, and -20..-5 gives -21.5..0.
                    axisY.Minimum = dMin >= 0 ? 0 : dMin - dSpan * 0.1;
                    axisY.Maximum = dMax <= 0 ? 0 : dMax + dSpan * 0.1;
                }
                // _bAllowChartResize is lowered only while the computed bounds are written into
                // the typed bounds boxes.
                _bAllowChartResize = false;
                if (!double.IsNaN(axisY.Minimum)) txtYMin.Text = axisY.Minimum.ToString();
                if (!double.IsNaN(axisY.Maximum)) txtYMax.Text = axisY.Maximum.ToString();
                _bAllowChartResize = true;
            }
            else if (_bRescaleYAxis || _bShowChart)
            {
                double dMin, dMax;
                // The typed bounds apply only if both parse and the minimum is below the maximum;
                // otherwise the axis keeps its earlier bounds.
                if (double.TryParse(txtYMin.Text, out dMin) && double.TryParse(txtYMax.Text, out dMax) && dMin < dMax)
                {
                    axisY.Minimum = dMin;
                    axisY.Maximum = dMax;
                }
            }
            // The rescale request is cleared on every path, whether or not the axis is automatic.
            _bRescaleYAxis = false;
        }

        /// <summary>
        /// Applies the Y step: the step typed when it is checked and the axis is not automatic,
        /// else the chart's own.
        /// </summary>
        private void ResetChartStep()
        {
            if (_TempChartArea == null) return;
            double dStep;
            // A typed step counts only with the manual axis, its check box ticked, and a positive
            // number.
            if (!chkAutoAxis.Checked && chkYStep.Checked && double.TryParse(txtYStep.Text, out dStep) && dStep > 0)
            {
                // The accepted step is kept for ApplyChanges, which saves _YStep rather than
                // parsing the text again.
                _YStep = dStep;
                _TempChartArea.AxisY.Interval = dStep;
                _TempChartArea.AxisY.MajorGrid.Interval = dStep;
            }
            else
            {
                // An interval of 0 lets the chart choose the step for the labels and the grid.
                _TempChartArea.AxisY.Interval = 0;
                _TempChartArea.AxisY.MajorGrid.Interval = 0;
            }
            _TempChartArea.AxisY.MajorGrid.Enabled = chkYGrid.Checked;
        }

        /// <summary>
        /// Turns the X labels upright or sideways.
        /// </summary>
        private void SetPointLabelAxis()
        {
            if (_TempChartArea == null) return;
            // -90 turns the labels to read upward; hiding them is separate from their angle.
            _TempChartArea.AxisX.LabelStyle.Angle = chkVerticalLabels.Checked ? -90 : 0;
            _TempChartArea.AxisX.LabelStyle.Enabled = chkShowXLabels.Checked;
        }
        #endregion

        #region Line and target selection
        /// <summary>
        /// Shows a line (threshold or strip) in the line controls; -1 clears them.
        /// </summary>
        private void SelectLine(int iIndex)
        {
            // Any out-of-range index, including -1, clears the selection and disables the line
            // controls.
            if (iIndex < 0 || iIndex >= _Lines.Count)
            {
                _iSelectedLine = -1;
                grpAnnotation.Enabled = false;
                btnRemoveAnnotation.Enabled = false;
                return;
            }
            if (lstAnnotation.SelectedIndices.Count == 0 || lstAnnotation.SelectedIndices[0] != iIndex)
            {
                // Selecting the row raises lstAnnotation_SelectedIndexChanged, which comes back here.
                lstAnnotation.Items[iIndex].Selected = true;
                return;
            }
            // Reached only when the list row already matches, so the controls below are filled
            // once per selection.
            _iSelectedLine = iIndex;
            GUIChartLine line = (GUIChartLine)_Lines[iIndex];
            // The flag is saved and restored rather than set back to true, so filling the controls
            // leaves it as it was, even if it was already off.
            bool bEnabled = _bPositionChangeEnabled;
            _bPositionChangeEnabled = false;
            txtAnnotLabel.Text = line.Label;
            cboAnnotColor.SelectedColor = line.Color;
            // A strip has two positions and shows the second box; a plain line shows only one.
            GUIChartStrip strip = line as GUIChartStrip;
            if (strip != null)
            {
                ShowPosition(cboAnnotPos, strip.Values[0]);
                ShowPosition(cboAnnotPos2, strip.Values[1]);
                cboAnnotPos2.Visible = true;
            }
            else
            {
                if (line.Element != null)
                    cboAnnotPos.SelectElement(line.Element);
                else
                    cboAnnotPos.SelectValue(line.Value.ToString());
                cboAnnotPos2.Visible = false;
            }
            _bPositionChangeEnabled = bEnabled;
            grpAnnotation.Enabled = true;
            btnRemoveAnnotation.Enabled = true;
        }

        /// <summary>
        /// A position bound to an element selects that element; otherwise its number is shown as
        /// text.
        /// </summary>
        private static void ShowPosition(ElementOrValueComboBox combo, GUIChartValue value)
        {
            if (value.Element != null)
                combo.SelectElement(value.Element);
            else
                combo.SelectValue(value.GetValueAsNumber(true).ToString());
        }

        /// <summary>
        /// Shows the target of an item in the target controls; -1 clears them.
        /// </summary>
        private void SelectTargetItem(int iIndex)
        {
            // The index must be valid for both the item list and the target list, since both are
            // read below.
            if (iIndex < 0 || iIndex >= _Items.Count || iIndex >= lstTargetLines.Items.Count)
            {
                _iSelectedTargetItem = -1;
                chkAddItemLine.Enabled = false;
                chkAddErrorLine.Enabled = false;
                grpTargetLines.Enabled = false;
                return;
            }
            if (lstTargetLines.SelectedIndices.Count == 0 || lstTargetLines.SelectedIndices[0] != iIndex)
            {
                // When the row differs, only the row is selected and the method returns; the
                // controls are filled on a later call where the row already matches.
                lstTargetLines.Items[iIndex].Selected = true;
                return;
            }
            _iSelectedTargetItem = iIndex;
            GUIChartItem item = (GUIChartItem)_Items[iIndex];
            // Both ignore flags are raised while the controls are set from the item, and
            // _bIgnoreChanges gets its previous value back afterwards.
            bool bIgnore = _bIgnoreChanges;
            _bIgnoreChanges = true;
            _bIgnoreColorChange = true;
            chkAddItemLine.Enabled = true;
            chkAddErrorLine.Enabled = true;
            // At most one of the two boxes ends up checked, following the item's single target
            // type.
            chkAddItemLine.Checked = item.TargetType == ecv_ChartItemTarget.ItemLine;
            chkAddErrorLine.Checked = item.TargetType == ecv_ChartItemTarget.ErrorLine;
            if (item.TargetPosition != null)
                ShowPosition(cboTargetPosition, item.TargetPosition);
            else
                cboTargetPosition.SelectValue("0");
            cboTargetColor.SelectedColor = item.TargetColor;
            _bIgnoreColorChange = false;
            _bIgnoreChanges = bIgnore;
            // The position and colour controls are enabled only when the item has a target.
            grpTargetLines.Enabled = item.TargetType != ecv_ChartItemTarget.None;
        }
        #endregion

        #region Saving
        /// <summary>
        /// Checks the entries and writes them to the chart: a new chart is added to the analysis
        /// (Mode NewElement), an existing one is changed. False leaves the dialog open.
        /// </summary>
        private bool ApplyChanges()
        {
            string sTitle = txtChartName.Text.Trim();
            // A title of only spaces counts as empty because it is trimmed first.
            if (sTitle.Length == 0)
            {
                RenmeLix.BasicUI.MessageBox.Show(this, CVResourceLoader.LoadString("msg_entername"), this.Text, MessageBoxButtons.OK, MessageBoxIcon.Exclamation);
                return false;
            }
            if (_Items.Count == 0)
            {
                RenmeLix.BasicUI.MessageBox.Show(this, CVResourceLoader.LoadString("msg_chartnoitems"), this.Text, MessageBoxButtons.OK, MessageBoxIcon.Exclamation);
                return false;
            }
            // The three checks run in order and stop at the first failure.
            if (!EvalAxisValues() || !ValidateItems() || !ValidateLines())
                return false;

            ecv_ChartType type = ChartTypeOfIndex(cboType.SelectedIndex);
            ICVChart chart = _Chart;
            // A missing chart is treated as new even outside NewElement mode.
            bool bNew = _Mode == EditElementMode.NewElement || chart == null;
            try
            {
                if (bNew)
                {
                    chart = Analysis.Charts.NewChart(sTitle, txtSubtitle.Text, type);
                }
                else
                {
                    if (chart.Title != sTitle || chart.Subtitle != txtSubtitle.Text)
                        Analysis.Charts.RenameChart(chart, sTitle, txtSubtitle.Text);
                    chart.Type = type;
                    // An existing chart is emptied of items, lines and strips and then rebuilt
                    // from the dialog's lists, so the saved order is the dialog's order.
                    chart.DeleteAllItems();
                    chart.DeleteAllLines();
                    chart.DeleteAllStrips();
                }

                int iDecimals;
                // Text that is not a whole number leaves the chart's decimals as they were.
                if (int.TryParse(txtDecimals.Text, out iDecimals)) chart.Decimals = iDecimals;
                chart.ShowLegend = chkDisplayLegend.Checked;
                chart.ShowValues = chkDisplayValues.Checked;
                chart.Chart3D = chk3D.Checked;
                chart.VerticalLabels = chkVerticalLabels.Checked;
                chart.OutsideLabels = chkOutsideLabels.Checked;
                chart.RangeMarkers = chkRangeMarkers.Checked;
                chart.XShowValues = chkShowXLabels.Checked;
                chart.AutoYSize = chkAutoAxis.Checked;
                chart.XLabel = chkXLabel.Checked ? txtXLabel.Text : "";
                chart.YLabel = chkYLabel.Checked ? txtYLabel.Text : "";
                chart.XShowGrid = chkXGrid.Checked;
                chart.YShowGrid = chkYGrid.Checked;
                if (!chkAutoAxis.Checked)
                {
                    // The typed bounds are stored only for a manual axis; text that fails to parse
                    // throws, which the catch below reports before returning false.
                    chart.YMin = double.Parse(txtYMin.Text);
                    chart.YMax = double.Parse(txtYMax.Text);
                }
                // 0 is saved when the step is not in use.
                chart.YStep = (chkYStep.Checked && !chkAutoAxis.Checked) ? _YStep : 0;

                foreach (GUIChartItem guiItem in _Items)
                {
                    // One integer holds either the gradient or the hatch style; the flag passed
                    // next tells which.
                    int iPattern = guiItem.IsGradientFill ? (int)guiItem.Gradient : (int)guiItem.HatchStyle;
                    ICVChartItem item = chart.NewItem(guiItem.Element, guiItem.Color, guiItem.Label, iPattern, guiItem.IsGradientFill);
                    if (guiItem.RangePosition != null)
                    {
                        if (guiItem.RangePosition.Element != null)
                            item.SetRangePosition(guiItem.RangePosition.Element);
                        else
                            item.SetRangePosition(guiItem.RangePosition.GetValueAsNumber(true));
                    }
                    // A target line is written only when the item has both a target type and a
                    // position.
                    if (guiItem.TargetType != ecv_ChartItemTarget.None && guiItem.TargetPosition != null)
                    {
                        if (guiItem.TargetPosition.Element != null)
                            chart.NewTargetLine(guiItem.TargetPosition.Element, guiItem.TargetColor, item, guiItem.TargetType);
                        else
                            chart.NewTargetLine(guiItem.TargetPosition.GetValueAsNumber(true), guiItem.TargetColor, item, guiItem.TargetType);
                    }
                    if (guiItem.SortAttribute != null)
                        item.SortAttribute = guiItem.SortAttribute;
                }

                foreach (GUIChartLine line in _Lines)
                {
                    GUIChartStrip strip = line as GUIChartStrip;
                    if (strip != null)
                    {
                        // A strip is created with both numeric values first; each position bound
                        // to an element is then bound by its index.
                        ICVChartStrip newStrip = chart.NewStrip(strip.Values[0].GetValueAsNumber(true), strip.Values[1].GetValueAsNumber(true), strip.Label, strip.Color);
                        for (int i = 0; i < strip.Values.Count; i++)
                        {
                            if (strip.Values[i].Element != null)
                                newStrip.SetValue(i, strip.Values[i].Element);
                        }
                    }
                    else if (line.Element != null)
                    {
                        chart.NewLine(line.Element, line.Label, line.Color);
                    }
                    else
                    {
                        // A line without an element is saved by its fixed value together with its
                        // alert setting.
                        chart.NewLine(line.Alert, line.Label, line.Color, line.Value);
                    }
                }
                _Chart = chart;
                // The analysis is told about the changed chart only after all its parts are
                // written.
                Analysis.RaiseComponentChanged(new ComponentEventArgs(chart));
            }
            catch (Exception ex)
            {
                // Any failure is shown and keeps the dialog open; the steps already done on the
                // chart stay as they are.
                CVError.ShowError(this, ex.Message, ex);
                return false;
            }

            // The charts form is opened only for a newly created chart, and only when its option
            // is enabled and checked.
            if (bNew && chkOpenCharts.Enabled && chkOpenCharts.Checked)
                _FormsMgr.ShowForm(ecv_Form.Charts);
            return true;
        }
        #endregion
    }
}
