using System;
using System.Collections;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;
using System.Windows.Forms.DataVisualization.Charting;
using RenmeLix.Analysis;
using RenmeLix.ExcelUtil;
using RenmeLix.BasicUI;
using RenmeLix.Utility;
using MessageBoxButtons = System.Windows.Forms.MessageBoxButtons;
using MessageBoxIcon = System.Windows.Forms.MessageBoxIcon;

namespace RenmeLix.AnalysisUI
{   /// <summary>
  /// The control for showing one chart
  /// </summary>
  /// <remarks>Controls the GUI presentation and handles all menu options</remarks>
  public partial class CVChartControl : UserControl
  {
    #region Private Routines

    /// <summary>
    /// Show the target lines.
    /// </summary>
    /// <remarks>Target lines are red lines drawn across the chart to indicate an attaiment value</remarks>
    private void ShowTargetLines()
    {
	    try
	    {	           
        bool bShow = false;
        ArrayList chartItems = new ArrayList();
        double dTarget = 0;
        ICVChartItem citem = null;
        ArrayList alChartItems = null;
        int i;
        int j;
        ICVScenario scenario = null;
        if (_TargetLines != null)
        {
          // Old target lines are cleared first, so that an early return still leaves no stale
          // lines from the previous layout.
          _TargetLines.Clear();
        }
        if (_Chart == null || _Chart.Items.Count == 0)
        {
          return;
        }
        if (((_Chart.Type == ecv_ChartType.Bar) || (_Chart.Type == ecv_ChartType.Column)
          || (_Chart.Type == ecv_ChartType.Point) || (_Chart.Type == ecv_ChartType.Line))
          || (_Chart.Type == ecv_ChartType.Range))
        {
          alChartItems = new ArrayList(_Chart.Items);
          if (alChartItems.Count <= 0)
          {
            return;
          }

          if (_ChartMode == ecv_ChartMode.ActiveScenario ||
              _ChartMode == ecv_ChartMode.Scenario ||
              _ChartMode == ecv_ChartMode.AllByScenario ||
              _ChartMode == ecv_ChartMode.AllBySelectedScenario ||
              _ChartMode == ecv_ChartMode.AllByItem)
          {
            // determine the target lines, which scenario to do
            if (_Scenario != null)
            {
              scenario = _Scenario;
            }

            //loop through the series of data
            for (i = 0; i < _fxChart.Series.Count; i++)
            {
              // When series are elements, series i maps to chart item i and the scenario stays
              // fixed; when series are scenarios, series i maps to scenario i and each point maps
              // to a chart item.
              if (!(_bSeriesIsScenario))
              {
                // series is element
                // there is an alert for each element in the chart
                if (alChartItems.Count > i)
                {
                  citem = (ICVChartItem)alChartItems[i];
                }
              }
              else
              {
                // series is scenario
                if (_ChartMode == ecv_ChartMode.AllByScenario ||
                  _ChartMode == ecv_ChartMode.AllBySelectedScenario ||
                  _ChartMode == ecv_ChartMode.AllByItem)
                {
                  // multiple specific scenarios with one or many attributes per element
                  scenario = this.GetScenarioItem(i);
                }
              }
              // p indexes live points only, while j indexes every point including previous-value
              // points; AddTarget* calls still take j so the annotation lands on the actual chart
              // point.
              int p = 0;

              //loop through each data point
              for (j = 0; j < _fxChart.Series[i].Points.Count; j++)
              {
                // if the data point is an indicator-previous line then do not show a target line/annotation
                if (_fxChart.Series[i].Points[j].CustomProperties.Contains("PreVal"))
                {
                  continue;
                }

                if (_bSeriesIsScenario)
                {
                  if (alChartItems.Count > p)
                  {
                    citem = (ICVChartItem)alChartItems[p];
                  }
                }
                else
                {
                  if (_ChartMode == ecv_ChartMode.AllByScenario ||
                    _ChartMode == ecv_ChartMode.AllBySelectedScenario ||
                    _ChartMode == ecv_ChartMode.AllByItem)
                  {
                    // multiple specific scenarios with one or many attributes per element
                    scenario = this.GetScenarioItem(p);
                  }
                }
                // With multiple scenarios, a point beyond the scenario list ends the whole
                // routine, not just this point, so later series get no target lines.
                if (scenario == null) return;

                if (citem.TargetType == ecv_ChartItemTarget.ItemLine)
                {
                  bShow = true;

                  citem.Element.GetValue(scenario).AsNumber();
                  dTarget = citem.GetTargetScenarioValue(scenario);
                  // A target outside the current Y axis range is not drawn, so that the line never
                  // sits outside the plot area.
                  if ((dTarget > _chartArea.AxisY.Maximum) || (dTarget < _chartArea.AxisY.Minimum))
                  {
                    bShow = false;
                  }
                  if (bShow) { AddTargetDashLineAnnot(j, dTarget, i, Convert.ToDouble(this.Volume), citem, _TargetLines); }
                }
                else if (citem.TargetType == ecv_ChartItemTarget.ErrorLine)
                {
                  // Error bars are drawn for Bar, Scatterplot and Line only, although Area and
                  // Histogram charts also reach this branch.
                  if ((_Chart.Type == ecv_ChartType.Bar) || (_Chart.Type == ecv_ChartType.Point)
                    || (_Chart.Type == ecv_ChartType.Line))
                  {
                    dTarget = citem.GetTargetScenarioValue(scenario);
                    // Error bars are drawn symmetrically around the value, so only the magnitude
                    // of the target is used; a target of -3 gives a bar of 3.
                    dTarget = System.Math.Abs(dTarget);
                    AddTargetErrorLineAnnot(j, i, dTarget, citem);
                  }
                }
                p += 1;
              }
            }
          }
        }
	    }
	    catch (Exception ex)
	    {
        // Any failure ends the whole pass and is reported to the user; target lines drawn before
        // the failure remain.
        CVError.ShowError(this, CVResourceLoader.CreateString("err_CVChartControl_ShowTargetLines"), ex);
	    }
    }

    /// <summary>
    /// Store the previous values into the chart
    /// </summary>
    /// <param name="min">The minimum value for the scale.</param>
    /// <param name="max">The maximum value for the scale.</param>
    private void StorePrevValues(ref double min, ref double max)
    {
      int i = 0;
      int j = 0;
      ArrayList subPrevValues = null;
      ArrayList chartItems = null;
      bool bShow = false;
      bool bTest = false;
      ICVChartItem citem = null;
      ICVScenario scenario = null;

      double dTemp = 0;

      chartItems = new ArrayList(_Chart.Items);

      // min and max start at 0, so the returned range always includes zero; values all between 5
      // and 9 give min 0, max 9.
      min = 0;
      max = 0;

      int iSelectedScenariosCount = 0;
      ArrayList arlScenarios = new ArrayList();
      List<DataPoint> arlFilteredDps = new List<DataPoint>();

      try
      {
        //set the list of scenarios that display data, those by Selected Scenario draws (was by
        //Item, which draws every scenario)
        if (_ChartMode == ecv_ChartMode.AllBySelectedScenario)
        {
          foreach (ICVScenario sc in _Scenarios)
          {
            if (sc.DisplayData)
            {
              arlScenarios.Add(sc);
              iSelectedScenariosCount += 1;
            }
          }
        }

        for (i = 0; i < _fxChart.Series.Count; i++)
        {
          //set boolean to false
          bShow = false;

          //determine if the previous values rely on a scenario and if so which one.
          if (_Chart.IsAttributeChart)
          {
            bShow = false;
          }
          else if (_ChartMode == ecv_ChartMode.ActiveScenario || _ChartMode == ecv_ChartMode.Scenario)
          {
            //these chart modes have a single scenario for all series.
            if (_ChangedScenario == null || _Scenario == _ChangedScenario)
            {
              bShow = true;
            }
          }
          else if (_ChartMode == ecv_ChartMode.AllByScenario)
          {
            // Series map to chart items unless the layout drawn has a series per scenario
            // (_bSeriesIsScenario; the test was the first commit's Bar3D and StackedBar, mapped to
            // Column and Stacked), so the test switches between element and scenario.
            if (!_bSeriesIsScenario)
            {
              //rely on a changed element
              try
              {
                if (chartItems.Count > i)
                {
                  citem = (ICVChartItem)chartItems[i];
                  if (_ChangedElement == null || citem.Element == _ChangedElement)
                  {
                    //indicator has changed
                    bShow = true;
                  }
                }
              }
              catch (Exception) { }
            }
            else if (_Scenarios.Count > i)
            {
              //The series relies on the changed scenario.
              scenario = (ICVScenario)_Scenarios[i];
              if (_ChangedScenario == null || scenario == _ChangedScenario)
              {
                bShow = true;
              }
            }
          }
          else if ((_ChartMode == ecv_ChartMode.AllByItem)
                || (_ChartMode == ecv_ChartMode.AllBySelectedScenario))
          {
            // A series per scenario drawn when the layout has one (was Column and Stacked)
            if (_bSeriesIsScenario)
            {
              if (_Scenarios.Count > i)
              {
                scenario = this.GetScenarioItem(i);
                if (_ChangedScenario == null || scenario == _ChangedScenario)
                {
                  bShow = true;
                }
              }
            }
            else
            {
              //The series relies on the changed element.
              try
              {
                if (chartItems.Count > i)
                {
                  citem = (ICVChartItem)chartItems[i];
                  if (_ChangedElement == null || citem.Element == _ChangedElement)
                  {
                    //indicator has changed
                    bShow = true;
                  }
                }
              }
              catch (Exception) { }
            }
          }

          //check if there are previous values in this slot, if not create one
          while (this._PrevValues.Count <= i)
          {
            _PrevValues.Add(new ArrayList());
          }
          subPrevValues = (ArrayList)_PrevValues[i];

          if (bShow)
          {//store the value that has been requested for this series
            arlFilteredDps.Clear();
            arlFilteredDps = this.FilteredDataPoints(i);

            // _originalPtCount holds the count for the most recently stored series; series not
            // stored this pass are clipped with that count.
            this._originalPtCount = arlFilteredDps.Count;
            for (j = 0; j < this._originalPtCount; j++)
            {
              bTest = false;
              if (_ChartMode == ecv_ChartMode.ActiveScenario || _ChartMode == ecv_ChartMode.Scenario)
              {
                //if the element's value that has just changed is not actually one of the elements in the chart, skip it
                if (chartItems.Count > j)
                {
                  citem = (ICVChartItem)chartItems[j];
                  if (_ChangedElement == null || _ChangedElement == citem.Element)
                  {
                    bTest = true;
                  }
                }
              }
              else if (_ChartMode == ecv_ChartMode.AllByScenario)
              {
                // points are scenarios when series are items (was Column and Stacked)
                if (!_bSeriesIsScenario)
                {
                  //if the scenario that has just changed is not actually one of the scenarios in the chart, skip it
                  if (_Scenarios.Count > j)
                  {
                    scenario = (ICVScenario)_Scenarios[j];
                    if (_ChangedScenario == null || _ChangedScenario == scenario)
                    {
                      bTest = true;
                    }
                  }
                }
                else if (chartItems.Count > j)
                {
                  citem = (ICVChartItem)chartItems[j];
                  try
                  {
                    if ((_ChangedElement == null) || (_ChangedElement == citem.Element))
                    {
                      bTest = true;
                    }
                  }
                  catch (Exception) { }
                }
              }
              else if (_ChartMode == ecv_ChartMode.AllBySelectedScenario || _ChartMode == ecv_ChartMode.AllByItem)
              {
                // points are items when series are scenarios (was Column, Stacked and Point)
                if (_bSeriesIsScenario)
                {
                  if (chartItems.Count > j)
                  {
                    citem = (ICVChartItem)chartItems[j];
                    if (_ChangedElement == null || _ChangedElement == citem.Element)
                    {
                      bTest = true;
                    }
                  }
                }
                else
                {
                  // By Selected Scenario, point j maps to the j-th scenario with DisplayData set,
                  // because hidden scenarios have no points; by Item draws every scenario (the two
                  // were the other way round).
                  if (_ChartMode == ecv_ChartMode.AllByItem && _Scenarios.Count > j)
                  {
                    scenario = (ICVScenario)_Scenarios[j];
                  }
                  else if (arlScenarios.Count > j)
                  {
                    scenario = (ICVScenario)arlScenarios[j];
                  }
                  else
                  {
                    // With no scenario for this point, only a pending null change lets the point
                    // be stored.
                    scenario = null;
                  }
                  if (_ChangedScenario == null || _ChangedScenario == scenario)
                  {
                    bTest = true;
                  }
                }
              }

              // Slots are padded with 0 so index j can be assigned; a padded slot reads as a
              // previous value of 0 until a real value is stored.
              while (subPrevValues.Count <= j)
              {
                subPrevValues.Add(0);
              }

              // Only points whose element or scenario changed overwrite their stored value, so
              // unchanged points keep the value from an earlier change.
              if (bTest && arlFilteredDps.Count > j)
              {
                dTemp = arlFilteredDps[j].YValues[0];
                if (dTemp > max)
                {
                  max = dTemp;
                }
                if (dTemp < min)
                {
                  min = dTemp;
                }
                subPrevValues[j] = dTemp;
              }
            }
          }

          //clip the series for length if necesary.
          while (subPrevValues.Count > this._originalPtCount)
          {
            //remove any elements from the array that are now removed from the chart
            subPrevValues.RemoveAt(subPrevValues.Count - 1);
          }
        }
        arlFilteredDps.Clear();
      }
      catch (Exception ex)
      {
        CVError.ShowError(this,
            new GuiException("Error storing previous values", ex, ecv_ErrorLevel.Critical));
      }
    }

    /// <summary>
    /// Removes old indicator or assumption information from tooltip and prepends new information
    /// </summary>
    /// <param name="sType">type of information to add: PREVIOUS, TARGET</param>
    /// <param name="oTag">tag data object for data point in chart series</param>
    /// <param name="sText">line ref info to display</param>
    /// <returns>The changed chart tag</returns>
    private string ResetChartTag(string sType, object oTag, string sText)
    {
      ArrayList alTemp;
      string sDelta = "";
      string sText2 = "";
      string sPrev = "";
      string sTarget = "";

      // An empty or whitespace tag gives an empty list, so the result is built from sText alone.
      if (oTag == null || Convert.ToString(oTag).Trim(' ') == "")
      {
        alTemp = new ArrayList();
      }
      else
      {
        alTemp = SplitTagString(Convert.ToString(oTag));
      }
      foreach (string oTempText in alTemp)
      {
        switch (sType)
        {
          case "TARGET":
            // Substring(0, 5) assumes every tag line is at least five characters long; a shorter
            // line throws here.
            switch ((oTempText.Substring(0, 5)))
            {
              case "Prev ":
                sPrev = oTempText;
                break;
              case "Delta":
                sDelta = oTempText;
                break;
              default:
                break;
            }
            break;
          case "PREVIOUS":
            // Lines shorter than 12 characters are compared whole, so they never match "Target
            // Value".
            string oTemp = oTempText.Length >= 12 ? oTempText.Substring(0, 12) : oTempText;
            switch (oTemp)
            {
              case "Target Value":
                sTarget = oTempText;
                break;
            }
            break;
        }
      }
      // An unknown sType returns an empty string, discarding the tag.
      switch (sType)
      {
        case "TARGET":
          // A label with no value after it, such as "Prev Value:" alone, is dropped rather than
          // shown empty.
          if (sPrev.Trim() == "" || sPrev.Trim() == "Prev Value:")
          {
            sPrev = "";
          }
          else
          {
            sPrev = sPrev.Trim();
          }
          if (sDelta.Trim() == "" || sDelta.Trim() == "Delta:")
          {
            sDelta = "";
          }
          else
          {
            sDelta = sDelta.Trim();
          }
          if (sText.Trim() == "")
          {
            sText = "";
          }
          else
          {
            sText = sText.Trim();
          }
          // Parts are joined by new lines only between non-empty parts; with Prev and text but no
          // Delta the result is "Prev ...", a new line, then the text.
          if (sPrev != "" & sDelta + sText != "")
          {
            sPrev = sPrev + Environment.NewLine;
          }
          if (sDelta != "" & sText != "")
          {
            sDelta = sDelta + Environment.NewLine;
          }
          sText2 = sPrev + sDelta + sText;
          break;
        case "PREVIOUS":

          // For PREVIOUS, the new text comes first and any existing target line is kept after it;
          // other existing lines are dropped.
          if (sTarget.Trim() == "")
          {
            sText2 = sText.Trim();
            break;
          }
          else
          {
            if (sText.Trim() != "")
            {
              sText2 = sText.Trim() + Environment.NewLine + sTarget.Trim();
            }
            else
            {
              sText2 = sTarget.Trim();
            }
          }
          break;
        default:
          break;
      }
      return sText2;
    }

    #endregion

    #region Protected Routines

    /// <summary>
    /// Whe the chart is resized, store the new height.
    /// </summary>
    /// <param name="e">EventArgs</param>
    protected override void OnSizeChanged(EventArgs e)
    {
      // While _bIgnoreResize is set, size changes do not update the stored height, so temporary
      // resizes do not overwrite it.
      if (!(_bIgnoreResize))
      {
        _iHeight = Height;
      }
      base.OnSizeChanged(e);
    }

    /// <summary>
    /// Fires when the user right clicks on the chart.
    /// </summary>
    /// <param name="e">The event object</param>
    protected override void OnMouseUp(MouseEventArgs e)
    {
      _bNewWindow = false;
      base.OnMouseUp(e);
    }

    #endregion
    #region Event Handlers

    /// <summary>
    /// Show the hidden display items.
    /// </summary>
    /// <param name="sender">The timer</param>
    /// <param name="e">Event Arguments</param>
    private void DisplayTimer_Tick(object sender, EventArgs e)
    {
      // The timer is stopped first so that one tick runs this work only once per start.
      DisplayTimer.Stop();
      if (NewChartWindow)
      {
        // Within this branch NewChartWindow is already true, so the inner test always passes.
        if (NewChartWindow) { this.ShowPrevValues(); }
        // Alerts are raised only for the single-scenario modes; in singlescenariomultipletheme
        // this needs a current scenario.
        if (_ChartMode == ecv_ChartMode.ActiveScenario)
        {
          Analysis.RaiseAlertsActivated(Alerts, InnactiveAlerts, this.ActiveScenario);
        }
        else if (_ChartMode == ecv_ChartMode.Scenario)
        {
          if (_Scenario != null)
          {
            Analysis.RaiseAlertsActivated(Alerts, InnactiveAlerts, this._Scenario);
          }
        }
        // The flag is cleared so later ticks only redraw target lines.
        NewChartWindow = false;
      }
      else
      {
        ShowTargetLines();
      }
    }

    #region Menu Event Handlers

    /// <summary>
    /// The function to enable/disable menu items.
    /// </summary>
    /// <param name="sender">The options menu</param>
    /// <param name="e">Event Arguments</param>
    private void mnuOptions_Opening(object sender, CancelEventArgs e)
    {
      mnuOptions.EnableMenuItem(ecv_ChartOptionsMenuItems.ShowPrevious, _Chart.AllowShowPreviousValues);
      mnuOptions.EnableMenuItem(ecv_ChartOptionsMenuItems.ClearPrevious, _Chart.AllowShowPreviousValues);
      mnuOptions.SetMenuItemVisibility(ecv_ChartOptionsMenuItems.VerticalLabels, _Chart.AllowShowVerticalLabels);
      mnuOptions.SetMenuItemVisibility(ecv_ChartOptionsMenuItems.OutsideLabels, _Chart.AllowShowOutsideLabels);
      mnuOptions.SetMenuItemVisibility(ecv_ChartOptionsMenuItems.ShowValues, _Chart.AllowShowValues);
      mnuOptions.SetMenuItemVisibility(ecv_ChartOptionsMenuItems.RangeMarkers, _Chart.Type == ecv_ChartType.Range);
      mnuOptions.EnableMenuItem(ecv_ChartOptionsMenuItems.ShowAssumptions, _bHasAssumptions);
      System.Windows.Forms.CheckState cs = _Chart.ShowValues ? CheckState.Checked : CheckState.Unchecked;
      mnuOptions.SetItemCheckedState(ecv_ChartOptionsMenuItems.ShowValues, cs);
      cs = _Chart.ShowLegend ? CheckState.Checked : CheckState.Unchecked;
      mnuOptions.SetItemCheckedState(ecv_ChartOptionsMenuItems.ShowLegend, cs);
      cs = _Chart.Chart3D ? CheckState.Checked : CheckState.Unchecked;
      mnuOptions.SetItemCheckedState(ecv_ChartOptionsMenuItems.ThreeD, cs);
      cs = _Chart.VerticalLabels ? CheckState.Checked : CheckState.Unchecked;
      mnuOptions.SetItemCheckedState(ecv_ChartOptionsMenuItems.VerticalLabels, cs);
      cs = _Chart.OutsideLabels ? CheckState.Checked : CheckState.Unchecked;
      mnuOptions.SetItemCheckedState(ecv_ChartOptionsMenuItems.OutsideLabels, cs);
      cs = _Chart.RangeMarkers ? CheckState.Checked : CheckState.Unchecked;
      mnuOptions.SetItemCheckedState(ecv_ChartOptionsMenuItems.RangeMarkers, cs);

      // All three property items are hidden first, then at most one is shown for the element
      // picked by the last right-click.
      mnuOptions.SetMenuItemVisibility(ecv_ChartOptionsMenuItems.IndicatorProperties, false);
      mnuOptions.SetMenuItemVisibility(ecv_ChartOptionsMenuItems.AttributeProperties, false);
      mnuOptions.SetMenuItemVisibility(ecv_ChartOptionsMenuItems.AssumptionProperties, false);
      if (_selChartElement != null)
      {
        if (_selChartElement.ComponentType == ecv_ComponentType.Assumption)
        {
          mnuOptions.SetMenuItemVisibility(ecv_ChartOptionsMenuItems.AssumptionProperties, true);
        }
        else if (_selChartElement.ComponentType == ecv_ComponentType.Indicator)
        {
          mnuOptions.SetMenuItemVisibility(ecv_ChartOptionsMenuItems.IndicatorProperties, true);
        }
        else if (_selChartElement.ComponentType == ecv_ComponentType.Attribute)
        {
          mnuOptions.SetMenuItemVisibility(ecv_ChartOptionsMenuItems.AttributeProperties, true);
        }
      }
    }

    /// <summary>
    /// The function for all menu items.
    /// </summary>
    /// <param name="sender">The option menu</param>
    /// <param name="e">The event arguments with item and state info</param>
    private void mnuOptions_OptionItemClicked(object sender, CVChartOptionsEventArgs e)
    {
      bool boolState;
      // The new state is the opposite of the item's current check state, since the click toggles
      // it.
      boolState = !(e.ItemCheckState == CheckState.Checked);
      ecv_ChartOptionsMenuItems opMenuItem = e.OptionItem;

      switch (opMenuItem)
      {
        case ecv_ChartOptionsMenuItems.FullScreen:
          OpenInNewWindow(FormWindowState.Normal);
          break;
        case ecv_ChartOptionsMenuItems.ShowPrevious:
          ShowPreviousChartValues();
          break;
        case ecv_ChartOptionsMenuItems.ClearPrevious:
          ClearPreviousValues();
          break;
        case ecv_ChartOptionsMenuItems.ShowValues:
          ShowValuesOnChart(boolState);
          break;
        case ecv_ChartOptionsMenuItems.ShowLegend:
          ShowLegendOnChart(boolState);
          break;
        case ecv_ChartOptionsMenuItems.ThreeD:
          ShowChartIn3D(boolState);
          break;
        case ecv_ChartOptionsMenuItems.VerticalLabels:
          ShowVerticalLabelsOnChart(boolState);
          break;
        case ecv_ChartOptionsMenuItems.OutsideLabels:
          ShowOutsideLabelsOnChart(boolState);
          break;
        case ecv_ChartOptionsMenuItems.RangeMarkers:
          ShowRangeMarkersOnChart(boolState);
          break;
        case ecv_ChartOptionsMenuItems.SaveImage:
          SaveChartAsImage();
          break;
        case ecv_ChartOptionsMenuItems.Properties:
          ShowChartInfo();
          break;
        case ecv_ChartOptionsMenuItems.IndicatorProperties:
          ShowProperties();
          break;
        case ecv_ChartOptionsMenuItems.AssumptionProperties:
          ShowProperties();
          break;
        case ecv_ChartOptionsMenuItems.AttributeProperties:
          ShowProperties();
          break;
        case ecv_ChartOptionsMenuItems.ShowAssumptions:
          ShowAssumptions();
          break;
      }
    }
    #endregion

    #endregion
    #region _fxChart Event Handles
    private void _ChartCtrl_MouseUp(object sender, MouseEventArgs e)
    {
      _bNewWindow = false;
    }

    private void _ChartCtrl_MouseDown(object sender, MouseEventArgs e)
    {
      int iChartIndex = -1;
      _selChartElement = null;

      // The menu is offered only for a right click, when interaction is allowed and no new window
      // is opening.
      if ((!(_bNewWindow) && e.Button == System.Windows.Forms.MouseButtons.Right) && _bAllowInteraction)
      {
        System.Windows.Forms.DataVisualization.Charting.HitTestResult result;
        result = _fxChart.HitTest(e.X, e.Y);
        if (result != null && result.Object != null)
        {
          if (result.Object is System.Windows.Forms.DataVisualization.Charting.Chart)
          {
            // A hit on the chart itself updates the current chart and chart area to those from the
            // hit test.
            _fxChart = (System.Windows.Forms.DataVisualization.Charting.Chart)result.Object;
            _chartArea = result.ChartArea;
          }

          // If DataPoint (i.e. bar) then Series = 0, Point = Selected Data Point
          // If SeriesItem (i.e. error bar line) then Series = Selected Series, Point = 0
          if (result.ChartElementType == System.Windows.Forms.DataVisualization.Charting.ChartElementType.DataPoint)
          {
            _iPoint = result.PointIndex;
            // The hit series (was 0 for every data point, so the modes that took the item from the
            // series always selected the first chart item).
            _iSeries = _fxChart.Series.IndexOf(result.Series);

            if (_Chart.IsAttributeChart)
            {
              iChartIndex = 0;
            }
            else
            {
              // The item is the point's place among the series' current values when the layout
              // drawn has a series per scenario, else the series (the mode and type branches here
              // followed the first commit's layouts); a previous-value point selects no item.
              iChartIndex = _bSeriesIsScenario ? FilteredDataPoints(_iSeries).IndexOf((DataPoint)result.Object) : _iSeries;
            }

          }
          else
          {
            iChartIndex = -1;
            _iSeries = -1;
            _iPoint = -1;
          }

          // The index is checked against the item count so a hit on a point without a matching
          // item selects nothing.
          if ((iChartIndex >= 0) && (_Chart.Items.Count > 0) && (iChartIndex < _Chart.Items.Count))
          {
            // assumes that _Chart.items is consistent with the data points, etc!
            ArrayList alChartItems = new ArrayList(_Chart.Items);
            _selChartElement = ((ICVChartItem)alChartItems[iChartIndex]).Element;
          }

          // The menu opens for any hit, even when no element was selected, so property items stay
          // hidden.
          mnuOptions.Show(_fxChart, new System.Drawing.Point(e.X, e.Y));
        }
      }

      //do this to make sure that events bubble to parent snag appropriate position
      OnMouseDown(new System.Windows.Forms.MouseEventArgs(e.Button, e.Clicks, e.X + _fxChart.Left, e.Y + _fxChart.Top, e.Delta));
    }

    private void _ChartCtrl_DoubleClick(object sender, MouseEventArgs e)
    {
      ICVAlert Al = null;
      ICVScenario Sc = null;
      int cnt;
      Annotation annotation;
      cnt = _fxChart.Annotations.Count;
      object gControl;
      for (int i = 0; i < cnt; i++)
      {
        annotation = _fxChart.Annotations[i];
        // Alert image annotations carry an object array tag with the alert at index 0 and its
        // scenario at index 1.
        if ((annotation is ImageAnnotation) && annotation.Name.StartsWith("Alert") && annotation.IsSelected)
        {
          Al = (ICVAlert)((object[])(((ImageAnnotation)annotation).Tag))[0];
          Sc = (ICVScenario)((object[])(((ImageAnnotation)annotation).Tag))[1];
          // The alerts form is shown first so GetForm returns an open list that can scroll to the
          // alert.
          _FormsMgr.ShowForm(ecv_Form.Alerts);
          gControl = _FormsMgr.GetForm(ecv_Form.Alerts);
          AlertListView AllView;
          AllView = (AlertListView)gControl;
          AllView.EnsureVisible(Al, Sc);
        }
      }
    }

    private void _ChartCtrl_DragDrop(object sender, DragEventArgs e)
    {
      // Drag coordinates are passed on unchanged apart from the chart offset, matching the
      // mouse-down translation.
      System.Windows.Forms.DragEventArgs evnt = new System.Windows.Forms.DragEventArgs(e.Data, e.KeyState, e.X + _fxChart.Left, e.Y + _fxChart.Top, e.AllowedEffect, e.Effect);
      base.OnDragDrop(evnt);
    }

    private void _ChartCtrl_DragEnter(object sender, DragEventArgs e)
    {
      System.Windows.Forms.DragEventArgs evnt = new System.Windows.Forms.DragEventArgs(e.Data, e.KeyState, e.X + _fxChart.Left, e.Y + _fxChart.Top, e.AllowedEffect, e.Effect);
      base.OnDragEnter(evnt);
      e.Effect = evnt.Effect;
    }

    private void _ChartCtrl_DragLeave(object sender, EventArgs e)
    {
      System.EventArgs evnt = System.EventArgs.Empty;
      base.OnDragLeave(evnt);
    }

    private void _ChartCtrl_DragOver(object sender, DragEventArgs e)
    {
      System.Windows.Forms.DragEventArgs evnt = new System.Windows.Forms.DragEventArgs(e.Data, e.KeyState, e.X + _fxChart.Left, e.Y + _fxChart.Top, e.AllowedEffect, e.Effect);
      base.OnDragOver(evnt);
      e.Effect = evnt.Effect;
    }

    private void _ChartCtrl_PostPaint(object sender, ChartPaintEventArgs e)
    {
    }


    #endregion
    #region Chart Resize
    /// <summary>
    /// When the chart control size is changed, the font is resized to fit.
    /// </summary>
    /// <param name="sender">The chart</param>
    /// <param name="e">Event Arguments</param>
    private void _ChartCtrl_SizeChanged(object sender, EventArgs e)
    {
      SizeText();
    }

    #endregion
    #region Analysis Event Handles
    private void _AnalysisEvents_ElementValueChanged(RenmeLix.Analysis.ICVElement element, RenmeLix.Analysis.ICVScenario Scenario)
    {
      if (_Chart != null)
      {
        // Only changes to elements in this chart mark it for refresh, but previous values are
        // flagged for any change.
        if (GUIHelper.ChartContains(_Chart, element))
        {
          _RefreshAfterUpdates = true;
        }
      }
      _bPrevValues = true;
    }

    private void _Analysis_AfterUpdates(RenmeLix.Analysis.ICVScenario Scenario)
    {
      if (_RefreshAfterUpdates)
      {
        // The Y axis is recalculated before values and lines are drawn so they use the new range.
        CalculateYAxis(Scenario, null);
        this.ShowValues();

        ShowLines();
        // Alert annotations are cleared before being shown again, so each alert appears once.
        ClearAlertAnnotations();
        ShowAlerts();
        // The refresh flag is reset only after a refresh, while the changed scenario is reset
        // after every update pass.
        _RefreshAfterUpdates = false;
      }
      //reset the following when calculations are complete
      _ChangedScenario = null;
    }

    /// <summary>
    /// Attribute charts refresh on attribute updates only when the updated scenario is displayed;
    /// no refresh flag is involved.
    /// </summary>
    private void _Analysis_AfterAttributeUpdates(RenmeLix.Analysis.ICVScenario Scenario)
    {
      if (_Chart != null && _Chart.IsAttributeChart && IsScenarioDisplayed(Scenario))
      {
        CalculateYAxis(Scenario, null);
        this.ShowValues();

        ShowLines();
        ClearAlertAnnotations();
        ShowAlerts();
      }
    }

    private void _Analysis_ComponentAdded(object sender, RenmeLix.Analysis.ComponentEventArgs e)
    {
      try
      {
        if (e.ComponentType == ecv_ComponentType.Alert)
        {
          bool bShow = false;

          if (_Chart != null)
          {
            foreach (ICVChartItem chartItem in _Chart.Items)
            {
              // A chart item whose element cannot be read is skipped instead of stopping the
              // search.
              try { if (chartItem.Element == e.Alert.LinkElement) { bShow = true; } }
              catch (System.Exception) { }
            }
          }

          if (bShow && _Chart != null)
          {
            // An alert already drawn as a chart line is not added twice.
            foreach (object chartAlert in _Chart.Lines)
            {
              if (((ICVChartLine)chartAlert).Alert == e.Alert) { bShow = false; }
            }
          }

          if(bShow) { this.AddAlertLine(e.Alert); }

        }
        else if (e.ComponentType == ecv_ComponentType.Scenario)
        {
          if (!_bIgnoreNewScenario)
          {
            if (this.Analysis != null)
            {
              // The scenario list is rebuilt from the analysis as a synchronized copy, so later
              // reads see the new scenario.
              _Scenarios = System.Collections.ArrayList.Synchronized(new System.Collections.ArrayList(this.Analysis.Scenarios));
            }
            // The new scenario becomes current when one is pending, none is set, or the mode shows
            // several scenarios.
            if ((_bNewScenarioActive || _Scenario == null || _ChartMode == ecv_ChartMode.AllByScenario ||
              _ChartMode == ecv_ChartMode.AllBySelectedScenario | _ChartMode == ecv_ChartMode.AllByItem))
            {
              // _bShown is reset before ShowValues so the chart is drawn again for the new
              // scenario.
              _bShown = false;
              _Scenario = e.Scenario;
              this.ShowValues();
              _bNewScenarioActive = false;
            }
          }
        }

      }
      catch (System.Exception)
      {
        RenmeLix.BasicUI.MessageBox.Show(this, CVResourceLoader.LoadString("err_CVChartControl_Analysis_ComponentAdded"), "Error", System.Windows.Forms.MessageBoxButtons.OK, MessageBoxIcon.Error, MessageBoxDefaultButton.Button1, null, 400, false);
      }
    }
    #endregion
  }
}
