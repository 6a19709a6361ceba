/*
 * Event handlers that keep the chart editor's controls, the preview chart `_TempChart` and two
 * backing lists in step. `_Items` holds the chart elements and `_Lines` holds thresholds,
 * annotations and strips. Indices are shared: `_iSelectedElement` indexes both `_Items` and the
 * element's point or series, and `_iSelectedLine` indexes both `_Lines` and the rows of
 * `lstAnnotation`. The flags `_bIgnoreChanges`, `_bIgnoreColorChange` and
 * `_bPositionChangeEnabled` make handlers skip work while controls are being filled in code. Most
 * edits end by setting `_bRescaleYAxis` and calling `CalculateYAxis`, then calling
 * `ShowChartLines`, `ShowChartStrips` or `ShowChartTargets` to redraw.
 */
using System;
using System.Drawing;
using System.Windows.Forms;

namespace RenmeLix.AnalysisUI
{
	public partial class EditChart : System.Windows.Forms.Form
	{
        /// <summary>
        /// Column indices of the `lstTargetLines` rows: column 0 shows the element name and column
        /// 1 shows its target type's display name.
        /// </summary>
        private enum TargetHeaders : int
        {
            Name = 0,
            TargetType = 1
        }
        /// <summary>
        /// Column indices of the `lstAnnotation` rows: column 0 shows the line's label and column 1
        /// its kind, such as "Custom".
        /// </summary>
        private enum ThreshHeaders : int
        {
            Name = 0,
            Type = 1
        }

        #region Event Handlers

        /// <summary>
        /// Applies the picked colour to the selected element in three places: the colour scheme,
        /// the `GUIChartItem` and the preview chart point or series.
        /// </summary>
        private void cboElementColor_SelectedIndexChanged(object sender, System.EventArgs e)
        {
            if ((!_bIgnoreChanges) && (_iSelectedElement >= 0))
            {
                // A colour picked by the user turns the current scheme into the custom scheme.
                // `MakeCustomScheme` runs first, then the element's slot is recoloured and the
                // custom scheme is shown in `cboColorScheme`. When `_bIgnoreColorChange` is set,
                // only the item and chart are updated.
                if (!_bIgnoreColorChange)
                {
                    MakeCustomScheme();
                    _CustomScheme.SetColor(_iSelectedElement, cboElementColor.SelectedColor);
                    cboColorScheme.SelectedScheme = _CustomScheme;
                    cboColorScheme.Refresh();
                }
                ((GUIChartItem)_Items[_iSelectedElement]).Color = cboElementColor.SelectedColor;
                // Where an element's colour lives depends on the chart layout. An attribute chart
                // draws everything as series 0. A stacked chart has one series per element,
                // each holding a single point. Every other type has one point per element inside
                // series 0.
                if (_isAttrChart)
                    _TempChart.Series[0].Color = cboElementColor.SelectedColor;
                else if (_ChartType == RenmeLix.Analysis.ecv_ChartType.Stacked)
                    _TempChart.Series[_iSelectedElement].Points[0].Color = cboElementColor.SelectedColor;
                else
                    _TempChart.Series[0].Points[_iSelectedElement].Color = cboElementColor.SelectedColor;
                _TempChart.Refresh();
                cboPattern.Refresh();
                if ((_ChartType == RenmeLix.Analysis.ecv_ChartType.Stacked) || (_ChartType == RenmeLix.Analysis.ecv_ChartType.Bar) || (_ChartType == RenmeLix.Analysis.ecv_ChartType.Range) || (_ChartType == RenmeLix.Analysis.ecv_ChartType.Line))
                {
                    _TempChart.Refresh();
                }
            }
        }

        /// <summary>
        /// Copies the gradient and hatch from `cboPattern` onto the selected element's data point
        /// and onto its `GUIChartItem`. It is skipped while either ignore flag is set or when no
        /// element is selected.
        /// </summary>
        private void cboPattern_SelectedIndexChanged(object sender, System.EventArgs e)
        {
            if ((!_bIgnoreChanges) && (!_bIgnoreColorChange) && (_iSelectedElement >= 0))
            {
                // The point is found with the same layout rule as in the colour handler: one
                // series per element for a stacked chart, otherwise one point per element in
                // series 0.
                System.Windows.Forms.DataVisualization.Charting.DataPoint dp = null;

                // Set the selected pattern for the color item
                if (_ChartType == RenmeLix.Analysis.ecv_ChartType.Stacked)
                    dp = _TempChart.Series[_iSelectedElement].Points[0];
                else
                    dp = _TempChart.Series[0].Points[_iSelectedElement];
                // The gradient and hatch from the combo are written together, so choosing one
                // pattern type replaces whatever the point had before.
                dp.BackGradientStyle = cboPattern.SelectedGradientPattern;
                dp.BackHatchStyle = cboPattern.SelectedHatchPattern;
                // Without a gradient fill, the point's secondary back colour is set back to white.
                if (!cboPattern.IsGradientFill) dp.BackSecondaryColor = Color.White;
                // Update the chart item
                GUIChartItem gItem = null;
                // The item keeps the same fill settings as the chart point, so the pattern can be
                // rebuilt from `_Items` later.
                gItem = (GUIChartItem)_Items[_iSelectedElement];
                gItem.IsGradientFill = cboPattern.IsGradientFill;
                gItem.Gradient = cboPattern.SelectedGradientPattern;
                gItem.HatchStyle = cboPattern.SelectedHatchPattern;
                // On an attribute chart the style is also put on series 0 as a whole, because that
                // chart draws everything as a single series.
                if (_isAttrChart)
                {
                    _TempChart.Series[0].BackGradientStyle = gItem.Gradient;
                    _TempChart.Series[0].BackHatchStyle = gItem.HatchStyle;
                }
                // The chart is only refreshed here for stacked, bar, range, line and column
                // charts.
                if ((_ChartType == RenmeLix.Analysis.ecv_ChartType.Stacked) || (_ChartType == RenmeLix.Analysis.ecv_ChartType.Bar) || 
                    (_ChartType == RenmeLix.Analysis.ecv_ChartType.Range) || (_ChartType == RenmeLix.Analysis.ecv_ChartType.Line) ||
                    (_ChartType == RenmeLix.Analysis.ecv_ChartType.Column))
                {
                    _TempChart.Refresh();
                }
            }
        }

        /// <summary>
        /// Selects the first highlighted element in the list, or passes -1 so `SelectElement`
        /// clears the selection when nothing is highlighted.
        /// </summary>
        private void lstElements_SelectedIndexChanged(object sender, System.EventArgs e)
        {
            if (lstElements.SelectedIndices.Count > 0)
                SelectElement(lstElements.SelectedIndices[0]);
            else
                SelectElement(-1);
        }

        /// <summary>
        /// Renames the selected element. The new text goes on its `GUIChartItem` and, for layouts
        /// with per-point labels, onto the axis label as well.
        /// </summary>
        private void txtElementLabel_TextChanged(object sender, System.EventArgs e)
        {
            if ((!_bIgnoreChanges) && (_iSelectedElement >= 0))
            {
                // Only layouts with one point per element in series 0 carry per-point axis labels.
                // Attribute and stacked charts store the label on the item only.
                if ((!_isAttrChart) && (_ChartType != RenmeLix.Analysis.ecv_ChartType.Stacked))
                {
                    _TempChart.Series[0].Points[_iSelectedElement].AxisLabel = txtElementLabel.Text;
                    _TempChart.Refresh();
                }
                ((GUIChartItem)_Items[_iSelectedElement]).Label = txtElementLabel.Text;
            }
        }

        /// <summary>
        /// Shows or hides the vertical major grid lines. Each time, their colour is set to light
        /// gray.
        /// </summary>
        private void chkXGrid_CheckedChanged(object sender, System.EventArgs e)
        {
            _TempChartArea.AxisX.MajorGrid.Enabled = chkXGrid.Checked;
            // The colour is assigned on every toggle, so the grid is light gray whenever it is
            // shown, whatever colour it had before.
            _TempChartArea.AxisX.MajorGrid.LineColor = Color.LightGray;
        }

        private void chkYGrid_CheckedChanged(object sender, System.EventArgs e)
        {
            _TempChartArea.AxisY.MajorGrid.Enabled = chkYGrid.Checked;
            _TempChartArea.AxisY.MajorGrid.LineColor = Color.LightGray;
        }

        /// <summary>
        /// Turns the X axis title on or off. The title text box is enabled only while the title is
        /// shown.
        /// </summary>
        private void chkXLabel_CheckedChanged(object sender, System.EventArgs e)
        {
            if (!_bIgnoreChanges)
            {
                // When checked, the title comes from whatever is already typed in `txtXLabel`.
                // When unchecked, an empty title hides it without clearing the text box.
                if (chkXLabel.Checked)
                {
                    txtXLabel.Enabled = true;
                    _TempChartArea.AxisX.Title = txtXLabel.Text;
                }
                else
                {
                    txtXLabel.Enabled = false;
                    _TempChartArea.AxisX.Title = "";
                }
                _TempChart.Refresh();
            }
        }

        /// <summary>
        /// Y axis counterpart of the X title handler: the title comes from `txtYLabel` when checked
        /// and is emptied when unchecked.
        /// </summary>
        private void chkYLabel_CheckedChanged(object sender, System.EventArgs e)
        {
            if (!_bIgnoreChanges)
            {
                if (chkYLabel.Checked)
                {
                    txtYLabel.Enabled = true;
                    _TempChartArea.AxisY.Title = txtYLabel.Text;
                }
                else
                {
                    txtYLabel.Enabled = false;
                    _TempChartArea.AxisY.Title = "";
                }
                _TempChart.Refresh();
            }
        }

        /// <summary>
        /// Applies a typed Y maximum to the preview axis. It needs numeric minimum and maximum
        /// texts, a strictly smaller minimum and `_bAllowChartResize`.
        /// </summary>
        private void txtYMax_TextChanged(object sender, System.EventArgs e)
        {
            // Equal bounds are rejected by the `<` test, so min 5 and max 5 leave the axis
            // untouched until the two differ.
            if (Microsoft.VisualBasic.Information.IsNumeric(txtYMax.Text) & _bAllowChartResize)
                if ((!_bIgnoreChanges) && Microsoft.VisualBasic.Information.IsNumeric(txtYMin.Text) && (double.Parse(txtYMin.Text) < double.Parse(txtYMax.Text)))
                {
                    double vstep = 0;
                    // The span is measured from the axis's current minimum, not from the minimum
                    // text box. For example, minimum 0 and typed maximum 100 give a span of 100.
                    double vinterval = Math.Abs(Convert.ToDouble(txtYMax.Text) - _TempChartArea.AxisY.Minimum);

                    // if the next values are 0 it will crash the program, so instead
                    // do not allow a 0 here
                    if (vinterval != 0)
                    {

                        // calculate and set the max axis
                        if (Microsoft.VisualBasic.Information.IsNumeric(txtYStep.Text))
                            vstep = double.Parse(txtYStep.Text);
                        else
                            vstep = _TempChartArea.AxisY.Interval;

                        // With a fixed step checked, the typed step or the axis's current interval
                        // is used. Otherwise the interval is the whole span, e.g. 100, before
                        // `CalculateYAxis` runs.
                        if (chkYStep.Checked)
                            _TempChartArea.AxisY.Interval = vstep;
                        else
                            _TempChartArea.AxisY.Interval = vinterval;

                        // The maximum is set after the interval, and `CalculateYAxis` then runs
                        // with `_bRescaleYAxis` set so the axis scale is worked out again from
                        // these values.
                        _TempChartArea.AxisY.Maximum = double.Parse(txtYMax.Text);

                        // recalculate the min intervals
                        _bRescaleYAxis = true;
                        CalculateYAxis();
                        _TempChart.Refresh();
                    }
                }
        }

        /// <summary>
        /// Applies a typed Y minimum under the same conditions as the maximum handler: both texts
        /// numeric, min below max, and resizing allowed.
        /// </summary>
        private void txtYMin_TextChanged(object sender, System.EventArgs e)
        {
            if (Microsoft.VisualBasic.Information.IsNumeric(txtYMin.Text) & _bAllowChartResize)
                if ((!_bIgnoreChanges) && Microsoft.VisualBasic.Information.IsNumeric(txtYMax.Text) && (double.Parse(txtYMin.Text) < double.Parse(txtYMax.Text)))
                {
                    double vstep = 0;
                    // The span runs from the axis's current maximum down to the typed minimum. For
                    // example, maximum 100 and minimum 20 give 80.
                    double vinterval = Math.Abs(_TempChartArea.AxisY.Maximum - Convert.ToDouble(txtYMin.Text));

                    // calculate and set the max axis
                    if (Microsoft.VisualBasic.Information.IsNumeric(txtYStep.Text))
                        vstep = double.Parse(txtYStep.Text);
                    else
                        vstep = _TempChartArea.AxisY.Interval;

                    // Same interval choice as for the maximum: the fixed step when checked,
                    // otherwise the full span.
                    if (chkYStep.Checked)
                        _TempChartArea.AxisY.Interval = vstep;
                    else
                        _TempChartArea.AxisY.Interval = vinterval;

                    _TempChartArea.AxisY.Minimum = double.Parse(txtYMin.Text);

                    // recalculate the min intervals
                    _bRescaleYAxis = true;
                    CalculateYAxis();
                    _TempChart.Refresh();
                }
        }

        /// <summary>
        /// Any change to the Y step controls reapplies the step through `ResetChartStep`, unless
        /// changes are being ignored.
        /// </summary>
        private void YStep_Changed(object sender, System.EventArgs e)
        {
            if (!_bIgnoreChanges)
            {
                ResetChartStep();
            }
        }

        /// <summary>
        /// Adds a new annotation line at value 0, named "New Line" and drawn in the annotation
        /// colour currently picked. Its `lstAnnotation` row is built here.
        /// </summary>
        private void btnAddAnnotation_Click(object sender, System.EventArgs e)
        {
            ListViewItem item = null;

            // The selected index is taken before anything is added, so it equals the index the new
            // line and its row are about to get in `_Lines` and `lstAnnotation`.
            _iSelectedLine = lstAnnotation.Items.Count;
            GUIChartLine line = new GUIChartLine(0, "New Line", cboAnnotColor.SelectedColor, null);
            line.LabelIsDefault = true;
            _Lines.Add(line);
            item = new ListViewItem();
            // A new `ListViewItem` holds one sub-item. After these two adds there are three, so
            // indexes 0 and 1 from `ThreshHeaders` exist.
            item.SubItems.Add("");
            item.SubItems.Add("");
            item.SubItems[(int)ThreshHeaders.Name].Text = "New Line";
            item.SubItems[(int)ThreshHeaders.Type].Text = "Custom";
            // The row's `Tag` holds the line's value as text. The new line starts at 0.
            item.Tag = "0";
            lstAnnotation.Items.AddRange(new ListViewItem[]{item});
            // Selecting the new row raises `lstAnnotation_SelectedIndexChanged`, which loads the
            // line into the editing controls.
            lstAnnotation.Items[_iSelectedLine].Selected = true;
            ShowChartLines();
            // The Y axis is recalculated after the lines are drawn, so the new line's value can
            // widen the range. Targets are redrawn after that.
            _bRescaleYAxis = true;
            CalculateYAxis();
            ShowChartTargets();
            btnRemoveAnnotation.Enabled = true;
        }

        /// <summary>
        /// Adds a threshold line like the annotation button does, but `AddLine` builds the list row
        /// and appends the line to `_Lines`.
        /// </summary>
        private void btnAddThresh_Click(object sender, System.EventArgs e)
        {
            _iSelectedLine = lstAnnotation.Items.Count;
            GUIChartLine line = new GUIChartLine(0, "New Line", cboAnnotColor.SelectedColor, null);
            line.LabelIsDefault = true;
            // `_iSelectedLine` was set to the row count beforehand, so it points at the line that
            // `AddLine` is adding.
            AddLine(line);
            ShowChartLines();
            _bRescaleYAxis = true;
            CalculateYAxis();
            ShowChartTargets();
            btnRemoveAnnotation.Enabled = true;
        }

        /// <summary>
        /// Adds a colour band that starts at 0 to 0. Its label "0 to 0" is marked as default, so it
        /// follows the range as the ends are edited.
        /// </summary>
        private void btnAddStrip_Click(object sender, System.EventArgs e)
        {
            _iSelectedLine = lstAnnotation.Items.Count;
            // Both ends start at 0, giving a zero-width strip until a position is chosen in
            // `cboAnnotPos` or `cboAnnotPos2`.
            GUIChartStrip strip = new GUIChartStrip(0, 0);
            strip.Color = _stripDefaultColor;
            strip.Label = "0 to 0";
            strip.LabelIsDefault = true;
            AddLine(strip);
            ShowChartStrips();
            _bRescaleYAxis = true;
            CalculateYAxis();
            btnRemoveAnnotation.Enabled = true;
        }

        /// <summary>
        /// Removes the line selected in `lstAnnotation`. Nothing happens when none is selected.
        /// </summary>
        private void btnRemoveAnnotation_Click(object sender, System.EventArgs e)
        {
            if (_iSelectedLine >= 0)
                RemoveLine(_iSelectedLine);
        }

        /// <summary>
        /// Deletes the line at `index` from the chart, from `_Lines` and from `lstAnnotation`.
        /// Out-of-range indices are ignored.
        /// </summary>
        private void RemoveLine(int index)
        {
            if (index >= 0 && index < _Lines.Count)
            {
                GUIChartLine line = null;
                line = (GUIChartLine)_Lines[index];
                // Strips are drawn as axis strip lines, while thresholds and annotations are drawn
                // as chart annotations, so each kind is removed from its own collection.
                GUIChartStrip strip = line as GUIChartStrip;
                if (strip != null)
                {
                    // The strip line is found by the strip's `ChartLineName`. If it was never
                    // drawn, only the data side is removed.
                    System.Windows.Forms.DataVisualization.Charting.StripLine vline = FindChartStripLine(strip.ChartLineName);  // strip
                    if (vline != null)
                        _TempChartArea.AxisY.StripLines.Remove(vline);

                    // for an item, look to see if any of the indicators are used in this strip and get added to the affected list
                    if (_Mode == EditElementMode.DataItem)
                        foreach (GUIChartValue value in strip.Values)
                        {
                            if ((value.Element != null) && (value.Element.ComponentType == RenmeLix.Analysis.ecv_ComponentType.Indicator))
                                _AffectedIndicators.Add(value.Element);
                        }
                }
                else
                {
                    // for an item, add the indicator to the affected list
                    if (_Mode == EditElementMode.DataItem)
                    {
                        // In data-item mode an indicator that positions the removed line is
                        // recorded in `_AffectedIndicators`, and is added only if it is not
                        // already listed.
                        RenmeLix.Analysis.ICVAnalysisComponent component = line.AnalysisComponent;
                        if (component != null && component.ComponentType == RenmeLix.Analysis.ecv_ComponentType.Indicator && !_AffectedIndicators.Contains(component))
                        {
                            _AffectedIndicators.Add(component);
                        }
                    }

                    // Annotations are looked up by the same name they were drawn with. A missing
                    // one is skipped.
                    string szLineName = line.ChartLineName;  // threshold or annotation
                    System.Windows.Forms.DataVisualization.Charting.Annotation vline = _TempChart.Annotations.FindByName(szLineName);
                    if (vline != null)
                        _TempChart.Annotations.Remove(vline);
                }
                // `_Lines` and the list rows are removed at the same index, keeping the two
                // collections parallel. The axis is recalculated between the two removals, after
                // the line is gone from `_Lines`.
                _Lines.RemoveAt(index);
                _bRescaleYAxis = true;
                CalculateYAxis();
                lstAnnotation.Items.RemoveAt(index);
                // After a removal the first remaining line is selected. With no lines left, the
                // selection is cleared with -1.
                if (_Lines.Count > 0)
                    SelectLine(0);
                else
                    SelectLine(-1);
            }
        }

        /// <summary>
        /// Recolours the selected line or strip on the chart and in `_Lines`. It only runs while
        /// `_bPositionChangeEnabled` is set, so loading a selection does not write the colour back.
        /// </summary>
        private void cboAnnotColor_SelectedIndexChanged(object sender, System.EventArgs e)
        {
            if (_iSelectedLine >= 0 && _iSelectedLine < _Lines.Count && _bPositionChangeEnabled)
            {
                GUIChartLine line = (GUIChartLine)_Lines[_iSelectedLine];
                GUIChartStrip strip = line as GUIChartStrip;
                // Strips keep the picked hue but take the alpha `_stripTransp`, while lines and
                // annotations take the colour as it is.
                Color color = cboAnnotColor.SelectedColor;
                if (strip != null)  // strip
                {
                    System.Windows.Forms.DataVisualization.Charting.StripLine vline = FindChartStripLine(strip.ChartLineName);
                    if (vline != null)
                        vline.BackColor = Color.FromArgb(_stripTransp, color);
                }
                else  // threshold or annotation
                {
                    System.Windows.Forms.DataVisualization.Charting.Annotation vline = _TempChart.Annotations.FindByName(line.ChartLineName);
                    if (vline != null)
                        vline.LineColor = color;
                }
                line.Color = color;
            }
        }

        /// <summary>
        /// Loads the highlighted line into the editing controls. `_bPositionChangeEnabled` is
        /// cleared meanwhile, so handlers that check it ignore the control changes `SelectLine`
        /// causes.
        /// </summary>
        private void lstAnnotation_SelectedIndexChanged(object sender, System.EventArgs e)
        {
            _bPositionChangeEnabled = false;
            if (lstAnnotation.SelectedItems.Count > 0)
                SelectLine(lstAnnotation.SelectedIndices[0]);
            else
                SelectLine(-1);
            // Edits are enabled again only after `SelectLine` has finished filling the controls.
            _bPositionChangeEnabled = true;
        }

        /// <summary>
        /// Stores a typed label on the selected line and marks it as no longer default, so later
        /// position changes stop overwriting it.
        /// </summary>
        private void txtAnnotLabel_TextChanged(object sender, System.EventArgs e)
        {
            if (_iSelectedLine >= 0 && _bPositionChangeEnabled)
            {
                GUIChartLine line = (GUIChartLine)_Lines[_iSelectedLine];
                line.Label = txtAnnotLabel.Text;
                line.LabelIsDefault = false;

                if (line is GUIChartStrip)
                {
                    System.Windows.Forms.DataVisualization.Charting.StripLine vline = FindChartStripLine(line.ChartLineName);
                    if (vline != null)
                    {
                        // A strip's label is shown only as a tooltip: its drawn text is cleared.
                        vline.Text = "";
                        vline.ToolTip = line.Label;
                    }
                }
                else
                {
                    // Threshold and annotation labels are drawn by `UpdateThresholdLabels`, which
                    // is called again to show the new text.
                    UpdateThresholdLabels();
                }
                // The list row keeps its previous name while the box is empty, so clearing the
                // text never leaves a blank row.
                if (!String.IsNullOrEmpty(txtAnnotLabel.Text))
                    lstAnnotation.Items[_iSelectedLine].SubItems[0].Text = txtAnnotLabel.Text;
            }
        }
        
        /// <summary>
        /// The first position combo sets value 0: a line's only value, or a strip's first end.
        /// </summary>
        private void cboAnnotPos_SelectedIndexChanged(object sender, System.EventArgs e)
        {
            if (_bPositionChangeEnabled)
                UpdateLinePosition(0,(ElementOrValueComboBox)sender);
        }

        /// <summary>
        /// The second position combo sets value 1, which only strips use as their second end.
        /// </summary>
        private void cboAnnotPos2_SelectedIndexChanged(object sender, System.EventArgs e)
        {
            if (_bPositionChangeEnabled)
                UpdateLinePosition(1, (ElementOrValueComboBox)sender);
        }

        /// <summary>
        /// Sets the selected row's tooltip to the value shown for `DisplayScenario`. A strip with
        /// ends 10 and 30 gets "Current Range = 10 - 30". A line at 50 gets "Current Value = 50".
        /// </summary>
        private void UpdateLineItemTooltip()
        {
            // The index must be valid for both `_Lines` and the list rows before either is read.
            if (_iSelectedLine >= 0 && _iSelectedLine < _Lines.Count && _iSelectedLine < lstAnnotation.Items.Count)
            {
                GUIChartLine line = (GUIChartLine)_Lines[_iSelectedLine];
                GUIChartStrip strip = line as GUIChartStrip;
                string szToolTipText = "";
                if (strip != null)  // strip
                {
                    double[] dValues = strip.GetScenarioValues(DisplayScenario);
                    szToolTipText = "Current Range = " + dValues[0] + " - " + dValues[1];
                }
                else  // threshold or annotation
                {
                    szToolTipText = "Current Value = " + line.GetScenarioValue(DisplayScenario);
                }
                lstAnnotation.Items[_iSelectedLine].ToolTipText = szToolTipText;
            }
        }

        /// <summary>
        /// Moves the selected line or one end of the selected strip to the element or number chosen
        /// in `cboPosition`. It then refreshes the label, the chart object, the tooltip and the Y
        /// axis.
        /// </summary>
        private void UpdateLinePosition(int index, ElementOrValueComboBox cboPosition)
        {
            if (_iSelectedLine >= 0 && _iSelectedLine < _Lines.Count)
            {
                GUIChartLine line = (GUIChartLine)_Lines[_iSelectedLine];
                GUIChartStrip strip = _Lines[_iSelectedLine] as GUIChartStrip;
                if (strip != null)  // strip
                {
                    // `index` selects which end of the strip is set: 0 for the first and 1 for the
                    // second.
                    strip.SetValue(index, cboPosition.SelectedItemAsElement, cboPosition.SelectedItemAsNumber); 
                    // A default label follows the value. Writing `txtAnnotLabel` raises its change
                    // handler, which clears `LabelIsDefault`, so the flag is set back to true
                    // afterwards.
                    if (strip.LabelIsDefault)
                    {
                        strip.Label = strip.ValueString;
                        txtAnnotLabel.Text = strip.Label;
                        strip.LabelIsDefault = true;
                    }
                    System.Windows.Forms.DataVisualization.Charting.StripLine vline = FindChartStripLine(strip.ChartLineName);
                    // If the strip is not drawn yet, `ShowChartStrips` draws all strips. Otherwise
                    // only the existing band is moved.
                    if (vline == null)  // showChartStrips sets the range markers so need to check this first
                        ShowChartStrips();
                    else 
                    {
                        double[] dValues = strip.GetScenarioValues(DisplayScenario);
                        // The band starts at the lower value and spans the absolute difference.
                        // For example, values 30 and 10 give an offset of 10 and a width of 20.
                        double interval = Math.Abs(dValues[0] - dValues[1]);
                        vline.IntervalOffset = Math.Min(dValues[0], dValues[1]);
                        vline.StripWidth = interval;
                    }
                }
                else  // threshold or annotation
                {
                    // Thresholds and annotations have a single value, which is set from the
                    // element or number in the combo.
                    line.SetValue(cboPosition.SelectedItemAsElement, cboPosition.SelectedItemAsNumber); 
                    if (line.LabelIsDefault)
                    {
                        line.Label = line.ValueString;
                        txtAnnotLabel.Text = line.Label;
                        // Set back to true for the same reason as for strips: writing the label
                        // text box clears the flag.
                        line.LabelIsDefault = true;
                    }
                    // An annotation that already exists is moved to the value for
                    // `DisplayScenario`. If it is missing, all lines and targets are redrawn.
                    System.Windows.Forms.DataVisualization.Charting.Annotation vline = _TempChart.Annotations.FindByName(line.ChartLineName);
                    if (vline != null)
                    {
                        vline.Y = line.GetScenarioValue(DisplayScenario);
                        UpdateThresholdLabels();
                    }
                    else
                    {
                        ShowChartLines();
                        ShowChartTargets();
                    }
                }
                // The tooltip and axis are updated last, after the line's new value is stored.
                UpdateLineItemTooltip();
                _bRescaleYAxis = true;
                CalculateYAxis();
            }
        }

        /// <summary>
        /// Turns the item target line on or off for the selected target row. The item line and the
        /// error line cannot both be checked.
        /// </summary>
        private void chkAddItemLine_CheckedChanged(object sender, System.EventArgs e)
        {
            if (_bIgnoreChanges)
                return;
            else if (chkAddItemLine.Checked && chkAddErrorLine.Checked)
            {
                // `_bIgnoreChanges` is raised while the error box is unchecked, so its own handler
                // returns at once and does not call `UpdateItemTarget` a second time.
                _bIgnoreChanges = true;
                chkAddErrorLine.Checked = false;
                _bIgnoreChanges = false;
            }
            UpdateItemTarget(chkAddItemLine, null);

            // enable the target line forming group if either are checked
            grpTargetLines.Enabled = chkAddErrorLine.Checked || chkAddItemLine.Checked;
        }

        /// <summary>
        /// Mirror of the item-line handler: checking the error line unchecks the item line, with
        /// the other handler silenced by `_bIgnoreChanges`.
        /// </summary>
        private void chkAddErrorLine_CheckedChanged(object sender, System.EventArgs e)
        {
            if (_bIgnoreChanges)
                return;
            else if (chkAddErrorLine.Checked && chkAddItemLine.Checked)
            {
                _bIgnoreChanges = true;
                chkAddItemLine.Checked = false;
                _bIgnoreChanges = false;
            }
            UpdateItemTarget(chkAddErrorLine, null);

            // enable the target line forming group if either are checked
            grpTargetLines.Enabled = chkAddErrorLine.Checked || chkAddItemLine.Checked;
        }

        /// <summary>
        /// Applies the state of one target checkbox to the element selected in `lstTargetLines`. It
        /// updates the item, its list row, the warning state for error values and the chart.
        /// </summary>
        private void UpdateItemTarget(object sender, System.EventArgs e)
        {
            GUIChartItem item = null;
            ListViewItem lviTarget = null;
            // Without a selected target row the method returns before touching
            // `_iSelectedTargetItem`'s item. Target rows share indices with `_Items`.
            if (lstTargetLines.SelectedIndices.Count > 0)
                _iSelectedTargetItem = lstTargetLines.SelectedIndices[0];
            else
                return;
            // `sender` must be one of the target checkboxes: its `Tag` holds the
            // `ecv_ChartItemTarget` type it stands for.
            CheckBox checkbox = sender as CheckBox;
            bool typeChanged = false;
            lviTarget = lstTargetLines.Items[_iSelectedTargetItem];
            item = (GUIChartItem)_Items[_iSelectedTargetItem];
            RenmeLix.Analysis.ecv_ChartItemTarget oldType = item.TargetType;
            // Checked sets the target to the box's type at the chosen position. Unchecked removes
            // the item's target line.
            if (checkbox.Checked)
                item.SetTargetPosition((RenmeLix.Analysis.ecv_ChartItemTarget)checkbox.Tag, cboTargetPosition.SelectedItemAsElement, cboTargetPosition.SelectedItemAsNumber);
            else
            	RemoveTargetLine(item, _iSelectedTargetItem);
            item.TargetColor = cboTargetColor.SelectedColor;
            // Comparing the target type before and after shows whether the user switched kinds,
            // e.g. from `None` to `ErrorLine`.
            typeChanged = oldType != item.TargetType;
            lviTarget.SubItems[(int)TargetHeaders.TargetType].Text = item.TargetType_DisplayName;
            // The row's `Tag` holds the target value as text, and the tooltip is built from it.
            // Rows with no target get an empty tooltip.
            lviTarget.Tag = item.GetTargetScenarioValue(DisplayScenario).ToString();
            if (item.TargetType == RenmeLix.Analysis.ecv_ChartItemTarget.None)
                lviTarget.ToolTipText = "";
            else
                lviTarget.ToolTipText = Utility.CVResourceLoader.LoadString("str_value") + " = " + Convert.ToString(lviTarget.Tag);
            // The edited row is selected again.
            lstTargetLines.Items[_iSelectedTargetItem].Selected = true;

            // For bar, line and range charts, an error value that fails `ValidateErrorBarValue`
            // brings up one warning. `_ignoreBadErrorValue` then suppresses further warnings until
            // the target type changes.
            if (!_ignoreBadErrorValue && item.TargetType == RenmeLix.Analysis.ecv_ChartItemTarget.ErrorLine)
            {
                if (_ChartType == RenmeLix.Analysis.ecv_ChartType.Bar || _ChartType == RenmeLix.Analysis.ecv_ChartType.Line || _ChartType == RenmeLix.Analysis.ecv_ChartType.Range)
                {
                    if (!ValidateErrorBarValue(item.GetTargetScenarioValue(DisplayScenario)))
                    {
                        BasicUI.MessageBox.Show(this, "The error value is outside the allowed range of -145,000,000 to 145,000,000; error lines will not be displayed in this case.", "Data Item - Error Position", MessageBoxButtons.OK, MessageBoxIcon.Warning);
                        // Once set, the flag stays until a type change or, in
                        // `cboTargetPosition_SelectedIndexChanged`, a new value clears it.
                        _ignoreBadErrorValue = true;
                    }
                    else if (typeChanged)
                        _ignoreBadErrorValue = false;
                }
                else if (typeChanged)
                    _ignoreBadErrorValue = false;
            }
            else if (typeChanged)
                _ignoreBadErrorValue = false;

            _bRescaleYAxis = true;
            CalculateYAxis();
            ShowChartTargets();
            _TempChart.Update();
            _TempChart.Refresh();
        }

        /// <summary>
        /// Moves the selected item's target to the chosen element or number, and checks error
        /// values for bar, line and range charts.
        /// </summary>
        private void cboTargetPosition_SelectedIndexChanged(object sender, System.EventArgs e)
        {
            if (_iSelectedTargetItem >= 0 && !_bIgnoreChanges)
            {
                ListViewItem lviTarget = lstTargetLines.Items[_iSelectedTargetItem];
                GUIChartItem item = (GUIChartItem)_Items[_iSelectedTargetItem];
                // The old value is read before the update, so a real change can be detected below.
                double oldValue = item.TargetPosition.GetScenarioValue(DisplayScenario);  // keep track of the old value
                item.UpdateTargetPosition(cboTargetPosition.SelectedItemAsElement, cboTargetPosition.SelectedItemAsNumber);
                if (item.TargetType == RenmeLix.Analysis.ecv_ChartItemTarget.ErrorLine)
                {
                    if (_ChartType == RenmeLix.Analysis.ecv_ChartType.Bar || _ChartType == RenmeLix.Analysis.ecv_ChartType.Line || _ChartType == RenmeLix.Analysis.ecv_ChartType.Range)
                    {
                        // A changed value clears the warning suppression, so a new out-of-range
                        // value warns again. Reselecting the same value stays quiet.
                        if (oldValue != item.GetTargetScenarioValue(DisplayScenario))
                            _ignoreBadErrorValue = false;
                        if (!_ignoreBadErrorValue && !ValidateErrorBarValue(item.GetTargetScenarioValue(DisplayScenario)))
                        {
                            BasicUI.MessageBox.Show(this, "The error value is outside the allowed range of -145,000,000 to 145,000,000; error lines will not be displayed in this case.", "Data Item - Error Position", MessageBoxButtons.OK, MessageBoxIcon.Warning);
                            _ignoreBadErrorValue = true;
                        }
                    }
                }
                // The row's `Tag` and tooltip are refreshed to the new target value for
                // `DisplayScenario`.
                lviTarget.Tag = item.GetTargetScenarioValue(DisplayScenario).ToString();
                lviTarget.ToolTipText = Utility.CVResourceLoader.LoadString("str_value") + " = " + Convert.ToString(lviTarget.Tag);
                _bRescaleYAxis = true;
                CalculateYAxis();
                ShowChartTargets();
            }
        }

        /// <summary>
        /// Recolours the selected item's target line. It is skipped while colour changes are being
        /// ignored.
        /// </summary>
        private void cboTargetColor_SelectedIndexChanged(object sender, System.EventArgs e)
        {
            if (_iSelectedTargetItem >= 0 && !_bIgnoreColorChange)
            {
                ((GUIChartItem)_Items[_iSelectedTargetItem]).TargetColor = cboTargetColor.SelectedColor;
                ShowChartTargets();
                _TempChart.Refresh();
            }
        }

        /// <summary>
        /// Loads the highlighted target row, with `_bPositionChangeEnabled` cleared so control
        /// updates made by `SelectTargetItem` are not taken as edits.
        /// </summary>
        private void lstTargetLines_SelectedIndexChanged(object sender, System.EventArgs e)
        {
            _bPositionChangeEnabled = false;
            if (lstTargetLines.SelectedIndices.Count > 0)
                SelectTargetItem(lstTargetLines.SelectedIndices[0]);
            else
                SelectTargetItem(-1);
            _bPositionChangeEnabled = true;
        }

        #endregion

        /// <summary>
        /// Clicking the preview chart selects what was hit: a strip's line, or the element behind a
        /// data point.
        /// </summary>
        private void _TempChart_MouseDown(object sender, MouseEventArgs e)
        {
            // For strip hits, the line whose chart strip was hit is selected. For data points,
            // PointIndex is the element index, except on single stacked bars, where the series
            // index is, and on attribute charts, where the single element 0 is always selected.
            System.Windows.Forms.DataVisualization.Charting.HitTestResult res = _TempChart.HitTest(e.X, e.Y);
            // Other hit types, such as axes or empty plot area, leave the selection unchanged.
            switch (res.ChartElementType)
            {
                case System.Windows.Forms.DataVisualization.Charting.ChartElementType.StripLines:
                    for (int i = 0; i < _Lines.Count; i++)
                    {
                        GUIChartStrip hitStrip = _Lines[i] as GUIChartStrip;
                        // The strip line hit is compared by reference with the one each strip
                        // looks up by name. The first match wins.
                        if (hitStrip != null && FindChartStripLine(hitStrip.ChartLineName) == res.Object)
                        {
                            SelectLine(i);
                            break;
                        }
                    }
                    break;
                case System.Windows.Forms.DataVisualization.Charting.ChartElementType.DataPoint:
                    if (!_isAttrChart)
                        SelectElement(_ChartType == RenmeLix.Analysis.ecv_ChartType.Stacked ? _TempChart.Series.IndexOf(res.Series) : res.PointIndex);
                    else
                        SelectElement(0);
                    break;
            }
        }

        /// <summary>
        /// Switches between automatic and manual Y axis. The manual min, max and step inputs are
        /// enabled only while automatic is off.
        /// </summary>
        private void chkAutoAxis_CheckedChanged(object sender, System.EventArgs e)
        {
            if (chkAutoAxis.Checked)
            {
                txtYMin.Enabled = false;
                txtYMax.Enabled = false;
                chkYStep.Enabled = false;
                txtYStep.Enabled = false;
            }
            else
            {
                txtYMin.Enabled = true;
                txtYMax.Enabled = true;
                chkYStep.Enabled = true;
                txtYStep.Enabled = true;
            }
            // The axis is recalculated and the step reapplied in both states, so the chart follows
            // the new mode at once.
            _bRescaleYAxis = true;
            CalculateYAxis();
            ResetChartStep();
            _TempChart.Refresh();
        }

        /// <summary>
        /// Redraws the value labels through `UpdateDisplayValues` when the outside-labels option
        /// changes.
        /// </summary>
        private void chkOutsideLabels_CheckedChanged(object sender, System.EventArgs e)
        {
            if (!_bIgnoreChanges)
            {
                UpdateDisplayValues();
                _TempChart.Refresh();
            }
        }

        /// <summary>
        /// Rebuilds the range markers through `AddRangeMarkers` when the option is toggled.
        /// </summary>
        private void chkRangeMarkers_CheckedChanged(object sender, System.EventArgs e)
        {
            if (!_bIgnoreChanges)
            {
                AddRangeMarkers();
                _TempChart.Refresh();
            }
        }

        /// <summary>
        /// Leaving the strip value box redraws all strips and recalculates the Y axis.
        /// </summary>
        private void cboStripValue_Leave(object sender, System.EventArgs e)
        {
            ShowChartStrips();
            _bRescaleYAxis = true;
            CalculateYAxis();
        }

        /// <summary>
        /// Sets the selected element's range position and writes the resulting values into its
        /// point in series 0.
        /// </summary>
        private void cboElementRangePosition_SelectedIndexChanged(object sender, System.EventArgs e)
        {
            if (!_bIgnoreChanges && _bPositionChangeEnabled && _iSelectedElement >= 0)
            {
                GUIChartItem item = null;
                item = (GUIChartItem)_Items[_iSelectedElement];
                // The item takes the element or number chosen in the combo, in the same way target
                // positions do.
                item.SetRangePosition(cboElementRangePosition.SelectedItemAsElement, cboElementRangePosition.SelectedItemAsNumber);
                // update the range values for the chart
                if (_TempChart.Series[0].Points.Count > _iSelectedElement)
                {
                    // The point is only updated when series 0 has a point at this index. Its Y
                    // values are replaced with the item's values for `DisplayScenario`.
                    double[] dValues = item.GetScenarioValues(DisplayScenario, true, true); 
                    _TempChart.Series[0].Points[_iSelectedElement].YValues = dValues;
                }
                AddRangeMarkers();
                // The chart area's scale is recalculated from the new point values before
                // `CalculateYAxis` runs.
                _TempChartArea.RecalculateAxesScale();
                _bRescaleYAxis = true;
                CalculateYAxis();
                _TempChart.Refresh();  // need to refresh to redraw the error line and get the new error value in the axis
            }
        }

        /// <summary>
        /// On attribute charts, sorts the selected element by the attribute named in the combo,
        /// then redraws the chart data.
        /// </summary>
        private void cboSortAttribute_SelectedIndexChanged(object sender, System.EventArgs e)
        {
            if ((!_bIgnoreChanges) && _iSelectedElement >= 0 && _isAttrChart)
            {
                GUIChartItem item = (GUIChartItem)_Items[_iSelectedElement];
                // Only elements that are `ICVAttribute`s can be sorted. Others leave the choice
                // unused.
                RenmeLix.Analysis.ICVAttribute att = item.Element as RenmeLix.Analysis.ICVAttribute;
                if (att != null)
                {
                    // The attribute is looked up by the combo's text in the layer that owns the
                    // element's attribute.
                    item.SortAttribute = att.Layer.Attributes[cboSortAttribute.Text];
                    ShowChartData();
                }
            }
        }

        /// <summary>
        /// Shows or hides the X axis labels and major tick marks together. It does nothing while
        /// the chart is missing or has no series.
        /// </summary>
        private void chkShowXLabels_CheckedChanged(object sender, System.EventArgs e)
        {
            if (_TempChart == null || _TempChart.Series.Count == 0)
                return;
            if (chkShowXLabels.Checked)
            {
                _TempChartArea.AxisX.LabelStyle.Enabled = true;
                _TempChartArea.AxisX.MajorTickMark.Enabled = true;
            }
            else
            {
                _TempChartArea.AxisX.LabelStyle.Enabled = false;
                _TempChartArea.AxisX.MajorTickMark.Enabled = false;
            }
        }
	}
}
