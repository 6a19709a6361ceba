/*
 * Builds the wizard's output by turning the chosen analysis mode into named assumptions,
 * attributes, indicators and charts. SetStartingLayers sorts the analysis layers into the lists
 * behind the layer combo boxes and picks the target layer held in BuildingsLayer.
 * GenerateOutputSummary fills the summary list views, makes each new name unique against the
 * analysis, and records attribute names in _htCIAttributes and indicator names in _htCIIndicators.
 * InitializeCharts reads _htCIIndicators back and builds charts through GenerateChart. Most steps
 * catch their own exceptions and report them through CVError, so a failure does not escape to the
 * wizard page.
 */
using System;
using System.Collections;
using System.Drawing;
using System.Collections.Generic;
using System.ComponentModel;
using System.Windows.Forms;
using ESRI.ArcGIS.CartoUI;
using ESRI.ArcGIS.Carto;
using ActiproSoftware.Wizard;

using RenmeLix.Analysis;
using RenmeLix.AnalysisUI;
using RenmeLix.BasicUI;
using RenmeLix.Utility;



namespace RenmeLix.CustomImpacts
{
	public partial class CustomImpactsWizard : Form
	{
		#region attribute_indicator_generation

		/// <summary>
		/// Fills the summary list views for the selected mode and records the output names in
		/// _htCIAttributes and _htCIIndicators. Each radio-button block is independent and runs
		/// whenever its button is checked. When more than one block runs, the last block to set
		/// _analysisAttribute decides its value.
		/// </summary>
		private void GenerateOutputSummary()
		{
			try
			{
				//Cleanup irregularities from previous run 				
				lstvwAssumptionsOut.Clear();
				// The outputs of a pass before Back are not this pass's.
				_htCIIndicators.Clear();
				_htCIAttributes.Clear();
                // ListView.Clear removes columns as well as items, so the single assumptions
                // column must be added again before any rows go in.
                lstvwAssumptionsOut.Columns.AddRange(new ColumnHeader[] { this.chAssumptions });

				// Feature-based mode works in two passes. The first pass over _alLayers names the
				// per-feature attribute from the comparison layer. The second pass over
				// _alDynamicLayers names the indicator and chart for the target layer.
				if(featuresBasedRadioBtn.Checked)
				{
					_htLyrs_POI = new Hashtable();

					foreach(RenmeLix.Analysis.ICVLayer poiLayer in _alLayers)
					{
						// Only the layer picked as the comparison layer for the active relation
						// counts: _SecondLayer for overlap, _SecondLayer2 for nearness.
						if((poiLayer.Name==_SecondLayer && overlapRadioBtn.Checked) || (poiLayer.Name==_SecondLayer2 && nearFeatureRadioBtn.Checked))
						{
							string _analysisAttributeName = "";
							if(overlapRadioBtn.Checked)
							{
								// The relation text picks the resource key. Any other text falls
								// to default, which leaves the name empty.
								switch(layerIntersectcomboBox.Text)
								{
									case "completely contained in":
										_analysisAttributeName  = AddSummaryRow("str_IsContainedIn", lstvwAttributesOut, poiLayer.Name);									
										break;
									case "overlapping all of":
										_analysisAttributeName  = AddSummaryRow("str_Contains", lstvwAttributesOut, poiLayer.Name);									
										break;
									case "overlapping any part of":
										_analysisAttributeName  = AddSummaryRow("str_Intersects", lstvwAttributesOut, poiLayer.Name);									
										break;
									default:
										break;
								}
							}
							else
							{
								// Nearness has one relation, so the distance key is used without a
								// switch.
								_analysisAttributeName  = AddSummaryRow("str_DistTo", lstvwAttributesOut, poiLayer.Name);									
							}

							//Verify assumption is properly set:
							if(assumptionComboBox.Text!="" && assumptionRadioBtn.Checked)
							{
								lstvwAssumptionsOut.Items.Add(new ListViewItem(this.assumptionComboBox.Text));
							}

							//Verify attribute has a unique name
							if(this.Analysis.Layers[this._BuildingsLayer].Attributes.Contains(_analysisAttributeName))
							{
								_analysisAttributeName = this.Analysis.Layers[this._BuildingsLayer].Attributes.GetValidName(_analysisAttributeName);
							}
							// Hashtable.Add throws on a duplicate key, so the guard keeps a
							// repeated name from ending the pass in the catch block.
							if(!_htCIAttributes.ContainsKey(_analysisAttributeName))
							{
								_htCIAttributes.Add(_analysisAttributeName,true);
							}
							_analysisAttribute = _analysisAttributeName;
                        }
                    }

					foreach(RenmeLix.Analysis.ICVLayer poiLayer in _alDynamicLayers)
					{
						string _analysisIndicatorName = "";
						// Only the dynamic layer matching the target layer yields an indicator, so
						// at most one feature-based indicator is added per matching entry.
						if(poiLayer.Name == _BuildingsLayer)
						{
							// Slot 0 holds the target layer and slot 1 the comparison layer. The
							// same pair goes to both the chart row and the indicator row, so their
							// names are built from the same inputs.
							string[] _stringArray = new string[2];
							_stringArray[0] = _BuildingsLayer;
							
							if(overlapRadioBtn.Checked)
							{
								_stringArray[1] = _SecondLayer;
								string _chartName="";
								switch(layerIntersectcomboBox.Text)
								{
									case "completely contained in":
										_chartName = AddSummaryRow("str_lyr_ContainedIn", lstvwChartsOut, _stringArray);						
										_analysisIndicatorName = AddSummaryRow("str_lyr_ContainedIn", lstvwIndicators, _stringArray);
										break;
									case "overlapping all of":
										_chartName = AddSummaryRow("str_lyr_Containing", lstvwChartsOut, _stringArray);
										_analysisIndicatorName = AddSummaryRow("str_lyr_Containing", lstvwIndicators, _stringArray);
										break;
									case "overlapping any part of":
										_chartName = AddSummaryRow("str_lyr_Intersecting", lstvwChartsOut, _stringArray);
										_analysisIndicatorName = AddSummaryRow("str_lyr_Intersecting", lstvwIndicators, _stringArray);
										break;
									default:
										break;
								}
							}
							else
							{
								_stringArray[1] = _SecondLayer2;
								string _chartName="";
								_chartName = AddSummaryRow("str_lyr_Near", lstvwChartsOut, _stringArray);
								_analysisIndicatorName = AddSummaryRow("str_lyr_Near", lstvwIndicators, _stringArray);
							}
							//Verify indicator has a unique name
							if(this.Analysis.Indicators.Contains(_analysisIndicatorName))
							{
								_analysisIndicatorName = this.Analysis.Indicators.GetValidName(_analysisIndicatorName);
							}
							if(!_htCIIndicators.ContainsKey(_analysisIndicatorName))
							{
								// In feature and item modes the stored value is the name itself.
								// The classify modes store the class value instead.
								_htCIIndicators.Add(_analysisIndicatorName, _analysisIndicatorName);
							}

						}
					}
				}
				
				if(itemsRadioBtn.Checked)
				{
					foreach(RenmeLix.Analysis.ICVLayer poiLayer in _alDynamicLayers)
					{
						if(poiLayer.Name == _BuildingsLayer)
						{
							string[] _stringArray2 = new string[2];
							// An empty item name falls back to "Items", so the key always gets a
							// non-empty first argument.
							if(nameOfItem.Text!="") {_stringArray2[0] = nameOfItem.Text;}
							else {_stringArray2[0] = "Items";}
						
							//Check if attribute already exists
							string _analysisAttributeName  = AddSummaryRow("str_Items", lstvwAttributesOut, _stringArray2);				
					
							//Verify assumption is properly set:
							if(assumpComboBox2.Text!="" && useAssumpRadioBtn.Checked)
							{
								lstvwAssumptionsOut.Items.Add(new ListViewItem(this.assumpComboBox2.Text));
							}

							//Verify attribute has a unique name
							if(!_htCIAttributes.ContainsKey(_analysisAttributeName))
							{
								_htCIAttributes.Add(_analysisAttributeName, true);
							}
							_analysisAttribute = _analysisAttributeName;							
						
							//Check if chart/indicator already exists
							string _chartName="";
							// The total chart and the total indicator use the same key and
							// arguments.
							_chartName = AddSummaryRow("str_Total", lstvwChartsOut, _stringArray2);
							string _indicatorName = AddSummaryRow("str_Total", lstvwIndicators, _stringArray2);

							if(this.Analysis.Indicators.Contains(_indicatorName))
							{
								_indicatorName = this.Analysis.Indicators.GetValidName(_indicatorName);
							}
							if(!_htCIIndicators.ContainsKey(_indicatorName))
							{
								_htCIIndicators.Add(_indicatorName, _indicatorName);
							}
						}
					}
				}



				//IMPLEMENTATION 2 WIZARD
				if(perFeatureAttrRadioBtn.Checked)
				{
					// This mode does not depend on a dynamic layer match. It names its outputs
					// straight from the item text and the target layer.
					string[] _stringArray3 = new string[2];
					if(nameOfItem_addAmts.Text!="") {_stringArray3[0] = nameOfItem_addAmts.Text;}
					else {_stringArray3[0] = "Items";}
					_stringArray3[1] = this._BuildingsLayer;
					
					string _analysisAttributeName  = AddSummaryRow("str_Amount", lstvwAttributesOut, _stringArray3);				
					
					//Verify assumption is properly set:
					if(assumptionComboBox_addAmts.Text!="" && variableAssumRadioBtn_addAmts.Checked)
					{
						lstvwAssumptionsOut.Items.Add(new ListViewItem(this.assumptionComboBox_addAmts.Text));
					}

					//Verify attribute has a unique name
					if(!_htCIAttributes.ContainsKey(_analysisAttributeName))
					{
						_htCIAttributes.Add(_analysisAttributeName, true);
					}
					_analysisAttribute = _analysisAttributeName;							
						
					//Check if chart/indicator already exists
					string _chartName="";
					_chartName = AddSummaryRow("str_Total", lstvwChartsOut, _stringArray3);
					string _indicatorName = AddSummaryRow("str_Total", lstvwIndicators, _stringArray3);

					if(this.Analysis.Indicators.Contains(_indicatorName))
					{
						_indicatorName = this.Analysis.Indicators.GetValidName(_indicatorName);
					}
					if(!_htCIIndicators.ContainsKey(_indicatorName))
					{
						_htCIIndicators.Add(_indicatorName, _indicatorName);
					}
				}

				// Classify-by-attribute adds the classification attribute only for distribution
				// classification. It still adds one count indicator per distinct value. For
				// example, _DistinctAttr holding "A" and "B" gives two indicator rows and one
				// chart row named from _Attribute.
				if(classifyByAttrRadioBtn.Checked)
				{
					foreach(RenmeLix.Analysis.ICVLayer poiLayer in _alDynamicLayers)
					{
						if(poiLayer.Name == _BuildingsLayer)
						{
							if(classifyDistributionRadioBtn.Checked)
							{
								//Check if attribute already exists
								string _analysisAttributeName  = AddSummaryRow("str_Classification", lstvwAttributesOut);				
					
								//Verify attribute has a unique name
								if(this.Analysis.Layers[poiLayer.Name].Attributes.Contains(_analysisAttributeName))
								{
									_analysisAttributeName = this.Analysis.Layers[poiLayer.Name].Attributes.GetValidName(_analysisAttributeName);
								}
								if(!_htCIAttributes.ContainsKey(_analysisAttributeName))
								{
									_htCIAttributes.Add(_analysisAttributeName, true);
								}
								_analysisAttribute = _analysisAttributeName;							
							}

							//Check if chart/indicator already exists
							string _indicatorName = "";
							// Each distinct value becomes its own indicator, and the value is kept
							// as the table entry so later steps can tell which class the indicator
							// counts.
							foreach(string _attrValue in _DistinctAttr)
							{
								_indicatorName = AddSummaryRow("str_CountOf", lstvwIndicators, _attrValue);

								if(this.Analysis.Indicators.Contains(_indicatorName))
								{
									_indicatorName = this.Analysis.Indicators.GetValidName(_indicatorName);
								}
								if(!_htCIIndicators.ContainsKey(_indicatorName))
								{
									_htCIIndicators.Add(_indicatorName, _attrValue);
								}
							}
							AddSummaryRow("str_CountOf", lstvwChartsOut, this._Attribute.Name);

							// The break stops the scan once the target layer has been handled.
							break;
						}
					}
				}

				// Proximity classification always adds a nearest-feature attribute named from
				// _SecondLayer, then one count indicator per distinct value, as in the attribute
				// case.
				if(classifyByProxRadioBtn.Checked)
				{
					foreach(RenmeLix.Analysis.ICVLayer poiLayer in _alDynamicLayers)
					{
						if(poiLayer.Name == _BuildingsLayer)
						{
							//Check if attribute already exists
							string _analysisAttributeName  = AddSummaryRow("str_NearestFeature", lstvwAttributesOut, this._SecondLayer);
													
							//Verify attribute has a unique name
							if(this.Analysis.Layers[this._BuildingsLayer].Attributes.Contains(_analysisAttributeName))
							{
								_analysisAttributeName = this.Analysis.Layers[this._BuildingsLayer].Attributes.GetValidName(_analysisAttributeName);
							}
							if(!_htCIAttributes.ContainsKey(_analysisAttributeName))
							{
								_htCIAttributes.Add(_analysisAttributeName, true);
							}
							_analysisAttribute = _analysisAttributeName;							

							//Check if chart/indicator already exists
							string _indicatorName = "";
							foreach(string _attrValue in _DistinctAttr)
							{
								_indicatorName = AddSummaryRow("str_CountOf", lstvwIndicators, _attrValue);

								if(this.Analysis.Indicators.Contains(_indicatorName))
								{
									_indicatorName = this.Analysis.Indicators.GetValidName(_indicatorName);
								}
								if(!_htCIIndicators.ContainsKey(_indicatorName))
								{
									_htCIIndicators.Add(_indicatorName, _attrValue);
								}
							}
							AddSummaryRow("str_CountOf", lstvwChartsOut, this._Attribute.Name);

						}
					}
				}
			}
			catch(System.Exception oEx)
			{
				CVError.ShowError(this,CIResourceLoader.LoadString("err_GenerateOutputSummary"), oEx); 
			}
		}
		#endregion

		#region dynamic_layer_class
		/// <summary>
		/// Loads layers and assumptions into the wizard's lists and picks the initial target layer.
		/// If the analysis has no usable dynamic layer, it closes the form.
		/// </summary>
		private void SetStartingLayers() 
		{
			try
			{
				bool _bAllSet = false;
				bool _bAlreadySet = false;

				//Put all the dynamic layers into an arraylist
				foreach(ICVLayer _layer in this.Analysis.Layers.DynamicLayers)
				{
					//if it is a dynamic layer, add it to the dynamic arraylist.
					if(_layer.IsValid)
					{
						// Valid point, polygon and polyline dynamic layers are kept. Any other
						// geometry, including multipoint, is skipped.
						switch(_layer.GeometryType)
						{
							case ecv_GeometryType.Point:
								_alDynamicLayers.Add(_layer);
								break;
							case ecv_GeometryType.Polygon:
								_alDynamicLayers.Add(_layer);
								break;
							case ecv_GeometryType.Polyline:
								_alDynamicLayers.Add(_layer);
								break;
							default:
								break;
						}
					}
				}


				foreach(ICVLayer layer in Analysis.Layers)
				{
					// && binds tighter than ||, so each side reads as "valid and of that
					// geometry". Polygon and polyline layers go to both lists, while point and
					// multipoint layers go only to _alLayers.
					if(layer.IsValid && layer.GeometryType == ecv_GeometryType.Polygon ||
						layer.IsValid && layer.GeometryType == ecv_GeometryType.Polyline)
					{
						_alPolyLayers.Add(layer);
						_alLayers.Add(layer);
					}
					else if(layer.IsValid && layer.GeometryType == ecv_GeometryType.Point ||
						layer.IsValid && layer.GeometryType == ecv_GeometryType.MultiPoint)
					{
						_alLayers.Add(layer);
					}
				}

				//if we have no dynamic layers warn the user and close the form.
				if(_alDynamicLayers.Count <= 0)
				{
					// The return after Close keeps the rest of the setup from touching controls on
					// a closing form.
					RenmeLix.BasicUI.MessageBox.Show(this,
						CIResourceLoader.CreateString("msg_msg_NoDynamicLayers", new string[]{Environment.NewLine}), 
						CIResourceLoader.LoadString("msg_title_NoDynamicLayers"),
						MessageBoxButtons.OK, 
						MessageBoxIcon.Information, 
						MessageBoxDefaultButton.Button1,
						null, 
						0, 
						true);
					this.Close();
					return;
				}


				// Sorting before ListComponents sets the order in which layers appear in the combo
				// box.
				_alDynamicLayers.Sort(new StringComparer());
				_alLayers.Sort(new StringComparer());

				// Fill the combo box with the dynamic layers.
				ListComponents(_alDynamicLayers, layerComboBox, true);

				//find the specified layer if it is in the properties
				// and set it as selected. otherwise just set it to buildings
				_bAlreadySet = false;
				// The layer stored on the tool wins if the analysis still contains it. Otherwise a
				// layer named "Buildings" is chosen, and failing that the first combo entry.
				if(_CustomImpactsTool.CustomImpactsLayer!=null && 
					this.Analysis.Layers.Contains(_CustomImpactsTool.CustomImpactsLayer))
				{
                    _bAlreadySet = true;
                    BuildingsLayer = _CustomImpactsTool.CustomImpactsLayer.Name;
                    layerComboBox.Text = BuildingsLayer;
				}

				if(!_bAlreadySet)
				{
					//No Buildings Layer: selected
					if(layerComboBox.Items.Count > 0)
					{
						//Search for Buildings Layer: selected
						_bAllSet = false;
						foreach(ICVLayer buildName in _alDynamicLayers)
						{
							if (buildName.Name == "Buildings")
							{
								_bAllSet = true;
								break;
							}
						}
						//Set Buildings Layer: selected if found
						if(_bAllSet)
						{
							layerComboBox.Text = "Buildings";
						}
						else 
						{
							layerComboBox.SelectedIndex = 0;
						}

                        // BuildingsLayer is taken from the combo text, so it matches whatever
                        // entry the fallback chose.
                        BuildingsLayer = layerComboBox.Text;
					}
					else
					{
                        BuildingsLayer = "";
					}
				}

				//Sort arraylist
				_alPolyLayers.Sort(new StringComparer());
				
				//Load features combobox...
				setUpComboBoxLayers(this._alLayers, this.secondLyrComboBox);
				setUpComboBoxLayers(this._alLayers, this.secondLyrComboBox2);

				//Load assumption combobox...
				foreach(ICVAssumption assumption in this.Analysis.Assumptions)
				{
					// The assumptions are copied into _alAssumptions so they can be sorted like
					// the layer lists.
					_alAssumptions.Add(assumption);
				}
				_alAssumptions.Sort(new StringComparer());
			}
			catch(System.Exception oEx)
			{
				CVError.ShowError(this,CIResourceLoader.LoadString("err_SetStartingLayer"), oEx); 
			}
		}
		#endregion

		#region assumption_generation

		/// <summary>
		/// Creates one assumption under a name that is free in the analysis, then applies its
		/// values through SetAssumptionValues.
		/// </summary>
		private void GenerateAssumption(string sLookupName, 
			AssumptionParams oValues, 
			RenmeLix.Analysis.ecv_RangeType ElemRangeType, 
			bool bElemFixedAssumption, 
			string sCategory, 
			string sElemDescription)
		{
			try
			{
				bool bAddNewAssumption = false;
				RenmeLix.Analysis.ICVAssumption oElem = null;

				string newName = sLookupName;

				//Check if the Assumption already exists
				if(this.Analysis.Assumptions.Contains(newName))
				{
					// An existing name is replaced with GetValidName's result, so the new
					// assumption is stored under newName, not sLookupName.
					newName = this.Analysis.Assumptions.GetValidName(newName);
				}
				bAddNewAssumption = true;

				oElem = GetAssumptionReference(newName, ElemRangeType, bElemFixedAssumption, sCategory, sElemDescription);
				SetAssumptionValues(oElem, oValues, bAddNewAssumption);

			}
			catch(System.Exception oEx)
			{
				CVError.ShowError(this, CIResourceLoader.LoadString("err_GenerateAssumption"), oEx); 
			}
		}
		#endregion

		#region chart_generation

		/// <summary>
		/// The default overload builds a single-indicator bar chart.
		/// </summary>
		private bool GenerateChart(string sLookupName, string sIndicLookup)
		{
			return GenerateChart(sLookupName, sIndicLookup, false);
		}

		/// <summary>
		/// Returns true only when a chart was built. It returns false when the indicator is missing
		/// or an exception is caught. In classify-and-count mode the chart is a column chart with
		/// one item per row of lstvwIndicators.
		/// </summary>
		private bool GenerateChart(string sLookupName, string sIndicLookup, bool classifyAndCount)
		{
			try{
			
				Color _color = new Color();
				int _iSelLyrId = -1;
				string _sLayerName = "";

				bool _bUseItemGradient = true;

				RenmeLix.Analysis.ICVIndicator _oInd = null;
				RenmeLix.Analysis.ICVChart _oChart = null;

				string newName = null;
				string newTitle = null;

				newName = sLookupName;
				string _sIndicatorLookup = sIndicLookup;
				newTitle = CIResourceLoader.LoadString("str_chart_Subtitle");

				string _chartName = this.Analysis.Charts.GetName(newName, newTitle);
				//Check if the Chart already exists
				if(this.Analysis.Charts.Contains(_chartName))
				{
					_chartName = this.Analysis.Charts.GetValidName(ref newName, ref newTitle);
				}
				//Tailor Name to fit charts restrictions
				string _sTemp = _sIndicatorLookup;
				// A lookup longer than 50 characters is searched by its first 50. For example, a
				// 62-character name is looked up as characters 0–49.
				if(_sTemp.Length > 50)
				{
					_sTemp = _sTemp.Substring(0,50);
				}

				//Get Indicator for chart
				_oInd = this.Analysis.Indicators[_sTemp];
				
				// A missing indicator returns false before any chart is created, so no empty chart
				// is left in the analysis.
				if(_oInd == null)
				{
					return false;
				}
				
				//Create new Chart

				if(!classifyAndCount)
					_oChart = this.Analysis.Charts.NewChart(newName, newTitle, RenmeLix.Analysis.ecv_ChartType.Bar);
				else
					_oChart = this.Analysis.Charts.NewChart(newName, newTitle, RenmeLix.Analysis.ecv_ChartType.Column);
				
				// The colour is indexed by the chart's current item count. A new chart has 0
				// items, so its first item takes the scheme's first colour.
				_color = AnalysisUI.GUIHelper.GetColorScheme(_oChart).GetColor(_oChart.Items.Count);

				////////////////////  CHART RENDERER SETTINGS //////////////////
				_oChart.YLabel = ""; //Turns off Label
				_oChart.ShowLegend = false;
				_oChart.ShowValues = true;
				_oChart.Chart3D = false;
				_oChart.YShowGrid =true;
				
				//To find the max for the graph we need to find the maximum of the largest indicator.
				_oChart.Description = _oInd.Description;
				_oChart.YMin = 0.0;
				// YMax starts at the main indicator's maximum and only rises. For example, item
				// maxima of 12, 30 and 7 leave YMax at 30.
				double d_YMax = RenmeLix.AnalysisUI.GUIHelper.GetElementMax(_oInd);
				if(!classifyAndCount)
					_oChart.NewItem(_oInd, _color);
				else
				{
					foreach (ListViewItem i in this.lstvwIndicators.Items)	
					{
						string _lookupName = i.Text;
						RenmeLix.Analysis.ICVIndicator _oInd2 = this.Analysis.Indicators[_lookupName];
						// Each added item raises Items.Count, so every item gets the next colour
						// in the scheme.
						_color = AnalysisUI.GUIHelper.GetColorScheme(_oChart).GetColor(_oChart.Items.Count);
						_oChart.NewItem(_oInd2, _color);

						//Adjust max
						if (RenmeLix.AnalysisUI.GUIHelper.GetElementMax(_oInd2)>d_YMax)
						{					
							d_YMax = RenmeLix.AnalysisUI.GUIHelper.GetElementMax(_oInd2);
						}
					}
				}
						
				//MUST SET THIS to max derived from iterating through all items...!
				_oChart.YMax = d_YMax;
				// The step is derived from the span YMax - YMin. Since YMin is 0, a YMax of 30
				// passes 30 to GetYStep.
				_oChart.YStep = GetYStep(_oChart.YMax-_oChart.YMin); 
				
				foreach(RenmeLix.Analysis.ICVChartItem _oItem in _oChart.Items)
				{
					_oItem.IsGradientFill = _bUseItemGradient;
					_oItem.ItemPattern = _iSelLyrId;

					// _sLayerName stays empty in this method, so each label comes from its
					// element's name.
					if(_sLayerName == "")
					{
						_oItem.Label = _oItem.Element.Name;
					}
					else
					{
						_oItem.Label = _sLayerName;
					}
				}
				// YLabel was blanked earlier and is now set to the main indicator's units. In
				// classify mode those units come from the first indicator only.
				_oChart.YLabel = _oInd.Units;
				_oChart.Decimals = _oInd.Decimals;
				
				// Raising ComponentChanged lets the rest of the analysis see the new chart.
				Analysis.RaiseComponentChanged(new ComponentEventArgs(_oChart));
				
				return true;
			}
			catch(System.Exception oEx)
			{
				CVError.ShowError(this, CIResourceLoader.CreateString("err_GenerateChart"), oEx); 
				return false;
			}
		}
		#endregion

		#region indicator_generation

		/// <summary>
		/// Builds one custom-impact indicator from a formula and adds it to _alCustomImpacts.
		/// VerifyFormula runs first, so if it throws, no indicator is created.
		/// </summary>
		private void GenerateCustomImpact(string sElemName, string sElemLookup, string sElemFormulaString, string sElemUnits, int iElemDecimals)
		{
			try
			{
				RenmeLix.Analysis.ICVIndicator oElem = null;
				string sElemCategory = null;
				string sElemDescription = null;

				VerifyFormula(sElemFormulaString, sElemName, RenmeLix.Analysis.ecv_ComponentType.Indicator);

				//Setup
				sElemCategory = CIResourceLoader.LoadString("str_CustomImpactsCategory");
				// The description table maps a lookup to a resource key. Convert.ToString turns a
				// missing entry into an empty string instead of throwing.
				sElemDescription = CIResourceLoader.LoadString(Convert.ToString(this._htCIDescriptions[sElemLookup]));
		
						
				oElem = GetIndicatorReference(sElemName, sElemCategory, sElemDescription);

				//Set indicator values
				oElem.SetFormulaString(sElemFormulaString, false);
				oElem.Units = sElemUnits;
				oElem.Decimals = iElemDecimals;	
								
				((RenmeLix.Analysis.ICVFormulaElement) oElem).LinkFormula();

				Analysis.RaiseComponentChanged(new ComponentEventArgs(oElem));

				//Add indicator to a tracking list
				_alCustomImpacts.Add(oElem);

			}
			catch(System.Exception oEx)
			{
				CVError.ShowError(this, CIResourceLoader.CreateString("err_GenerateCustomImpact",sElemName), oEx); 
			}
		}

		/// <summary>
		/// Builds the conversion fragment appended to a formula when the target layer's units
		/// differ from the units chosen in cboPOI_Units. It returns null when they match and ""
		/// after an error.
		/// </summary>
		private string GetConversionFactor() 
		{
			string sFactorReport, sReportUnits, sLayerUnits, sLayerUnitsLC;
			try
			{
				sFactorReport = null;
				sReportUnits = null;
				sLayerUnits = null;
				
				RenmeLix.Analysis.ICVLayer oLayer = this.Analysis.Layers[BuildingsLayer]; 
			
				sReportUnits = this.cboPOI_Units.Text;
				sLayerUnits = CVFormulaHelper.GetUnits(oLayer);
				sLayerUnitsLC = sLayerUnits.ToUpper();

				// Upper-case unit names are mapped to the plural names used by the report combo.
				// FOOT maps to _sDEFAULTUNITS. Unmatched names pass through as returned.
				switch(sLayerUnitsLC) 
				{
					case "FOOT":
						sLayerUnits = _sDEFAULTUNITS;
						break;
					case "MILE":
						sLayerUnits = "miles";
						break;
					case "KILOMETER":
						sLayerUnits = "kilometers";
						break;
					case "METER":
						sLayerUnits = "meters";
						break;
					case "ACRE":
						sLayerUnits = "acres";
						break;
					case "YARD":
						sLayerUnits = "yards";
						break;
				}
			
				if(sLayerUnits != sReportUnits)
				{
					// For example, METER against "feet" gives " * [ Conversion: meters to feet ]".
					sFactorReport = " * [ Conversion: " + sLayerUnits + " to " + sReportUnits + " ]";
				}
				// sLayerUnitsLC is reused to carry the result out past the try block.
				sLayerUnitsLC = sFactorReport;
			}
			catch(System.Exception oEx)
			{
				CVError.ShowError(this,CIResourceLoader.LoadString("err_InitializePointsOfInterest"), oEx); 
				WaitCursor.Show();
				return "";
			}
	
			return sLayerUnitsLC;
		}

		/// <summary>
		/// Refills the from-units combo with every unit name. If the lookup fails, the error is
		/// logged and the combo keeps its old entries.
		/// </summary>
		private void PromptConversions()
		{
			System.Collections.ICollection _coll = null;
			RenmeLix.Analysis.ICVUnitCollection _ally = this.Analysis.Units;
			ComboBox.ObjectCollection _olly = this.cboAddAmts_FromUnits.Items;

			try
			{
				_coll = (_ally.GetUnitNames());
			}
			catch (System.Exception _error)
			{
				RenmeLix.Utility.LogFile.LogError(_error.Message);
			}

			if (_coll != null)
			{
				_olly.Clear();
				foreach (string _string in _coll)
				{
					_olly.Add(_string);
				}
			}
		}

		/// <summary>
		/// Refills the to-units combo with only the units that sFrom can convert to. On failure it
		/// leaves the combo as it was.
		/// </summary>
		private void PromptConversionsTo(string sFrom)
		{
			System.Collections.ICollection _coll = null;
			RenmeLix.Analysis.ICVUnitCollection _ally = this.Analysis.Units;
			ComboBox.ObjectCollection _olly = this.cboAddAmts_ToUnits.Items;

			try
			{
				_coll = (_ally.GetValidConversions(sFrom));
			}
			catch (System.Exception _error)
			{
				RenmeLix.Utility.LogFile.LogError(_error.Message);
			}

			if (_coll != null)
			{
				_olly.Clear();
				foreach (string _string in _coll)
				{
					_olly.Add(_string);
				}
			}
		}

		#endregion

		#region region: initialization
		/// <summary>
		/// Creates every assumption listed in _htCIAssumptions that the analysis lacks, as
		/// continuous assumptions in the custom-impacts category.
		/// </summary>
		private void InitializeAssumptions() 
		{
			try
			{
				bool bAllNewAssump = false;
				RenmeLix.Analysis.ecv_RangeType ElemRangeType = RenmeLix.Analysis.ecv_RangeType.Continuous;
				string sElemCategory = null;
				string sElemDescription = null;
				string sLookupName = null;

				//Setup
				sElemCategory = CIResourceLoader.LoadString("str_CustomImpactsCategory");
				if(!this.Analysis.Categories.Contains(sElemCategory))
				{	
					// NewCategory's return value replaces the name, so assumptions go into the
					// category that was actually created.
					sElemCategory = this.Analysis.Categories.NewCategory(sElemCategory);
				}
				sElemDescription = CIResourceLoader.LoadString("str_assumption_Description");
						
				ElemRangeType = RenmeLix.Analysis.ecv_RangeType.Continuous;
				bAllNewAssump = false;
				foreach(string sLookup in this._htCIAssumptions.Keys)
				{	
					sLookupName = sLookup;
					// A lookup with no description entry keeps whatever description was last
					// loaded: the default, or the one for an earlier key.
					if(this._htCIDescriptions.ContainsKey(sLookup))
					{
						sElemDescription = CIResourceLoader.LoadString(Convert.ToString(this._htCIDescriptions[sLookup]));
					}

					// Existing assumptions are left untouched instead of being duplicated.
					if(!this.Analysis.Assumptions.Contains(sLookupName))
					{
						GenerateAssumption(sLookup, (AssumptionParams) _htCIAssumptions[sLookup], ElemRangeType, bAllNewAssump, sElemCategory, sElemDescription);
					}
				}

				//Show GUI changes
				RenmeLix.BasicUI.ProgressBar.ShowIfOpen();
				WaitCursor.Show();
			}
			catch(System.Exception oEx)
			{
				CVError.ShowError(this,CIResourceLoader.LoadString("err_InitializeAssumptions"), oEx); 
				WaitCursor.Show();
			}
		}

		/// <summary>
		/// Builds charts from the indicator names gathered in _htCIIndicators.
		/// </summary>
		private void InitializeCharts()
		{
			try
			{
				bool bAllNewCI = false;
				string sIndicatorLookup = null;

				//CustomImpacts POI CHART INITIALIZATION
				bAllNewCI = false;

				ArrayList sArProcessed = new ArrayList();
				Hashtable _htLookupPlusL = new Hashtable();
				string _newL = null;
				// The keys are copied into a list first. Hashtable key order is not defined, so
				// the first entry processed is not fixed.
				foreach(string _s in this._htCIIndicators.Keys)
				{
					sIndicatorLookup = _s;
					_newL = _s;
					sArProcessed.Add(_newL);
					_htLookupPlusL.Add(_newL, _s);
				}
				
				foreach(string _curL in sArProcessed)
				{
					_newL = _curL;
					sIndicatorLookup = Convert.ToString(_htLookupPlusL[_curL]);
									
					// After either classify page, the chart takes its name from the first chart
					// row and gathers every listed indicator. Other pages name the chart after the
					// indicator itself.
					if(this._PreviousPage == "wzdClassifyAndCount" || this._PreviousPage == "wzdClassifyAndCountBy")
					{
						bAllNewCI = GenerateChart(this.lstvwChartsOut.Items[0].Text, sIndicatorLookup, true);
					}
					else
					{
						bAllNewCI = GenerateChart(sIndicatorLookup, sIndicatorLookup);
					}
					
					VerifyChartGenerated(bAllNewCI, sIndicatorLookup);
					// The break ends the loop after the first lookup, so one call builds at most
					// one chart.
					break;
				
				} //END For each

				//Show GUI changes
				RenmeLix.BasicUI.ProgressBar.ShowIfOpen();
				WaitCursor.Show();
			}
			catch(System.Exception oEx)
			{
				CVError.ShowError(this,CIResourceLoader.LoadString("err_InitializeCharts"), oEx); 
				WaitCursor.Show();
			}
		}

		/// <summary>
		/// Resolves the base unit name with the same mapping GetConversionFactor uses, then
		/// refreshes the progress bar and wait cursor.
		/// </summary>
		private void InitializeCustomImpacts()
		{
			try
			{
				//Get Base Units = "Feet" or Equivalent.
				string sFactorBase = CVFormulaHelper.GetUnits((ICVLayer)null);
				string sUnitsReq = sFactorBase.ToUpper(); 

				switch (sUnitsReq) 
				{
					case "FOOT":
						sFactorBase = _sDEFAULTUNITS;
						break;
					case "MILE":
						sFactorBase = "miles";
						break;
					case "KILOMETER":
						sFactorBase = "kilometers";
						break;
					case "METER":
						sFactorBase = "meters";
						break;
					case "ACRE":
						sFactorBase = "acres";
						break;
					case "YARD":
						sFactorBase = "yards";
						break;
				}

				//Show GUI changes
				RenmeLix.BasicUI.ProgressBar.ShowIfOpen();
				WaitCursor.Show();
			}
			catch(System.Exception oEx)
			{
				CVError.ShowError(this,CIResourceLoader.LoadString("err_InitializeIndicators"), oEx); 
				WaitCursor.Show();
			}
		}
		#endregion
	}
}
