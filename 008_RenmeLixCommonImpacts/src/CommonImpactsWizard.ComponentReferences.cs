/*
 * Helpers for the Common Impacts wizard form that find or create the analysis components the
 * wizard needs: assumptions, attributes and indicators. When one is created, any alert kept for it
 * in _htCIAlerts is linked back to it. RemoveImpact removes an impact's indicator, and sometimes
 * its chart, using the wizard's check boxes, the chosen buildings layer and the request tables.
 * ReviewCICharts captures the styling of existing charts into _htCharts and _htLinkCharts. The
 * rest are small helpers for combo boxes, list views, control text and help. Failures are reported
 * through CVError.ShowError, and the method then returns null, 0 or false, so callers must handle
 * those values.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.IO;
using System.Windows.Forms;
using ActiproSoftware.Wizard;
using RenmeLix.Analysis;
using RenmeLix.AnalysisUI;
using RenmeLix.BasicUI;
using RenmeLix.Utility;
using RenmeLix.CommonImpacts;
using ESRI.ArcGIS.Geodatabase;
using ESRI.ArcGIS.Geometry;
using ESRI.ArcGIS.Carto;

/*========================================================================================
 * 
 * File:    CommonImpactsWizard.cs
 * 
 * Desc:    User interface for Common Impacts module wizard control form.
 * 
 *========================================================================================*/

namespace RenmeLix.CommonImpacts
{
    /// <summary>
    /// Summary description for CommonImpactsWizard.
    /// </summary>
    public partial class CommonImpactsWizard : System.Windows.Forms.Form
    {
        /// <summary>
        /// Copies the name and where clause of each checked item into htOut. Hashtable.Add throws
        /// on a duplicate or null ItemName; the error is shown, the loop stops, and htOut keeps
        /// only the pairs added before the failure.
        /// </summary>
        private void CreateOutputWhereClauseHash(Hashtable htOut, CommonImpactsCollection colCurrent)
        {
            try
            {
                // enumerate input hashtable and add to output hashtable the name-whereclause pairs
                foreach (CILayerItem CLItem in colCurrent)
                {
                    if (CLItem.Checked)
                    {
                        htOut.Add(CLItem.ItemName, CLItem.ItemWhereClause);
                    }
                }
            }
            catch (Exception ex)
            {
                CVError.ShowError(this, CIResourceLoader.LoadString("err_CreateOutputLayerHash"), ex);
            }
        }

        /// <summary>
        /// Looks the assumption up by its full name. This differs from attributes and indicators,
        /// which are looked up by the name from GetComponentName. An existing assumption has its
        /// category, description and fixed flag overwritten. A new one is created untied, and any
        /// stored alert is linked to it. Returns null after showing the error if anything throws.
        /// </summary>
        private ICVAssumption GetAssumptionReference(string sElemName, ecv_RangeType ElemRangeType, bool bElemFixedAssumption, string sElemCategory, string sElemDescription)
        {
            try
            {
                // see if the Assumption already exists...

                ICVAssumption theAssumption = null;
                if (this.Analysis.Assumptions.Contains(sElemName))
                {
                    theAssumption = this.Analysis.Assumptions[sElemName];

                    // ... and set the category and isfixed properties

                    theAssumption.Category = sElemCategory;
                    theAssumption.Description = sElemDescription;
                    // ElemRangeType is applied only when the assumption is new; an existing
                    // assumption keeps the range type it already has.
                    theAssumption.IsFixed = bElemFixedAssumption;
                }
                else
                {
                    theAssumption = this.Analysis.Assumptions.NewAssumption(sElemName, ElemRangeType, bElemFixedAssumption, sElemCategory, sElemDescription);
                    theAssumption.IsTied = false;

                    // RESTORE ALERT (INACTIVE OR ACTIVE)
                    RestoreAlert(theAssumption.Name, ecv_ComponentType.Assumption, theAssumption);
                }

                return theAssumption;
            }
            catch (Exception ex)
            {
                // The error text names the assumption, and the method then falls through to return
                // null.
                CVError.ShowError(this, CIResourceLoader.CreateString("err_GetAssumptionReference", sElemName), ex);
            }
            return null;
        }

        /// <summary>
        /// The name the analysis gives an attribute or indicator named sElemName: cleaned and cut to
        /// 50 characters (GetCleanName), and a cut that ends on a space trimmed, as the analysis cleans
        /// the name it is given once more.
        /// </summary>
        private string GetComponentName(string sElemName)
        {
            return this.Analysis.GetCleanName(sElemName).TrimEnd();
        }

        /// <summary>
        /// Gets the layer sLayerName from Analysis.Layers by name on each access and works on its
        /// attribute collection. An existing attribute keeps its identity but has its DataType
        /// replaced. A new attribute passes sLayerName to RestoreAlert, so the alert key has the
        /// form "layer:attribute".
        /// </summary>
        private ICVAttribute GetAttributeReference(string sElemName, string sLayerName, ecv_FieldType ElemFieldType)
        {
            try
            {
                // see if the Attribute already exists
                ICVAttribute theAttribute = null;
                // The lookup and the creation both use the name the analysis gives the attribute
                // (GetComponentName), so a later run finds the attribute it made earlier. The error
                // text still shows the full name.
                string sTruncName = GetComponentName(sElemName);

                if (this.Analysis.Layers[sLayerName].Attributes.Contains(sTruncName))
                {
                    // ... and set the field type
                    theAttribute = this.Analysis.Layers[sLayerName].Attributes[sTruncName];
                    // The field type is overwritten on every call, so the last caller's
                    // ElemFieldType wins for a shared attribute.
                    theAttribute.DataType = ElemFieldType;
                }
                else
                {
                    // create the attribute
                    theAttribute = this.Analysis.Layers[sLayerName].Attributes.NewAttribute(sTruncName, ElemFieldType);

                    // RESTORE ALERT (INACTIVE OR ACTIVE)
                    RestoreAlert(sTruncName, ecv_ComponentType.Attribute, theAttribute, sLayerName);
                }

                return theAttribute;
            }
            catch (Exception ex)
            {
                // Returns null after the error is shown; callers that use the result directly
                // would then fail on null.
                CVError.ShowError(this, CIResourceLoader.CreateString("err_GetAttributeReference", sElemName, sLayerName), ex);
            }
            return null;
        }

        /// <summary>
        /// Formats the _sCOMMENT_FORMULA resource with the layer name and puts two line breaks
        /// before it, so text it is appended to is followed by a blank line. Returns null if
        /// loading or formatting throws.
        /// </summary>
        private string GetFormulaComment(string sLayerName)
        {
            try
            {
                return Environment.NewLine + Environment.NewLine + CIResourceLoader.CreateString(_sCOMMENT_FORMULA, sLayerName);
            }
            catch (Exception ex)
            {
                CVError.ShowError(this, CIResourceLoader.CreateString("err_GetFormulaComment", sLayerName), ex);
            }
            return null;
        }

        /// <summary>
        /// Works like GetAttributeReference: the lookup and the creation both use the name the
        /// analysis gives the indicator (GetComponentName). An existing indicator only has its
        /// category and description updated.
        /// </summary>
        private ICVIndicator GetIndicatorReference(string sElemName, string sElemCategory, string sElemDescription)
        {
            // Declared outside the try, but the catch path still returns null rather than any
            // partly assigned indicator.
            ICVIndicator theIndicator = null;
            try
            {
                string sTruncName = GetComponentName(sElemName);
                // see if the Indicator already exists
                if (this.Analysis.Indicators.Contains(sTruncName))
                {
                    theIndicator = this.Analysis.Indicators[sTruncName];

                    // ... and set the category and description properties
                    theIndicator.Category = sElemCategory;
                    theIndicator.Description = sElemDescription;
                }
                else
                {
                    // Only a newly created indicator gets its stored alert back; an existing
                    // indicator keeps whatever alerts already point at it.
                    theIndicator = this.Analysis.Indicators.NewIndicator(sTruncName, sElemCategory, sElemDescription);

                    // RESTORE ALERT (INACTIVE OR ACTIVE)
                    RestoreAlert(sTruncName, ecv_ComponentType.Indicator, theIndicator);
                }

                return theIndicator;
            }
            catch (Exception ex)
            {
                CVError.ShowError(this, CIResourceLoader.CreateString("err_GetIndicatoreReference", sElemName), ex);
            }
            return null;
        }

        /// <summary>
        /// Keeps attributes whose DataType is Single, Double, Integer or SmallInteger, in their
        /// original order. Empty input gives an empty list. Every element must be an ICVAttribute;
        /// otherwise the cast throws, the error is shown and null is returned.
        /// </summary>
        private ICollection GetNumericFields(ICollection fields)
        {
            try
            {
                ArrayList aAttrList = new ArrayList();
                foreach (ICVAttribute attr in fields)
                {
                    if (attr.DataType == ecv_FieldType.Single ||
                        attr.DataType == ecv_FieldType.Double ||
                        attr.DataType == ecv_FieldType.Integer ||
                        attr.DataType == ecv_FieldType.SmallInteger)
                    {
                        aAttrList.Add(attr);
                    }
                }
                return aAttrList;
            }
            catch (Exception ex)
            {
                CVError.ShowError(this, CIResourceLoader.LoadString("err_GetNumericFields"), ex);
            }
            return null;
        }

        /// <summary>
        /// Rounds theValue to one significant digit and returns a fifth of it. For example, 347
        /// becomes 400 and gives 80, while 9.6 becomes 10 and gives 2.
        /// </summary>
        private double GetYStep(double theValue)
        {
            try
            {
                double dStep = 0;
                double dDivisor = 0;
                double dTemp = 0;
                int iExponent = 0;
                dTemp = theValue;
                iExponent = 0;
                dDivisor = 1;
                // Raises the power of ten until theValue divided by it is below 1. For 347 this
                // stops at exponent 3, with dTemp 0.347 and dDivisor 1000. For values below 1, or
                // for negative values, the loop never runs and dDivisor stays 1.
                while (!(dTemp < 1))
                {
                    iExponent += 1;
                    dDivisor = System.Math.Pow(10, iExponent);
                    dTemp = theValue / dDivisor;
                }
                // Convert.ToInt32 rounds to the nearest integer, and the 0.01 nudges values just
                // under a half upward. For 0.347: (0.357 × 10) = 3.57, which rounds to 4. For
                // 0.31: 3.2 rounds to 3.
                dStep = System.Convert.ToDouble(System.Convert.ToInt32((dTemp + 0.01) * 10));
                // A zero step happens when the leading digit rounds away, as for 0.03: (0.04 × 10)
                // = 0.4, which rounds to 0. The raw value is then used, so 0.03 gives 0.006.
                if (dStep == 0)
                {
                    dStep = theValue;
                }
                else
                {
                    // Scales the rounded digit back up. For example, 4 × 1000 / 10 = 400.
                    dStep = (dStep * dDivisor) / 10;
                }
                return dStep / 5;
            }
            catch (Exception ex)
            {
                CVError.ShowError(this, CIResourceLoader.CreateString("err_GetYStep", System.Convert.ToString(theValue)), ex);
            }
            return 0;
        }

        /// <summary>
        /// Each element of items must be an ICVAnalysisComponent, or the cast throws; nothing here
        /// catches it. When bClear is false, the names are appended after the existing entries.
        /// </summary>
        private void ListComponents(ICollection items,              // collection of COM types, each with a Name
            ComboBox cbo,                                           // combo box in which to display the names
            bool bClear)                                            // whether to clear the combobox first
        {
            ICVLayer theLayer;
            if (bClear)
            {
                cbo.Items.Clear();
            }

            foreach (ICVAnalysisComponent theItem in items)
            {
                if (theItem.ComponentType == ecv_ComponentType.Layer)
                {
                    theLayer = (ICVLayer)theItem;
                    // Only layers that are valid and come from a feature class are listed. The
                    // single & evaluates both tests, so SourceType is read even for an invalid
                    // layer. All other component types are always listed.
                    if (theLayer.IsValid & theLayer.SourceType == ecv_DatasetType.FeatureClass)
                    {
                        cbo.Items.Add(new ObjectComboItem(theItem, theItem.Name));
                    }
                }
                else
                {
                    cbo.Items.Add(new ObjectComboItem(theItem, theItem.Name));
                }
            }

            // Selects the first entry whenever the list is not empty, which can raise the combo
            // box's SelectedIndexChanged handlers. An empty combo box is left with no selection.
            if (cbo.Items.Count > 0)
            {
                cbo.SelectedIndex = 0;
            }
        }

        /// <summary>
        /// Helper for an ItemCheck handler. With Ctrl held, every other item takes the new state of
        /// the item being clicked. The clicked item is skipped because the pending event already
        /// gives it e.NewValue.
        /// </summary>
        private void ListViewCheck(ListView theListView, ItemCheckEventArgs e)
        {
            // Setting item.Checked below raises ItemCheck again for each item. The flag makes
            // those nested calls return at once instead of looping again.
            if (_bIgnoreCheck)
            {
                return;
            }

            if ((Control.ModifierKeys & Keys.Control) == Keys.Control)
            {
                bool bNewChecked = false;
                bNewChecked = (e.NewValue == CheckState.Checked);

                _bIgnoreCheck = true;

                foreach (ListViewItem item in theListView.Items)
                {
                    if (item.Index != e.Index)
                    {
                        item.Checked = bNewChecked;
                    }
                }
                _bIgnoreCheck = false;
            }
        }

        /// <summary>
        /// Each control's text comes from the resource whose key is sPrefix followed by the
        /// control's Name. For example, the prefix "txt_" and a control named "btnNext" give the
        /// key "txt_btnNext".
        /// </summary>
        private void LoadControlText(string sPrefix, Control[] ControlArray)
        {
            foreach (Control ctrl in ControlArray)
            {
                ctrl.Text = CIResourceLoader.LoadString(sPrefix + ctrl.Name);
            }
        }

        /// <summary>
        /// Two overloads: one shows a help topic by number, the other by page name, both through
        /// CVHtmlHelper.
        /// </summary>
        private void OnHelp(int iTopic)
        {
            CVHtmlHelper.DisplayTopic(iTopic);
        }

        private void OnHelp(string sPage)
        {
            CVHtmlHelper.DisplayTopic(sPage);
        }

        /// <summary>
        /// Records a chart item's styling under chartTitle in _htLinkCharts, creating the LinkChart
        /// the first time that title is seen. Items are keyed by element name, so a later item for
        /// the same element replaces the earlier one.
        /// </summary>
        private void PopulateLinkChart(string chartTitle, ICVChartItem cItem)
        {
            try
            {
                ItemProps itmProps = null;
                LinkChart lChart = null;

                // Captures the element's name and component type together with the item's color,
                // label, pattern and gradient flag.
                itmProps = new ItemProps(cItem.Element.Name, cItem.Element.ComponentType, cItem.Color, cItem.Label, cItem.ItemPattern, cItem.IsGradientFill);
                if (!_htLinkCharts.ContainsKey(chartTitle))
                {
                    lChart = new LinkChart(chartTitle);
                    _htLinkCharts.Add(chartTitle, lChart);
                }
                else
                {
                    lChart = (LinkChart)_htLinkCharts[chartTitle];
                }

                // add the item (overwrite existing if present)
                lChart.ChartItems[itmProps.Name] = itmProps;
            }
            catch (Exception ex)
            {
                CVError.ShowError(this, CIResourceLoader.CreateString("err_PopulateLinkChart", chartTitle), ex);
            }
        }

        /// <summary>
        /// Always removes the impact's indicator, storing its alert first so it can be restored if
        /// the indicator is created again. The chart is removed too when chart settings are not
        /// being kept. When they are kept, the chart is removed only if the impact is no longer
        /// requested or does not apply to the layer; a chart left empty by the indicator's removal
        /// goes anyway (the analysis drops it), and GenerateChart makes it again with the item
        /// settings ReviewCICharts captured.
        /// </summary>
        private void RemoveImpact(string sBaseName)
        {
            try
            {
                bool bRemove = false;
                ICVLayer theBldgsLayer = null;
                string sIndicatorName = null;
                string sChartName = null;
                string sChartTitle = null;

                // IDENTIFY SELECTED BUILDING LAYER
                if (rdoUseExistingLayer.Checked)
                {
                    // With the existing-layer option, the buildings layer is looked up by the
                    // BuildingsLayer name.
                    theBldgsLayer = this.Analysis.Layers[BuildingsLayer];
                }
                else
                {
                    // Otherwise the layer is the object held by the combo box's selected
                    // ObjectComboItem. With no selection, this throws and the catch below reports
                    // it.
                    theBldgsLayer = (ICVLayer)((ObjectComboItem)cboBldgsLayer.SelectedItem).Object;

                }

                // REMOVE ASSOCIATED INDICATOR
                sChartTitle = CIResourceLoader.LoadString("str_commonimpact_" + sBaseName);
                // sChartTitle holds the indicator name here, from the "str_commonimpact_"
                // resource. The chart itself is named later from the "str_cichart_" resource.
                if (this.Analysis.Indicators.Contains(sChartTitle))
                {
                    StoreAlert(sChartTitle, ecv_ComponentType.Indicator);
                    this.Analysis.Indicators.Remove(sChartTitle);
                }

                // REMOVE ASSOCIATED CHART
                if (!chkbxRetainChartSettings.Checked)
                {
                    // Without retained chart settings, the chart is always removed.
                    bRemove = true;
                }
                else
                {
                    // check which indicators/charts were not requested
                    if (_htReqIndicators.ContainsKey("str_commonimpact_" + sBaseName) && !System.Convert.ToBoolean(_htReqIndicators["str_commonimpact_" + sBaseName]))
                    {
                        bRemove = true;
                    }
                    // Per-impact rules. SLAND_SITES goes when the point type is off. SLAND_REACHES
                    // stays only on a polyline layer with the line type on. SLAND_AREAS stays only
                    // on a polyline layer with the polygon type on. SLAND_DEVPROX stays only on a
                    // polygon layer with the polygon type on. SLAND_BLDGPROX stays only on a point
                    // layer. A missing _htSLandTypes entry reads as null, which Convert.ToBoolean
                    // turns into false.
                    switch (sBaseName)
                    {
                        case "SLAND_SITES":
                            if (!System.Convert.ToBoolean(_htSLandTypes[_sPOINT]))
                            {
                                bRemove = true;
                            }
                            break;
                        case "SLAND_REACHES":
                            // The single | and & evaluate every operand, so the _htSLandTypes
                            // lookup runs even when the geometry alone already decides the result.
                            if (theBldgsLayer.GeometryType == ecv_GeometryType.Point |
                                theBldgsLayer.GeometryType == ecv_GeometryType.Polygon |
                                (theBldgsLayer.GeometryType == ecv_GeometryType.Polyline & !System.Convert.ToBoolean(_htSLandTypes[_sLINE])))
                            {
                                bRemove = true;
                            }
                            break;
                        case "SLAND_AREAS":
                            if (theBldgsLayer.GeometryType == ecv_GeometryType.Point |
                                theBldgsLayer.GeometryType == ecv_GeometryType.Polygon |
                                (theBldgsLayer.GeometryType == ecv_GeometryType.Polyline & !System.Convert.ToBoolean(_htSLandTypes[_sPOLY])))
                            {
                                bRemove = true;
                            }
                            break;
                        case "SLAND_DEVPROX":
                            if (theBldgsLayer.GeometryType == ecv_GeometryType.Point |
                                theBldgsLayer.GeometryType == ecv_GeometryType.Polyline |
                                (theBldgsLayer.GeometryType == ecv_GeometryType.Polygon & !System.Convert.ToBoolean(_htSLandTypes[_sPOLY])))
                            {
                                bRemove = true;
                            }
                            break;
                        case "SLAND_BLDGPROX":
                            if (theBldgsLayer.GeometryType != ecv_GeometryType.Point)
                            {
                                bRemove = true;
                            }
                            break;
                        case "TOTALRESTAX":
                            // The residential tax chart is removed when its box is unchecked or
                            // the dwelling-units value is zero.
                            if (!chkbxResTaxes.Checked | _dDwellingUnitsValue == 0)
                            {
                                bRemove = true;
                            }
                            break;
                        case "TOTALCOMTAX":
                            if (!chkbxComTaxes.Checked)
                            {
                                bRemove = true;
                            }
                            else if (_dFloorAreaValue == 0)
                            {
                                bRemove = true;
                            }
                            break;
                    }

                    // The second check runs only if the first kept the chart. Tax charts also need
                    // the custom tax-revenue entry to be true, and sensitive-lands charts need the
                    // sensitive-lands entry to be true. Other base names are not affected.
                    if (!bRemove)
                    {
                        switch (sBaseName)
                        {
                            case "TOTALRESTAX":
                            case "TOTALCOMTAX":
                                if (!System.Convert.ToBoolean(_htCommonImpacts[_sCUSTOM_TAXREVENUE]))
                                {
                                    bRemove = true;
                                }
                                break;
                            case "SLAND_SITES":
                            case "SLAND_REACHES":
                            case "SLAND_AREAS":
                            case "SLAND_DEVPROX":
                            case "SLAND_BLDGPROX":
                            case "TOTALCOMSTAX":
                                if (!System.Convert.ToBoolean(_htCommonImpacts[_sCUSTOM_SENSITIVELANDS]))
                                {
                                    bRemove = true;
                                }
                                break;
                        }
                    }
                }

                // The chart name is built from the "str_cichart_" resource and sChartSubtitle
                // through Charts.GetName, and the chart is removed only if it exists.
                if (bRemove)
                {
                    sIndicatorName = CIResourceLoader.LoadString("str_cichart_" + sBaseName);
                    sChartName = this.Analysis.Charts.GetName(sIndicatorName, sChartSubtitle);
                    if (this.Analysis.Charts.Contains(sChartName))
                    {
                        this.Analysis.Charts.Remove(sChartName);
                    }
                }
            }
            catch (Exception ex)
            {
                CVError.ShowError(this, CIResourceLoader.CreateString("err_RemoveImpact", sBaseName), ex);
                // Runs after the error is shown, so the wait cursor is on again for the caller's
                // remaining work.
                WaitCursor.Show();
            }
        }

        private void RestoreAlert(string sElemName, ecv_ComponentType ElemType, ICVElement theLinkElement)
        {
            // Non-attribute overload: the empty layer name means the alert key is the bare element
            // name.
            RestoreAlert(sElemName, ElemType, theLinkElement, "");
        }

        /// <summary>
        /// Alert keys in _htCIAlerts are the bare name, or "layer:name" for attributes. For
        /// example, attribute "Area" on layer "Parcels" uses "Parcels:Area". If no alert is stored
        /// under the key, nothing happens.
        /// </summary>
        private void RestoreAlert(string sElemName, ecv_ComponentType ElemType, ICVElement theLinkElement, string sLayerName)
        {
            // add layer name to attribute name
            if (ElemType == ecv_ComponentType.Attribute & sLayerName != "")
            {
                sElemName = sLayerName + ":" + sElemName;
            }

            // see if an Alert already exists
            if (_htCIAlerts.ContainsKey(sElemName))
            {
                // ... and set link and active properties
                ((ICVAlert)_htCIAlerts[sElemName]).LinkElement = theLinkElement;
                // The stored alert is pointed at the new element first, so it is linked when
                // listeners receive the ComponentAdded event.
                ComponentEventArgs args = new ComponentEventArgs((ICVAnalysisComponent)_htCIAlerts[sElemName]);

                this.Analysis.Alerts.Add((ICVAnalysisComponent)_htCIAlerts[sElemName]);
                // The event is raised after the Add, so handlers find the alert already in
                // Analysis.Alerts.
                this.Analysis.RaiseComponentAdded(args);
            }
        }

        /// <summary>
        /// Runs in three passes. Pass 1 captures styling for the standard impact charts. Pass 2
        /// finds proximity point-of-interest charts by title. Pass 3 records Common Impacts items
        /// found on other charts as link charts. Returns true if any styling was captured or any
        /// proximity chart was found, and false on error. _htCharts must not already hold these
        /// keys, because Add throws on a duplicate.
        /// </summary>
        private bool ReviewCICharts()
        {
            try
            {
                // REVIEW AND CAPTURE COMMON IMPACTS CHART REFERENCES
                ICVChart theChart = null;
                ICVChartItem theChartItem = null;
                ChartProps chartProps = null;
                Color theColor;
                bool bSettings = false;
                string sChartTitle = null;
                string sProxPOIAvgKeyTemp = null;
                string sItemTitleTemp = null;
                string sChartTitleTemp = null;
                string sProxPOIAvgKey = CIResourceLoader.LoadString(_sCHART_PROXPOIAVG);
                // Chart titles are compared on their first 15 characters, so the key is cut to
                // match.
                if (sProxPOIAvgKey.Length > 15)
                {
                    sProxPOIAvgKey = sProxPOIAvgKey.Substring(0, 15);
                }
                string sProxPOIAvgTitle = CIResourceLoader.LoadString("str_commonimpact_PROXPOIAVG");
                // Item element names are compared on their first 33 characters, so the title is
                // cut to the same length.
                if (sProxPOIAvgTitle.Length > 33)
                {
                    sProxPOIAvgTitle = sProxPOIAvgTitle.Substring(0, 33);
                }

                // DEFINE CHARTS
                _htCharts.Add(CIResourceLoader.LoadString(_sCHART_COMENERGYUSAGE), new ChartProps(_sCHART_COMENERGYUSAGE, "str_commonimpact_COMENERGYUSAGE"));
                _htCharts.Add(CIResourceLoader.LoadString(_sCHART_COMMERCIALJOBS), new ChartProps(_sCHART_COMMERCIALJOBS, "str_commonimpact_COMMERCIALJOBS"));
                _htCharts.Add(CIResourceLoader.LoadString(_sCHART_JOBSHOUSINGRATIO), new ChartProps(_sCHART_JOBSHOUSINGRATIO, "str_commonimpact_JOBSHOUSINGRATIO"));
                _htCharts.Add(CIResourceLoader.LoadString(_sCHART_LABORFORCE), new ChartProps(_sCHART_LABORFORCE, "str_commonimpact_LABORFORCE"));
                _htCharts.Add(CIResourceLoader.LoadString(_sCHART_POLLUTION_CO), new ChartProps(_sCHART_POLLUTION_CO, "str_commonimpact_POLLUTION_CO"));
                _htCharts.Add(CIResourceLoader.LoadString(_sCHART_POLLUTION_CO2), new ChartProps(_sCHART_POLLUTION_CO2, "str_commonimpact_POLLUTION_CO2"));
                _htCharts.Add(CIResourceLoader.LoadString(_sCHART_POLLUTION_HYDROCARBON), new ChartProps(_sCHART_POLLUTION_HYDROCARBON, "str_commonimpact_POLLUTION_HYDROCARBON"));
                _htCharts.Add(CIResourceLoader.LoadString(_sCHART_POLLUTION_NO), new ChartProps(_sCHART_POLLUTION_NO, "str_commonimpact_POLLUTION_NO"));
                _htCharts.Add(CIResourceLoader.LoadString(_sCHART_POPULATION), new ChartProps(_sCHART_POPULATION, "str_commonimpact_POPULATION"));
                _htCharts.Add(CIResourceLoader.LoadString(_sCHART_RESDWELLINGUNITS), new ChartProps(_sCHART_RESDWELLINGUNITS, "str_commonimpact_RESDWELLINGUNITS"));
                _htCharts.Add(CIResourceLoader.LoadString(_sCHART_RESENERGYUSAGE), new ChartProps(_sCHART_RESENERGYUSAGE, "str_commonimpact_RESENERGYUSAGE"));
                _htCharts.Add(CIResourceLoader.LoadString(_sCHART_RESWATERUSAGE), new ChartProps(_sCHART_RESWATERUSAGE, "str_commonimpact_RESWATERUSAGE"));
                _htCharts.Add(CIResourceLoader.LoadString(_sCHART_SCHOOLKIDS), new ChartProps(_sCHART_SCHOOLKIDS, "str_commonimpact_SCHOOLKIDS"));
                _htCharts.Add(CIResourceLoader.LoadString(_sCHART_SLAND_AREAS), new ChartProps(_sCHART_SLAND_AREAS, "str_commonimpact_SLAND_AREAS"));
                _htCharts.Add(CIResourceLoader.LoadString(_sCHART_SLAND_BLDGPROX), new ChartProps(_sCHART_SLAND_BLDGPROX, "str_commonimpact_SLAND_BLDGPROX"));
                _htCharts.Add(CIResourceLoader.LoadString(_sCHART_SLAND_DEVPROX), new ChartProps(_sCHART_SLAND_DEVPROX, "str_commonimpact_SLAND_DEVPROX"));
                _htCharts.Add(CIResourceLoader.LoadString(_sCHART_SLAND_REACHES), new ChartProps(_sCHART_SLAND_REACHES, "str_commonimpact_SLAND_REACHES"));
                _htCharts.Add(CIResourceLoader.LoadString(_sCHART_SLAND_SITES), new ChartProps(_sCHART_SLAND_SITES, "str_commonimpact_SLAND_SITES"));
                _htCharts.Add(CIResourceLoader.LoadString(_sCHART_TOTALCOMTAX), new ChartProps(_sCHART_TOTALCOMTAX, "str_commonimpact_TOTALCOMTAX"));
                _htCharts.Add(CIResourceLoader.LoadString(_sCHART_TOTALFLOORAREA), new ChartProps(_sCHART_TOTALFLOORAREA, "str_commonimpact_TOTALFLOORAREA"));
                _htCharts.Add(CIResourceLoader.LoadString(_sCHART_TOTALRESTAX), new ChartProps(_sCHART_TOTALRESTAX, "str_commonimpact_TOTALRESTAX"));
                _htCharts.Add(CIResourceLoader.LoadString(_sCHART_VEHICLETRIPS), new ChartProps(_sCHART_VEHICLETRIPS, "str_commonimpact_VEHICLETRIPS"));

                // Keys are the loaded chart-type names. The chart is looked up under the name
                // GetName builds from that type and sChartSubtitle.
                foreach (string sChartType in _htCharts.Keys)
                {
                    sChartTitle = this.Analysis.Charts.GetName(sChartType, sChartSubtitle);
                    if (this.Analysis.Charts.Contains(sChartTitle))
                    {
                        theChart = this.Analysis.Charts[sChartTitle];
                        chartProps = (ChartProps)_htCharts[sChartType];

                        // LABEL, COLOR, DATA POINT OPTIONS
                        if (this.Analysis.Indicators.Contains(chartProps.IndicatorName))
                        {
                            // Styling is captured (ItemCaptured) only when the chart still holds an
                            // item for the impact's indicator. Otherwise the defaults in ChartProps stay.
                            theChartItem = theChart.GetItem(this.Analysis.Indicators[chartProps.IndicatorName]);
                            if (theChartItem != null)
                            {
                                chartProps.ItemColor = theChartItem.Color;
                                chartProps.ItemSolidColor = theChartItem.IsGradientFill;
                                chartProps.ItemHatchStyle = theChartItem.ItemPattern;
                                chartProps.ItemLabel = theChartItem.Label;
                                chartProps.ItemCaptured = true;
                                bSettings = true;
                            }
                        }
                    }
                }
                // Checks every chart in the analysis, comparing the first 15 characters of its
                // title with the proximity key.
                foreach (ICVChart theChart_loopVariable in this.Analysis.Charts)
                {
                    theChart = theChart_loopVariable;
                    sChartTitle = theChart_loopVariable.Title;

                    // Explore all Link Charts looking for sProxPOIAvgTitle
                    if (sChartTitle.Length > 15)
                    {
                        sChartTitle = sChartTitle.Substring(0, 15);
                    }
                    // The text after the 15-character key becomes the variable part of this
                    // proximity chart's ChartProps. The chart is keyed by its title, the name the
                    // analysis gives the one point-of-interest chart (its title cut to 50
                    // characters), as GenerateChart and its summary row key it; two charts with the
                    // same title would make the Add below throw.
                    sChartTitleTemp = theChart_loopVariable.Title.Replace(sChartTitle, "").Trim();
                    if (sChartTitle == sProxPOIAvgKey)
                    {
                        sProxPOIAvgKeyTemp = theChart_loopVariable.Title;
                        _htCharts.Add(sProxPOIAvgKeyTemp, new ChartProps(_sCHART_PROXPOIAVG, "str_commonimpact_PROXPOIAVG", sChartTitleTemp));
                        theColor = Color.Blue;
                        // Set as soon as a proximity chart is found, even if it has no items to
                        // copy styling from.
                        bSettings = true;
                        // Each item's styling overwrites the previous item's. The loop stops at
                        // the item whose first 33 characters match sProxPOIAvgTitle, so that
                        // item's styling is kept; if none matches, the last item's styling is
                        // kept.
                        foreach (ICVChartItem theChartItem_loopVariable in theChart_loopVariable.Items)
                        {
                            theChartItem = theChartItem_loopVariable;
                            theColor = theChartItem.Color;
                            ((ChartProps)_htCharts[sProxPOIAvgKeyTemp]).ItemColor = theColor;
                            ((ChartProps)_htCharts[sProxPOIAvgKeyTemp]).ItemSolidColor = theChartItem.IsGradientFill;
                            ((ChartProps)_htCharts[sProxPOIAvgKeyTemp]).ItemHatchStyle = theChartItem.ItemPattern;
                            ((ChartProps)_htCharts[sProxPOIAvgKeyTemp]).ItemLabel = theChartItem.Label;

                            // POPULATE PROPERTIES
                            sItemTitleTemp = theChartItem.Element.Name;
                            if (sItemTitleTemp.Length > 33)
                            {
                                sItemTitleTemp = sItemTitleTemp.Substring(0, 33);
                            }
                            if (sItemTitleTemp == sProxPOIAvgTitle)
                            {
                                break;
                            }
                        }
                    }
                }

                // REVIEW STANDARD CHARTS AND LINK CHARTS
                // (CANNOT BE DONE WITHIN 1ST CHART LOOP - LINK CHARTS NOT DEFINED AT THIS POINT)
                foreach (ICVChart theChart_loopVariable in this.Analysis.Charts)
                {
                    theChart = theChart_loopVariable;
                    // Charts whose title is a key in _htCharts are skipped, including the
                    // proximity charts added above. Only other charts are searched for Common
                    // Impacts items.
                    if (!_htCharts.ContainsKey(theChart_loopVariable.Title))
                    {
                        foreach (ICVChartItem theChartItem_loopVariable in theChart_loopVariable.Items)
                        {
                            // ASSUMPTIONS
                            if (theChartItem_loopVariable.Element is ICVAssumption)
                            {
                                // Only assumptions named with the "CI Assumption - " prefix are
                                // recorded.
                                if (theChartItem_loopVariable.Element.Name.StartsWith("CI Assumption - "))
                                {
                                    // Link charts are keyed by the chart's Name, while the skip
                                    // test above uses its Title.
                                    PopulateLinkChart(theChart_loopVariable.Name, theChartItem_loopVariable);
                                }
                            }
                            // INDICATORS
                            else if (theChartItem_loopVariable.Element is ICVIndicator)
                            {
                                // Only indicators named with the "Common Impacts - " prefix are
                                // recorded.
                                if (theChartItem_loopVariable.Element.Name.StartsWith("Common Impacts - "))
                                {
                                    PopulateLinkChart(theChart_loopVariable.Name, theChartItem_loopVariable);
                                }
                            }
                        }
                    }
                }

                // RTN: CI Charts in analysis
                return bSettings;
            }
            catch (Exception ex)
            {
                // Any failure, such as a duplicate key in _htCharts, is reported and the method
                // returns false.
                CVError.ShowError(this, CIResourceLoader.CreateString("err_LocateCICharts"), ex);
            }
            return false;
        }
    }
}
