using System;
using System.Collections;
using System.Collections.Generic;
using System.Drawing;
using System.Windows.Forms;
using System.Diagnostics;
using System.Windows;
using System.Windows.Forms.DataVisualization.Charting;
using RenmeLix.Analysis;
using RenmeLix.BasicUI;
using MessageBoxButtons = System.Windows.Forms.MessageBoxButtons;
using MessageBoxIcon = System.Windows.Forms.MessageBoxIcon;

namespace RenmeLix.AnalysisUI
{
		/// <summary>
		/// CVChartControl displays a custom chart based on analysis objects. 
		/// </summary>
		/// 
		public partial class CVChartControl : System.Windows.Forms.UserControl
		{
				//====================================================================
				// ShowChart
				//
				private void ShowChart()
				{
						// The wait cursor is pushed only for attribute charts. The finally block
						// pops it under the same test, so both checks must stay identical or the
						// cursor stack will be unbalanced.
						if (_Chart.IsAttributeChart)
						{
								WaitCursor.Push();
						}
						try
						{
								ICVChartItem firstItem = null;
								// This takes a snapshot of the chart's lines before any drawing.
								// The assumption scan further down walks this copy rather than the
								// live collection.
								ArrayList tmplines = new ArrayList(Chart.Lines);

								// the legacy file based currently sets _Chart.Title to "" unconditionally on 
								// creation, which means that the title gets persisted, but no title will display
								// in the chart.
								if (_Chart.Title != "")
								{
										Title chartTitle;
										if (_fxChart.Titles.Count == 0)
										{
												chartTitle = _fxChart.Titles.Add(_Chart.Title);
										}
										else
										{
												chartTitle = _fxChart.Titles[0];
										}

										chartTitle.Text = _Chart.Title;
										chartTitle.Name = _titleTag;
										chartTitle.Tag = _titleTag;

										chartTitle.Position.Auto = true;

										_fxChart.Name = ((ICVAnalysisComponent)_Chart).Name;
								}

								Title chartSubTitle = _fxChart.Titles.FindByName(_subtitleTag);
								if (_Chart.Subtitle != "")
								{
										if (chartSubTitle == null)
										{
												chartSubTitle = _fxChart.Titles.Add(_Chart.Subtitle);
										}

										chartSubTitle.Text = _Chart.Subtitle;
										chartSubTitle.Name = _subtitleTag;
										chartSubTitle.Tag = _subtitleTag;

										chartSubTitle.Position.Auto = true;

								}
								else if (chartSubTitle != null)
								{
										// there is no subtitle on the chart, but there was once, so remove it...
										_fxChart.Titles.Remove(chartSubTitle);
								}

								_chartArea.AxisX.Title = _Chart.XLabel;
								_chartArea.AxisY.Title = _Chart.YLabel;
								if (_Chart.YStep == 0)
								{
										_chartArea.AxisY.MajorTickMark.TickMarkStyle = TickMarkStyle.None;
								}
								else
								{
										_chartArea.AxisY.MajorTickMark.TickMarkStyle = TickMarkStyle.OutsideArea;
								}

								// For 3D, pie, doughnut and stacked-column charts, the previous
								// values are cleared before the new values are plotted. The test
								// reads Series[0], so it needs at least one series to exist
								// already.
								if (_fxChart.Series.Count > 0
										&& (_chartArea.Area3DStyle.Enable3D
												|| _fxChart.Series[0].ChartType == SeriesChartType.Pie
												|| _fxChart.Series[0].ChartType == SeriesChartType.Doughnut
												|| _fxChart.Series[0].ChartType == SeriesChartType.StackedColumn))
								{
										ClearPreviousValues();
								}

								// Clearing the annotations and previous values here gives
								// ShowValues and ShowLines an empty slate. ShowLines then adds its
								// threshold annotations again.
								_fxChart.Annotations.Clear();
								_PrevValues.Clear();
								this.ShowValues();

								// This scan sets _bHasAssumptions if any charted value depends on
								// an assumption. It stops at the first hit. An item counts if its
								// element, its target element or a histogram range element is an
								// assumption, or is linked to one.
								if (_Chart.Items.Count >= 0)
								{
										_bHasAssumptions = false;
										foreach (ICVChartItem item in _Chart.Items)
												{
														firstItem = item; // remember an item
														// Each item is checked inside its own try block. An
														// item that throws is skipped, and the scan carries
														// on with the next one.
														try
														{
																if (item.Element.ComponentType == ecv_ComponentType.Assumption)
																{
																		_bHasAssumptions = true;
																		break;
																}
																else
																{
																		ICollection assumptions = item.Element.GetLinked(ecv_LinkType.Precedents, null).GetComponentList();
																		foreach (ICVAnalysisComponent assumption in assumptions)
																		{
																				if (assumption.ComponentType == ecv_ComponentType.Assumption)
																				{
																						_bHasAssumptions = true;
																						break;
																				}
																		}
																		// A hit found among the linked components only
																		// breaks the inner loop, so the item loop has to be
																		// left here.
																		if (_bHasAssumptions)
																		{
																				break;
																		}
																		else if (item.TargetElement != null)
																		{
																				if (item.TargetElement.ComponentType == ecv_ComponentType.Assumption)
																				{
																						_bHasAssumptions = true;
																						break;
																				}
																				else
																				{
																						 assumptions = item.TargetElement.GetLinked(ecv_LinkType.Precedents, null).GetComponentList();
																						foreach (ICVAnalysisComponent assumption in assumptions)
																						{
																								if (assumption.ComponentType == ecv_ComponentType.Assumption)
																								{
																										_bHasAssumptions = true;
																										break;
																								}
																						}
																				}
																		}
																		// In a histogram the range position can be an
																		// element. An assumption may therefore sit in the
																		// range definition, not in the item itself.
																		if ((_Chart.Type == ecv_ChartType.Column) && 
																				item.RangePosition != null &&
																				item.RangePosition.GetValueAsElement() != null)
																		{
																				// for histogram range is an element
																				// Assumption may be in range definition
																				
																				if (firstItem.RangePosition.GetValueAsElement().ComponentType == ecv_ComponentType.Assumption)
																				{
																						_bHasAssumptions = true;
																						break;
																				}
																				else
																				{
																						assumptions = item.RangePosition.GetValueAsElement().GetLinked(ecv_LinkType.Precedents, null, ecv_ComponentType.Assumption).GetComponentList();
																						foreach (ICVAnalysisComponent assumption in assumptions)
																						{
																								if (assumption.ComponentType == ecv_ComponentType.Assumption)
																								{
																										_bHasAssumptions = true;
																										break;
																								}
																						}
																				}
																		}
																}
														}
														catch (System.Exception)
														{
																// ignore this exception
														}
												}
										// Threshold lines are examined only when no item depends
										// on an assumption.
										if (!_bHasAssumptions)
										{
												foreach (ICVChartLine l in tmplines)
												{
														try
														{
																if (l.Element != null)
																{
																		if (l.Element.ComponentType == ecv_ComponentType.Assumption)
																		{
																				_bHasAssumptions = true;
																				break;
																		}
																		else
																		{
																				ICollection assumptions = l.Element.GetLinked(ecv_LinkType.Precedents, null).GetComponentList();
																				foreach (ICVAnalysisComponent assumption in assumptions)
																				{
																						if (assumption.ComponentType == ecv_ComponentType.Assumption)
																						{
																								_bHasAssumptions = true;
																								break;
																						}
																				}
																		}
																}
														}
														catch (System.Exception)
														{
																// ignore this exception
														}
												}
										}
										// Strips are examined last, and only when neither the
										// items nor the lines depend on an assumption.
										if (!_bHasAssumptions)
										{
												foreach (ICVChartStrip s in _Chart.Strips)
												{
														try
														{
																foreach (ICVChartPositionValue posValue in s.Values)
																{
																		ICVElement element = posValue.GetValueAsElement();
																		if (element != null)
																		{
																				if (element.ComponentType == ecv_ComponentType.Assumption)
																				{
																						_bHasAssumptions = true;
																						break;
																				}
																				else
																				{
																						ICollection assumptions = element.GetLinked(ecv_LinkType.Precedents, null).GetComponentList();
																						foreach (ICVAnalysisComponent assumption in assumptions)
																						{
																								if (assumption.ComponentType == ecv_ComponentType.Assumption)
																								{
																										_bHasAssumptions = true;
																										break;
																								}
																						}
																				}
																		}
																}
														}
														catch (System.Exception )
														{
																// ignore this exception
														}
														// The break above only leaves the loop over values,
														// so this leaves the loop over strips as well.
														if (_bHasAssumptions)
														{
																break;
														}
												}
										}
								}

								// Lines are drawn after ShowValues because ShowLines reads
								// Series[0], which ShowValues creates. Text sizing and alerts come
								// after all drawing.
								ShowLines();
								SizeText();
								ShowAlerts();
								_fxChart.Show();
						}
						catch (System.Exception ex)
						{
								// Any failure while updating is reported to the user rather than
								// thrown. The finally block still restores the cursor.
								RenmeLix.BasicUI.MessageBox.Show(this, "Error updating chart display: " + ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Hand, MessageBoxDefaultButton.Button1, ex.StackTrace, 400);
						}
						finally
						{
								if (_Chart.IsAttributeChart)
								{
										WaitCursor.Pop();
								}
						}
				}

				private void ShowLines()
				{
						// Each line annotation is named "threshold: " followed by its index.
						// Redrawing therefore finds and reuses the annotation at the same index.
						int id = 0;

						// Remove all annotations currently attached to the diagram.
						string element = null;
						ClearLineAnnotations();
						// Threshold lines, strips and target lines are never drawn on 3D, pie or
						// doughnut charts.
						if (_Chart != null &&
								!_Chart.Chart3D &&
								_Chart.Type != ecv_ChartType.Pie &&
								_Chart.Type != ecv_ChartType.Doughnut)
						{
								id = 0;
								if (_ChartMode != ecv_ChartMode.None)
								{

										// Without a scenario there are no values to place. The
										// method returns before strips and target lines are drawn.
										if (_Scenario == null)
										{
												return;
										}
										// Lines with exactly equal scenario values share a
										// tooltip. Each later line appends its label to the text
										// stored for that value.
										Dictionary<double, string> valueToTooltipMap = new Dictionary<double, string>();
										foreach (ICVChartLine cvLine in _Chart.Lines)
										{
												double scenarioValue = cvLine.GetScenarioValue(_Scenario);
												element = scenarioValue.ToString() + " - ";

												// Create an arbitary name for the line annotation (threshold:index)
												string name = "threshold: " + id;
												Annotation a = this._fxChart.Annotations.FindByName(name);
												LineAnnotation new_yAxis = null;
												// An existing annotation with this name is reused
												// only if it is a LineAnnotation. Otherwise
												// new_yAxis stays null and this line is skipped, but
												// the index still advances.
												if (_fxChart.Annotations.Contains(a))
												{
														if (a is LineAnnotation)
														{
																new_yAxis = (LineAnnotation)a;
														}
												}
												else
												{
														new_yAxis = new LineAnnotation();
														new_yAxis.Name = name;
														new_yAxis.AxisX = _chartArea.AxisX;
														new_yAxis.AxisY = _chartArea.AxisY;
														this._fxChart.Annotations.Add(new_yAxis);
												}
												// Add a new LineAnnotation to annotations collection.      

												if (new_yAxis != null)
												{
														// Set the position and and length of the annotation
														// X - Value of the line annotation begin on the X - axis.
														// Y - Value of the line annotation begin on the Y - axis.                 

														//Set the size of the line. At long as it's in the chart area, it will be drawn.
														new_yAxis.LineColor = cvLine.Color;
														// Height 0 makes the annotation a horizontal line at
														// Y. With IsSizeAlwaysRelative false, X and Width
														// are measured in axis units. Starting at -25 with a
														// width of chart width plus 50 lets the line overrun
														// both edges. For example, a width of 800 gives a
														// line from -25 to 825, which is then clipped to the
														// chart area.
														new_yAxis.Height = 0;
														new_yAxis.Width = this._fxChart.Width + 50;
														// If there are more points than that width, the line
														// is widened to cover all of them. This needs
														// Series[0] to exist.
														int maxShapes = this._fxChart.Series[0].Points.Count;
														if (maxShapes > new_yAxis.Width)
														{
																new_yAxis.Width = maxShapes + 50;
														}

														new_yAxis.X = -25;
																																		// Set the coordinates of the annotation
														new_yAxis.Y = scenarioValue;
														new_yAxis.IsSizeAlwaysRelative = false;
														if (_chartArea != null)
														{
																new_yAxis.ClipToChartArea = _chartArea.Name;
														}
														else
														{
																new_yAxis.ClipToChartArea = _fxChart.Name;
														}

														// if the line pos is close to another one, make the tooltip show both
														if (valueToTooltipMap.ContainsKey(scenarioValue))
														{
																new_yAxis.ToolTip = valueToTooltipMap[scenarioValue] + ", " + cvLine.Label;
														}
														else
														{
																new_yAxis.ToolTip = element + cvLine.Label;
														}
														// The combined tooltip is stored back so that a
														// third line at the same value extends it again.
														valueToTooltipMap[scenarioValue] = new_yAxis.ToolTip;
												}
												id++;
										}

										// Strips and target lines are redrawn only on the path
										// where the scenario is known.
										ShowStrips();
										ShowTargetLines();

								}
						}


				}
				private void ShowStrips()
				{
						// In order to draw a region of the chart, create a StripLines.
						// In addition, the interval can set up to zero, so you can define a single region.
						this._chartArea.AxisY.StripLines.Clear();

						if ((this._Scenario != null))
						{
								StripLine stripline;
								foreach (ICVChartStrip strip in this._Chart.Strips)
								{
										stripline = new StripLine();
										double[] values = strip.GetScenarioValues(this._Scenario);
										// The band starts at the smaller value and is as wide as the
										// distance between the two values. For values {10, 4}, the
										// offset is 4 and the width is 6.
										double width = Math.Abs(values[0] - values[1]);

										// the origin of the interval is the smaller value
										// the width of the band is the strip width
										stripline.Interval = 0;
										stripline.IntervalOffset = Math.Min(values[0], values[1]);
										stripline.StripWidth = width;

										// mousover showing the band label
										stripline.ToolTip = strip.Label;

										// _stripTransp is the alpha channel, so the bands stay
										// see-through over the plotted data.
										stripline.BackColor = Color.FromArgb(this._stripTransp, strip.Color);
										this._chartArea.AxisY.StripLines.Add(stripline);
								}
						}
				}

				private void ShowValues()
				{
						try
						{
								ArrayList chartItems = null;
								ArrayList valueLabels = new ArrayList();
								double oldMax = 0;
								double oldMin = 0;

								// Do not display any values if SV mode is set and there's no Scenario view
								if (_ChartMode == ecv_ChartMode.None)
								{
										// just return which will leave a blank plot area
										return;
								}

								// but if we are in SV1 mode and there is no chart, display the shell
								if (_Chart == null)
								{
										return;
								}

								// 3D chart is less transporent --  the other rendering is used as MarkerColor
								// in case of 3D it should be darker
								this._transp = _Chart.Chart3D ? _3DTransp : 255;

								// Sets the Renderer colors
								// We actually do apply different colors to the different scenario strips
								InitializeColorScheme();

								// The first series is created only once and is named after the
								// chart. Later code assumes Series[0] always exists.
								if (_fxChart.Series.Count == 0)
								{
										this._fxChart.Series.Add(new Series(((ICVAnalysisComponent)_Chart).Name));
										this._fxChart.Series[0].ChartArea = this._chartArea.Name;
										this._fxChart.Series[0].ChartType = this.ChartTypeToGallery(_Chart.Type);
										if (_Chart.Type == ecv_ChartType.Point)
										{
												_fxChart.Series[0].MarkerSize = CVChartDefaultSettings.DefaultMarkerSize;
												_fxChart.Series[0].MarkerStyle = CVChartCapturer.IntToMarkerStyle(0, false);
										}
								}

								// The values currently shown are saved once, before being
								// replaced, so they can later be shown as previous values.
								if (this._bShown && !this._bPrevValuesStored)
								{
										StorePrevValues(ref oldMax, ref oldMin);
								}

								// initialize an empty set
								lock (_itemsInfo.SyncRoot)
								{
										_itemsInfo.Clear();
										ArrayList valuesinfo = null;
										if (_ChartMode == ecv_ChartMode.ActiveScenario ||
												_ChartMode == ecv_ChartMode.Scenario)
										{
												// in Single scenario/single value mode, the chart will always have one series (plotting the scenario or constituent values)
												valuesinfo = new ArrayList();
												while (valuesinfo.Count < _Chart.Items.Count)
												{
														valuesinfo.Add(null);
												}
												_itemsInfo.Add(valuesinfo);

										}
										else
										{
												// in other modes, chart will have as many series as there are scenarios to display
												int scenarioDisplayCount = GetScenarioDisplayCount();
												while (_itemsInfo.Count < scenarioDisplayCount)
												{
														valuesinfo = new ArrayList();
														while (valuesinfo.Count < _Chart.Items.Count)
														{
																valuesinfo.Add(null);
														}
														_itemsInfo.Add(valuesinfo);
												}
										}
								}


								// for each chart item get the chart value for that item and add it to a scenario values list for that item
								valueLabels.Clear();
								_fxChart.Legends.Clear();
								_fxChart.Legends.Add(new Legend(this.Chart.Title));
								_fxChart.Legends[0].Alignment = System.Drawing.StringAlignment.Center;
								_fxChart.Legends[0].Enabled = _Chart.ShowLegend;
								_fxChart.Legends[0].Docking = Docking.Bottom;
								_fxChart.Legends[0].IsTextAutoFit = false;
								// The base series is kept out of the legend. Only the series added
								// per scenario or item appear there.
								_fxChart.Series[0].IsVisibleInLegend = false;

								// Clear the textAnnotions
								ClearTextAnnotations();

								// Clear the range markers
								ClearRangeMarkers();

								chartItems = new ArrayList(_Chart.Items);
								// With no items, a single dummy point is plotted so the axes and
								// plot area still draw. Extra chart areas are then removed,
								// leaving only the first.
								if (chartItems.Count == 0)
								{
										//show an empty series
										valueLabels.Add(0);

										// Remove any annotations that were being used by the old chart
										this._fxChart.Annotations.Clear();

										// minor hack -- if elide X , nothing will show --IsXValueIndexed wipes out labels and valuess
										// after uncheck elide x axis values -2 value will not be shown

										this._fxChart.Series[0].IsXValueIndexed = false;

										this._fxChart.Series[0].Points.Clear();
										AddXYPoint(this._fxChart.Series[0].Points, 1, new double[1]);	// dummy values
										// for bubble, zero is min value which makes x or y axis appear anyway -- a white rect
										// which blocks the background image  - - so assign axes with any value
										while (this._fxChart.ChartAreas.Count > 1)
										{
												this._fxChart.ChartAreas.RemoveAt(this._fxChart.ChartAreas.Count - 1);
										}

										// If the remembered area was removed, _chartArea is
										// pointed at the one that remains.
										if (!this._fxChart.ChartAreas.Contains(_chartArea))
										{
												_chartArea = this._fxChart.ChartAreas[0];
										}
										_chartArea.Area3DStyle.Enable3D = _Chart.Chart3D;
										this._fxChart.Series[0].ChartArea = this._chartArea.Name;

										if (_Chart.Type == ecv_ChartType.Line)
										{
												this._fxChart.Series[0].MarkerStyle = MarkerStyle.Diamond;
												this._fxChart.Series[0].Color = Color.Black;
										}
								}
								else
								{
										if (_Chart.IsAttributeChart)
										{
												WaitCursor.Push();
										}


										// The choice of layout depends on both mode and chart
										// type. Stacked columns always take the multi-scenario
										// path (a series per item), even in single-scenario modes.
										if ((_ChartMode == ecv_ChartMode.ActiveScenario ||
												_ChartMode == ecv_ChartMode.Scenario) &&
												_Chart.Type != ecv_ChartType.Stacked)
										{
												// If there's 1 scenario single, plot compare scenario items on x axis
												ShowValues_SingleScenario(chartItems, ref valueLabels);
										}
										else if ((_ChartMode == ecv_ChartMode.AllByItem &&
												(_Chart.Type == ecv_ChartType.Bar ||
													_Chart.Type == ecv_ChartType.Column ||
													_Chart.Type == ecv_ChartType.Line ||
													_Chart.Type == ecv_ChartType.Point ||
													_Chart.Type == ecv_ChartType.Stacked ||
													_Chart.Type == ecv_ChartType.Range)) ||
												((_ChartMode == ecv_ChartMode.AllByScenario ||
													_ChartMode == ecv_ChartMode.AllBySelectedScenario) &&
												(_Chart.Type == ecv_ChartType.Pie ||
													_Chart.Type == ecv_ChartType.Doughnut)))
										{
												// If there are more scenarios - plot items on x axis
												ShowValues_ByItem(chartItems, ref valueLabels);
										}
										else
										{
												// Multiple scenarios. Plot scenarios multiple items?
												ShowValues_MultiScenarios(chartItems, ref valueLabels);
										}

										if (_Chart.IsAttributeChart)
										{
												WaitCursor.Pop();
										}

										// after we've created the series and the points are drawn, add the annotations
										AddRangeMarkers();

										// The format depends on Decimals. With Decimals = 2, pie
										// and doughnut charts get "{P2}" and other charts get
										// "N2".
										string dataLabelFormat = "";
										if (_Chart.Type == ecv_ChartType.Pie ||
												_Chart.Type == ecv_ChartType.Doughnut)
										{
												// for pie, create a custom format with percent sign and decimals
												dataLabelFormat = "{P" + _Chart.Decimals + "}";
										}
										else
										{
												//for all the other types use a number format spec with the correct # of decimals
												dataLabelFormat = "N" + _Chart.Decimals;
										}

										foreach (Series s in _fxChart.Series)
										{
												if (_Chart.OutsideLabels)
												{
														// These pie properties are set on every series,
														// whatever the chart type.
														s["PieLabelStyle"] = "Outside";
														s["PieLineColor"] = "Black";
														s["3DLabelLineSize"] = "30";
												}
												else
												{
														s["PieLabelStyle"] = "Inside";
												}

												if (_Chart.ShowValues
														&& !_Chart.IsAttributeChart)
												{
														s.IsValueShownAsLabel = true;
														if (_Chart.Type == ecv_ChartType.Pie ||
																_Chart.Type == ecv_ChartType.Doughnut)
														{
																s.Label = "#PERCENT" + dataLabelFormat;
														}
														else if ((_Chart.Type == ecv_ChartType.Range) && (s.YValuesPerPoint == 2))
														{
																// this is a min-max graph
																s.Label = "#VALY{" + dataLabelFormat + "} - \n#VALY2{" + dataLabelFormat + "}";
														}
														else
														{
																s.Label = "";
														}
														s.LabelFormat = dataLabelFormat;
														s.SmartLabelStyle.Enabled = true;
														s.SmartLabelStyle.AllowOutsidePlotArea = LabelOutsidePlotAreaStyle.Partial;
														s.SmartLabelStyle.CalloutLineAnchorCapStyle = LineAnchorCapStyle.Arrow;
														s.SmartLabelStyle.CalloutLineColor = Color.FromKnownColor(KnownColor.Black);
														s.SmartLabelStyle.CalloutLineWidth = 1;
														s.SmartLabelStyle.CalloutStyle = LabelCalloutStyle.None;
														s.SmartLabelStyle.MovingDirection |= LabelAlignmentStyles.Center;
												}
												else
												{
														s.IsValueShownAsLabel = false;
														s.Label = "";
														s["PieLabelStyle"] = "Disabled";
												}

												if (_Chart.VerticalLabels
														&& s.ChartType == SeriesChartType.Column
														&& !_Chart.IsAttributeChart)
												{
														// Vertical column labels turn smart labels off so
														// the 90-degree angle is kept rather than the labels
														// being moved.
														s.LabelAngle = 90;
														s.SmartLabelStyle.Enabled = false;
												}
												else
												{
														s.SmartLabelStyle.Enabled = true;
														s.LabelAngle = 0;
												}
										}
										_chartArea.AxisX.Title = _Chart.XLabel;
										_chartArea.AxisY.Title = _Chart.YLabel;

										_chartArea.AxisX.LabelStyle.IsEndLabelVisible = true;
										_chartArea.AxisX.MajorTickMark.Enabled = _Chart.XShowValues;
										bool xShowLabels = _Chart.XShowValues;
										// hack - don't ever show numeric labels for attribute charts by item - 
										// because we aren't certain they are numeric.
										if (_Chart.IsAttributeChart && _ChartMode == ecv_ChartMode.AllByItem)
										{
												xShowLabels = false;
										}
										_chartArea.AxisX.LabelStyle.Enabled = xShowLabels;
										this.LabelChartAreas();

										this.CalculateYAxis();

										Exception chartAreaExceptior = null;
										try
										{
												// This block only probes whether valueLabels holds
												// arrays. Any exception it raises is shown to the
												// user, and drawing then continues.
												if (valueLabels.Count > 0 && !(valueLabels[0] is double) && valueLabels[0] is double[])
												{
														foreach (object val in valueLabels)
														{
																if (((double[])val).Length > 0)
																{
																		break;
																}
														}
												}
										}
										catch (Exception ex)
										{
												chartAreaExceptior = ex;
										}
										if (chartAreaExceptior != null)
										{
												RenmeLix.BasicUI.MessageBox.Show(this, "Error updating chart display: " + chartAreaExceptior.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Hand, MessageBoxDefaultButton.Button1, chartAreaExceptior.StackTrace, 400);
										}
										// On the first display, the values are stored and _bShown
										// is set. On later displays, previous values are shown
										// unless HidePrevValues is set. That flag is reset here,
										// so it suppresses only one redraw.
										if (!_bShown && !this._bPrevValuesStored)
										{
												// we store the values even if the chart doesn't want to number the animated values. 
												// That way, if the user then tells us she "prefers update numbers"
												// we can still show animated ones.
												double max = 0;
												double min = 0;
												StorePrevValues(ref max, ref min);
												this._bShown = true;
										}
										else if (this._bPrevValues)
										{
												if (!this._Chart.HidePrevValues)
												{
														this.ShowPrevValues();
												}
												else
												{
														// revert back to false so next time we can show again.
														this._Chart.HidePrevValues = false;
												}
										}
										this.SizeText();
										this._fxChart.Refresh();
								}
						}
						catch (System.Exception ex)
						{
								// Errors from building the values are reported and swallowed.
								// ShowChart then goes on to draw lines over whatever was plotted.
								CVError.ShowError(this, ex.Message, ex.StackTrace);
						}
				}
		}

}
