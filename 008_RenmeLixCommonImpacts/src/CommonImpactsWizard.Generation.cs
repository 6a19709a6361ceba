/*
 * Creates the analysis components for the common-impacts wizard: assumptions, attributes,
 * indicators and bar charts. The Generate*Indicator methods walk a Hashtable of CILayerItem
 * entries. For each entry they make an attribute, verify and set its formula, raise a
 * component-changed event and record it in _alCommonImpacts. They then compose a Sum-based
 * indicator formula and pass it to GenerateCommonImpact, which makes or updates the indicator. The
 * tax methods derive an assumption's range before handing it to GenerateAssumption. GenerateChart
 * needs the indicator to exist already and reads the form state in _htCharts and _htCIAlerts. Each
 * method shows its own exceptions through CVError.ShowError and does not rethrow them.
 */
using System;
using System.Collections;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;
using ESRI.ArcGIS.ADF;
using ESRI.ArcGIS.esriSystem;
using ESRI.ArcGIS.Geodatabase;
using ESRI.ArcGIS.Geometry;

using ActiproSoftware.Wizard;
using RenmeLix.Analysis;
using RenmeLix.AnalysisUI;
using RenmeLix.BasicUI;
using RenmeLix.Utility;

namespace RenmeLix.CommonImpacts
{
	public partial class CommonImpactsWizard : System.Windows.Forms.Form
	{
		#region Private Functions

		/// <summary>
		/// Resolves the assumption's display name from the resource lookup, then gets or makes the
		/// assumption and fills in its values. bNew is true when no assumption of that name exists
		/// yet, and it is passed to SetAssumptionValues.
		/// </summary>
		private void GenerateAssumption(string sLookupName, AssumptionParams oValues, ecv_RangeType ElemRangeType, 
			bool bElemFixedAssumption, string sCategory, string sElemDescription)
		{
			try
			{
				bool bNew = false;
				ICVAssumption CIAssumption = null;
				string sElemName = null;

				sElemName = CIResourceLoader.LoadString(sLookupName);

				// The existence check runs before GetAssumptionReference is called, so bNew
				// reflects the collection as it was before that call.
				bNew = false;
				if (!Analysis.Assumptions.Contains(sElemName))
				{
					bNew = true; 
				}

				CIAssumption = GetAssumptionReference(sElemName, ElemRangeType, bElemFixedAssumption,
					sCategory, sElemDescription);

				SetAssumptionValues(CIAssumption, oValues, bNew);
			}
			catch (Exception exc)
			{
				CVError.ShowError(this, CIResourceLoader.LoadString("err_GenerateAssumption"), exc);
			}
		}

		/// <summary>
		/// Standard-chart overload: an empty layer name selects the plain resource names and the
		/// retain-settings path in the main overload.
		/// </summary>
		private bool GenerateChart(string sLookupName, string sIndicLookup)
        {
            return GenerateChart(sLookupName, sIndicLookup, "");
        }

        /// <summary>
        /// Returns true once the indicator's item is on the chart. It returns false when the form
        /// marks the chart not to be drawn (and removes any existing chart), when the indicator is
        /// not found, or when an exception is shown. A non-empty sLayerName formats both names with
        /// the layer name.
        /// </summary>
        private bool GenerateChart(string sLookupName, string sIndicLookup, string sLayerName)
		{
			try
			{
				// Starting item settings are blue, the default fill pattern, an empty label
				// (meaning "use the indicator name") and a fill flag of true. The branches below
				// overwrite these from form defaults, the existing item, the color scheme or
				// captured settings.
				Color itemColor = new Color();
                int itemHatchStyle = CVChartDefaultSettings.DefaultFillPattern;
				string itemLabel = "";
                bool itemSolidColor = true;
                bool found = true;
				bool bDefault = false;
				
				ICVIndicator CIIndicator = null;
				ICVChart CIChart = null;
				string sElemName = null;
                string sIndicName = null;
                string sElemNameTrimmed = null;
				string sChartName = null;

				// Blue survives only on the retain path when _htCharts has no entry for the chart
				// and the existing chart holds no item for this indicator.
				itemColor = System.Drawing.Color.Blue;

                if (sLayerName == "")
                {
                    sElemName = CIResourceLoader.LoadString(sLookupName);
                    sIndicName = CIResourceLoader.LoadString(sIndicLookup);
                }
                else
                {
                    sElemName = CIResourceLoader.CreateString(sLookupName, new string[] { sLayerName });
                    // The point-of-interest chart (its title names no layer) is looked up, keyed and
                    // made under the name the analysis gives it: its title cut to 50 characters
                    // (004 CVChart.Title), as the removal before a run has it.
                    if (sElemName.Length > 50) sElemName = sElemName.Substring(0, 50);
                    sIndicName = CIResourceLoader.CreateString(sIndicLookup, new string[] { sLayerName });
                }

				// The chart is keyed in the analysis by sChartName, built from the element name
				// and the shared sChartSubtitle. _htCharts, however, is keyed by the element name
				// itself.
				sChartName = Analysis.Charts.GetName(sElemName, sChartSubtitle);
				// A chart with no _htCharts entry is drawn. An entry whose Draw is false causes
				// any existing chart to be deleted and nothing to be made.
				if (_htCharts.ContainsKey(sElemName) && !((ChartProps)_htCharts[sElemName]).Draw)
				{
					if (Analysis.Charts.Contains(sChartName))
					{
						Analysis.Charts.Remove(sChartName);
					}
					return false;
				}

                // The indicator is looked up under the name the analysis gave it (GetComponentName).
                sElemNameTrimmed = GetComponentName(sIndicName);


                // When the indicator is missing, the method returns before any chart is touched,
                // so charts must be generated after their indicators.
                CIIndicator = Analysis.Indicators[sElemNameTrimmed];
				if (CIIndicator == null) 
				{
					return false;
				}

				// Retaining settings reuses the existing chart and only replaces this indicator's
				// item. Form defaults in _htCharts take precedence; the item's own color, pattern,
				// label and fill are kept only when no defaults exist for this chart. A chart that
				// held only this item is gone (RemoveImpact removed the indicator, and the analysis
				// drops an emptied chart): it takes the default path, with the captured settings. The
				// point-of-interest chart, one chart with an item for each layer, takes the default
				// path below for every layer, so no layer's item gets another layer's label.
				if (chkbxRetainChartSettings.Checked && sLayerName == "")
				{
					if (Analysis.Charts.Contains(sChartName))
					{
						CIChart = Analysis.Charts[sChartName];
						CIChart.Description = CIIndicator.Description;

						//get chart properities set by defaults
						if (_htCharts.ContainsKey(sElemName))
						{
                            itemColor = ((ChartProps)_htCharts[sElemName]).ItemColor;
                            itemHatchStyle = ((ChartProps)_htCharts[sElemName]).ItemHatchStyle;
							itemLabel = ((ChartProps)_htCharts[sElemName]).ItemLabel;
                            itemSolidColor = ((ChartProps)_htCharts[sElemName]).ItemSolidColor;
							found = true;
						}
						else
						{
							found = false;
						}

						// The loop breaks right after DeleteItem, so enumeration does not continue
						// over the changed Items collection.
						foreach (ICVChartItem CIChartItem in CIChart.Items)
						{
							if (CIChartItem.Element.ComponentType == ecv_ComponentType.Indicator &&
								((ICVIndicator)CIChartItem.Element).Name == sElemNameTrimmed) 
							{
								//keep the user modified item color if form defaults are not specified
                                if (found == false)
                                {
                                    itemColor = CIChartItem.Color;
                                    itemHatchStyle = CIChartItem.ItemPattern;
                                    itemLabel = CIChartItem.Label;
                                    // IsGradientFill is read into itemSolidColor and written back
                                    // to IsGradientFill after the item is re-added. This lets the
                                    // item's fill setting survive the delete and re-add.
                                    itemSolidColor = CIChartItem.IsGradientFill;
								}
								
								CIChart.DeleteItem(CIChartItem);
								break;
							}
						}
					}
					else
					{
						bDefault = true;
					}
				}
				else
				{
					bDefault = true;
				}

				// A default chart is always rebuilt from scratch, dropping any existing chart of
				// the same name; but the point-of-interest chart is kept: the first ticked layer
				// makes it unless it is there, and each later layer adds its item to it.
				if (bDefault)
				{
					if (Analysis.Charts.Contains(sChartName) && sLayerName == "")
					{
						Analysis.Charts.Remove(sChartName);
					}

					CIChart = Analysis.Charts.Contains(sChartName) ? Analysis.Charts[sChartName] : Analysis.Charts.NewChart(sElemName, sChartSubtitle, ecv_ChartType.Bar);
                    CVColorScheme CIColorScheme = GUIHelper.GetColorScheme(CIChart);
                    // The color is taken at index Items.Count of the scheme, which on a new chart
                    // is the first color, and for a later point-of-interest layer the next one.
                    itemColor = CIColorScheme.GetColor(CIChart.Items.Count);
                    // With 'retain' ticked, a standard chart's item takes back the label, color,
                    // pattern and fill ReviewCICharts captured from it when the wizard opened.
                    ChartProps keptProps = chkbxRetainChartSettings.Checked && sLayerName == "" ? _htCharts[sElemName] as ChartProps : null;
                    if (keptProps != null && keptProps.ItemCaptured)
                    {
                        itemColor = keptProps.ItemColor;
                        itemHatchStyle = keptProps.ItemHatchStyle;
                        itemLabel = keptProps.ItemLabel;
                        itemSolidColor = keptProps.ItemSolidColor;
                    }

					// These appearance defaults are applied only when the chart is built on the
					// default path; a retained chart keeps its own. YLabel is blanked here and set
					// to the indicator's units at the end on both paths.
					CIChart.YLabel = "";
					CIChart.ShowLegend = false;
					CIChart.ShowValues = true;
					CIChart.Chart3D = false;
					CIChart.YShowGrid = true;
					CIChart.Description = CIIndicator.Description;

					// Alerts registered for this indicator's name become red reference lines. A
					// choice range gets one line per choice value. A continuous range gets a line
					// at the minimum when MinActive, and at the maximum when MaxActive. The
					// maximum line is skipped when Maximum equals Minimum + Increment and
					// MaxInRange is false. For example, min 10, increment 5, max 15 and MaxInRange
					// false draws only the line at 10; a max of 20 draws lines at 10 and 20.
					if (_htCIAlerts.ContainsKey(CIIndicator.Name))
					{
						ICVAlert CIAlert = (ICVAlert)_htCIAlerts[CIIndicator.Name];
						ICVRange CIRange = CIAlert.Range;
						ICVContinuousRange CICRange = null;

						if (CIRange.Type == ecv_RangeType.ChoiceNumber)
						{
							foreach (int iChoice in ((ICVDiscreteRange)CIRange).Choices)
							{
								CIChart.NewLine(CIAlert, CIAlert.Name, System.Drawing.Color.Red, (double)iChoice);
							}
						}
						else if (CIRange.Type == ecv_RangeType.Continuous)
						{
							CICRange = (ICVContinuousRange)CIRange;					
							if (CICRange.MinActive)
							{                                
								CIChart.NewLine(CIAlert, CIAlert.Name, System.Drawing.Color.Red, CICRange.Minimum);
							}
                            if (CICRange.MaxActive && (CICRange.Maximum != CICRange.Minimum + CICRange.Increment || CICRange.MaxInRange))
							{
								CIChart.NewLine(CIAlert, CIAlert.Name, System.Drawing.Color.Red, CICRange.Maximum);
							}
						}
					}
				}

				// The Y axis is recomputed on both paths: it runs from 0 to the indicator's
				// maximum, and the step is derived from that span.
				CIChart.YMin = 0;
				CIChart.YMax = GUIHelper.GetElementMax(CIIndicator);
                CIChart.YStep = GetYStep(CIChart.YMax - CIChart.YMin);

				// NewItem takes only the color, so the loop finds the new item by its element name
				// to apply the fill, the pattern and the label.
				CIChart.NewItem(CIIndicator, itemColor);

				foreach (ICVChartItem CIChartItem in CIChart.Items)
				{
					if (CIChartItem.Element.Name == CIIndicator.Name)
					{
						CIChartItem.IsGradientFill = itemSolidColor;
						CIChartItem.ItemPattern = itemHatchStyle;

						// An empty label falls back to the indicator's name as the analysis gave
						// it.
						if (itemLabel == "")
						{
							CIChartItem.Label = sElemNameTrimmed;
						}
						else
						{
							CIChartItem.Label = itemLabel;
						}
					}
				}

				CIChart.YLabel = CIIndicator.Units;
				CIChart.Decimals = CIIndicator.Decimals;

                // The change event is raised after the axis, item and format settings are in
                // place.
                Analysis.RaiseComponentChanged(new ComponentEventArgs(CIChart));

				return true;
			}
			catch (Exception exc)
			{
                CVError.ShowError(this, CIResourceLoader.CreateString("err_GenerateChart", new string[0]), exc);
				return false;
			}
		}

		/// <summary>
		/// Verifies the formula, then gets or creates the indicator in the common-impacts category.
		/// The description is looked up by the resource key, not by the display name. If
		/// VerifyFormula throws, the catch shows the error and the indicator is not updated or
		/// recorded.
		/// </summary>
		private void GenerateCommonImpact(string sElemName, string sElemLookup, string sElemFormulaString,
			string sElemUnits,int iElemDecimals)
		{
			try
			{
				ICVIndicator CIIndicator = null;

				string sIndicatorCategory = null;
				string sIndicatorDesc = null;

				VerifyFormula(sElemFormulaString, sElemName, ecv_ComponentType.Indicator);

				sIndicatorCategory = CIResourceLoader.LoadString("str_CommonImpactsCategory");
				sIndicatorDesc = _compConfig.GetDescription(sElemLookup);

				CIIndicator = GetIndicatorReference(sElemName, sIndicatorCategory, sIndicatorDesc);
				// The formula is set with false as its second argument, the units and decimals are
				// assigned, and LinkFormula is called after the formula string is in place.
				CIIndicator.SetFormulaString(sElemFormulaString, false);
				CIIndicator.Units = sElemUnits;
				CIIndicator.Decimals = iElemDecimals;
				CIIndicator.LinkFormula();

                Analysis.RaiseComponentChanged(new ComponentEventArgs(CIIndicator));

				// Add does no duplicate check; each call appends the indicator to
				// _alCommonImpacts.
				_alCommonImpacts.Add(CIIndicator);
			}
			catch (Exception exc)
			{
				CVError.ShowError(this, CIResourceLoader.CreateString("err_GenerateCommonImpact",
					new string[] {sElemName}), exc);
			}
		}

		/// <summary>
		/// For each layer item, makes a proximity attribute on the impact layer and an indicator
		/// that averages it per dwelling unit. The indicator's decimals depend on the distance or
		/// area units chosen.
		/// </summary>
		private void GenerateAvgIndicators(string sElemUnits, string sElemConversion, ICVLayer lyrImpact, string sAttributeLookup, 
			Hashtable htCurrent)
		{
			try
			{
				CILayerItem layerItem = null;
				ICVAttribute CIAttribute = null;

				ecv_FieldType elemType = ecv_FieldType.Double;

				int iRoundFlag = 0;

				string sCategory = null;
				string sAttributeName = null;
				string sTimesFormula = null;
				string sFinalFormula = null;
				string sFormulaComment = null;
                string sNewIndicLookupString = null;
                string sDUAttrName = null;

				elemType = ecv_FieldType.Double;
				sCategory = CIResourceLoader.LoadString("str_CommonImpactsCategory");
				sFinalFormula = "";
				sDUAttrName = CIResourceLoader.LoadString("str_commonimpact_RESDWELLINGUNITS");

				// The unit name picks the indicator's decimals: 0 for feet, yards, meters or
				// unknown units, 1 for acres, and 2 for kilometers or miles. For example, "miles"
				// gives an average shown to 2 decimals.
				switch (sElemUnits)
				{
					case "feet":
					case "yards":
					case "meters":
						iRoundFlag = 0;
						break;
					case "acres":
						iRoundFlag = 1;
						break;
					case "kilometers":
					case "miles":
						iRoundFlag = 2;
						break;
					default:
						iRoundFlag = 0;
						break;
				}

				// Hashtable enumeration order is unspecified, so the order in which per-item
				// components are created is not fixed.
				foreach (string sKey in htCurrent.Keys)
				{
					layerItem = (CILayerItem)htCurrent[sKey];

					sNewIndicLookupString = CIResourceLoader.CreateString("str_commonimpact_PROXPOIAVG",
						new string[] {layerItem.ItemName});

					sAttributeName = CIResourceLoader.CreateString(sAttributeLookup, new string[] {layerItem.ItemName});

					CIAttribute = GetAttributeReference(sAttributeName, lyrImpact.Name, elemType);
					// Every proximity attribute gets the same configured description, whatever
					// sAttributeLookup is.
					CIAttribute.Description = _compConfig.GetDescription("str_attribute_PROXPOI");
					// The formula is verified before the layer comment is appended, so the comment
					// is not part of what VerifyFormula checks.
					sTimesFormula = GetFormulaString(sAttributeLookup, layerItem, sElemConversion);
					VerifyFormula(sTimesFormula, sAttributeName, ecv_ComponentType.Attribute, lyrImpact);

					sFormulaComment = GetFormulaComment(lyrImpact.Name);
					sTimesFormula = sTimesFormula + sFormulaComment;

					CIAttribute.SetFormulaString(sTimesFormula);
					CIAttribute.LinkFormula();
					CIAttribute.Category = sCategory;

                    this.Analysis.RaiseComponentChanged(new ComponentEventArgs(CIAttribute));

					_alCommonImpacts.Add(CIAttribute);

					// The attribute reference token has the form " [ Attribute:layer:name ]", with
					// spaces inside the brackets. ValidateTimeScope may then rewrite it for the
					// layer.
					sAttributeName = " [ Attribute:" + lyrImpact.Name + ":" +
						CIAttribute.Name + " ]";

					sAttributeName = ValidateTimeScope(sAttributeName, lyrImpact.Name);

					// The average guards against zero dwelling units: the formula returns 0 in
					// that case, else Sum(attribute) / dwelling units. For example, a sum of 1200
					// over 40 units gives 30. The formula refers to the indicator named by the
					// dwelling-units resource string.
					sFinalFormula = "If( " + "[ Indicator:" + sDUAttrName + " ] = 0, Then ( 0 )," +
						"Else( Sum( " + sAttributeName + " ) / [ Indicator:" + sDUAttrName + " ] ) )";

					// The time-scope comment is added against BuildingsLayer, not the impact
					// layer.
					sFinalFormula = AddTimeScopeComment(sFinalFormula, BuildingsLayer, layerItem.ItemName);
						
					// The indicator's display name is the PROXPOIAVG string formatted with the
					// item name, while its description key stays fixed.
					GenerateCommonImpact(sNewIndicLookupString, "str_commonimpact_PROXPOIAVG",
						sFinalFormula, sElemUnits, iRoundFlag);
				}
			}
			catch (Exception exc)
			{
				CVError.ShowError(this, CIResourceLoader.LoadString("err_GenerateAvgIndicators"), exc);
			}
		}

		/// <summary>
		/// Overload that calls the main version with bSwitch false, so the lookup swap there never
		/// happens.
		/// </summary>
		private void GenerateSumIndicator(string sIndcName, string sIndcLookup, string sElemUnits, ICVLayer lyrImpact,
			string sAttributeLookup, string sTargetDescription, Hashtable htCurrent, int iElemDecimals)
		{
            GenerateSumIndicator(sIndcName, sIndcLookup, sElemUnits, lyrImpact, sAttributeLookup,
                sTargetDescription, htCurrent, iElemDecimals, false);
        }

		/// <summary>
		/// Makes one attribute per layer item on lyrImpact and a single indicator summing them all:
		/// Sum( a1 ) + Sum( a2 ) + … An empty htCurrent yields no attributes and no indicator.
		/// </summary>
		private void GenerateSumIndicator(string sIndcName, string sIndcLookup, string sElemUnits, ICVLayer lyrImpact,
            string sAttributeLookup, string sTargetDescription, Hashtable htCurrent, int iElemDecimals, bool bSwitch)
		{
			try
			{
				bool bCategory;
				CILayerItem layerItem = null;
				ICVAttribute CIAttribute = null;
				ecv_FieldType elemType = ecv_FieldType.Double;							
				ICVUnit CIUnit = null;

				string sCategory = null;
				string sAttributeName = null;
				string sTimesFormula = null;
				string sPlusFormula = null;
				string sFinalFormula = null;
				string sFormulaComment = null;

				elemType = ecv_FieldType.Double;
				sCategory = CIResourceLoader.LoadString("str_CommonImpactsCategory");
				sPlusFormula = "";

				foreach (string sKey in htCurrent.Keys)
				{
					bCategory = false;
					layerItem = (CILayerItem)htCurrent[sKey];
					// A blank ImpactLayerName is filled in on the CILayerItem object held in
					// htCurrent, so the change stays on the item after this call.
					if (layerItem.ImpactLayerName == "")
					{
						layerItem.ImpactLayerName = lyrImpact.Name;
					}

					sAttributeName = CIResourceLoader.CreateString(sAttributeLookup, new string[] {layerItem.ItemName});
					sTimesFormula = "";
					CIUnit = null;

					// When the item layer's native units differ from the item's chosen units, a
					// conversion factor is appended to the formula. For example, a layer in feet
					// with the item in miles gives " * [ Conversion: feet to miles ]".
					CIUnit = CVUnits.Instance[CVFormulaHelper.GetUnits(layerItem.ItemLayer)];
					if (CIUnit.PluralName != layerItem.Units.PluralName)
					{
                        sTimesFormula = " * [ Conversion: " + CIUnit.PluralName + " to " + layerItem.Units.PluralName + " ]";
					}

					CIAttribute = GetAttributeReference(sAttributeName, lyrImpact.Name, elemType);
					CIAttribute.Description = _compConfig.GetDescription(sAttributeLookup);
                    // bCategory is true only when the impact layer is the Buildings layer; it is
                    // passed on to GetFormulaString.
                    if (lyrImpact.Name == BuildingsLayer)
                    {
                        bCategory = true;
                    }

                    // With bSwitch set, an overlap-sites lookup is replaced by the
                    // building-impacts lookup before the formula is built.
                    if (bSwitch && sAttributeLookup == "str_attribute_OVERLAPSITES")
                    {
                        sAttributeLookup = "str_attribute_BUILDINGIMPACTS";
                    }
					// sFormulaComment holds the attribute's formula here. sTimesFormula is then
					// reused to hold the layer comment appended to it.
					sFormulaComment = GetFormulaString(sAttributeLookup, layerItem,  sTimesFormula, "0", bCategory);
					VerifyFormula(sFormulaComment, sAttributeName, ecv_ComponentType.Attribute, lyrImpact);

					sTimesFormula = GetFormulaComment(lyrImpact.Name);
					sFormulaComment = sFormulaComment + sTimesFormula;

					CIAttribute.SetFormulaString(sFormulaComment);
					CIAttribute.LinkFormula();
					CIAttribute.Category = sCategory;

					this.Analysis.RaiseComponentChanged(new ComponentEventArgs(CIAttribute));

					_alCommonImpacts.Add(CIAttribute);

					sAttributeName = "[" + "Attribute:" + lyrImpact.Name + ":" +
						CIAttribute.Name + "]";

					sAttributeName = ValidateTimeScope(sAttributeName, lyrImpact.Name);

					// Each item adds "Sum( ref ) + ". For two items, the trailing " + " cut below
					// leaves "Sum( [a] ) + Sum( [b] )".
					sPlusFormula = sPlusFormula + "Sum( " + sAttributeName + " ) + ";
				}

				// The length check keeps Substring from running on an empty string and skips the
				// indicator when no items were processed.
				if (sPlusFormula.Length > 0)
				{
					sPlusFormula = sPlusFormula.Substring(0, sPlusFormula.Length - 3);
					sPlusFormula = AddTimeScopeComment2(sPlusFormula, lyrImpact.Name, htCurrent);

					sFinalFormula = sPlusFormula;

					GenerateCommonImpact(sIndcName, sIndcLookup, sFinalFormula, sElemUnits, iElemDecimals);
				}
			}
			catch (Exception exc)
			{
				CVError.ShowError(this, CIResourceLoader.CreateString("err_GenerateSumIndicator",
					new string[] {sIndcName}), exc);
			}
		}

        /// <summary>
        /// Works like GenerateSumIndicator, but each attribute is placed on its item's own layer.
        /// The lyrImpact parameter is reassigned inside the loop, and bCategory is decided per
        /// item.
        /// </summary>
        private void GenerateSumIndicator2(string sIndcName, string sIndcLookup, string sElemUnits, ICVLayer lyrImpact, string sAttributeLookup,
            string sTargetDescription, Hashtable htCurrent, int iElemDecimals)
        {
            try
            {
                bool bCategory = false;
                CILayerItem layerItem = null;
                ICVAttribute CIAttribute = null;
                ecv_FieldType elemType = ecv_FieldType.Double;
                ICVUnit CIUnit = null;

                string sCategory = null;
                string sAttributeName = null;
                string sTimesFormula = null;
                string sPlusFormula = null;
                string sFinalFormula = null;
                string sFormulaComment = null;

                elemType = ecv_FieldType.Double;
                sCategory = CIResourceLoader.LoadString("str_CommonImpactsCategory");


				sPlusFormula = "";

                foreach (string sKey in htCurrent.Keys)
                {
                    layerItem = (CILayerItem)htCurrent[sKey];
                    if (layerItem.ImpactLayerName == "")
                    {
                        layerItem.ImpactLayerName = lyrImpact.Name;
                    }
                    // From this point in the iteration, lyrImpact is the current item's layer: it
                    // gives the attribute's layer, the Buildings test and the reference token.
                    lyrImpact = layerItem.ItemLayer;

                    sAttributeName = CIResourceLoader.CreateString(sAttributeLookup, new string[] { layerItem.ItemName });
                    sTimesFormula = "";
                    CIUnit = null;

                    CIUnit = CVUnits.Instance[CVFormulaHelper.GetUnits(layerItem.ItemLayer)];
                    if (CIUnit.PluralName != layerItem.Units.PluralName)
                    {
                        sTimesFormula = " * [ Conversion: " + CIUnit.PluralName + " to " + layerItem.Units.PluralName + " ]";
                    }

                    CIAttribute = GetAttributeReference(sAttributeName, lyrImpact.Name, elemType);
                    CIAttribute.Description = _compConfig.GetDescription(sAttributeLookup);
                    // bCategory is reset for each item, so it is true only for Buildings items.
                    bCategory = false;
                    if (lyrImpact.Name == BuildingsLayer)
                    {
                        bCategory = true;
                    }
                    sFormulaComment = GetFormulaString(sAttributeLookup, layerItem, sTimesFormula, "0", bCategory);
                    VerifyFormula(sFormulaComment, sAttributeName, ecv_ComponentType.Attribute, lyrImpact);

                    sTimesFormula = GetFormulaComment(lyrImpact.Name);
                    sFormulaComment = sFormulaComment + sTimesFormula;

                    CIAttribute.SetFormulaString(sFormulaComment);
                    CIAttribute.LinkFormula();
                    CIAttribute.Category = sCategory;

                    this.Analysis.RaiseComponentChanged(new ComponentEventArgs(CIAttribute));

                    _alCommonImpacts.Add(CIAttribute);

					sAttributeName = "[" + "Attribute:" + lyrImpact.Name + ":" +
						CIAttribute.Name + "]";

					sAttributeName = ValidateTimeScope(sAttributeName, lyrImpact.Name);

					sPlusFormula = sPlusFormula + "Sum( " + sAttributeName + " ) + ";

                }
                if (sPlusFormula.Length > 0)
                {
                    sPlusFormula = sPlusFormula.Substring(0, sPlusFormula.Length - 3);
					// After the loop, lyrImpact holds the layer of the last item enumerated, and
					// that is the layer passed here.
					sPlusFormula = AddTimeScopeComment2(sPlusFormula, lyrImpact.Name, htCurrent);

					sFinalFormula = sPlusFormula;

                    GenerateCommonImpact(sIndcName, sIndcLookup, sFinalFormula, sElemUnits, iElemDecimals);
                }
                
            }
            catch (Exception exc)
            {
                CVError.ShowError(this, CIResourceLoader.CreateString("err_GenerateSumIndicator",
                    new string[] { sIndcName }), exc);
            }
        }

		/// <summary>
		/// Makes one indicator per layer item, unlike the summing methods. Each item gets an
		/// attribute on lyrImpact. On the Buildings layer it also gets a second "impacts land"
		/// attribute, and the indicator sums that second attribute instead of the first.
		/// </summary>
		private void GenerateSumIndicators3(string sElemUnits, ICVLayer lyrImpact, string sAttributeLookup, 
            string sTargetDescription, Hashtable htCurrent, int iElemDecimals)
		{
			try
			{
				CILayerItem layerItem = null;
				ICVAttribute layerImpActAttribute = null;
				ICVAttribute siteImpActAttribute = null;

				ecv_FieldType elemType = ecv_FieldType.Double;
				ICVUnit CIUnit = null;

				string sCategory = null;
				string sAttributeName = null;
				string sTimesFormula = null;
				string sPlusFormula = null;
				string sFinalFormula = null;
				string sFormulaComment = null;
				string sLayerComment = null;
				string sIndicLookup;

				elemType = ecv_FieldType.Double;
				sCategory = CIResourceLoader.LoadString("str_CommonImpactsCategory");

				foreach (string sKey in htCurrent.Keys)
				{
					layerItem = (CILayerItem)htCurrent[sKey];

					sTimesFormula = "";
					CIUnit = null;

					CIUnit = CVUnits.Instance[CVFormulaHelper.GetUnits(layerItem.ItemLayer)];
					if (CIUnit.PluralName != layerItem.Units.PluralName)
					{
						sTimesFormula = " * [ Conversion: " + CIUnit.PluralName + " to " + layerItem.Units.PluralName + " ]";
					}

					// sPlusFormula is reset for each item, so each indicator covers exactly one
					// item's attribute.
					sPlusFormula = "";

					sAttributeName = CIResourceLoader.CreateString(sAttributeLookup, new string[] {layerItem.ItemName});
					layerImpActAttribute = GetAttributeReference(sAttributeName, lyrImpact.Name, elemType);
					layerImpActAttribute.Description = _compConfig.GetDescription(sAttributeLookup);
					sFormulaComment = GetFormulaString(sAttributeLookup, layerItem, sTimesFormula);
					VerifyFormula(sFormulaComment, sAttributeName, ecv_ComponentType.Attribute, lyrImpact);

					sLayerComment = GetFormulaComment(lyrImpact.Name);
					sFormulaComment = sFormulaComment + sLayerComment;

					layerImpActAttribute.SetFormulaString(sFormulaComment);
					layerImpActAttribute.LinkFormula();
					layerImpActAttribute.Category = sCategory;

					this.Analysis.RaiseComponentChanged(new ComponentEventArgs(layerImpActAttribute));

					_alCommonImpacts.Add(layerImpActAttribute);

					if (lyrImpact.Name == BuildingsLayer)
					{
						// The land attribute's formula is built with the first attribute's name
						// passed to GetFormulaString, which is why the layer attribute is created
						// and linked first.
						sAttributeName = CIResourceLoader.CreateString("str_attribute_IMPACTSLAND", new string[] {layerItem.ItemName});
						siteImpActAttribute = GetAttributeReference(sAttributeName, lyrImpact.Name, elemType);
						siteImpActAttribute.Description = _compConfig.GetDescription("str_attribute_IMPACTSLAND");
						sFormulaComment = GetFormulaString("str_attribute_IMPACTSLAND", layerItem, sTimesFormula, layerImpActAttribute.Name);
						VerifyFormula(sFormulaComment, sAttributeName, ecv_ComponentType.Attribute, lyrImpact);

						sLayerComment = GetFormulaComment(lyrImpact.Name);
						sFormulaComment = sFormulaComment + sLayerComment;

						siteImpActAttribute.SetFormulaString(sFormulaComment);
						siteImpActAttribute.LinkFormula();
						siteImpActAttribute.Category = sCategory;

						this.Analysis.RaiseComponentChanged(new ComponentEventArgs(siteImpActAttribute));

						_alCommonImpacts.Add(siteImpActAttribute);

						sAttributeName = "[" + "Attribute:" + lyrImpact.Name + ":" +
							siteImpActAttribute.Name + "]";
					}
					else
					{
						sAttributeName = "[" + "Attribute:" + lyrImpact.Name + ":" +
							layerImpActAttribute.Name + "]";
					}

					sAttributeName = ValidateTimeScope(sAttributeName, lyrImpact.Name);

					// A single term has no " + ", so no trimming is needed before the time-scope
					// comment is added.
					sPlusFormula = sPlusFormula + "Sum( " + sAttributeName + " )";

					sPlusFormula = AddTimeScopeComment2(sPlusFormula, lyrImpact.Name, htCurrent);

					sFinalFormula = sPlusFormula;
					sIndicLookup = CIResourceLoader.CreateString("str_commonimpact_SLAND_AREAS",
						new string[] {layerItem.ItemName});
					GenerateCommonImpact(sIndicLookup, "str_commonimpact_SLAND_AREAS",
						sFinalFormula, sElemUnits, iElemDecimals);
				}
			}
			catch (Exception exc)
			{
				CVError.ShowError(this, CIResourceLoader.LoadString("err_GenerateSumIndicators3"), exc);
			}
		}

		/// <summary>
		/// Overload that passes -1 for decimals, so the decimals are derived from the value's
		/// magnitude.
		/// </summary>
		private void GenerateTaxAssumption(string sLookupName, double dValue, string sUnits)
		{
			GenerateTaxAssumption(sLookupName, dValue, sUnits, -1);
		}

		/// <summary>
		/// Derives a continuous range from the value. The maximum is the next power of ten above
		/// the value, doubled; the minimum is that power of ten divided by 1000. If an existing
		/// assumption's maximum label differs from the new maximum, the assumption is replaced
		/// before GenerateAssumption runs.
		/// </summary>
		private void GenerateTaxAssumption(string sLookupName, double dValue, string sUnits, int iDecimals)
		{
			try
			{
				bool bNew = false;
				bool bElemFixedAssumption = false;
                double dMinimum, dMaximum;
				ecv_RangeType ElemRangeType = ecv_RangeType.Continuous;
                int iDecimalsCalculated = 0;
				
				AssumptionParams oValues = null;
				string sCategory = null;
				string sElemDescription = null;
				ICVAssumption CIAssumption = null;

				// Here bNew is true when the assumption already exists, the opposite sense of the
				// flag in GenerateAssumption.
				if (Analysis.Assumptions.Contains(CIResourceLoader.LoadString(sLookupName)))
				{
					CIAssumption = Analysis.Assumptions[CIResourceLoader.LoadString(sLookupName)];
					bNew = true; 
				}
                
                // Round up to nice whole number for increment and max value and
                // set decimal accuracy based on magnitude
                double dRemainder = dValue;
                // The loop counts the integer digits. For dValue 250 the ratio goes 25, 2.5, 0.25,
                // giving iDecimalsCalculated 3 and dMaximum 1000; the range then becomes 1 to
                // 2000. For a value below 1, including zero or a negative value, the loop is
                // skipped: dMaximum stays 1 and the range is 0.001 to 2.
                iDecimalsCalculated = 0;
                dMaximum = 1;
                while(dRemainder >= 1) {
                    iDecimalsCalculated += 1;
                    dMaximum = System.Math.Pow(10, iDecimalsCalculated);
                    dRemainder = dValue / dMaximum;
                }
				dMinimum = dMaximum / 1000;
				dMaximum *= 2;
				// A negative iDecimals selects the derived precision: fewer decimals for larger
				// values. For example, 0.5 gives 3, 0.0005 gives 4, 7 gives 2, 42 gives 1 and 250
				// gives 0.
				if (iDecimals < 0)
				{
					switch (iDecimalsCalculated)
					{
						case 0:
                            if (dValue > 0.001)
                            {                                
                                iDecimals = 3;
                            }
                            else
                            {
                                iDecimals = 4;
                            }
							break;
						case 1:
							iDecimals = 2;
							break;
						case 2:
							iDecimals = 1;
							break;
						default:
							iDecimals = 0;
							break;
					}
				}

				if (bNew && dMaximum != Convert.ToDouble(CIAssumption.MaxLabel))
				{
					Analysis.Assumptions.Remove(CIAssumption.Name);
				}

				oValues = new AssumptionParams(Convert.ToString(0), Convert.ToString(dValue),
					Convert.ToString(dMaximum), dMinimum, iDecimals, sUnits);

				sCategory = CIResourceLoader.LoadString("str_CommonImpactsCategory");

				// NewCategory's return value replaces sCategory, so the assumption is filed under
				// whatever name that call gives the new category.
				if (!Analysis.Categories.Contains(sCategory))
				{
					sCategory = Analysis.Categories.NewCategory(sCategory);
				}
				
                sElemDescription = _compConfig.GetDescription(sLookupName);
                ElemRangeType = ecv_RangeType.Continuous;
				bElemFixedAssumption = false;

				GenerateAssumption(sLookupName, oValues, ElemRangeType, bElemFixedAssumption, sCategory, sElemDescription);

			}
			catch (Exception exc)
			{
				CVError.ShowError(this, CIResourceLoader.LoadString("err_GenerateTaxAssumption"), exc);
			}
		}

        // Builds the assumption for tax rate percentages with fixed bounds.
        private void GenerateTaxRateAssumption(string sLookupName, double dValue, string sUnits)
        {
            GenerateTaxRateAssumption(sLookupName, dValue, sUnits, -1);
        }

        /// <summary>
        /// Uses a fixed range of 0.01 to 100 with 2 decimals; any iDecimals passed in is
        /// overwritten.
        /// </summary>
        private void GenerateTaxRateAssumption(string sLookupName, double dValue, string sUnits, int iDecimals)
        {
            try
            {
                bool bNew = false;
                bool bElemFixedAssumption = false;
                double dMinimum, dMaximum;
                ecv_RangeType ElemRangeType = ecv_RangeType.Continuous;

                AssumptionParams oValues = null;
                string sCategory = null;
                string sElemDescription = null;
                ICVAssumption CIAssumption = null;

                if (Analysis.Assumptions.Contains(CIResourceLoader.LoadString(sLookupName)))
                {
                    CIAssumption = Analysis.Assumptions[CIResourceLoader.LoadString(sLookupName)];
                    bNew = true;
                }
                
                // Set assumption hard coded boundaries for tax percentages
                dMinimum = 0.01;
                dMaximum = 100;
                iDecimals = 2;

                // An existing assumption whose maximum label is not 100 is removed and remade. For
                // example, one made by GenerateTaxAssumption with a maximum of 2000 would be
                // replaced.
                if (bNew && dMaximum != Convert.ToDouble(CIAssumption.MaxLabel))
                {
                    Analysis.Assumptions.Remove(CIAssumption.Name);
                }

                oValues = new AssumptionParams(Convert.ToString(0), Convert.ToString(dValue),
                    Convert.ToString(dMaximum), dMinimum, iDecimals, sUnits);

                sCategory = CIResourceLoader.LoadString("str_CommonImpactsCategory");

                if (!Analysis.Categories.Contains(sCategory))
                {
                    sCategory = Analysis.Categories.NewCategory(sCategory);
                }

                sElemDescription = _compConfig.GetDescription(sLookupName);
                ElemRangeType = ecv_RangeType.Continuous;
                bElemFixedAssumption = false;

                GenerateAssumption(sLookupName, oValues, ElemRangeType, bElemFixedAssumption, sCategory, sElemDescription);
            }
            catch (Exception exc)
            {
                CVError.ShowError(this, CIResourceLoader.LoadString("err_GenerateTaxAssumption"), exc);
            }
        }

		/// <summary>
		/// Returns the dwelling-units term for an attribute formula. A negative DwellingUnitsValue
		/// gives a reference to the Buildings layer's dwelling-units attribute; otherwise the fixed
		/// value is returned as text, so 2 gives "2". The method returns null after showing an
		/// error.
		/// </summary>
		private string GetDUAttrFormulaElem()
		{
			try
			{
				string sDUAttrName = null;

				if (_CommonImpactsTool.DwellingUnitsValue < 0)
				{
					sDUAttrName = "[ Attribute:" + BuildingsLayer + ":" + 
						_CommonImpactsTool.DwellingUnits.Name + " ]";
				}
				else
				{
					sDUAttrName = _CommonImpactsTool.DwellingUnitsValue.ToString();
				}

				return sDUAttrName;
			}
			catch (Exception exc)
			{
				CVError.ShowError(this, CIResourceLoader.LoadString("err_GetDUAttrFormulaElem"), exc);
			}

			return null;
		}

		/// <summary>
		/// Returns the dwelling-units term for an indicator formula. A negative DwellingUnitsValue
		/// gives Sum over the dwelling-units attribute; otherwise it gives a building count times
		/// the fixed value. The method returns null after showing an error.
		/// </summary>
		private string GetDUIndcFormulaElem()
		{
			try
			{
				string sDUIndcName = null;

				if (_CommonImpactsTool.DwellingUnitsValue < 0)
				{
					sDUIndcName = "[ Attribute:" + BuildingsLayer + ":" + 
						_CommonImpactsTool.DwellingUnits.Name + " ]"; 
					sDUIndcName = ValidateTimeScope(sDUIndcName, BuildingsLayer);
					sDUIndcName = "Sum( " + sDUIndcName + " )";
				}
				else
				{
					// The Count's closing parenthesis is added only after ValidateTimeScope, so
					// any time-scope text lands inside Count( … ). A value of 2 yields "Count( [
					// Layer:Buildings ]…" followed by " ) * 2".
					sDUIndcName = "Count( [ Layer:" + BuildingsLayer + " ]";
					sDUIndcName = ValidateTimeScope(sDUIndcName, BuildingsLayer);
					sDUIndcName = sDUIndcName + " ) * " + _CommonImpactsTool.DwellingUnitsValue.ToString();
				}

				return sDUIndcName;
			}
			catch (Exception exc)
			{
				CVError.ShowError(this, CIResourceLoader.LoadString("err_GetDUIndcFormulaElem"), exc);
			}

			return null;
		}

		#endregion
	}
}
