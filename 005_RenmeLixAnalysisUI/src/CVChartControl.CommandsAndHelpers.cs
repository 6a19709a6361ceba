/*
 * Adds the chart control's commands and private helpers: info dialogs for the selection or the
 * chart, cloning the chart into a new window, exporting the rendered chart as an image, and saving
 * and restoring view state through a dictionary. The helpers map chart items and scenarios onto
 * the series and points of the DataVisualization chart. That mapping depends on the chart mode and
 * chart type. They share the _itemsInfo table, the _Scenarios list, _fxChart and _chartArea, and
 * the chart's AutoYSize, YMin, YMax and YStep settings, which decide whether the Y axis is scaled
 * automatically or fixed. SaveState and LoadState use the same keys, and LoadState restores
 * AutoYSize before rescaling so that ScaleYAxis takes the matching branch.
 */
using System;
using System.Drawing;
using System.Drawing.Imaging;
using System.Collections;
using System.Windows.Forms;
using System.Data;
using System.IO;
using ESRI.ArcGIS.Framework;
using ESRI.ArcGIS.Geodatabase;
using ESRI.ArcGIS.Geometry;
using ESRI.ArcGIS.Display;
using ESRI.ArcGIS.Carto;
using System.Collections.Generic;
using System.Windows.Forms.DataVisualization.Charting;

using RenmeLix.BasicUI;
using RenmeLix.Analysis;
using RenmeLix.Utility;
using RenmeLix.AnalysisUI;
using MessageBoxButtons = System.Windows.Forms.MessageBoxButtons;
using MessageBoxIcon = System.Windows.Forms.MessageBoxIcon;

namespace RenmeLix.AnalysisUI
{
    /// <summary>
    /// UserControl for creating and displaying the impact analysis bar charts. 
    /// </summary>
    public partial class CVChartControl : System.Windows.Forms.UserControl
    {
        #region Public Members
        /// <summary>
        /// Opens the info dialog that matches the selected element's component type, modal to the
        /// application window, and shows chart info when nothing is selected. A selected element of
        /// any other component type opens nothing.
        /// </summary>
        public void ShowProperties()
        {
            if (_selChartElement != null)
            {
                if (_selChartElement.ComponentType == ecv_ComponentType.Assumption)
                {
                    AssumptionInfo info = new AssumptionInfo();
                    info.Assumption = (ICVAssumption)_selChartElement;
                    info.ShowDialog(this._FormsMgr.AppWindow);
                }
                else if (_selChartElement.ComponentType == ecv_ComponentType.Indicator ||
                         _selChartElement.ComponentType == ecv_ComponentType.Attribute)
                {
                    IndicatorInfo info = new IndicatorInfo(_selChartElement, this._FormsMgr);
                    info.ShowDialog(this._FormsMgr.AppWindow);
                }
            }
            else ShowChartInfo();
        }
        /// <summary>
        /// Builds a second control over the same chart definition and forms manager. It copies the
        /// mode, scenario and previous values and gives it the current Y-axis bounds, then shows it
        /// in a new window. The window returned is already visible.
        /// </summary>
        public CVChartWindow OpenInNewWindow(FormWindowState winState)
        {
            CVChartWindow cvcw = new CVChartWindow(this._FormsMgr);
            CVChartControl cvcc = new CVChartControl(this._Chart, this._FormsMgr);
            cvcc.NewChartWindow = true;
            // ArrayList.Clone is a shallow copy, so the new window gets its own list but shares
            // the value objects inside it.
            cvcc.PreviousValues = (ArrayList)this.PreviousValues.Clone();
            cvcc.Scenario = this._Scenario;
            cvcc.ChartMode = this._ChartMode;
            // The live axis bounds only matter in auto mode, since ScaleYAxis otherwise applies
            // the chart's stored YMin, YMax and YStep.
            cvcc.ScaleYAxis(_chartArea.AxisY.Minimum, _chartArea.AxisY.Maximum);
            cvcw.WindowState = winState;
            cvcw.ChartControl = cvcc;
            cvcw.Show();
            return cvcw;
        }
        public void ShowAssumptions()
        {
            try
            {
                ICVScenario scenario = null;
                // Only the single-scenario modes tie the assumption list to one scenario; every
                // other mode passes null.
                if (this._ChartMode == ecv_ChartMode.ActiveScenario ||
                    this._ChartMode == ecv_ChartMode.Scenario)
                {
                    scenario = this._Scenario;
                }
                // Assumptions are gathered from the chart's items, lines and strips together.
                ArrayList assumptions = CVChartUIHelper.GetChartAssumptions(this._Chart.Items, this._Chart.Lines, this._Chart.Strips);
                CVChartUIHelper.ShowAssumptions(this._FormsMgr, assumptions, scenario);
            }
            catch (Exception ex)
            {
                GuiException gex = new GuiException("Error showing assumptions", ex, ecv_ErrorLevel.Critical);
                CVError.ShowError(this, gex);
            }
        }
        public void ShowPreviousChartValues()
        {
            // The flag is set before the redraw calls so that they include previous values, and
            // the Y axis is recalculated to fit them before the refresh.
            this._bPrevValues = true;
            ShowPrevValues();
            CalculateYAxis();
            this._fxChart.Refresh();
        }
        public void SaveChartAsImage()
        {
            string fileName = null;
            SaveFileDialog saveImageDialog = new SaveFileDialog();
            saveImageDialog.AddExtension = true;
            saveImageDialog.DefaultExt = ".bmp";
            saveImageDialog.CheckPathExists = true;
            // The suggested name is the trimmed title, plus "_" and the subtitle when there is
            // one, passed through StringMod.ValidateName with ".bmp" added. For example, title
            // "Growth " and subtitle "Two Scenarios" give "Growth_Two Scenarios" before
            // validation.
            fileName = this._Chart.Title.Trim();
            if (!string.IsNullOrEmpty(this._Chart.Subtitle))
            {
                fileName += "_" + this._Chart.Subtitle;
            }
            saveImageDialog.FileName = StringMod.ValidateName(fileName) + ".bmp";
            saveImageDialog.Filter = "Bitmap Image (*.bmp)|*.bmp|JPEG Image (*.jpg;*.jpeg)|*.jpg;*.jpeg|GIF Image (*.gif)|*.gif|PNG Image (*.png)|*.png";
            // SaveFileDialog filter indices are 1-based, so Bitmap is index 1 and reaches the
            // default branch below along with any other index.
            saveImageDialog.FilterIndex = 0;
            saveImageDialog.OverwritePrompt = true;
            saveImageDialog.ShowHelp = false;
            saveImageDialog.Title = "Save Chart Image As...";
            saveImageDialog.ValidateNames = true;

            if (saveImageDialog.ShowDialog(_FormsMgr.AppWindow) == DialogResult.OK)
            {
                fileName = saveImageDialog.FileName;
                try
                {
                    ImageFormat imageFormat = default(ImageFormat);
                    // The chosen filter, not the typed extension, decides the format, and that
                    // format's extension is appended when missing. So "chart.png" saved with the
                    // JPEG filter becomes "chart.png.jpg". The suffix test is case-sensitive.
                    switch (saveImageDialog.FilterIndex)
                    {
                        case 2:
                            if (!(fileName.EndsWith(".jpg") || fileName.EndsWith(".jpeg")))
                            {
                                fileName += ".jpg";
                            }
                            imageFormat = ImageFormat.Jpeg;
                            break;
                        case 3:
                            if (!fileName.EndsWith(".gif"))
                            {
                                fileName += ".gif";
                            }
                            imageFormat = ImageFormat.Gif;
                            break;
                        case 4:
                            if (!fileName.EndsWith(".png"))
                            {
                                fileName += ".png";
                            }
                            imageFormat = ImageFormat.Png;
                            break;
                        default:
                            if (!fileName.EndsWith(".bmp"))
                            {
                                fileName += ".bmp";
                            }
                            imageFormat = ImageFormat.Bmp;
                            break;
                    }

                    SaveImage(fileName, imageFormat);
                }
                catch (Exception ex)
                {
                    // Any failure in choosing the format or writing the file is reported with its
                    // stack trace instead of reaching the caller.
                    CVError.ShowError(this, "Error saving chart image: " + ex.Message, ex.StackTrace);
                }
            }
        }
        /// <summary>
        /// Renders the chart to an in-memory bitmap, decodes it and re-encodes it in the requested
        /// format. A path with no separator is returned whole, because LastIndexOfAny gives -1 and
        /// the substring then starts at 0.
        /// </summary>
        public string SaveImage(string sFileName, ImageFormat FileFormat)
        {
            MemoryStream converter = new MemoryStream();
            this._fxChart.SaveImage(converter, ChartImageFormat.Bmp);
            // The chart leaves the stream positioned at its end after writing, so it is rewound
            // for the Bitmap constructor to read the image from the start.
            converter.Seek(0, SeekOrigin.Begin);
            System.Drawing.Bitmap bmp = new System.Drawing.Bitmap(converter);
            bmp.Save(sFileName, FileFormat);
            converter.Close();
            bmp.Dispose();
            // Returns only the file name, with no folder, taken from after the last backslash (or slash).
            return sFileName.Substring(sFileName.LastIndexOfAny(new char[] { '\\', '/' }) + 1);
        }
        public void ShowChartInfo()
        {
            CVChartInfoController controller = new CVChartInfoController(this._FormsMgr);
            controller.ShowChartInfo(this._Chart);
        }
        /// <summary>
        /// Writes the view state under the keys LoadState reads, storing the scenario by name
        /// rather than by object. A null scenario or null list leaves its key unset, so a value
        /// already under that key in the same dictionary stays.
        /// </summary>
        public void SaveState(System.Collections.IDictionary state)
        {
            if (this.PreviousValues != null)
            {
                state["PreviousValues"] = (ArrayList)this.PreviousValues.Clone();
            }
            if (this._Scenario != null)
            {
                state["Scenario"] = this._Scenario.Name;
            }
            // The mode is stored as an int so that LoadState can unbox it with (int) and rebuild
            // the enum.
            state["ChartMode"] = (int)this._ChartMode;
            state["AutoYSize"] = this._Chart.AutoYSize;
            // The bounds are stored as boxed doubles, matching the (double) unboxing in LoadState.
            state["YMin"] = this._chartArea.AxisY.Minimum;
            state["YMax"] = this._chartArea.AxisY.Maximum;

        }
        /// <summary>
        /// Restores what SaveState wrote. Each key is optional, and a missing key leaves the
        /// current setting except for AutoYSize.
        /// </summary>
        public void LoadState(System.Collections.IDictionary state)
        {
            if (state.Contains("PreviousValues"))
            {
                // The stored list is taken as is, not cloned, so the dictionary and the control
                // share it.
                this.PreviousValues = (ArrayList)state["PreviousValues"];
            }
            if (state.Contains("Scenario"))
            {
                // The scenario is looked up first by the stored name, then by the string read as a
                // Guid, and last by the name of the document's active scenario map. If none is
                // found, the current scenario is kept.
                ICVScenario find = this.Analysis.Scenarios[state["Scenario"]];
                if (find == null)
                {
                    try
                    {
                        // new Guid throws FormatException for a string that is not a Guid, and the
                        // catch turns that into "not found" so the next fallback runs.
                        Guid sceGuid = new Guid(state["Scenario"].ToString());
                        find = this.Analysis.Scenarios[(object)sceGuid];
                    }
                    catch (Exception)
                    {
                        find = null;
                    }
                    if (find == null)
                    {
                        try
                        {
                            find = this.Analysis.Scenarios[(object)(this.Analysis.Document.ActiveScenarioMap.Name)];
                        }
                        catch
                        {
                            find = null;
                        }
                    }
                }
                if (find != null)
                {
                    this.Scenario = find;
                }
            }
            if (state.Contains("ChartMode"))
            {
                try
                {
                    // Unboxing with (int) throws if the stored value is not a boxed int, and the
                    // empty catch then keeps the current mode. Enum.ToObject does not check that
                    // the number is a defined member.
                    this.ChartMode = (ecv_ChartMode)Enum.ToObject(typeof(ecv_ChartMode), (int)state["ChartMode"]);
                }
                catch { }
            }
            if (state.Contains("AutoYSize"))
            {
                // AutoYSize has to be set before ScaleYAxis below, which chooses its automatic or
                // fixed branch from this flag.
                this._Chart.AutoYSize = Convert.ToBoolean(state["AutoYSize"]);
            }
            else
            {
                this._Chart.AutoYSize = true; //True by default for previous templates/extension state
            }
            // A rescale needs both bounds; with only one key present, the axis is left as it was.
            if (state.Contains("YMin") && state.Contains("YMax"))
            {
                double min = (double)state["YMin"];
                double max = (double)state["YMax"];
                ScaleYAxis(min, max);
            }
        }

        #endregion

        #region Private Members
        /// <summary>
        /// Builds a temporary scheme from the chart items' colors in item order and replaces it
        /// with whatever CVColorSchemes.FindMatch returns. A null match falls back to a temporary
        /// scheme built from _ScenarioColors.
        /// </summary>
        private void InitializeColorScheme()
        {
            ArrayList clarColors = new ArrayList();
            ArrayList clrItems = new ArrayList(_Chart.Items);
            Color temp;
            foreach (ICVChartItem item in clrItems)
            {
                temp = item.Color;
                clarColors.Add(temp);
            }
            _colorScheme = new CVColorScheme("~TEMP", clarColors);
            _colorScheme = CVColorSchemes.FindMatch(_colorScheme);
            if (_colorScheme == null) _colorScheme = new CVColorScheme("~TEMP", _ScenarioColors);
        }
        /// <summary>
        /// Bar and Column both become Column, Stacked becomes StackedColumn and Range becomes
        /// RangeColumn. None and any value not listed keep the initial Point.
        /// </summary>
        private System.Windows.Forms.DataVisualization.Charting.SeriesChartType ChartTypeToGallery(ecv_ChartType ChartType)
        {
            System.Windows.Forms.DataVisualization.Charting.SeriesChartType ChChartType = System.Windows.Forms.DataVisualization.Charting.SeriesChartType.Point;
            switch (ChartType)
            {
                case ecv_ChartType.Bar:
                case ecv_ChartType.Column:
                    ChChartType = System.Windows.Forms.DataVisualization.Charting.SeriesChartType.Column;
                    break;
                case ecv_ChartType.Pie:
                    ChChartType = System.Windows.Forms.DataVisualization.Charting.SeriesChartType.Pie;
                    break;
                case ecv_ChartType.Point:
                    ChChartType = System.Windows.Forms.DataVisualization.Charting.SeriesChartType.Point;
                    break;
                case ecv_ChartType.Line:
                    ChChartType = System.Windows.Forms.DataVisualization.Charting.SeriesChartType.Line;
                    break;
                case ecv_ChartType.Doughnut:
                    ChChartType = System.Windows.Forms.DataVisualization.Charting.SeriesChartType.Doughnut;
                    break;
                case ecv_ChartType.Stacked:
                    ChChartType = System.Windows.Forms.DataVisualization.Charting.SeriesChartType.StackedColumn;
                    break;
                case ecv_ChartType.Range:
                    ChChartType = System.Windows.Forms.DataVisualization.Charting.SeriesChartType.RangeColumn;
                    break;
                case ecv_ChartType.None:
                    break;
            }
            return ChChartType;
        }
        
        // Excludes previous value points
        private List<DataPoint> FilteredDataPoints(int iSeries)
        {
            List<DataPoint> temp = new List<DataPoint>();
            // Previous-value points are those whose custom properties text contains "PreVal". A
            // series index past the end gives an empty list instead of throwing.
            if (this._fxChart.Series.Count > iSeries)
            {
                foreach (DataPoint fxPoint in this._fxChart.Series[iSeries].Points)
                {
                    if (!fxPoint.CustomProperties.Contains("PreVal"))
                    {
                        temp.Add(fxPoint);
                    }
                }
            }
            return temp;
        }
        /// <summary>
        /// Positions count only current-value points, so item index 2 is the third non-PreVal point
        /// even when previous-value points sit between them. An index out of range gives null.
        /// </summary>
        private DataPoint GetDataPoint(int seriesIndx, int itemIndx)
        {
            List<DataPoint> dataPoints = FilteredDataPoints(seriesIndx);
            if (dataPoints.Count > itemIndx)
            {
                return dataPoints[itemIndx];
            }
            return null;
        }
        /// <summary>
        /// Rounds a value to one significant digit and divides it by Divisions. For example, 250 is
        /// divided by powers of ten until it falls below 1, giving 0.25 at lstep 1000. Then
        /// (0.25+0.01)*10 = 2.6 rounds to 3, so 3*1000/10 = 300, and 10 divisions give a step of
        /// 30.
        /// </summary>
        private double GetDefaultStep(double theValue, int Divisions)
        {
            try
            {
                double lstep = 0;
                double dValue = 0;
                double Values = 0;
                int i = 0;
                Values = theValue;
                i = 0;
                lstep = 1;

                while (Values >= 1)
                {
                    i++;
                    lstep = Math.Pow(10, i);
                    Values = theValue / lstep;
                }

                // Convert.ToInt32 rounds to the nearest integer instead of truncating, and the
                // added 0.01 becomes 0.1 after scaling, so 0.245 gives 2.55 and rounds to 3. A
                // value below 1 skips the loop, so 0.5 gives 5 at lstep 1 and comes back as 0.5.
                dValue = Convert.ToDouble((Convert.ToInt32((Values + 0.01) * 10)));

                // A value too small to round to a nonzero digit, such as 0.001 giving 0.11 and so
                // 0, is kept unrounded.
                if (dValue == 0)
                {
                    dValue = theValue;
                }
                else
                {
                    dValue = (dValue * lstep) / 10;
                }

                return dValue / Divisions;
            }
            catch (Exception ex)
            {
                // After showing the error the method returns 0.
                CVError.ShowError(this, CVResourceLoader.CreateString("err_GetDefaultStep", new string[] { Convert.ToString(theValue) }), ex);
            }
            return 0.0;
        }
        /// <summary>
        /// Only assumptions and indicators yield a numeric value for the scenario; any other
        /// component type, attributes included, gives 0.
        /// </summary>
        private double GetElementValue(ICVElement element, ICVScenario scenario)
        {
            if (element.ComponentType == ecv_ComponentType.Assumption)
            {
                return ((ICVAssumption)element).GetValue(scenario).AsNumber();
            }
            else if (element.ComponentType == ecv_ComponentType.Indicator)
            {
                return ((ICVIndicator)element).GetValue(scenario).AsNumber();
            }
            return 0;
        }
        private double[] GetChartItemValues(ICVChartItem chartItem, ICVScenario scenario)
        {
            // Infinite and NaN entries are replaced by 0 in the array GetScenarioValues returned,
            // so the chart only receives finite numbers.
            double[] result = chartItem.GetScenarioValues(scenario, true);
            for (int i = 0; i < result.Length; i++)
            {
                if (Double.IsInfinity(result[i]) || Double.IsNaN(result[i]))
                {
                    result[i] = 0;
                }
            }
            return result;
        }
        /// <summary>
        /// _itemsInfo holds one row per scenario, and each row is indexed by item. Single-scenario
        /// modes keep only row 0 and ignore iScenario. A missing row gives null, while an item
        /// index past the row's length throws.
        /// </summary>
        private ChartItemInfo GetItemInfo(int iScenario, int iItem)
        {
            if (_ChartMode == ecv_ChartMode.ActiveScenario || _ChartMode == ecv_ChartMode.Scenario)
            {
                if (_itemsInfo.Count > 0)
                {
                    return (ChartItemInfo)((ArrayList)_itemsInfo[0])[iItem];
                }
            }
            else
            {
                if (_itemsInfo.Count > iScenario)
                {
                    return (ChartItemInfo)((ArrayList)_itemsInfo[iScenario])[iItem];
                }
            }
            return null;
        }
        /// <summary>
        /// Returns the 1-based position of the scenario in _Scenarios, matched by name. With A,
        /// Base, C, scenario C gives 3. A scenario not in the list runs the loop to its end,
        /// leaving i at 3, past the last index, so the base scenario's position 2 is returned
        /// instead. With no base scenario in the list, that case gives 1.
        /// </summary>
        private int GetScenarioIndex(ICVScenario aScenario)
        {
            int i = 0;
            int bIndx = 0;
            foreach (ICVScenario fxScenario in _Scenarios)
            {
                if (fxScenario.Name == this.Analysis.Scenarios.BaseScenario.Name)
                {
                    bIndx = i;
                }
                if (fxScenario.Name == aScenario.Name)
                {
                    break;
                }
                i += 1;
            }
            if (i > _Scenarios.Count - 1)
            {
                i = bIndx;
            }
            return i + 1; //'Charts are 1 based
        }
        /// <summary>
        /// The scenario drawn at that index: by Selected Scenario counts only the scenarios with
        /// DisplayData set, as it draws them (every scenario was counted). An index past the end
        /// returns the last scenario, and an empty list returns the base scenario. A null
        /// _Scenarios also gives the base scenario.
        /// </summary>
        private ICVScenario GetScenarioItem(int iScenario)
        {
            int i = 0;
            ICVScenario scenario = null;
            ICVScenario fxScenario = null;
            if (_Scenarios == null) { return this.Analysis.Scenarios.BaseScenario; }
            foreach (object currentScenario in _Scenarios)
            {
                // In By Selected Scenario mode, skipped scenarios do not advance i. With A shown,
                // B hidden and C shown, index 1 gives C.
                if (_ChartMode == ecv_ChartMode.AllBySelectedScenario && !((ICVScenario)currentScenario).DisplayData)
                    continue;
                scenario = (ICVScenario)currentScenario;
                if (i == iScenario)
                    break;
                i += 1;
            }
            if (scenario == null)
            {
                fxScenario = this.Analysis.Scenarios.BaseScenario;
            }
            else
            {
                fxScenario = scenario;
            }
            return fxScenario;
        }
        /// <summary>
        /// By Selected Scenario counts only the scenarios with DisplayData set, the other modes
        /// every scenario, as they are drawn (the two were the other way round).
        /// </summary>
        private int GetScenarioDisplayCount()
        {
            int display = 0;
            if (this._ChartMode != ecv_ChartMode.AllBySelectedScenario)
            {
                display = this._Scenarios.Count;
            }
            else
            {
                foreach (ICVScenario scenario in this._Scenarios)
                {
                    if (scenario.DisplayData)
                    {
                        display += 1;
                    }
                }
            }
            return display;
        }
        /// <summary>
        /// The single-scenario modes show only the current scenario, compared by reference. By
        /// Selected Scenario shows every scenario, and All by Scenario and All by Item show those
        /// with DisplayData set. None and any other value show nothing.
        /// </summary>
        private bool IsScenarioDisplayed(ICVScenario scenario)
        {
            bool ret = false;
            switch (this._ChartMode)
            {
                case ecv_ChartMode.ActiveScenario:
                case ecv_ChartMode.Scenario:
                    ret = (scenario == this._Scenario);
                    break;
                case ecv_ChartMode.AllBySelectedScenario:
                    ret = true;
                    break;
                case ecv_ChartMode.AllByScenario:
                case ecv_ChartMode.AllByItem:
                    ret = scenario.DisplayData;
                    break;
                case ecv_ChartMode.None:
                default:
                    ret = false;
                    break;
            }
            return ret;
        }
        /// <summary>
        /// In auto mode, clears the bounds, lets the chart compute its own scale and pads it so the
        /// data range fits. Otherwise it applies the chart's stored YMin, YMax and YStep and
        /// ignores the arguments. Every chart area is treated the same way.
        /// </summary>
        private void ScaleYAxis(double min, double max)
        {
            double tickSize = 0;
            foreach (System.Windows.Forms.DataVisualization.Charting.ChartArea area in this._fxChart.ChartAreas)
            {
                if (_Chart.AutoYSize)
                {
                    // NaN bounds and a zero interval put the axis back on automatic before
                    // RecalculateAxesScale computes the new scale.
                    area.AxisY.Minimum = double.NaN;
                    area.AxisY.Maximum = double.NaN;
                    area.AxisY.Interval = 0;
                    area.AxisY.IntervalAutoMode = System.Windows.Forms.DataVisualization.Charting.IntervalAutoMode.VariableCount;
                    area.RecalculateAxesScale();
                    bool resetFormat = false;
                    // The padding is the larger of 20% of the major tick interval and 2% of the
                    // data range. Data from 0 to 100 with ticks every 20 gives max(4, 2) = 4, so
                    // an automatic maximum at or below 100 becomes 104.
                    tickSize = Math.Max(area.AxisY.MajorTickMark.Interval * .2, (max - min) * .02);
                    if (area.AxisY.Maximum <= max)
                    {
                        area.AxisY.Maximum = max + tickSize;
                        resetFormat = true;
                    }
                    // The minimum is padded when the automatic one lies above the data minimum, or
                    // sits exactly on a nonzero minimum. An automatic minimum of 0 with a data
                    // minimum of 0 stays, which keeps the zero baseline.
                    if (area.AxisY.Minimum > min || (area.AxisY.Minimum == min && min != 0))
                    {
                        area.AxisY.Minimum = min - tickSize;
                        resetFormat = true;
                    }
                    //When auto scaling 
                    //see if we have large numbers to adjust the number format accordlingly
                    if (resetFormat)
                    {
                        // The label format only changes when a bound was padded; otherwise the
                        // previous format remains.
                        if (Math.Abs(area.AxisY.Maximum) > 999 || Math.Abs(area.AxisY.Minimum) > 999)
                        {
                            area.AxisY.LabelStyle.Format = "N0"; //no decimals when were over 999
                        }
                        else
                        {
                            // The decimal count comes from the chart setting, so 2 gives "N2".
                            area.AxisY.LabelStyle.Format = "N" + _Chart.Decimals.ToString();
                        }
                    }
                }
                else
                {
                    area.AxisY.Minimum = _Chart.YMin;
                    area.AxisY.Maximum = _Chart.YMax;
                    area.AxisY.Interval = _Chart.YStep;
                    area.AxisY.IntervalAutoMode = System.Windows.Forms.DataVisualization.Charting.IntervalAutoMode.FixedCount;
                }


            }
        }
        /// <summary>
        /// Series and point indices are swapped according to mode and chart type. Stacked columns
        /// use the item as the series, even in the single-scenario modes.
        /// </summary>
        private void SetItemColor(int iScenario, int iItem, Color col)
        {
            // The item's RGB is kept and its alpha replaced by _transp.
            Color tempColor = Color.FromArgb(_transp, col);
            DataPoint fxPoint = null;

            if (_Chart.Type == ecv_ChartType.Column ||
                _Chart.Type == ecv_ChartType.Bar || _Chart.Type == ecv_ChartType.Line ||
                _Chart.Type == ecv_ChartType.Point || _Chart.Type == ecv_ChartType.Stacked || _Chart.Type == ecv_ChartType.Range)
            {
                // For column, line and point types, single-scenario modes (Stacked excepted) and
                // All by Item find the point as series iScenario, point iItem. The By Scenario
                // modes and every stacked chart use series iItem, point iScenario. These lookups
                // skip previous-value points, and a missing point is ignored.
                if ((_ChartMode == ecv_ChartMode.ActiveScenario || _ChartMode == ecv_ChartMode.Scenario) &&
                    _Chart.Type != ecv_ChartType.Stacked)
                {
                    fxPoint = GetDataPoint(iScenario, iItem);
                }
                else if (_ChartMode == ecv_ChartMode.AllByItem)
                {
                    fxPoint = GetDataPoint(iScenario, iItem);
                }
                else if (_ChartMode == ecv_ChartMode.AllBySelectedScenario || _ChartMode == ecv_ChartMode.AllByScenario || _Chart.Type == ecv_ChartType.Stacked)
                {
                    fxPoint = GetDataPoint(iItem, iScenario);
                }
                if (fxPoint != null) { fxPoint.Color = tempColor; }
            }
            else if (_Chart.Type == ecv_ChartType.Pie || _Chart.Type == ecv_ChartType.Doughnut)
            {
                // Pie and doughnut points are indexed directly, previous-value points included,
                // and an index out of range throws. Unlike the column branch, All by Item uses
                // series iItem here.
                if (_ChartMode == ecv_ChartMode.ActiveScenario || _ChartMode == ecv_ChartMode.Scenario)
                {
                    _fxChart.Series[iScenario].Points[iItem].Color = tempColor;
                }
                else if (_ChartMode == ecv_ChartMode.AllByItem)
                {
                    _fxChart.Series[iItem].Points[iScenario].Color = tempColor;
                }
                else if (_ChartMode == ecv_ChartMode.AllBySelectedScenario || _ChartMode == ecv_ChartMode.AllByScenario)
                {
                    _fxChart.Series[iScenario].Points[iItem].Color = tempColor;
                }
            }
            // The chart is refreshed on every call, even when no point was found.
            this._fxChart.Refresh();
        }
        /// <summary>
        /// Stores item info in the layout GetItemInfo reads, padding new rows with nulls to the
        /// item count so assignment by item index fits. With 4 items and iScenario 2 on an empty
        /// table, rows 0 to 2 of four nulls each are added before slot iItem of row 2 is set.
        /// </summary>
        private void SetItemInfo(int iScenario, int iItem, ChartItemInfo info)
        {
            if (_ChartMode == ecv_ChartMode.ActiveScenario || _ChartMode == ecv_ChartMode.Scenario)
            {
                ArrayList list;
                // Single-scenario modes create row 0 only once and afterwards overwrite its slots,
                // ignoring iScenario.
                if (_itemsInfo.Count == 0)
                {
                    //ADD ARRAYLIST.
                    list = new ArrayList();
                    while (list.Count < this._Chart.Items.Count)
                    {
                        list.Add(null);
                    }
                    _itemsInfo.Add(list);
                }

                ((ArrayList)_itemsInfo[0])[iItem] = info;
                return;
            }
            while (this._itemsInfo.Count <= iScenario)
            {

                ArrayList list = new ArrayList();
                while (list.Count < this._Chart.Items.Count)
                {
                    list.Add(null);
                }
                _itemsInfo.Add(list);
            }
            ((ArrayList)_itemsInfo[iScenario])[iItem] = info;
        }
        private void SetMax(double max)
        {
            // Layout is suspended around the bound change and resumed afterwards.
            _fxChart.SuspendLayout();
            _chartArea.AxisY.Maximum = max;
            _fxChart.ResumeLayout();
        }
        private void SetMin(double min)
        {
            _fxChart.SuspendLayout();
            _chartArea.AxisY.Minimum = min;
            _fxChart.ResumeLayout();
        }
        /// <summary>
        /// When vertical labels are requested and the first series is a column series, point labels
        /// turn to 90 degrees with smart labels off. Otherwise every series returns to 0 degrees
        /// with smart labels on. Nothing changes while the first series is missing or has no
        /// points.
        /// </summary>
        private void SetPointLabelAxis()
        {
            try
            {

                double tLim = 0;

                ArrayList tempItems = null;
                tempItems = new ArrayList(this._Chart.Items);

                if (_fxChart.Series.Count > 0 && _fxChart.Series[0].Points.Count > 0)
                {
                    if ((_Chart.VerticalLabels && _fxChart.Series[0].ChartType == System.Windows.Forms.DataVisualization.Charting.SeriesChartType.Column))
                    {
                        if (_Chart.YMax > _Chart.YMin)
                        {
                            tLim = _Chart.YMax;
                        }
                        else
                        {
                            tLim = _Chart.YMin;
                        }
                        // The rotation is only applied when the chart has items.
                        if (tempItems.Count > 0)
                        {
                            foreach (System.Windows.Forms.DataVisualization.Charting.Series serie in _fxChart.Series)
                            {
                                serie.LabelAngle = 90;
                                serie.SmartLabelStyle.Enabled = false;
                            }
                        }
                    }
                    else
                    {
                        for (int i = 0; i < _fxChart.Series.Count; i++)
                        {
                            _fxChart.Series[i].SmartLabelStyle.Enabled = true;
                            _fxChart.Series[i].LabelAngle = 0;
                        }
                    }
                }
            }
            catch (Exception ValEx)
            {
                // Errors are shown in a message box with their stack trace instead of being
                // thrown.
                RenmeLix.BasicUI.MessageBox.Show(this,
                        "Error updating chart display: " + ValEx.Message,
                        "Error",
                        MessageBoxButtons.OK,
                        MessageBoxIcon.Error,
                        MessageBoxDefaultButton.Button1,
                        ValEx.StackTrace,
                        400);
            }
        }
        /// <summary>
        /// Sets the Y interval only when AutoYSize is off. The current range is taken from the
        /// axis, and ystep is kept when it gives fewer than maxdivisions divisions of that range.
        /// Otherwise a rounded default of about ten divisions is used.
        /// </summary>
        private void SetStep(double ystep, double maxdivisions)
        {
            if (!_Chart.AutoYSize)
            {
                double range = Math.Abs(_chartArea.AxisY.Maximum - _chartArea.AxisY.Minimum);
                _fxChart.SuspendLayout();
                // For a range of 0 to 1000 with 20 maxdivisions, the step must exceed 50. A step
                // of 100 is kept, while 10 is replaced by GetDefaultStep(1000, 10), which is 100.
                if (ystep > range / maxdivisions)
                {
                    _chartArea.AxisY.Interval = ystep;
                }
                else
                {
                    _chartArea.AxisY.Interval = GetDefaultStep(range, 10);
                }
                _chartArea.AxisY.IntervalAutoMode = System.Windows.Forms.DataVisualization.Charting.IntervalAutoMode.FixedCount;
            }
            _fxChart.ResumeLayout();
        }
        #endregion
    }
}
