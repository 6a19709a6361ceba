/*
 * Keeps the EditChart preview chart (_TempChart) in step with the dialog's controls, and holds the
 * form's load, tab and control event handlers. The handlers read checkboxes, combos and text boxes
 * and then call the label, annotation, range-marker and alert-line methods here, which write
 * straight into the chart's series and Annotations collection. Annotations are found again by
 * name: "targetitem: series:point" for target dashes and error bars, and "range1:" or "range2:"
 * prefixes for range markers. Because of this, a later call can replace or remove what an earlier
 * one drew. Most handlers do nothing while _bIgnoreChanges is set, so that text and selections the
 * code sets itself do not start a redraw.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Drawing;
using System.Windows.Forms;
using RenmeLix.Analysis;
using RenmeLix.BasicUI;
using RenmeLix.Utility;
using MessageBoxButtons = System.Windows.Forms.MessageBoxButtons;
using MessageBoxIcon = System.Windows.Forms.MessageBoxIcon;

namespace RenmeLix.AnalysisUI
{
	public partial class EditChart : Form
	{
		/// <summary>
		/// Applies the value-label settings to every series and then refreshes the point label
		/// axis. Example: txtDecimals "3" gives the format "{P3}" on a pie chart and "N3" on any
		/// other chart type.
		/// </summary>
		private void UpdateDisplayValues()
		{
			// Two decimals are used whenever the text box does not hold a number.
			int nDecimal = 2;

			if (Microsoft.VisualBasic.Information.IsNumeric(this.txtDecimals.Text))
				nDecimal = Convert.ToInt32(this.txtDecimals.Text);

			string strFormat = "";

			// Only series 0 decides the format for all series. Pie and doughnut formats carry
			// their own braces because they are appended straight after the #PERCENT keyword,
			// while the bare "N" format is used as LabelFormat and inside the #VALY braces.
			if (this._TempChart.Series[0].ChartType == System.Windows.Forms.DataVisualization.Charting.SeriesChartType.Pie || this._TempChart.Series[0].ChartType == System.Windows.Forms.DataVisualization.Charting.SeriesChartType.Doughnut)
				strFormat = "{P" + nDecimal + "}";
			else
				strFormat = "N" + nDecimal;

			foreach (System.Windows.Forms.DataVisualization.Charting.Series aSeries in this._TempChart.Series)
			{
				// pie labels
				if (this.chkOutsideLabels.Checked)
				{
					// The pie label style is written on every series whatever the chart type. The
					// else branch further down can still override it with "Disabled".
					aSeries["PieLabelStyle"] = "Outside";
					aSeries["PieLineColor"] = "Black";
				}
				else
				{
					aSeries["PieLabelStyle"] = "Inside";
				}

				// marker/label labels
				if (this.chkDisplayValues.Checked && !this._isAttrChart)
				{
					aSeries.IsValueShownAsLabel = true;

					// Picks the label template. Pie or doughnut gives "#PERCENT{P2}". A range
					// chart with two Y values gives a two-line "#VALY{N2} - \n#VALY2{N2}". Every
					// other case leaves Label empty, so the value shown through
					// IsValueShownAsLabel is formatted by LabelFormat.
					if (this._TempChart.Series[0].ChartType == System.Windows.Forms.DataVisualization.Charting.SeriesChartType.Pie || this._TempChart.Series[0].ChartType == System.Windows.Forms.DataVisualization.Charting.SeriesChartType.Doughnut)
						aSeries.Label = "#PERCENT" + strFormat;
					else if (this._ChartType == ecv_ChartType.Range && this._TempChart.Series[0].YValuesPerPoint == 2)
						aSeries.Label = "#VALY{" + strFormat + "} - \n#VALY2{" + strFormat + "}";
					else
						aSeries.Label = "";

					aSeries.LabelFormat = strFormat;
					aSeries.SmartLabelStyle.Enabled = true;
					aSeries.SmartLabelStyle.AllowOutsidePlotArea = System.Windows.Forms.DataVisualization.Charting.LabelOutsidePlotAreaStyle.Partial;
					aSeries.SmartLabelStyle.CalloutLineAnchorCapStyle = System.Windows.Forms.DataVisualization.Charting.LineAnchorCapStyle.Arrow;
					aSeries.SmartLabelStyle.CalloutLineColor = System.Drawing.Color.FromKnownColor(System.Drawing.KnownColor.Black);
					aSeries.SmartLabelStyle.CalloutLineWidth = 1;
					aSeries.SmartLabelStyle.CalloutStyle = System.Windows.Forms.DataVisualization.Charting.LabelCalloutStyle.None;
					// The OR adds Center to the directions already allowed instead of replacing
					// them.
					aSeries.SmartLabelStyle.MovingDirection |= System.Windows.Forms.DataVisualization.Charting.LabelAlignmentStyles.Center;
				}
				else
				{
					// When values are hidden, this also switches off pie labels, overriding the
					// Outside or Inside style set above.
					aSeries["PieLabelStyle"] = "Disabled";
					aSeries.IsValueShownAsLabel = false;
					aSeries.Label = "";
				}
			}

			this.SetPointLabelAxis();
		}

		/// <summary>
		/// Merges chart lines that share the same scenario value into a single tooltip. Example:
		/// lines A=5, B=5 and C=7 give "5 - A, B" on one annotation and "7 - C" on C's annotation.
		/// </summary>
		private void UpdateThresholdLabels()
		{
			try
			{
				// Lines already folded into an earlier group are kept here, so each group of equal
				// values is labelled only once.
				System.Collections.ArrayList seenLines = new System.Collections.ArrayList();
				string strLabel = null;

				ICollection collection = FilterLinesCollection<GUIChartLine>();

				foreach (GUIChartLine aLine in collection)
				{
					strLabel = "";
					if (!seenLines.Contains(aLine))
					{
						string strName = aLine.ChartLineName;

						System.Windows.Forms.DataVisualization.Charting.LineAnnotation aThresholdLabel = this._TempChart.Annotations.FindByName(strName) as System.Windows.Forms.DataVisualization.Charting.LineAnnotation;
						double dValue = aLine.GetScenarioValue(this.DisplayScenario);
						strLabel = dValue + " - " + aLine.Label;

						foreach (GUIChartLine aLine2 in collection)
						{
							// don't test against the same line, and compare the values of the lines
							if ((aLine2 != aLine) && (aLine2.GetScenarioValue(this.DisplayScenario) == dValue))
							{
								strLabel = strLabel + ", " + aLine2.Label;
								seenLines.Add(aLine2);
								strName = aLine2.ChartLineName;

								System.Windows.Forms.DataVisualization.Charting.LineAnnotation temp = this._TempChart.Annotations.FindByName(strName) as System.Windows.Forms.DataVisualization.Charting.LineAnnotation;

								if (temp != null)
								{
									// The tooltip goes to the annotation of the last matching line
									// that has one. In the example above it lands on B's
									// annotation, and A's annotation keeps whatever tooltip it
									// already had.
									aThresholdLabel = temp;
								}
							}
						}

						if (aThresholdLabel != null)
							aThresholdLabel.ToolTip = strLabel;

						seenLines.Add(aLine);
					}
				}
			}
			catch (Exception exc)
			{
				// An exception ends the pass and shows a localized error; tooltips set before the
				// failure stay in place.
				RenmeLix.BasicUI.CVError.ShowError((System.Windows.Forms.IWin32Window)this, CVResourceLoader.LoadString("err_EditChart_UpdateThresholdLabels"), exc);
			}
		}

		/// <summary>
		/// Only records the target on the item, using the element and number chosen in
		/// cboTargetPosition; no annotation is drawn here.
		/// </summary>
		private void AddTargetLine(GUIChartItem item, RenmeLix.Analysis.ecv_ChartItemTarget type)
		{
			item.SetTargetPosition(type, cboTargetPosition.SelectedItemAsElement, cboTargetPosition.SelectedItemAsNumber);
		}

		/// <summary>
		/// The index is used as a point index in series 0. This matches the names built by the
		/// AddTarget*Annot methods when they are called with series 0.
		/// </summary>
		private void RemoveTargetLine(GUIChartItem item, int index)
		{
			item.ClearTarget();

			this.RemoveTargetLineAnnot(index, 0);
		}

		private void RemoveTargetLineAnnot(int iPoint, int iSeries)
		{
			// Dash lines and error bars share this name, so each point holds at most one target
			// annotation. Example: point 3 of series 0 gives "targetitem: 0:3".
			string strName = "targetitem: " + iSeries + ":" + iPoint;
			System.Windows.Forms.DataVisualization.Charting.Annotation aLine = this._TempChart.Annotations.FindByName(strName);
			if (aLine != null)
				this._TempChart.Annotations.Remove(aLine);
		}

		/// <summary>
		/// Draws a dashed horizontal target line at y over the given point. It returns false if any
		/// step throws, for example when the series or point index is out of range; a newly added
		/// annotation may already be in the chart by then.
		/// </summary>
		private bool AddTargetDashLineAnnot(int iPoint, double y, int iSeries, System.Drawing.Color color, string label)
		{
			try
			{
				string strName = "targetitem: " + iSeries + ":" + iPoint;
				System.Windows.Forms.DataVisualization.Charting.Annotation aLine = this._TempChart.Annotations.FindByName(strName);
				System.Windows.Forms.DataVisualization.Charting.HorizontalLineAnnotation hline = null;

				// A missing name gives null from FindByName, and Contains(null) is false, so that
				// case falls through to creating a new line.
				if (this._TempChart.Annotations.Contains(aLine))
				{
					if (aLine is System.Windows.Forms.DataVisualization.Charting.HorizontalLineAnnotation)
						hline = (System.Windows.Forms.DataVisualization.Charting.HorizontalLineAnnotation)aLine;
					else
					{
						// An annotation of another kind under the same name, such as an error-bar
						// group, is replaced so that the name stays unique.
						this._TempChart.Annotations.Remove(aLine);
						hline = new System.Windows.Forms.DataVisualization.Charting.HorizontalLineAnnotation();
						hline.Name = strName;
						this._TempChart.Annotations.Add(hline);
					}
				}
				else
				{
					hline = new System.Windows.Forms.DataVisualization.Charting.HorizontalLineAnnotation();
					hline.Name = strName;
					this._TempChart.Annotations.Add(hline);
				}

				hline.LineColor = color;
				hline.LineDashStyle = System.Windows.Forms.DataVisualization.Charting.ChartDashStyle.Dash;
				hline.LineWidth = 2;
				hline.Alignment = System.Drawing.ContentAlignment.MiddleCenter;
				hline.AnchorAlignment = System.Drawing.ContentAlignment.MiddleCenter;
				// Anchoring to the data point makes the line follow that point, and AnchorY moves
				// it to the target value in Y-axis units.
				hline.AnchorDataPoint = this._TempChart.Series[iSeries].Points[iPoint];
				hline.AnchorY = (double)y;
				hline.ToolTip = label + "\nItem Target: " + y;
				hline.ClipToChartArea = this._TempChart.ChartAreas[0].Name;
				// With relative sizing off, Width 0.3 is measured in X-axis units, so the dash
				// spans 0.3 of a category centred on the point.
				hline.IsSizeAlwaysRelative = false;

				hline.Width = 0.3;
				return true;
			}
			catch (Exception)
			{
				return false;
			}
		}

		/// <summary>
		/// Draws an I-shaped error bar of plus or minus x around a point: an annotation group with
		/// one vertical line and two caps. Example: x=1.5 gives a group 3 axis units tall with the
		/// tooltip "label\n+/- 1.5". Exceptions are swallowed.
		/// </summary>
		private void AddTargetErrorLineAnnot(int iPoint, int iSeries, double x, System.Drawing.Color color, string label)
		{
			try
			{
				string strName = "targetitem: " + iSeries + ":" + iPoint;
				System.Windows.Forms.DataVisualization.Charting.Annotation aLine = this._TempChart.Annotations.FindByName(strName);
				System.Windows.Forms.DataVisualization.Charting.AnnotationGroup group = null;

				// A zero margin means no bar, so any annotation under this name is removed and
				// nothing is drawn.
				if (x == 0)
				{
					if (aLine != null)
						this._TempChart.Annotations.Remove(aLine);
					return;
				}

				if (aLine != null)
				{
					if (aLine is System.Windows.Forms.DataVisualization.Charting.AnnotationGroup)
					{
						group = (System.Windows.Forms.DataVisualization.Charting.AnnotationGroup)aLine;
						// A reused group is emptied first; otherwise the three lines would be
						// added a second time.
						group.Annotations.Clear();
					}
					else
					{
						this._TempChart.Annotations.Remove(aLine);

						group = new System.Windows.Forms.DataVisualization.Charting.AnnotationGroup();
						group.Name = strName;
						this._TempChart.Annotations.Add(group);
					}
				}
				else
				{
					group = new System.Windows.Forms.DataVisualization.Charting.AnnotationGroup();
					group.Name = strName;
					this._TempChart.Annotations.Add(group);
				}

				// If the value is rejected, the group stays in the chart with no children and no
				// settings.
				if (this.ValidateErrorBarValue((double)x))
				{
					group.IsSizeAlwaysRelative = false;
					group.AnchorAlignment = System.Drawing.ContentAlignment.MiddleCenter;
					group.AnchorDataPoint = this._TempChart.Series[iSeries].Points[iPoint];
					// The height covers x above and x below the point, and MiddleCenter alignment
					// centres the group on the point.
					group.Height = (double)(x * 2);
					group.Width = 0.4;

					group.SmartLabelStyle.Enabled = true;
					group.SmartLabelStyle.IsOverlappedHidden = false;
					group.SmartLabelStyle.MaxMovingDistance = 0;
					group.ToolTip = label + "\n" + "+/- " + x;

					group.ClipToChartArea = this._TempChart.ChartAreas[0].Name;

					System.Windows.Forms.DataVisualization.Charting.VerticalLineAnnotation line = new System.Windows.Forms.DataVisualization.Charting.VerticalLineAnnotation();
					line.LineDashStyle = System.Windows.Forms.DataVisualization.Charting.ChartDashStyle.Solid;
					line.LineWidth = 1;
					line.LineColor = color;
					// Child coordinates are percents of the group. The vertical line runs full
					// height at the middle, and the caps run from 25 to 75 across at the top (Y=0)
					// and at the bottom (Y=100).
					line.X = 50;
					line.Y = 0;
					line.Height = 100;
					group.Annotations.Add(line);

					System.Windows.Forms.DataVisualization.Charting.HorizontalLineAnnotation line2 = new System.Windows.Forms.DataVisualization.Charting.HorizontalLineAnnotation();
					line2.LineDashStyle = System.Windows.Forms.DataVisualization.Charting.ChartDashStyle.Solid;
					line2.LineWidth = 1;
					line2.LineColor = color;
					line2.Width = 50;
					line2.X = 25;
					line2.Y = 0;
					group.Annotations.Add(line2);

					System.Windows.Forms.DataVisualization.Charting.HorizontalLineAnnotation line3 = new System.Windows.Forms.DataVisualization.Charting.HorizontalLineAnnotation();
					line3.LineDashStyle = System.Windows.Forms.DataVisualization.Charting.ChartDashStyle.Solid;
					line3.LineWidth = 1;
					line3.LineColor = color;
					line3.Width = 50;
					line3.X = 25;
					line3.Y = 100;
					group.Annotations.Add(line3);
				}
			}
			catch (Exception)
			{
			}
		}

		/// <summary>
		/// Redraws the range markers: two small triangles per point of every series. The old
		/// markers are always cleared first, and new ones are added only for a range chart with
		/// markers checked and 3D off.
		/// </summary>
		private void AddRangeMarkers()
		{
			ClearRangeMarkers();

			// Clearing comes before this check, so leaving the range type, unchecking markers or
			// turning on 3D removes any markers already drawn.
			if (this._ChartType != ecv_ChartType.Range || this.chkRangeMarkers.Checked == false || this.chk3D.Checked)
				return;

			try
			{
				for (int nSeries = 0; nSeries < this._TempChart.Series.Count; nSeries++)
				{
					for (int nPoint = 0; nPoint < this._TempChart.Series[nSeries].Points.Count; nPoint++)
					{
						string strPolyAnn = "range1:" + nSeries + ":" + nPoint;

						System.Windows.Forms.DataVisualization.Charting.PolygonAnnotation rangePoly = new System.Windows.Forms.DataVisualization.Charting.PolygonAnnotation();
						rangePoly.Name = strPolyAnn;
						rangePoly.AnchorDataPoint = this._TempChart.Series[nSeries].Points[nPoint];
						// Each point must have two Y values. A point with fewer makes this throw,
						// and the catch below leaves only the markers added before it.
						rangePoly.AnchorY = System.Math.Min(this._TempChart.Series[nSeries].Points[nPoint].YValues[0], this._TempChart.Series[nSeries].Points[nPoint].YValues[1]);
						rangePoly.BackColor = this._rangeMarkerColor;
						rangePoly.LineColor = this._rangeMarkerColor;
						rangePoly.LineDashStyle = System.Windows.Forms.DataVisualization.Charting.ChartDashStyle.Solid;
						rangePoly.Width = 6;
						rangePoly.Height = 3;

						// With relative sizing on, Width 6 and Height 3 are percents of the chart,
						// so the markers keep their size when the axes rescale.
						rangePoly.IsSizeAlwaysRelative = true;

						// Polygon coordinates are percents of the annotation's box, with Y growing
						// downward. This first triangle has its base at the top and its point at
						// the bottom, and it sits above the lower Y value through BottomCenter
						// alignment.
						PointF[] arrPoints = new PointF[3];
						arrPoints[0].X = 0;
						arrPoints[0].Y = 0;
						arrPoints[1].X = 100;
						arrPoints[1].Y = 0;
						arrPoints[2].X = 50;
						arrPoints[2].Y = 100;

						rangePoly.GraphicsPath.AddPolygon(arrPoints);

						rangePoly.SmartLabelStyle.Enabled = true;
						rangePoly.SmartLabelStyle.IsOverlappedHidden = false;
						rangePoly.SmartLabelStyle.MaxMovingDistance = 0;
						rangePoly.AnchorAlignment = System.Drawing.ContentAlignment.BottomCenter;

						this._TempChart.Annotations.Add(rangePoly);

						// The second triangle has no AnchorY, so it is placed by the data point's
						// own position and hangs below it through TopCenter alignment.
						rangePoly = new System.Windows.Forms.DataVisualization.Charting.PolygonAnnotation();
						rangePoly.Name = "range2:" + nSeries + ":" + nPoint;
						rangePoly.AnchorDataPoint = this._TempChart.Series[nSeries].Points[nPoint];
						rangePoly.BackColor = this._rangeMarkerColor;
						rangePoly.LineColor = this._rangeMarkerColor;
						rangePoly.LineDashStyle = System.Windows.Forms.DataVisualization.Charting.ChartDashStyle.Solid;
						rangePoly.Width = 6;
						rangePoly.Height = 3;

						rangePoly.IsSizeAlwaysRelative = true;

						// AddPolygon has already copied the first triangle into its own path, so
						// the array can be reused for the second one.
						arrPoints[0].X = 0;
						arrPoints[0].Y = 100;
						arrPoints[1].X = 100;
						arrPoints[1].Y = 100;
						arrPoints[2].X = 50;
						arrPoints[2].Y = 0;

						rangePoly.GraphicsPath.AddPolygon(arrPoints);

						rangePoly.AnchorAlignment = System.Drawing.ContentAlignment.TopCenter;

						this._TempChart.Annotations.Add(rangePoly);
					}
				}
			}
			catch (Exception)
			{
			}
		}

		/// <summary>
		/// Removes every polygon annotation whose name starts with "range". The index moves on only
		/// when nothing is removed, because a removal shifts the next annotation into slot i.
		/// Example: with [range1, targetitem, range2], targetitem moves to slot 0 and is then
		/// checked.
		/// </summary>
		private void ClearRangeMarkers()
		{
			int count = this._TempChart.Annotations.Count;

			for (int i = 0; i < count; )
			{
				System.Windows.Forms.DataVisualization.Charting.Annotation aLine = this._TempChart.Annotations[i];

				if ((aLine is System.Windows.Forms.DataVisualization.Charting.PolygonAnnotation) && (aLine.Name.StartsWith("range")))
				{
					this._TempChart.Annotations.Remove(aLine);
					count--;
				}
				else
					i++;
			}
		}

		/// <summary>
		/// Adds red chart lines for the bounds of each alert on the element. A discrete range gives
		/// one line per choice. A continuous range gives its active minimum, and its active maximum
		/// unless the maximum is exactly one increment above the minimum and lies outside the
		/// range. Example: min 10, increment 5, max 15 with MaxInRange false gives one line at 10.
		/// </summary>
		private void AddAlertsForElement(RenmeLix.Analysis.ICVElement element)
		{
			RenmeLix.Analysis.ICVRange range = null;
			RenmeLix.Analysis.ICVContinuousRange contRange = null;

			bool bAdded = false;

			foreach (RenmeLix.Analysis.ICVAlert curAlert in this.Analysis.Alerts.GetAlerts(element))
			{
				range = curAlert.Range;
				if (range.Type == ecv_RangeType.ChoiceNumber)
				{
					foreach (double dVal in ((RenmeLix.Analysis.ICVDiscreteRange)range).Choices)
					{
						AddLine(new GUIChartLine(dVal, curAlert.Name, Color.Red, curAlert));
						bAdded = true;
					}
				}
				else if (range.Type == ecv_RangeType.Continuous)
				{
					contRange = ((RenmeLix.Analysis.ICVContinuousRange)range);
					if (contRange.MinActive)
					{
						AddLine(new GUIChartLine(contRange.Minimum, curAlert.Name, Color.Red, curAlert));
						bAdded = true;
					}
					if (contRange.MaxActive && ((contRange.Maximum != contRange.Minimum + contRange.Increment) || contRange.MaxInRange))
					{
						AddLine(new GUIChartLine(contRange.Maximum, curAlert.Name, Color.Red, curAlert));
						bAdded = true;
					}
				}
			}
			// Lines, targets and the Y axis are redrawn only when at least one line was added.
			if (bAdded)
			{
				ShowChartLines();
				ShowChartTargets();
				// The rescale flag is raised just before CalculateYAxis, so that call sees it.
				this._bRescaleYAxis = true;
				CalculateYAxis();
			}
		}

		/// <summary>
		/// Removes every chart line whose Alert belongs to the element.
		/// </summary>
		private void RemoveAlertsForElement(RenmeLix.Analysis.ICVElement element)
		{
			ArrayList list = new ArrayList();

			foreach (RenmeLix.Analysis.ICVAlert curAlert in this.Analysis.Alerts.GetAlerts(element))
			{
				for (int i = 0; i < _Lines.Count; i++)
					if (((GUIChartLine)_Lines[i]).Alert == curAlert)
						list.Add(i);
			}

			// Remove in backwards order
			list.Sort();
			// Removing the highest index first keeps the lower indices still waiting in the list
			// valid. Example: [1, 4] is removed as 4 and then 1.
			list.Reverse();
			for (int i = 0; i < list.Count; i++)
				RemoveLine((int)list[i]);
		}

		#region "Form Events"

		protected override void OnLoad(EventArgs e)
		{
			base.OnLoad(e);

			// Each page is selected once and the general page is selected last. Every change of
			// index also runs Tabs_SelectedIndexChanged below.
			this.Tabs.SelectedTab = this.tabData;
			this.Tabs.SelectedTab = this.tabAnnotation;
			this.Tabs.SelectedTab = this.tabGeneral;

			// must do this in order for everything to work
			this.cboElementColor.CreateControl();
			this.cboAnnotColor.CreateControl();
			this.cboTargetColor.CreateControl();

			ShowChart();
			ResetChartStep();

			// With no lines or no items to select, the matching color pickers start at black.
			if (_Lines.Count > 0) this.SelectLine(0);
			else this.cboAnnotColor.SelectedColor = Color.Black;

			if (_Items.Count > 0)
			{
				this.SelectTargetItem(0);
				this.SelectElement(0);
			}
			else
			{
				this.cboTargetColor.SelectedColor = Color.Black;
				cboElementColor.SelectedColor = Color.Black;
			}

			// The timer gives one delayed repaint after loading; its tick stops it again.
			this.DisplayTimer.Start();

			this.txtChartName.Select();
			this.txtChartName.SelectAll();
		}

		/// <summary>
		/// Works as a one-shot: the timer is stopped before the redraw, so each Start gives a
		/// single update and refresh. Errors are ignored.
		/// </summary>
		private void DisplayTimer_Tick(object sender, System.EventArgs e)
		{
			try
			{
				this.DisplayTimer.Stop();
				this._TempChart.Update();
				this._TempChart.Refresh();
			}
			catch (Exception)
			{
			}
		}
		#endregion

		#region "Controls"

		private void btnCancel_Click(object sender, System.EventArgs e)
		{
			this.OnCancel();
		}

		private void btnHelp_Click(object sender, System.EventArgs e)
		{
			// Each tab opens its own help topic; any other tab opens none.
			if (this.Tabs.SelectedTab == this.tabGeneral) this.OnHelp(160);
			else if (this.Tabs.SelectedTab == this.tabData) this.OnHelp(182);
			else if (this.Tabs.SelectedTab == this.tabAxes) this.OnHelp(198);
			else if (this.Tabs.SelectedTab == this.tabAnnotation) this.OnHelp(199);
			else if (this.Tabs.SelectedTab == this.tabTargets) this.OnHelp(161);
		}

		private void btnOK_Click(object sender, System.EventArgs e)
		{
			// The checks stop at the first failure, and OnOK runs only when axes, items and lines
			// all pass.
			if (this.EvalAxisValues() && this.ValidateItems() && this.ValidateLines())
				this.OnOK();
		}

		private void Tabs_SelectedIndexChanged(object sender, System.EventArgs e)
		{
			// The case numbers are tab indices. On the data, annotation and targets tabs the first
			// list entry is selected when nothing is selected yet.
			switch (this.Tabs.SelectedIndex)
			{
				case 1: // data
					if (this.lstElements.SelectedIndices.Count == 0 && this.lstElements.Items.Count > 0)
						this.lstElements.Items[0].Selected = true;
					break;
				case 3: // annotation
					if (this.lstAnnotation.SelectedIndices.Count == 0 && this.lstAnnotation.Items.Count > 0)
						this.lstAnnotation.Items[0].Selected = true;
					break;
				case 4: // targets
					if (this.lstTargetLines.SelectedIndices.Count == 0 && this.lstTargetLines.Items.Count > 0)
					{
						this.lstTargetLines.Items[0].Selected = true;
						this.chkAddErrorLine.Enabled = true;
						this.chkAddItemLine.Enabled = true;
					}

					// With no target lines, both add options and the target line group are
					// disabled. This handler never enables the group again.
					if (this.lstTargetLines.Items.Count == 0)
					{
						this.chkAddErrorLine.Enabled = false;
						this.chkAddItemLine.Enabled = false;
						this.grpTargetLines.Enabled = false;
					}

					break;
			}
		}

		private void btnMoveDown_Click(object sender, System.EventArgs e)
		{
			// Acts on the element stored in _iSelectedElement, not on whatever the list currently
			// shows.
			this.MoveItemDown(this._iSelectedElement);
		}

		private void btnMoveUp_Click(object sender, System.EventArgs e)
		{
			this.MoveItemUp(this._iSelectedElement);
		}

		/// <summary>
		/// Maps the combo index to the chart type and to the series gallery type. Data is rebuilt
		/// only when the change enters or leaves Range or Stacked. Example: Bar to Line keeps the
		/// data, while Bar to Range rebuilds it and adds range markers.
		/// </summary>
		private void cboType_SelectedIndexChanged(object sender, System.EventArgs e)
		{
			if (!_bIgnoreChanges)
			{
				ecv_ChartType old = this._ChartType;
				this._ChartType = ChartTypeOfIndex(cboType.SelectedIndex);

				if (this._TempChart.Series.Count > 0)
				{
					this._TempChart.Series[0].ChartType = GalleryOfIndex(cboType.SelectedIndex);

					// for the range charts, we need to do VERY different stuff to the data if we switch to or from a range chart
					if (this._ChartType == ecv_ChartType.Range || old == ecv_ChartType.Range)
					{
						this.ShowChartData();
						this.AddRangeMarkers();
					}
					else if (this._ChartType == ecv_ChartType.Stacked || old == ecv_ChartType.Stacked)
					{
						// a stacked chart has one series per item, the other types one point per item in series 0
						ShowChartData();
					}
				}

				// Vertical labels are offered only for non-attribute bar charts; for every other
				// case they are also unchecked.
				if ((this._ChartType == ecv_ChartType.Bar) && !this._isAttrChart)
				{
					this.chkVerticalLabels.Enabled = true;

				}
				else
				{
					this.chkVerticalLabels.Checked = false;
					this.chkVerticalLabels.Enabled = false;
				}

				chkOutsideLabels.Enabled = (this._ChartType == ecv_ChartType.Pie || this._ChartType == ecv_ChartType.Doughnut);
				chkRangeMarkers.Enabled = (this._ChartType == ecv_ChartType.Range);

				// set the marker size
				if (this._ChartType == ecv_ChartType.Point)
					this._TempChart.Series[0].MarkerSize = RenmeLix.Analysis.CVChartDefaultSettings.DefaultMarkerSize;
				else if (this._ChartType == ecv_ChartType.Line)
				{
					this._TempChart.Series[0].BorderWidth = RenmeLix.Analysis.CVChartDefaultSettings.DefaultLineSize;
					this._TempChart.Series[0].MarkerSize = System.Math.Min((int)RenmeLix.Analysis.CVChartDefaultSettings.DefaultLineSize + 4, 10);
				}

				lblRangePosition.Enabled = (this._ChartType == ecv_ChartType.Range);
				cboElementRangePosition.Enabled = (this._ChartType == ecv_ChartType.Range);

				// Labels are refreshed for the new type, then target annotations are cleared and
				// drawn again so they match it.
				UpdateDisplayValues();

				ClearTargetAnnotations();
				ShowChartTargets();

				// Pie and doughnut charts lose the Y strip lines and the annotation, target and
				// axes tabs. Attribute charts keep annotations and axes but not targets.
				if (this._ChartType == ecv_ChartType.Doughnut || this._ChartType == ecv_ChartType.Pie)
				{
					this._TempChartArea.AxisY.StripLines.Clear();
					this.tabAnnotation.Enabled = false;
					this.tabTargets.Enabled = false;
					this.tabAxes.Enabled = false;
				}
				else if (this._ChartType == ecv_ChartType.Doughnut || this._isAttrChart)
				{
					this.tabTargets.Enabled = false;
					this.tabAnnotation.Enabled = true;
					this.tabAxes.Enabled = true;
					this.chkAddErrorLine.Enabled = false;
				}
				else
				{
					this.tabAnnotation.Enabled = true;
					this.tabTargets.Enabled = true;
					this.tabAxes.Enabled = true;

					if ((this._ChartType == ecv_ChartType.Bar) || (this._ChartType == ecv_ChartType.Line) || (this._ChartType == ecv_ChartType.Point))
						this.chkAddErrorLine.Enabled = true;
					else
						this.chkAddErrorLine.Enabled = false;

					// The target list handler is called directly with null arguments to bring the
					// target controls in line, and the one-shot repaint is started. This happens
					// only in this branch.
					this.lstTargetLines_SelectedIndexChanged(null, null);
					this.DisplayTimer.Start();
				}
			}
		}

		/// <summary>
		/// Turns 3D on or off and redraws lines, strips, targets and range markers. AddRangeMarkers
		/// removes the range markers when 3D is on.
		/// </summary>
		private void chk3D_CheckedChanged(object sender, System.EventArgs e)
		{
			if (!_bIgnoreChanges)
			{
				this._TempChartArea.Area3DStyle.Enable3D = this.chk3D.Checked;
				ShowChartLines();
				ShowChartStrips();
				ShowChartTargets();
				AddRangeMarkers();
				this._TempChart.Refresh();
			}
		}

		private void chkDisplayLegend_CheckedChanged(object sender, System.EventArgs e)
		{
		}

		private void chkDisplayValues_CheckedChanged(object sender, System.EventArgs e)
		{
			if (!this._bIgnoreChanges)
			{
				// The label settings follow the checkbox at once, followed by a repaint.
				this.UpdateDisplayValues();

				this._TempChart.Refresh();
			}
		}

		private void chkVerticalLabels_CheckedChanged(object sender, System.EventArgs e)
		{
			if (!_bIgnoreChanges)
			{
				// Only the point label axis is reapplied, followed by a repaint.
				this.SetPointLabelAxis();
				this._TempChart.Refresh();
			}
		}

		/// <summary>
		/// Title 0 holds the chart name. An empty name blanks that title rather than removing it,
		/// so a subtitle stays at index 1.
		/// </summary>
		private void txtChartName_TextChanged(object sender, System.EventArgs e)
		{
			if (!this._bIgnoreChanges)
			{
				if (this.txtChartName.Text != "")
				{
					if (this._TempChart.Titles.Count == 0)
						this._TempChart.Titles.Add(this.txtChartName.Text);
					else
						this._TempChart.Titles[0].Text = this.txtChartName.Text;
				}
				else
				{
					if (this._TempChart.Titles.Count > 0)
						this._TempChart.Titles[0].Text = "";
				}
			}

			// This runs even while _bIgnoreChanges is set, so OK is enabled only when the name is
			// not empty, whatever the source of the change.
			if (this.txtChartName.Text.Length == 0) this.btnOK.Enabled = false;
			else this.btnOK.Enabled = true;
		}

		/// <summary>
		/// Accepts only a plain integer from 0 to 15. Examples: " 5" parses to 5 but differs from
		/// "5", so the text is rewritten to "5" with a warning. "20" is reset to "0". "45.1" passes
		/// IsNumeric but fails Int32.TryParse, so it falls to the final else and becomes "0".
		/// </summary>
		private void txtDecimals_TextChanged(object sender, System.EventArgs e)
		{
			if (!_bIgnoreChanges && Microsoft.VisualBasic.Information.IsNumeric(this.txtDecimals.Text))
			{
				int nDecimal;

				// is is really a simple integer with no decimals?
				if (Int32.TryParse(txtDecimals.Text, out nDecimal))
				{
					// the above check just gets the first int...but 45.1 is still a valid entry...
					if (nDecimal.ToString() != txtDecimals.Text)
					{
						// The flag stays set while Text is written, so the nested TextChanged this
						// raises skips its body.
						_bIgnoreChanges = true;
						txtDecimals.Text = nDecimal.ToString();
						_bIgnoreChanges = false;

						RenmeLix.BasicUI.MessageBox.Show(this, "Decimals must be an integer value.  Please check the modified value.", "Invalid Decimal Value", MessageBoxButtons.OK, MessageBoxIcon.Error);
					}
					else if (nDecimal < 0 || nDecimal > 15)
					{
						_bIgnoreChanges = true;
						txtDecimals.Text = "0";
						_bIgnoreChanges = false;

						RenmeLix.BasicUI.MessageBox.Show(this, "Decimals must be between 0 and 15.  Please check the modified value.", "Invalid Decimal Value", MessageBoxButtons.OK, MessageBoxIcon.Error);
					}

					// This runs after any correction above too, using the corrected text.
					if (this.chkDisplayValues.Checked)
					{
						this.UpdateDisplayValues();

						this._TempChart.Refresh();
					}
					else if (this._isAttrChart && this._Items.Count >= 1 && ((GUIChartItem)this._Items[0]).SortAttribute != null)
					{
						// we want to refresh the chart in the case where we are really displaying an attribute.
						// This is because in that case, the number of displayed decimals will actually affect the
						// display of the various items...so rebuild the chart, and it will now display correctly.
						this.ShowChartData();
					}
				}
				else
				{
					// Numeric text that is not an integer, such as "2.5", ends here.
					_bIgnoreChanges = true;
					txtDecimals.Text = "0";
					_bIgnoreChanges = false;

					RenmeLix.BasicUI.MessageBox.Show(this, "Decimals must be an integer value.", "Invalid Decimal Value", MessageBoxButtons.OK, MessageBoxIcon.Error);
				}
			}
		}

		/// <summary>
		/// Title 1 holds the subtitle. If no title exists, title 0 is first created from the chart
		/// name so the subtitle lands at index 1. An empty subtitle removes title 1. Unlike the
		/// other handlers, this one does not check _bIgnoreChanges.
		/// </summary>
		private void txtSubtitle_TextChanged(object sender, System.EventArgs e)
		{
			if (this.txtSubtitle.Text != "")
			{
				if (this._TempChart.Titles.Count > 1)
					this._TempChart.Titles[1].Text = this.txtSubtitle.Text;
				else
				{
					// The subtitle is the second title, so the first is made for the name if it is missing.
					if (this._TempChart.Titles.Count == 0)
						this._TempChart.Titles.Add(this.txtChartName.Text);
					this._TempChart.Titles.Add(this.txtSubtitle.Text);
				}
			}
			else
			{
				if (this._TempChart.Titles.Count > 1)
					this._TempChart.Titles.RemoveAt(1);
			}
		}

		private void btnAddAssumption_Click(object sender, System.EventArgs e)
		{
			this.AddAssumption();
		}

		private void btnAddIndicator_Click(object sender, System.EventArgs e)
		{
			this.AddIndicator();
		}

		private void btnAddAttribute_Click(object sender, System.EventArgs e)
		{
			this.AddAttribute();
		}

		private void btnRemoveElement_Click(object sender, System.EventArgs e)
		{
			// Removes the element stored in _iSelectedElement.
			this.RemoveElement(this._iSelectedElement);
		}
		#endregion

		private void cboColorScheme_SelectedIndexChanged(object sender, EventArgs e)
		{
			RenmeLix.BasicUI.CVColorScheme selectedScheme = null;
			selectedScheme = this.cboColorScheme.SelectedScheme;
			// The scheme selected in the combo is handed to ApplyColorScheme as is.
			this.ApplyColorScheme(selectedScheme);
		}
	}
}
