/*
 * Gets the analysis ready for a rerun of the common impacts tool and records the wizard's choices.
 * RemoveOldElements deletes the assumptions, indicators, layer attributes and charts a previous
 * run left behind, calling StoreAlert before each removal except the charts. SaveAnalysisSettings
 * then copies the wizard controls into _CommonImpactsTool; it relies on the building fields that
 * SetAnalysisBuildingVars fills in and on hashtables built from _colLyrs_SLand. RemoveOldElements
 * reads the layers, sensitive lands and points of interest stored on _CommonImpactsTool, which
 * SaveAnalysisSettings replaces, so which settings it clears depends on which of the two runs
 * first. RelinkCharts puts saved items back onto surviving charts, and the AddTimeScopeComment
 * helpers append explanatory text to formula strings.
 */
using System;
using System.Collections;
using System.ComponentModel;
using System.Drawing;
using System.Resources;
using System.Windows.Forms;
using ActiproSoftware.Wizard;
using ESRI.ArcGIS.Geodatabase;
using ESRI.ArcGIS.Geometry;
using RenmeLix.BasicUI;
using RenmeLix.Analysis;
using RenmeLix.AnalysisUI;
using RenmeLix.Utility;

namespace RenmeLix.CommonImpacts
{
    using ProgressBar = RenmeLix.BasicUI.ProgressBar;
    /// <summary>
	/// Wizard Common Impacts user interface controller.
	/// </summary>
	public partial class CommonImpactsWizard : Form
    {
        /// <summary>
        /// Works through every entry in _htLinkCharts, which maps a chart key to a LinkChart whose
        /// ChartItems map column keys to ItemProps. A chart is only handled if the name built from
        /// its key and sChartSubtitle is still in the analysis. Each saved item is added back only
        /// when an assumption or indicator with that name still exists. Missing charts, missing
        /// components and item types other than Assumption and Indicator are skipped without any
        /// message.
        /// </summary>
        private void RelinkCharts()
        {
            try
            {
                ICVChart pChart = null;
                ItemProps oProps = null;
                ICVAssumption pScenAssump = null;
                ICVIndicator pScenInd = null;

                LinkChart pLinkChart = null;
                string ChartName = null;

                //New Scenario Chart
                foreach (string ChartKey in _htLinkCharts.Keys)
                {
                    pLinkChart = (LinkChart)_htLinkCharts[ChartKey];

                    
                    // The lookup uses the name Charts.GetName builds from the key and the shared
                    // sChartSubtitle, not the raw key, so the same subtitle must be used here as
                    // when the chart was created.
                    ChartName = this.Analysis.Charts.GetName(ChartKey, sChartSubtitle);
                    if (this.Analysis.Charts.Contains(ChartName))
                    {
                        pChart = this.Analysis.Charts[ChartName];
                        //New Scenario Item
                        foreach (string ColumnKey in pLinkChart.ChartItems.Keys)
                        {
                            oProps = (ItemProps)pLinkChart.ChartItems[ColumnKey];
                            switch (oProps.Type)
                            {
                                case ecv_ComponentType.Assumption:

                                    if (this.Analysis.Assumptions.Contains(oProps.Name))
                                    {
                                        pScenAssump = this.Analysis.Assumptions[oProps.Name];
                                        // NewItem takes only the element and colour. The loop
                                        // below finds the new item again by element name to apply
                                        // the rest of the saved look, and it styles every item on
                                        // the chart whose element has that name.
                                        pChart.NewItem(pScenAssump, oProps.Color);
                                        foreach (ICVChartItem pChartItem in pChart.Items)
                                        {
                                            if (pChartItem.Element.Name == pScenAssump.Name)
                                            {
                                                // The saved fill, hatch pattern and label are copied
                                                // from ItemProps exactly as stored, without
                                                // conversion.
                                                pChartItem.IsGradientFill = oProps.ItemSolidColor;
                                                pChartItem.ItemPattern = oProps.ItemHatchStyle;
                                                pChartItem.Label = oProps.ItemLabel;
                                            }
                                        }
                                    }
                                    break;

                                case ecv_ComponentType.Indicator:

                                    if (this.Analysis.Indicators.Contains(oProps.Name))
                                    {
                                        pScenInd = this.Analysis.Indicators[oProps.Name];
                                        // Same steps as the assumption branch, but the element
                                        // comes from the indicator collection.
                                        pChart.NewItem(pScenInd, oProps.Color);
                                        foreach (ICVChartItem pChartItem in pChart.Items)
                                        {
                                            if (pChartItem.Element.Name == pScenInd.Name)
                                            {
                                                pChartItem.IsGradientFill = oProps.ItemSolidColor;
                                                pChartItem.ItemPattern = oProps.ItemHatchStyle;
                                                pChartItem.Label = oProps.ItemLabel;
                                            }
                                        }

                                    }
                                    break;
                            }

                        }

                        // Raised once per chart that was found, after all of its items are added,
                        // so listeners see the chart with its finished item list rather than one
                        // event per item.
                        this.Analysis.RaiseComponentChanged(new ComponentEventArgs(pChart));
                    }

                }

                // The progress bar is shown again if it is open and the wait cursor is restored.
                // The catch block also restores the cursor, so it ends up in the same state
                // whether or not relinking failed.
                ProgressBar.ShowIfOpen();
                WaitCursor.Show();
            }
            catch (Exception ex)
            {
                CVError.ShowError(this, CIResourceLoader.LoadString("err_RelinkCharts"), ex);
                WaitCursor.Show();
            }
        }

        /// <summary>
        /// Clears out what an earlier run produced so that the next run can create it again. The
        /// steps are: non-required assumptions; a fixed list of common impact indicators;
        /// sensitive-land attributes on the building area layer; sensitive-land indicators;
        /// point-of-interest attributes, indicators and charts; tax assumptions, indicators and
        /// attributes. Any exception stops the remaining steps and shows err_RemoveOldElements.
        /// </summary>
        private void RemoveOldElements()
        {
            try
            {
                //Remove elements that the user doesn't want to be overwritten
                bool bDelete = false;

                string sElementName = null;
                string sAttributeName = null;
                string sChartName = null;
                string sIndName = null;

                //Remove Assumptions--------------------------
                foreach (CIAssumptionProperty pAssumptionProperty in _compConfig.AssumptionProperties)
                {
                    // Only assumptions marked as not required in _compConfig are removed. Required
                    // ones keep their current values across runs.
                    if (!pAssumptionProperty.Required)
                    {
                        sElementName = pAssumptionProperty.Name;
                        if (this.Analysis.Assumptions.Contains(sElementName))
                        {
                            // StoreAlert gets the name and type while the assumption still exists,
                            // just before it is removed. Every removal in this method follows the
                            // same order except the chart removal.
                            StoreAlert(sElementName, ecv_ComponentType.Assumption);
                            this.Analysis.Assumptions.Remove(sElementName);
                        }
                    }
                }

                //Remove Common Impact Indicators-------------
                RemoveImpact("COMENERGYUSAGE");
                // Each fixed indicator key goes to RemoveImpact in turn. A new common impact key
                // also has to be added to this list, or this method will not clear it.
                RemoveImpact("COMMERCIALJOBS");
                RemoveImpact("JOBSHOUSINGRATIO");
                RemoveImpact("LABORFORCE");
                RemoveImpact("POLLUTION_CO");
                RemoveImpact("POLLUTION_CO2");
                RemoveImpact("POLLUTION_HYDROCARBON");
                RemoveImpact("POLLUTION_NO");
                RemoveImpact("POPULATION");
                RemoveImpact("RESDWELLINGUNITS");
                RemoveImpact("RESENERGYUSAGE");
                RemoveImpact("RESWATERUSAGE");
                RemoveImpact("SCHOOLKIDS");
                RemoveImpact("TOTALFLOORAREA");
                RemoveImpact("VEHICLETRIPS");

                //Remove Sensitive Lands----------------------
                //Remove fields within Buildings Layer
                if (this.Analysis.Layers.Contains(_CommonImpactsTool.BuildingAreaLayer))
                {
                    foreach (string SLName in _CommonImpactsTool.SensitiveLands.Keys)
                    {
                        // SensitiveLands keys are layer names. A key whose layer the indexer no
                        // longer returns is skipped.
                        if (this.Analysis.Layers[SLName] != null)
                        {
                            // The attribute name depends on both geometries. For example, with a
                            // Point building layer, BUILDINGIMPACTS is deleted first; then a Point
                            // sensitive land switches the name to OVERLAPSITES, which the shared
                            // step below deletes. For any other sensitive geometry the name stays
                            // on BUILDINGIMPACTS, which is already gone, so the shared step finds
                            // nothing.
                            switch (_CommonImpactsTool.BuildingAreaLayer.GeometryType)
                            {
                                case ecv_GeometryType.Point:
                                    sAttributeName = GetComponentName(CIResourceLoader.CreateString("str_attribute_BUILDINGIMPACTS", SLName));
                                    if (this.Analysis.Layers[_CommonImpactsTool.BuildingAreaLayer].Attributes.Contains(sAttributeName))
                                    {
                                        StoreAlert(sAttributeName, ecv_ComponentType.Attribute, _CommonImpactsTool.BuildingAreaLayer.Name);
                                        this.Analysis.Layers[_CommonImpactsTool.BuildingAreaLayer].Attributes.DeleteAttribute(sAttributeName);
                                    }

                                    switch (this.Analysis.Layers[SLName].GeometryType)
                                    {
                                        case ecv_GeometryType.Point:
                                            sAttributeName = GetComponentName(CIResourceLoader.CreateString("str_attribute_OVERLAPSITES", SLName));

                                            break;
                                    }
                                    break;

                                case ecv_GeometryType.Polyline:
                                    switch (this.Analysis.Layers[SLName].GeometryType)
                                    {
                                        case ecv_GeometryType.Point:
                                            sAttributeName = GetComponentName(CIResourceLoader.CreateString("str_attribute_OVERLAPSITES", SLName));

                                            break;

                                        // Polyline buildings against a Polygon sensitive land use
                                        // the LENGTHDEV attribute name.
                                        case ecv_GeometryType.Polygon:
                                            sAttributeName = GetComponentName(CIResourceLoader.CreateString("str_attribute_LENGTHDEV", SLName));

                                            break;
                                    }
                                    break;

                                case ecv_GeometryType.Polygon:
                                    switch (this.Analysis.Layers[SLName].GeometryType)
                                    {
                                        case ecv_GeometryType.Point:
                                            //Sensitive Land has Point geometry
                                            sAttributeName = GetComponentName(CIResourceLoader.CreateString("str_attribute_OVERLAPSITES", SLName));
                                            
                                            break;

                                        case ecv_GeometryType.Polyline:
                                            //Sensitive Land has Line geometry
                                            sAttributeName = GetComponentName(CIResourceLoader.CreateString("str_attribute_LENGTHSLAND", SLName));
                                            
                                            break;

                                        // Polygon against Polygon removes two attributes:
                                        // IMPACTSLAND here, then AREASLAND through the shared
                                        // delete after the switch.
                                        case ecv_GeometryType.Polygon:
                                            //Sensitive Land has Polygon geometry
                                            sAttributeName = GetComponentName(CIResourceLoader.CreateString("str_attribute_IMPACTSLAND", SLName));
                                            if (this.Analysis.Layers[_CommonImpactsTool.BuildingAreaLayer].Attributes.Contains(sAttributeName))
                                            {
                                                StoreAlert(sAttributeName, ecv_ComponentType.Attribute, _CommonImpactsTool.BuildingAreaLayer.Name);
                                                this.Analysis.Layers[_CommonImpactsTool.BuildingAreaLayer].Attributes.DeleteAttribute(sAttributeName);
                                            }
                                            // This name is taken straight from CreateString
                                            // without passing through GetComponentName, unlike the
                                            // other names in this block.
                                            sAttributeName = CIResourceLoader.CreateString("str_attribute_AREASLAND", SLName);

                                            break;
                                    }
                                    break;

                            }

                            // Shared delete for whatever name the inner switch left in
                            // sAttributeName. If the building layer lacks that attribute, nothing
                            // is removed.
                            if (this.Analysis.Layers[_CommonImpactsTool.BuildingAreaLayer].Attributes.Contains(sAttributeName))
                            {
                                StoreAlert(sAttributeName, ecv_ComponentType.Attribute, _CommonImpactsTool.BuildingAreaLayer.Name);
                                this.Analysis.Layers[_CommonImpactsTool.BuildingAreaLayer].Attributes.DeleteAttribute(sAttributeName);
                            }
                        }
                    }
                }

                //Remove Sensitive Land Indicators
                RemoveImpact("SLAND_SITES");
                // These sensitive-land indicators are removed whether or not the building area
                // layer is still present.
                RemoveImpact("SLAND_REACHES");
                RemoveImpact("SLAND_AREAS");
                RemoveImpact("SLAND_BLDGPROX");
                RemoveImpact("SLAND_DEVPROX");

                //Remove Points of Interest--------------------
                foreach (string sPOIName in _CommonImpactsTool.PointsOfInterest.Keys)
                {
                    //Remove field within Common Impacts Layer
                    if (this.Analysis.Layers.Contains(_CommonImpactsTool.CommonImpactsLayer))
                    {
                        // Each stored point of interest has its own proximity attribute on
                        // CommonImpactsLayer, built from the PROXPOI template and the
                        // point-of-interest name.
                        sAttributeName = GetComponentName(CIResourceLoader.CreateString("str_attribute_PROXPOI", sPOIName));
                        if (this.Analysis.Layers[_CommonImpactsTool.CommonImpactsLayer].Attributes.Contains(sAttributeName))
                        {
                            StoreAlert(sAttributeName, ecv_ComponentType.Attribute, _CommonImpactsTool.CommonImpactsLayer.Name);
                            this.Analysis.Layers[_CommonImpactsTool.CommonImpactsLayer].Attributes.DeleteAttribute(sAttributeName);
                        }
                    }

                    //Remove Indicator from Indicator Manager
                    // Looked up under the name the analysis gave the indicator (GetComponentName), so
                    // the old indicator is found and removed.
                    sIndName = GetComponentName(CIResourceLoader.CreateString("str_commonimpact_PROXPOIAVG", sPOIName));
                    if (this.Analysis.Indicators.Contains(sIndName))
                    {
                        StoreAlert(sIndName, ecv_ComponentType.Indicator);
                        this.Analysis.Indicators.Remove(sIndName);
                    }

                    //Remove Chart from Chart Manager
                    bDelete = false;

                    // The chart title is cut to its first 50 characters before GetName adds the
                    // subtitle. For example, a 62-character title keeps only characters 0 to 49.
                    // From here on sAttributeName holds a chart name, not an attribute name.
                    sChartName = CIResourceLoader.CreateString(_sCHART_PROXPOIAVG, sPOIName);
                    if (sChartName.Length > 50) sChartName = sChartName.Substring(0, 50);
                    sAttributeName = this.Analysis.Charts.GetName(sChartName, sChartSubtitle);
                    // A missing flag reads as false, since Hashtable returns null and
                    // Convert.ToBoolean of a null object is false. If custom points of interest
                    // are off, or chart settings are not retained, the chart is deleted. Otherwise
                    // it is kept only if a chart with this name exists and the point of interest
                    // is still a key of _htLyrs_POI.
                    if (!System.Convert.ToBoolean(_htCommonImpacts[_sCUSTOM_POINTSOFINTEREST]))
                    {
                        bDelete = true;
                    }
                    else
                    {
                        if (!chkbxRetainChartSettings.Checked)
                        {
                            bDelete = true;
                        }
                        else
                        {
                            //first, if no other charts exist with the same title then delete the chart
                            //or if this point of interest is being kept

                            //don't delete unless all charts with the title name are no longer associated
                            //with the point of interests

                            bDelete = true;
                            foreach (ICVChart oChart in this.Analysis.Charts)
                            {
                                if (oChart.Name == sAttributeName && _htLyrs_POI.ContainsKey(sPOIName))
                                {
                                    bDelete = false;
                                    break;
                                }
                            }
                        }
                    }

                    // Unlike the other removals, no StoreAlert call is made before a chart is
                    // removed.
                    if (bDelete && this.Analysis.Charts.Contains(sAttributeName))
                    {
                        this.Analysis.Charts.Remove(sAttributeName);
                    }
                }

                //Remove Taxes---------------------------------
                //Check to see if new assumptions should be removed
                Hashtable htTaxAssumptions = new Hashtable();

                // Keys are resource keys; they are turned into assumption names with LoadString in
                // the loop below. The value says whether that assumption should be removed, and
                // all three start as false.
                htTaxAssumptions.Add("str_assumption_TAXES_RESMILLAGERATE", false);
                htTaxAssumptions.Add("str_assumption_TAXES_RESPROPVALUE", false);
                htTaxAssumptions.Add("str_assumption_TAXES_COMUSAGERATE", false);

                //Remove Taxes
                if (System.Convert.ToBoolean(_htCommonImpacts[_sCUSTOM_TAXREVENUE]))
                {
                    //if chkbxResTaxes is unchecked, remove new assumptions
                    if (!chkbxResTaxes.Checked)
                    {
                        // With custom tax revenue on, an unchecked residential box marks the two
                        // residential assumptions for removal. An unchecked commercial box marks
                        // the commercial usage rate.
                        htTaxAssumptions["str_assumption_TAXES_RESMILLAGERATE"] = true;
                        htTaxAssumptions["str_assumption_TAXES_RESPROPVALUE"] = true;
                    }
                    //if chkbxComTaxes is unchecked, remove new assumptions
                    if (!chkbxComTaxes.Checked)
                    {
                        htTaxAssumptions["str_assumption_TAXES_COMUSAGERATE"] = true;
                    }
                }
                else
                {
                    //If users are replacing ALL tax assumptions, remove new assumptions
                    htTaxAssumptions["str_assumption_TAXES_RESMILLAGERATE"] = true;
                    htTaxAssumptions["str_assumption_TAXES_RESPROPVALUE"] = true;
                    htTaxAssumptions["str_assumption_TAXES_COMUSAGERATE"] = true;
                }

                //Remove tax assumptions
                foreach (string sTaxAssumption in htTaxAssumptions.Keys)
                {
                    sElementName = CIResourceLoader.LoadString(sTaxAssumption);
                    // An assumption is removed only if it is marked true and also exists in the
                    // analysis under its loaded name.
                    if (System.Convert.ToBoolean(htTaxAssumptions[sTaxAssumption]) & this.Analysis.Assumptions.Contains(sElementName))
                    {
                        StoreAlert(sElementName, ecv_ComponentType.Assumption);
                        this.Analysis.Assumptions.Remove(sElementName);
                    }
                }

                //Remove Resident Taxes indicator
                RemoveImpact("TOTALRESTAX");
                
                //Get rid of the attribute as well if it exists now
                sAttributeName = CIResourceLoader.LoadString("str_attribute_TOTALRESTAX");
                // The && stops the attribute lookup when CommonImpactsLayer is no longer in the
                // analysis, so the indexer is never used on a missing layer.
                if (this.Analysis.Layers.Contains(_CommonImpactsTool.CommonImpactsLayer) && 
                    this.Analysis.Layers[_CommonImpactsTool.CommonImpactsLayer].Attributes.Contains(sAttributeName))
                {
                    StoreAlert(sAttributeName, ecv_ComponentType.Attribute, _CommonImpactsTool.CommonImpactsLayer.Name);
                    this.Analysis.Layers[_CommonImpactsTool.CommonImpactsLayer].Attributes.DeleteAttribute(sAttributeName);
                }
                //Remove Combined Commercial Taxes indicator
                RemoveImpact("TOTALCOMTAX");
                
                // The same layer guard protects the commercial tax attribute, which is removed
                // after its indicator.
                if (this.Analysis.Layers.Contains(_CommonImpactsTool.CommonImpactsLayer))
                {
                    sAttributeName = CIResourceLoader.LoadString("str_attribute_COMFATAX");
                    if (this.Analysis.Layers[_CommonImpactsTool.CommonImpactsLayer].Attributes.Contains(sAttributeName))
                    {
                        StoreAlert(sAttributeName, ecv_ComponentType.Attribute, _CommonImpactsTool.CommonImpactsLayer.Name);
                        this.Analysis.Layers[_CommonImpactsTool.CommonImpactsLayer].Attributes.DeleteAttribute(sAttributeName);
                    }

                }
                
                ProgressBar.ShowIfOpen();
                WaitCursor.Show();
            }
            catch (Exception ex)
            {
                CVError.ShowError(this, CIResourceLoader.LoadString("err_RemoveOldElements"), ex);
                WaitCursor.Show();
            }
        }

        /// <summary>
        /// Copies the wizard's current choices onto _CommonImpactsTool. The hashtables are created
        /// new on each call, so the tool receives fresh collections rather than changes to earlier
        /// ones. If anything throws, every assignment after it is skipped and
        /// err_SaveAnalysisSettings is shown.
        /// </summary>
        private void SaveAnalysisSettings()
        {
            try
            {
                Hashtable htLayers = new Hashtable();
                Hashtable htBuffers = new Hashtable();
                Hashtable htBufferUnits = new Hashtable();
                Hashtable htValidBuffers = new Hashtable();
                Hashtable htPOILayers = new Hashtable();

                // If cboFloorAreaUnits holds neither the feet constant nor the meters constant,
                // sNewUnits stays null and null is written as the units.
                string sNewUnits = null;

                //Set Floor Area Parameters
                switch (cboFloorAreaUnits.Text)
                {
                    case _sFLOORAREAUNITS_FEET:
                        sNewUnits = "square feet / employee";
                        break;
                    case _sFLOORAREAUNITS_METERS:
                        sNewUnits = "square meters / employee";
                        break;
                }
                // The units text is written into the stored parameters for this assumption in
                // _compConfig, which is looked up by its resource key.
                _compConfig.AssumptionProperties["str_assumption_FLOORAREAPEREMPLOYEE"].Parameters.Units = sNewUnits;


                //Save Common Impact Index
                _CommonImpactsTool.CommonImpactsIndex = _htCommonImpacts;
                // CommonImpactsLayer always points to the layer named by BuildingsLayer.
                // BuildingAreaLayer, set below, can point to a different layer when a custom one
                // is chosen.
                _CommonImpactsTool.CommonImpactsLayer = this.Analysis.Layers[BuildingsLayer];

                //Save Dwelling Units/Floor Area Field/Value
                _CommonImpactsTool.FloorAreaUnits = cboFloorAreaUnits.Text;
                // These four values come from SetAnalysisBuildingVars: an attribute with value -1
                // for a field, null with 0 for none, or null with a fixed number. That method must
                // run before this one for them to be current.
                _CommonImpactsTool.DwellingUnits = _attrDwellingUnits;
                _CommonImpactsTool.DwellingUnitsValue = _dDwellingUnitsValue;
                _CommonImpactsTool.FloorArea = _attrFloorArea;
                _CommonImpactsTool.FloorAreaValue = _dFloorAreaValue;

                //Save Building Area
                if (rdoUseExistingLayer.Checked)
                {
                    // The existing-layer option reuses BuildingsLayer. Otherwise the layer named
                    // in cboBldgsLayer is used, and BuildingSelection records which case was
                    // chosen.
                    _CommonImpactsTool.BuildingAreaLayer = this.Analysis.Layers[BuildingsLayer];
                    _CommonImpactsTool.BuildingSelection = _sBUILDING_EXISTING;
                }
                else
                {
                    _CommonImpactsTool.BuildingAreaLayer = this.Analysis.Layers[cboBldgsLayer.Text];
                    _CommonImpactsTool.BuildingSelection = _sBUILDING_CUSTOM;
                }

                //Save Sensitive Lands------------------
                CreateOutputWhereClauseHash(htLayers, _colLyrs_SLand);
                // The where-clause table for sensitive lands is filled from _colLyrs_SLand and
                // stored as SensitiveLands. Its keys are later used as layer names by
                // RemoveOldElements.
                _CommonImpactsTool.SensitiveLands = htLayers;

                CreateOutputBufferHash(htBuffers);
                // The buffer and buffer-unit tables include only checked items. The valid-buffer
                // table includes every item whose buffer is valid, checked or not.
                _CommonImpactsTool.SLandBuffers = htBuffers;

                CreateOutputBufferUnitsHash(htBufferUnits);
                _CommonImpactsTool.SLandBufferUnits = htBufferUnits;

                CreateOutputValidBuffersHash(htValidBuffers);
                _CommonImpactsTool.SLandValidBuffers = htValidBuffers;

                //Save Points of Interest---------------
                CreateOutputWhereClauseHash(htPOILayers, _colLyrs_POI);
                // Points of interest use the same where-clause builder, fed from _colLyrs_POI
                // instead of the sensitive-land list.
                _CommonImpactsTool.PointsOfInterest = htPOILayers;
                _CommonImpactsTool.POIUnits = cboPOI_Units.Text;

                //Save Currency Units-------------------
                _CommonImpactsTool.CurrencyUnits = cboCurrencyUnits.Text;

                //Save Taxes----------------------------
                //A default tax indicator choose all tax indicators for creation
                if (!System.Convert.ToBoolean(_htCommonImpacts[_sCUSTOM_TAXREVENUE]) & !chkbxComTaxes.Checked & !chkbxResTaxes.Checked)
                {
                    // With custom tax revenue off and neither box checked, both tax types run. In
                    // every other case the boxes decide; for example, custom off with only the
                    // commercial box checked runs commercial taxes only.
                    _CommonImpactsTool.RunCommercialTaxes = true;
                    _CommonImpactsTool.RunResidentialTaxes = true;
                }
                else
                {
                    _CommonImpactsTool.RunCommercialTaxes = chkbxComTaxes.Checked;
                    _CommonImpactsTool.RunResidentialTaxes = chkbxResTaxes.Checked;
                }


                if (chkbxComTaxes.Checked)
                {
                    _CommonImpactsTool.ComUsageRate = Convert.ToDouble(txtbxComSFootRate.Text);
                    
                }
                if (chkbxResTaxes.Checked)
                {
                    _CommonImpactsTool.ResPropertyRate = Convert.ToDouble(txtbxResMillageRate.Text);
                    _CommonImpactsTool.ResPropertyValue = cboResPropertyValue.Text;
                }

                //Report Settings-----------------------
                _CommonImpactsTool.Report_Modify = rdoModifyReport_Yes.Checked;

                _CommonImpactsTool.Report_IncludeAnalysisDesc = wzdReportDesc.IncludeAnalysisDescription;
                _CommonImpactsTool.Report_IncludeScenarioDesc = wzdReportDesc.IncludeScenarioDescriptions;
                _CommonImpactsTool.Report_IncludeAlerts = wzdReportListAlerts.IncludeAlerts;
                _CommonImpactsTool.Report_IncludeAllAlerts = wzdReportListAlerts.IncludeAllAlerts;

                _CommonImpactsTool.Report_ReportName = wzdReportFormat.ReportName;
                _CommonImpactsTool.Report_ReportSummary = wzdReportFormat.ReportSummary;
                _CommonImpactsTool.Report_IncludeTOC = wzdReportFormat.IncludeTOC;
                _CommonImpactsTool.Report_IncludeGlossaryLinks = wzdReportFormat.IncludeGlossaryLinks;
                _CommonImpactsTool.Report_IncludeDateTime = wzdReportFormat.IncludeTimeStamp;
                // The title image path is stored only when it is not blank after trimming, so a
                // blank entry keeps whatever path was stored before.
                if (Convert.ToString(wzdReportFormat.TitleImagePath).Trim() != "") _CommonImpactsTool.Report_PathToGraphic = Convert.ToString(wzdReportFormat.TitleImagePath).Trim();

                _CommonImpactsTool.Report_AnalysisDescription = wzdReportDesc.AnalysisDescription;
                // The description is stored on the tool and also written straight onto the
                // analysis.
                this.Analysis.Description = wzdReportDesc.AnalysisDescription;

                // The key for each list item is its Tag as a string. Two items with the same Tag
                // would make Hashtable.Add throw, and the remaining settings would be skipped.
                _CommonImpactsTool.AssumptionNames = new Hashtable();
                foreach (ListViewItem pItem in lstvwAssumptionsOut.Items)
                {
                    _CommonImpactsTool.AssumptionNames.Add(Convert.ToString(pItem.Tag), true);
                }

                _CommonImpactsTool.ChartNames = new Hashtable();
                foreach (ListViewItem pItem in lstvwChartsOut.Items)
                {
                    _CommonImpactsTool.ChartNames.Add(Convert.ToString(pItem.Tag), true);
                }

                // The checkbox flags are saved last, so any earlier failure leaves them at their
                // previous values.
                _CommonImpactsTool.RetainChartSettings = chkbxRetainChartSettings.Checked;
                _CommonImpactsTool.OpenAssumptions = chkbxOpenAssumptions.Checked;
                _CommonImpactsTool.OpenCharts = chkbxOpenCharts.Checked;
                _CommonImpactsTool.OpenReport = chkbxOpenReport.Checked;

                ProgressBar.ShowIfOpen();
                WaitCursor.Show();
            }
            catch (Exception ex)
            {
                CVError.ShowError(this, CIResourceLoader.LoadString("err_SaveAnalysisSettings"), ex);
                WaitCursor.Show();
            }
        }

        /// <summary>
        /// Sets the Building Dwelling Units and Floor Area variables the user defined through the application.
        /// </summary>
        private void SetAnalysisBuildingVars()
        {
            // Each combo box is read in one of three ways. Text naming an attribute of the
            // buildings layer stores that attribute with value -1. _sNONE stores null with 0. Any
            // other text is parsed as a number and negatives become 0; for example "-5" gives 0
            // and "12.5" gives 12.5.
            try
            {
                //Set Dwelling Units
                if (this.Analysis.Layers[BuildingsLayer].Attributes.Contains(cboField_DwellingUnits.Text))
                {
                    // The match is made on the text, but the attribute itself is taken from
                    // SelectedItem, which must be an ObjectComboItem wrapping an ICVAttribute.
                    _attrDwellingUnits = (ICVAttribute)((ObjectComboItem)cboField_DwellingUnits.SelectedItem).Object;
                    _dDwellingUnitsValue = -1;
                }
                else if (cboField_DwellingUnits.Text == _sNONE)
                {
                    _attrDwellingUnits = null;
                    _dDwellingUnitsValue = 0;
                }
                else
                {
                    // The attribute is cleared before the parse. Text that cannot be parsed
                    // therefore leaves it null and keeps the previous value, and it also skips the
                    // floor area part.
                    _attrDwellingUnits = null;
                    if (Convert.ToDouble(cboField_DwellingUnits.Text) < 0)
                    {
                        _dDwellingUnitsValue = 0;
                    }
                    else
                    {
                        _dDwellingUnitsValue = Convert.ToDouble(cboField_DwellingUnits.Text);
                    }
                }

                //Set Floor Area
                if (this.Analysis.Layers[BuildingsLayer].Attributes.Contains(cboField_FloorArea.Text))
                {
                    // Same three-way reading as the dwelling units above, applied to the floor
                    // area combo box.
                    _attrFloorArea = (ICVAttribute)((ObjectComboItem)cboField_FloorArea.SelectedItem).Object;
                    _dFloorAreaValue = -1;
                }
                else if (cboField_FloorArea.Text == _sNONE)
                {
                    _attrFloorArea = null;
                    _dFloorAreaValue = 0;
                }
                else
                {
                    _attrFloorArea = null;
                    if (Convert.ToDouble(cboField_FloorArea.Text) < 0)
                    {
                        _dFloorAreaValue = 0;
                    }
                    else
                    {
                        _dFloorAreaValue = Convert.ToDouble(cboField_FloorArea.Text);
                    }
                }
            }
            catch (Exception ex)
            {
                CVError.ShowError(this, CIResourceLoader.LoadString("err_SetAnalysisBuildingVars"), ex);
            }

        }

        /// <summary>
        /// Sets Assumption Values
        /// </summary>
        /// <param name="NewAssumption">Assumption to define</param>
        /// <param name="oValues">Assumption value structure</param>
        /// <param name="bNewAssumption">True if this is a new assumption False if it already exist</param>
        private void SetAssumptionValues(ICVAssumption NewAssumption, AssumptionParams oValues, bool
            bNewAssumption)
        {
            // The range must be an ICVContinuousRange, otherwise the cast throws and
            // err_SetAsssumptionValues is shown with the assumption's name. Increment, minimum and
            // maximum are set before the default.
            try
            {
                //Define Assumption with analysis values
                ICVContinuousRange pContRange = (ICVContinuousRange)NewAssumption.Range;
                pContRange.Increment = oValues.Increment;
                pContRange.Minimum = oValues.MinValue;
                pContRange.Maximum = oValues.MaxValue;
                pContRange.Default = oValues.AssumptionValue;
                NewAssumption.Decimals = oValues.Decimals;
                NewAssumption.MinLabel = oValues.MinLabel;
                NewAssumption.MaxLabel = oValues.MaxLabel;
                NewAssumption.DefaultLabel = oValues.AssumptionLabel;
                NewAssumption.Units = oValues.Units;

                // Listeners are told about the new range and labels before any default value is
                // applied below.
                this.Analysis.RaiseComponentChanged(new ComponentEventArgs(NewAssumption));

                //Set default assumption value existed before the tool was run otherwise
                //it already exists and we don't want to overwrite the value
                if (bNewAssumption)
                {
                    NewAssumption.SetValuesToDefault();
                }
            }
            catch (Exception ex)
            {
                CVError.ShowError(this, CIResourceLoader.CreateString("err_SetAsssumptionValues", NewAssumption.Name), ex);

            }
        }

        /// <summary>
        /// Passing an empty second layer name selects the single-layer path of the overload below.
        /// </summary>
        private string AddTimeScopeComment(string sFormulaString, string sLayerName1)
        {
            return AddTimeScopeComment(sFormulaString, sLayerName1, "");
        }

        /// <summary>
        /// Adds two blank lines to the formula text, then an optional time-scope sentence, then the
        /// _sCOMMENT_FORMULA line. With both layers holding _sFIELDNAME_TIMESCOPEBUILT it is Case 2
        /// with both names; with only one, Case 1 with that layer; with neither, no sentence.
        /// Returns null after showing an error.
        /// </summary>
        private string AddTimeScopeComment(string sFormulaString, string sLayerName1, string sLayerName2)
        {
            try
            {
                //This comment will indicate to the user (if needed) that the Building Data Time Scope Calculation
                //was left out of the calculation because the user didn't create the field itself.
                string sTimeScopeComment = null;
                string sLayerOne = "";
                string sLayerTwo = "";
                string sCaseMethod = _sWHERE_NONE;

                sTimeScopeComment = Environment.NewLine + Environment.NewLine;
                if (sLayerName2 == "")
                {
                    //This is for when there isn't a seperate floor area layer
                    if (this.Analysis.Layers[sLayerName1].Attributes.Contains(_sFIELDNAME_TIMESCOPEBUILT))
                    {
                        sCaseMethod = "Case 1";
                        sLayerOne = sLayerName1;
                    }
                }
                else
                {
                    if (this.Analysis.Layers[sLayerName2].Attributes.Contains(_sFIELDNAME_TIMESCOPEBUILT))
                    {
                        if (this.Analysis.Layers[sLayerName1].Attributes.Contains(_sFIELDNAME_TIMESCOPEBUILT))
                        {
                            sCaseMethod = "Case 2";
                            sLayerOne = sLayerName1;
                            sLayerTwo = sLayerName2;
                        }
                        else
                        {
                            sCaseMethod = "Case 1";
                            sLayerOne = sLayerName2;
                        }
                    }
                    else
                    {
                        if (this.Analysis.Layers[sLayerName1].Attributes.Contains(_sFIELDNAME_TIMESCOPEBUILT))
                        {
                            sCaseMethod = "Case 1";
                            sLayerOne = sLayerName1;
                        }
                    }
                }

                // Case 1 names one layer and Case 2 names two. Any other value adds no time-scope
                // sentence, only the blank lines already added.
                switch (sCaseMethod)
                {
                    case "Case 1":
                        sTimeScopeComment += CIResourceLoader.CreateString(_sCOMMENT_TIMESCOPE,
                            sLayerOne) + Environment.NewLine + Environment.NewLine;
                        break;
                    case "Case 2":
                        sTimeScopeComment += CIResourceLoader.CreateString(_sCOMMENT_TIMESCOPE2,
                            sLayerOne, sLayerTwo) + Environment.NewLine + Environment.NewLine;
                        break;
                    default:
                        break;
                }
                // The formula comment always names sLayerName1, even in the Case 1 that named only
                // the second layer.
                sTimeScopeComment += CIResourceLoader.CreateString(_sCOMMENT_FORMULA, sLayerName1);

                sFormulaString = sFormulaString + sTimeScopeComment;

                return sFormulaString;
            }
            catch (Exception ex)
            {
                CVError.ShowError(this, CIResourceLoader.LoadString("err_AddTimeScopeComment"), ex);
            }
            return null;
        }

        /// <summary>
        /// Gathers every layer that has _sFIELDNAME_TIMESCOPEBUILT: sLayerName1 first, then each
        /// CILayerItem in htCurrent whose layer is in the analysis. After sLayerName1, the order
        /// follows Hashtable enumeration. A layer listed both as sLayerName1 and in htCurrent is
        /// added twice.
        /// </summary>
        private string AddTimeScopeComment2(string sFormulaString, string sLayerName1, Hashtable htCurrent)
        {
            try
            {
                ArrayList oLayers = new ArrayList();
                CILayerItem OLayerItem = null;
                string sTemp = null;

                if (this.Analysis.Layers[sLayerName1].Attributes.Contains(_sFIELDNAME_TIMESCOPEBUILT))
                {
                    oLayers.Add(sLayerName1);
                }

                foreach (string sLyrsKey in htCurrent.Keys)
                {
                    OLayerItem = (CILayerItem)htCurrent[sLyrsKey];
                    if (this.Analysis.Layers.Contains(OLayerItem.ItemName) && this.Analysis.Layers[OLayerItem.ItemName].Attributes.Contains(_sFIELDNAME_TIMESCOPEBUILT))
                    {
                        oLayers.Add(OLayerItem.ItemName);
                    }
                }


                sTemp = Environment.NewLine + Environment.NewLine;
                // One layer uses the single-layer sentence. Two or more are quoted and joined, so
                // A, B and C become "'A', 'B' and 'C'", and two become "'A' and 'B'". With none,
                // no sentence is added.
                if (oLayers.Count == 1)
                {
                    sTemp = sTemp + CIResourceLoader.CreateString(_sCOMMENT_TIMESCOPE,
                        Convert.ToString(oLayers[0])) + Environment.NewLine + Environment.NewLine;
                }
                else if (oLayers.Count > 1)
                {
                    string sLayers = "";
                    for (int i = 0; i < oLayers.Count; i++)
                    {
                        if (i == 0)
                        {
                            sLayers = "'" + Convert.ToString(oLayers[i]) + "'";
                        }
                        else if (i < oLayers.Count - 1)
                        {
                            sLayers = sLayers + ", " + "'" + Convert.ToString(oLayers[i]) +
                                "'";
                        }
                        else
                        {
                            sLayers = sLayers + " and " + "'" + Convert.ToString(oLayers[i]) +
                                "'";
                        }
                    }
                    sTemp = sTemp + CIResourceLoader.CreateString(_sCOMMENT_TIMESCOPE3,
                        sLayers) + Environment.NewLine + Environment.NewLine;
                }
                sTemp += CIResourceLoader.CreateString(_sCOMMENT_FORMULA, sLayerName1);

                sFormulaString = sFormulaString + sTemp;
                return sFormulaString;
            }
            catch (Exception ex)
            {
                CVError.ShowError(this, CIResourceLoader.LoadString("err_AddTimeScopeComment2"), ex);
            }
            return null;
        }

        /// <summary>
        /// Reads a display name from each item according to its type and compares it with sSearch
        /// using case-sensitive ordinal equality. It stops at the first match and returns false
        /// after showing an error.
        /// </summary>
        private bool ContainsComboItem(string sSearch, ComboBox cboList)
        {
            try
            {
                bool bFound = false;
                string sValue = null;

                bFound = false;
                foreach (object oItem in cboList.Items)
                {
                    if (oItem is ICVLayer)
                    {
                        sValue = ((ICVLayer)oItem).Name;
                    }
                    else if (oItem is ICVAttribute)
                    {
                        sValue = ((ICVAttribute)oItem).Name;
                    }
                    //It is a string which would be Currency Units
                    else if (oItem is string)
                    {
                        sValue = Convert.ToString(oItem);
                    }
                    //Field Dwelling Units and Floor Area are in ObjectComboItems
                    else if (oItem is ObjectComboItem)
                    {
                        sValue = ((ObjectComboItem)oItem).Text;
                    }

                    if (sValue == sSearch)
                    {
                        bFound = true;
                        break;
                    }
                }
                return bFound;
            }
            catch (Exception ex)
            {
                CVError.ShowError(this, CIResourceLoader.CreateString("err_ContainsComboItem", cboList.Name, sSearch), ex);
            }
            return false;

        }

        /// <summary>
        /// Only checked sensitive-land items are added, with their buffer turned into a string. An
        /// ItemName that appears twice makes Add throw, and the table is left with the entries
        /// added so far.
        /// </summary>
        private void CreateOutputBufferHash(Hashtable htOut)
        {
            try
            {
                foreach (CILayerItem OLayerItem in _colLyrs_SLand)
                {
                    if (OLayerItem.Checked)
                    {
                        htOut.Add(OLayerItem.ItemName, OLayerItem.Buffer.ToString());
                    }
                }

            }
            catch (Exception ex)
            {
                CVError.ShowError(this, CIResourceLoader.LoadString("err_CreateOutputLayerHash"), ex);
            }
        }

        /// <summary>
        /// Filled in the same order as the buffer table, with each unit's plural name, and it
        /// shares the same error key.
        /// </summary>
        private void CreateOutputBufferUnitsHash(Hashtable htOut)
        {
            try
            {
                foreach (CILayerItem OLayerItem in _colLyrs_SLand)
                {
                    if (OLayerItem.Checked)
                    {
                        htOut.Add(OLayerItem.ItemName, OLayerItem.Units.PluralName);
                    }
                }

            }
            catch (Exception ex)
            {
                CVError.ShowError(this, CIResourceLoader.LoadString("err_CreateOutputLayerHash"), ex);
            }
        }
        /// <summary>
        /// Unlike the two tables above, items are chosen by BufferIsValid alone, so unchecked items
        /// with a valid buffer are included too.
        /// </summary>
        private void CreateOutputValidBuffersHash(Hashtable htOut)
        {
            try
            {
                foreach (CILayerItem OLayerItem in _colLyrs_SLand)
                {
                    if (OLayerItem.BufferIsValid)
                    {
                        htOut.Add(OLayerItem.ItemName, true);
                    }
                }

            }
            catch (Exception ex)
            {
                CVError.ShowError(this, CIResourceLoader.LoadString("err_CreateOutputValidBuffersHash"), ex);
            }
        }
    }
}
