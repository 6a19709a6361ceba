/*
 * Builds a fixed set of summary charts from whichever indicators the analysis already holds, and
 * turns a named feature layer's projected coordinate unit into a display label.
 * CreateSummaryCharts finds indicators by exact name or by name fragment. For each chart it
 * removes any chart with the same title and creates a new one, adds items with colors taken by
 * index from the default color scheme, sets the axis and display properties, and then raises a
 * component-changed event on the analysis. Any failure is rethrown as a CreateChartException built
 * from the chart most recently assigned. GetUnit searches the feature layers of _map for a
 * matching name and maps the unit name plus a "length" or "area" request to a label. It returns
 * null when nothing fits and clears the shared _outputUnits field when a projected unit is not
 * recognized.
 */
using RenmeLix.Analysis;
using RenmeLix.Utility;
using ESRI.ArcGIS.ADF.CATIDs;
using ESRI.ArcGIS.Carto;
using ESRI.ArcGIS.Framework;
using ESRI.ArcGIS.Geodatabase;
using ESRI.ArcGIS.Geometry;
using ESRI.ArcGIS.SystemUI;
using System;
using System.Collections;
using System.Collections.Generic;
using System.Windows.Forms;

namespace RenmeLix.Indicators360
{
    /// <summary>
    /// Handles creation of pre-configured set of analysis components for +Indicators 360 and event handling for components created
    /// </summary>
    public partial class Indicators360Manager
    {
        /// <summary>
        /// Creates up to six charts in this order: Land Use Mix, Housing Adjacency, Jobs Adjacency,
        /// Land Area per 1000, Housing Units Mix and Land Areas. Each chart is created only when at
        /// least one qualifying indicator exists, so an analysis with none of these indicators gets
        /// no charts and no events.
        /// </summary>
        private void CreateSummaryCharts()
        {
            // Holds the chart created most recently, so the catch block can name it in the error
            // message. It stays null if the failure happens before any chart is created, for
            // example during the land use name checks.
            ICVChart chart = null;
            try
            {
                // Land use chart
                if ((((ICVCollection)this._analysis.Indicators).Contains("Commercial Percent")) ||
                    (((ICVCollection)this._analysis.Indicators).Contains("Industrial Percent")) ||
                    (((ICVCollection)this._analysis.Indicators).Contains("Parks and Recreation Percent")) ||
                    (((ICVCollection)this._analysis.Indicators).Contains("Government Percent")) ||
                    (((ICVCollection)this._analysis.Indicators).Contains("Mixed Use Percent")) ||
                    (((ICVCollection)this._analysis.Indicators).Contains("Office Percent")) ||
                    (((ICVCollection)this._analysis.Indicators).Contains("School Percent")) ||
                    (((ICVCollection)this._analysis.Indicators).Contains("Vacant Percent")) ||
                    (((ICVCollection)this._analysis.Indicators).Contains("Open Space Percent")) ||
                    (((ICVCollection)this._analysis.Indicators).Contains("Rural Percent")) ||
                    (((ICVCollection)this._analysis.Indicators).Contains("Agriculture Percent")) ||
                    (((ICVCollection)this._analysis.Indicators).Contains("Residential Low Density Percent")) ||
                    (((ICVCollection)this._analysis.Indicators).Contains("Residential Medium Density Percent")) ||
                    (((ICVCollection)this._analysis.Indicators).Contains("Residential High Density Percent")) ||
                    (((ICVCollection)this._analysis.Indicators).Contains("Right of Way Percent")))
                {
                    // The land use chart is built only when at least one of the fifteen land use
                    // percent indicators is present. Each one is then added separately below, so
                    // missing categories leave no empty items.
                    ICVChart chartLandUse = null;
                    // GetChartByTitle's result is passed to Contains to test for an existing
                    // chart. If one exists it is removed and a new one is created in its place, so
                    // a second run does not add duplicate items to the old chart, and its settings
                    // start over.
                    if (!((ICVCollection)this._analysis.Charts).Contains(_analysis.Charts.GetChartByTitle("Land Use Mix")))
                    {
                        // Both branches end with a new Stacked chart under the same title, and
                        // chart records it for the error message.
                        chartLandUse = _analysis.Charts.NewChart("Land Use Mix", ecv_ChartType.Stacked);
                        chart = chartLandUse;
                    }
                    else
                    {
                        ((ICVCollection)this._analysis.Charts).Remove(_analysis.Charts.GetChartByTitle("Land Use Mix"));
                        // Recreated after the removal so that the items and settings below go onto
                        // a chart with no earlier state.
                        chartLandUse = _analysis.Charts.NewChart("Land Use Mix", ecv_ChartType.Stacked);
                        chart = chartLandUse;
                    }
                    // Each color index is fixed to its category rather than to its position, so a
                    // category keeps its color whichever other categories are present. For
                    // example, Industrial uses color 1 even when Commercial is missing. Index 2 is
                    // not used, and items are added in this sequence, not in the sequence of the
                    // condition above.
                    if (((ICVCollection)this._analysis.Indicators).Contains("Commercial Percent"))
                    {
                        // NewItem returns the chart item so its Label can be set in the same
                        // statement. A change event is then raised through the chart's own
                        // Analysis for the indicator just added.
                        chartLandUse.NewItem((ICVElement)_analysis.Indicators["Commercial Percent"], CVChartDefaultSettings.DefaultColorScheme.GetColor(0)).Label = "Commercial Percent";
                        ((ICVAnalysisComponent)chartLandUse).Analysis.RaiseComponentChanged(new ComponentEventArgs((ICVAnalysisComponent)_analysis.Indicators["Commercial Percent"]));
                    }
                    if (((ICVCollection)this._analysis.Indicators).Contains("Industrial Percent"))
                    {
                        chartLandUse.NewItem((ICVElement)_analysis.Indicators["Industrial Percent"], CVChartDefaultSettings.DefaultColorScheme.GetColor(1)).Label = "Industrial Percent";
                        ((ICVAnalysisComponent)chartLandUse).Analysis.RaiseComponentChanged(new ComponentEventArgs((ICVAnalysisComponent)_analysis.Indicators["Industrial Percent"]));
                    }
                    if (((ICVCollection)this._analysis.Indicators).Contains("Parks and Recreation Percent"))
                    {
                        // Parks and Recreation takes color index 3, so index 2 of the scheme is
                        // never used in this chart.
                        chartLandUse.NewItem((ICVElement)_analysis.Indicators["Parks and Recreation Percent"], CVChartDefaultSettings.DefaultColorScheme.GetColor(3)).Label = "Parks and Recreation Percent";
                        ((ICVAnalysisComponent)chartLandUse).Analysis.RaiseComponentChanged(new ComponentEventArgs((ICVAnalysisComponent)_analysis.Indicators["Parks and Recreation Percent"]));
                    }
                    if (((ICVCollection)this._analysis.Indicators).Contains("Government Percent"))
                    {
                        chartLandUse.NewItem((ICVElement)_analysis.Indicators["Government Percent"], CVChartDefaultSettings.DefaultColorScheme.GetColor(4)).Label = "Government Percent";
                        ((ICVAnalysisComponent)chartLandUse).Analysis.RaiseComponentChanged(new ComponentEventArgs((ICVAnalysisComponent)_analysis.Indicators["Government Percent"]));
                    }
                    if (((ICVCollection)this._analysis.Indicators).Contains("Mixed Use Percent"))
                    {
                        chartLandUse.NewItem((ICVElement)_analysis.Indicators["Mixed Use Percent"], CVChartDefaultSettings.DefaultColorScheme.GetColor(5)).Label = "Mixed Use Percent";
                        ((ICVAnalysisComponent)chartLandUse).Analysis.RaiseComponentChanged(new ComponentEventArgs((ICVAnalysisComponent)_analysis.Indicators["Mixed Use Percent"]));
                    }
                    if (((ICVCollection)this._analysis.Indicators).Contains("Office Percent"))
                    {
                        chartLandUse.NewItem((ICVElement)_analysis.Indicators["Office Percent"], CVChartDefaultSettings.DefaultColorScheme.GetColor(6)).Label = "Office Percent";
                        ((ICVAnalysisComponent)chartLandUse).Analysis.RaiseComponentChanged(new ComponentEventArgs((ICVAnalysisComponent)_analysis.Indicators["Office Percent"]));
                    }
                    // Open Space is added before School and Vacant even though it takes the higher
                    // color index 7; colors 9 and 10 follow below.
                    if (((ICVCollection)this._analysis.Indicators).Contains("Open Space Percent"))
                    {
                        chartLandUse.NewItem((ICVElement)_analysis.Indicators["Open Space Percent"], CVChartDefaultSettings.DefaultColorScheme.GetColor(7)).Label = "Open Space Percent";
                        ((ICVAnalysisComponent)chartLandUse).Analysis.RaiseComponentChanged(new ComponentEventArgs((ICVAnalysisComponent)_analysis.Indicators["Open Space Percent"]));
                    }
                    if (((ICVCollection)this._analysis.Indicators).Contains("Rural Percent"))
                    {
                        chartLandUse.NewItem((ICVElement)_analysis.Indicators["Rural Percent"], CVChartDefaultSettings.DefaultColorScheme.GetColor(8)).Label = "Rural Percent";
                        ((ICVAnalysisComponent)chartLandUse).Analysis.RaiseComponentChanged(new ComponentEventArgs((ICVAnalysisComponent)_analysis.Indicators["Rural Percent"]));
                    }
                    if (((ICVCollection)this._analysis.Indicators).Contains("School Percent"))
                    {
                        chartLandUse.NewItem((ICVElement)_analysis.Indicators["School Percent"], CVChartDefaultSettings.DefaultColorScheme.GetColor(9)).Label = "School Percent";
                        ((ICVAnalysisComponent)chartLandUse).Analysis.RaiseComponentChanged(new ComponentEventArgs((ICVAnalysisComponent)_analysis.Indicators["School Percent"]));
                    }
                    if (((ICVCollection)this._analysis.Indicators).Contains("Vacant Percent"))
                    {
                        chartLandUse.NewItem((ICVElement)_analysis.Indicators["Vacant Percent"], CVChartDefaultSettings.DefaultColorScheme.GetColor(10)).Label = "Vacant Percent";
                        ((ICVAnalysisComponent)chartLandUse).Analysis.RaiseComponentChanged(new ComponentEventArgs((ICVAnalysisComponent)_analysis.Indicators["Vacant Percent"]));
                    }
                    if (((ICVCollection)this._analysis.Indicators).Contains("Agriculture Percent"))
                    {
                        chartLandUse.NewItem((ICVElement)_analysis.Indicators["Agriculture Percent"], CVChartDefaultSettings.DefaultColorScheme.GetColor(11)).Label = "Agriculture Percent";
                        ((ICVAnalysisComponent)chartLandUse).Analysis.RaiseComponentChanged(new ComponentEventArgs((ICVAnalysisComponent)_analysis.Indicators["Agriculture Percent"]));
                    }
                    if (((ICVCollection)this._analysis.Indicators).Contains("Residential Low Density Percent"))
                    {
                        chartLandUse.NewItem((ICVElement)_analysis.Indicators["Residential Low Density Percent"], CVChartDefaultSettings.DefaultColorScheme.GetColor(12)).Label = "Residential Low Density Percent";
                        ((ICVAnalysisComponent)chartLandUse).Analysis.RaiseComponentChanged(new ComponentEventArgs((ICVAnalysisComponent)_analysis.Indicators["Residential Low Density Percent"]));
                    }
                    if (((ICVCollection)this._analysis.Indicators).Contains("Residential Medium Density Percent"))
                    {
                        chartLandUse.NewItem((ICVElement)_analysis.Indicators["Residential Medium Density Percent"], CVChartDefaultSettings.DefaultColorScheme.GetColor(13)).Label = "Residential Medium Density Percent";
                        ((ICVAnalysisComponent)chartLandUse).Analysis.RaiseComponentChanged(new ComponentEventArgs((ICVAnalysisComponent)_analysis.Indicators["Residential Medium Density Percent"]));
                    }
                    if (((ICVCollection)this._analysis.Indicators).Contains("Residential High Density Percent"))
                    {
                        chartLandUse.NewItem((ICVElement)_analysis.Indicators["Residential High Density Percent"], CVChartDefaultSettings.DefaultColorScheme.GetColor(14)).Label = "Residential High Density Percent";
                        ((ICVAnalysisComponent)chartLandUse).Analysis.RaiseComponentChanged(new ComponentEventArgs((ICVAnalysisComponent)_analysis.Indicators["Residential High Density Percent"]));
                    }
                    if (((ICVCollection)this._analysis.Indicators).Contains("Right of Way Percent"))
                    {
                        chartLandUse.NewItem((ICVElement)_analysis.Indicators["Right of Way Percent"], CVChartDefaultSettings.DefaultColorScheme.GetColor(15)).Label = "Right of Way Percent";
                        ((ICVAnalysisComponent)chartLandUse).Analysis.RaiseComponentChanged(new ComponentEventArgs((ICVAnalysisComponent)_analysis.Indicators["Right of Way Percent"]));
                    }
                    // Display settings are applied after all items are added. The Y axis is
                    // labelled as percent.
                    chartLandUse.YLabel = "Percent";
                    chartLandUse.Subtitle = "360 Indicator";
                    chartLandUse.ShowValues = true;
                    chartLandUse.AutoYSize = true;
                    chartLandUse.VerticalLabels = false;
                    chartLandUse.ShowLegend = true;
                    // One decimal place, since the values are percentages.
                    chartLandUse.Decimals = 1;
                    // Raised after the chart is fully configured, so listeners receive the
                    // finished chart rather than a partly built one.
                    _analysis.RaiseComponentChanged(new ComponentEventArgs((ICVAnalysisComponent)chartLandUse));
                }

                    // Collect indicators for the adjacency and land area charts
                    List<ICVIndicator> jobs_and_households_total = new List<ICVIndicator>();
                    // Each list collects indicators found by a name fragment for one of the three
                    // bar charts below. They are filled in a single pass over the analysis
                    // indicators, and an indicator whose name holds more than one fragment goes
                    // into more than one list.
                    List<ICVIndicator> jobs_near = new List<ICVIndicator>();
                    List<ICVIndicator> land_area_per_1000 = new List<ICVIndicator>();
                    // Color index shared by the three bar charts. It starts at 0 for the housing
                    // chart and is reset to 0 before the jobs and land area charts.
                    int count = 0;

                    // Indicators are taken in the order the analysis collection enumerates them.
                    // That order fixes both the item order and the color given to each item.
                    foreach (ICVIndicator indicator in _analysis.Indicators)
                    {
                        // IndexOf(string) is case-sensitive, so "Housing near Transit" is
                        // collected while "Housing near Transit Percent" is left out because it
                        // contains "Percent".
                        if ((indicator.Name.IndexOf("Housing near") > -1) && (indicator.Name.IndexOf("Percent") == -1))
                        {
                            jobs_and_households_total.Add(indicator);
                        }
                        // Same rule for jobs: names containing "Jobs near" qualify unless they
                        // also contain "Percent".
                        if ((indicator.Name.IndexOf("Jobs near") > -1) && (indicator.Name.IndexOf("Percent") == -1))
                        {
                            jobs_near.Add(indicator);
                        }
                        // Any name containing "per 1000" qualifies, except the single exact name
                        // "Street Length per 1000", which is compared in full.
                        if ((indicator.Name.IndexOf("per 1000") > -1) && (indicator.Name != "Street Length per 1000"))
                        {
                            land_area_per_1000.Add(indicator);
                        }
                    }

                    // Housing adjacency chart
                    if (jobs_and_households_total.Count > 0)
                    {
                        // Same remove-and-recreate pattern as the land use chart, using a bar
                        // chart.
                        ICVChart chartPeople = null;
                        if (!((ICVCollection)this._analysis.Charts).Contains(_analysis.Charts.GetChartByTitle("Housing Adjacency")))
                        {
                            chartPeople = _analysis.Charts.NewChart("Housing Adjacency", ecv_ChartType.Bar);
                            chart = chartPeople;
                        }
                        else
                        {
                            ((ICVCollection)this._analysis.Charts).Remove(_analysis.Charts.GetChartByTitle("Housing Adjacency"));
                            chartPeople = _analysis.Charts.NewChart("Housing Adjacency", ecv_ChartType.Bar);
                            chart = chartPeople;
                        }
                        foreach (ICVIndicator _indicator in jobs_and_households_total)
                        {
                            // The color comes from the running count, so the first housing
                            // indicator gets color 0 and the second gets color 1.
                            chartPeople.NewItem((ICVElement)_indicator, CVChartDefaultSettings.DefaultColorScheme.GetColor(count)).Label = _indicator.Name;
                            ((ICVAnalysisComponent)chartPeople).Analysis.RaiseComponentChanged(new ComponentEventArgs((ICVAnalysisComponent)_indicator));
                            count = count + 1;
                        }
                        // Labelled in dwelling units with no decimals, since the values are unit
                        // counts.
                        chartPeople.YLabel = "DUs";
                        chartPeople.Subtitle = "360 Indicator";
                        chartPeople.ShowValues = true;
                        chartPeople.AutoYSize = true;
                        chartPeople.VerticalLabels = false;
                        chartPeople.ShowLegend = true;
                        chartPeople.Decimals = 0;
                        _analysis.RaiseComponentChanged(new ComponentEventArgs((ICVAnalysisComponent)chartPeople));
                    }

                    // Jobs adjacency chart
                    if (jobs_near.Count > 0)
                    {
                        ICVChart chartEmployment = null;
                        // Reset because the housing loop has advanced count. For example, two
                        // housing indicators leave it at 2, and without the reset the first jobs
                        // item would take color 2.
                        count = 0;
                        if (!((ICVCollection)this._analysis.Charts).Contains(_analysis.Charts.GetChartByTitle("Jobs Adjacency")))
                        {
                            chartEmployment = _analysis.Charts.NewChart("Jobs Adjacency", ecv_ChartType.Bar);
                            chart = chartEmployment;
                        }
                        else
                        {
                            ((ICVCollection)this._analysis.Charts).Remove(_analysis.Charts.GetChartByTitle("Jobs Adjacency"));
                            chartEmployment = _analysis.Charts.NewChart("Jobs Adjacency", ecv_ChartType.Bar);
                            chart = chartEmployment;
                        }
                        foreach (ICVIndicator _indicator in jobs_near)
                        {
                            // As for housing, the first jobs indicator in enumeration order gets
                            // color 0, and each later one gets the next index.
                            chartEmployment.NewItem((ICVElement)_indicator, CVChartDefaultSettings.DefaultColorScheme.GetColor(count)).Label = _indicator.Name;
                            ((ICVAnalysisComponent)chartEmployment).Analysis.RaiseComponentChanged(new ComponentEventArgs((ICVAnalysisComponent)_indicator));
                            count = count + 1;
                        }
                        chartEmployment.YLabel = "Jobs";
                        chartEmployment.Subtitle = "360 Indicator";
                        chartEmployment.ShowValues = true;
                        chartEmployment.AutoYSize = true;
                        chartEmployment.VerticalLabels = false;
                        chartEmployment.ShowLegend = true;
                        // Whole jobs, so no decimals.
                        chartEmployment.Decimals = 0;
                        _analysis.RaiseComponentChanged(new ComponentEventArgs((ICVAnalysisComponent)chartEmployment));
                    }
    
                    // Land area chart
                    if (land_area_per_1000.Count > 0)
                    {
                        ICVChart chartAdjacency = null;
                        // Reset again so this chart's colors also start at index 0.
                        count = 0;
                        if (!((ICVCollection)this._analysis.Charts).Contains(_analysis.Charts.GetChartByTitle("Land Area per 1000")))
                        {
                            chartAdjacency = _analysis.Charts.NewChart("Land Area per 1000", ecv_ChartType.Bar);
                            chart = chartAdjacency;
                        }
                        else
                        {
                            ((ICVCollection)this._analysis.Charts).Remove(_analysis.Charts.GetChartByTitle("Land Area per 1000"));
                            chartAdjacency = _analysis.Charts.NewChart("Land Area per 1000", ecv_ChartType.Bar);
                            chart = chartAdjacency;
                        }
                        foreach (ICVIndicator _indicator in land_area_per_1000)
                        {
                            chartAdjacency.NewItem((ICVElement)_indicator, CVChartDefaultSettings.DefaultColorScheme.GetColor(count)).Label = _indicator.Name;
                            ((ICVAnalysisComponent)chartAdjacency).Analysis.RaiseComponentChanged(new ComponentEventArgs((ICVAnalysisComponent)_indicator));
                            count = count + 1;
                        }
                        // The Y label comes from the first collected indicator's Units, so every
                        // indicator in this chart is shown under that one unit. The Count check
                        // above guarantees that element 0 exists.
                        chartAdjacency.YLabel = land_area_per_1000[0].Units;
                        // Decimals is not set for this chart, so it keeps whatever value NewChart
                        // gives it.
                        chartAdjacency.Subtitle = "360 Indicator";
                        chartAdjacency.ShowValues = true;
                        chartAdjacency.AutoYSize = true;
                        chartAdjacency.VerticalLabels = false;
                        chartAdjacency.ShowLegend = true;
                        _analysis.RaiseComponentChanged(new ComponentEventArgs((ICVAnalysisComponent)chartAdjacency));
                    }

                    // Housing units chart
                    if (((ICVCollection)this._analysis.Indicators).Contains("Single Family Dwelling Units") ||
                        (((ICVCollection)this._analysis.Indicators).Contains("Multifamily Dwelling Units")))
                    {
                        // Built as a pie chart when either dwelling unit indicator exists.
                        ICVChart chartHousingUnitsMix = null;
                        if (!((ICVCollection)this._analysis.Charts).Contains(_analysis.Charts.GetChartByTitle("Housing Units Mix")))
                        {
                            chartHousingUnitsMix = _analysis.Charts.NewChart("Housing Units Mix", ecv_ChartType.Pie);
                            chart = chartHousingUnitsMix;
                        }
                        else
                        {
                            ((ICVCollection)this._analysis.Charts).Remove(_analysis.Charts.GetChartByTitle("Housing Units Mix"));
                            chartHousingUnitsMix = _analysis.Charts.NewChart("Housing Units Mix", ecv_ChartType.Pie);
                            chart = chartHousingUnitsMix;
                        }
                        // Fixed colors 0 and 1 keep single family and multifamily distinct even
                        // when only one of them is present.
                        if (((ICVCollection)this._analysis.Indicators).Contains("Single Family Dwelling Units"))
                        {
                            chartHousingUnitsMix.NewItem((ICVElement)_analysis.Indicators["Single Family Dwelling Units"], CVChartDefaultSettings.DefaultColorScheme.GetColor(0)).Label = "Single Family Dwelling Units";
                        }
                        if (((ICVCollection)this._analysis.Indicators).Contains("Multifamily Dwelling Units"))
                        {
                            chartHousingUnitsMix.NewItem((ICVElement)_analysis.Indicators["Multifamily Dwelling Units"], CVChartDefaultSettings.DefaultColorScheme.GetColor(1)).Label = "Multifamily Dwelling Units";
                        }
                        // Same display settings as the other charts, with whole dwelling units.
                        chartHousingUnitsMix.YLabel = "DUs";
                        chartHousingUnitsMix.Subtitle = "360 Indicator";
                        chartHousingUnitsMix.ShowValues = true;
                        chartHousingUnitsMix.AutoYSize = true;
                        chartHousingUnitsMix.VerticalLabels = false;
                        chartHousingUnitsMix.ShowLegend = true;
                        chartHousingUnitsMix.Decimals = 0;
                        _analysis.RaiseComponentChanged(new ComponentEventArgs((ICVAnalysisComponent)chartHousingUnitsMix));
                    }

                    // Land areas chart
                    if (((ICVCollection)this._analysis.Indicators).Contains("Parcels Area Total") ||
                       (((ICVCollection)this._analysis.Indicators).Contains("Developed Land Area")) ||
                       (((ICVCollection)this._analysis.Indicators).Contains("Floodplain Area")))
                    {
                        // Built when any of the three land area totals exists, using the same
                        // remove-and-recreate pattern.
                        ICVChart chartLandAreas = null;
                        if (!((ICVCollection)this._analysis.Charts).Contains(_analysis.Charts.GetChartByTitle("Land Areas")))
                        {
                            chartLandAreas = _analysis.Charts.NewChart("Land Areas", ecv_ChartType.Bar);
                            chart = chartLandAreas;
                        }
                        else
                        {
                            ((ICVCollection)this._analysis.Charts).Remove(_analysis.Charts.GetChartByTitle("Land Areas"));
                            chartLandAreas = _analysis.Charts.NewChart("Land Areas", ecv_ChartType.Bar);
                            chart = chartLandAreas;
                        }
                        // Starts empty. The chain below takes the units of the first indicator
                        // present, in the order Parcels Area Total, Developed Land Area,
                        // Floodplain Area. The outer condition ensures one of them matches; for
                        // example, if only Floodplain Area exists, its units become the label.
                        String landArea = String.Empty;
                        if (((ICVCollection)this._analysis.Indicators).Contains("Parcels Area Total"))
                        {
                            landArea = ((ICVElement)_analysis.Indicators["Parcels Area Total"]).Units;
                        }
                        else if (((ICVCollection)this._analysis.Indicators).Contains("Developed Land Area"))
                        {
                            landArea = ((ICVElement)_analysis.Indicators["Developed Land Area"]).Units;
                        }
                        else if (((ICVCollection)this._analysis.Indicators).Contains("Floodplain Area"))
                        {
                            landArea = ((ICVElement)_analysis.Indicators["Floodplain Area"]).Units;
                        }
                        // Items are added separately from the unit choice above, each with a fixed
                        // color of 0, 1 or 2 regardless of which others exist.
                        if (((ICVCollection)this._analysis.Indicators).Contains("Parcels Area Total"))
                        {
                            chartLandAreas.NewItem((ICVElement)_analysis.Indicators["Parcels Area Total"], CVChartDefaultSettings.DefaultColorScheme.GetColor(0)).Label = "Parcels Area Total";
                            ((ICVAnalysisComponent)chartLandAreas).Analysis.RaiseComponentChanged(new ComponentEventArgs((ICVAnalysisComponent)_analysis.Indicators["Parcels Area Total"]));
                        }
                        if (((ICVCollection)this._analysis.Indicators).Contains("Developed Land Area"))
                        {
                            chartLandAreas.NewItem((ICVElement)_analysis.Indicators["Developed Land Area"], CVChartDefaultSettings.DefaultColorScheme.GetColor(1)).Label = "Developed Land Area";
                            ((ICVAnalysisComponent)chartLandAreas).Analysis.RaiseComponentChanged(new ComponentEventArgs((ICVAnalysisComponent)_analysis.Indicators["Developed Land Area"]));
                        }
                        if (((ICVCollection)this._analysis.Indicators).Contains("Floodplain Area"))
                        {
                            chartLandAreas.NewItem((ICVElement)_analysis.Indicators["Floodplain Area"], CVChartDefaultSettings.DefaultColorScheme.GetColor(2)).Label = "Floodplain Area";
                            ((ICVAnalysisComponent)chartLandAreas).Analysis.RaiseComponentChanged(new ComponentEventArgs((ICVAnalysisComponent)_analysis.Indicators["Floodplain Area"]));
                        }
                        // The Y label comes from the chosen indicator's units, so all three items
                        // are shown under those units. Decimals is not set for this chart.
                        chartLandAreas.YLabel = landArea;
                        chartLandAreas.Subtitle = "360 Indicator";
                        chartLandAreas.ShowValues = true;
                        chartLandAreas.AutoYSize = true;
                        chartLandAreas.VerticalLabels = false;
                        chartLandAreas.ShowLegend = true;
                        _analysis.RaiseComponentChanged(new ComponentEventArgs((ICVAnalysisComponent)chartLandAreas));
                    }
            }// try
            catch (Exception exc)
            {
                // chart is null if nothing has been created yet. Otherwise it is the last chart
                // assigned, even if that chart was already finished before the failure.
                string message = CreateChartException.CreateChartMessage(chart);
                // The original exception is kept as the inner exception, and the error level is
                // Fatal.
                CreateChartException ex = new CreateChartException(message, exc, ecv_ErrorLevel.Fatal);
                ex.DisplayMessage = message;
                throw ex;
            }// catch
        }
 
         /// <summary>
         /// Returns a unit label such as "feet" or "sq meters" for the layer named layerName, as
         /// chosen by unitType. It returns null when layerName is null or empty, when no feature
         /// layer has that name, when the spatial reference is not projected, when the unit is not
         /// recognized, or when unitType is neither "length" nor "area". Any exception is rethrown
         /// as a Fatal Indicators360Exception naming the layer.
         /// </summary>
         private string GetUnit(String layerName, String unitType, String requiredLayer)
        {
            ILinearUnit coordinateUnit = null;
            ISpatialReference spatialReference = null;
            IGeoDataset geoDataset = null;
            IFeatureLayer featureLayer = null;
            IProjectedCoordinateSystem projectedCoordinateSystem = null;
            ILayer layer = null;
            // This initial list is replaced by the result of GetLayerArray before it is used.
            ArrayList layerArray = new ArrayList();
            String UIDString;

            try
            {
                // A null or empty name skips the search and falls through to the null result.
                if ((layerName != null) && (layerName.Length > 0))
                {
                    UIDString = "{40A9E885-5533-11d0-98BE-00805F7CED21}"; // IID of IFeatureLayer
                    // The map is cast to IBasicMap, and the string selects which layers ArcHelper
                    // returns.
                    layerArray = ArcHelper.GetLayerArray(_map as IBasicMap, UIDString);
                    foreach (object l in layerArray)
                    {
                        layer = l as ILayer;
                        featureLayer = layer as IFeatureLayer;
                        // The exact, case-sensitive name comparison is the only way a layer is
                        // chosen. If several layers share the name, later ones are still tried
                        // when an earlier one yields no label.
                        if (featureLayer.Name == layerName)
                        {
                            geoDataset = featureLayer as IGeoDataset;
                            // Only projected spatial references are handled. Any other kind skips
                            // the unit lookup and leaves this layer without a result.
                            spatialReference = geoDataset.SpatialReference;

                            if (spatialReference is IProjectedCoordinateSystem) {// Projected
                                projectedCoordinateSystem = spatialReference as IProjectedCoordinateSystem;
                                coordinateUnit = projectedCoordinateSystem.CoordinateUnit;

                                // Exact unit names are matched first. For example, "Foot_US" with
                                // unitType "length" returns "feet". A break is reached only when
                                // unitType is neither "length" nor "area", and it leads to the
                                // substring checks below.
                                switch (coordinateUnit.Name)
                                {
                                    case "Centimeter":
                                        if (unitType == "length") { return "centimeter"; }
                                        else if (unitType == "area") { return "sq centimeter"; }
                                        break;
                                    case "Meter":
                                        if (unitType == "length") { return "meters"; }
                                        else if (unitType == "area") { return "sq meters"; }
                                        break;
                                    case "Kilometer":
                                        if (unitType == "length") { return "kilometers"; }
                                        else if (unitType == "area") { return "sq kilometers"; }
                                        break;
                                    case "Inch":
                                        if (unitType == "length") { return "inches"; }
                                        else if (unitType == "area") { return "sq inches"; }
                                        break;
                                    case "Inch_US":
                                        if (unitType == "length") { return "inches"; }
                                        else if (unitType == "area") { return "sq inches"; }
                                        break;
                                    case "Foot":
                                        if (unitType == "length") { return "feet"; }
                                        else if (unitType == "area") { return "sq feet"; }
                                        break;
                                    case "Foot_US":
                                        if (unitType == "length") { return "feet"; }
                                        else if (unitType == "area") { return "sq feet"; }
                                        break;
                                    case "Mile":
                                        if (unitType == "length") { return "miles"; }
                                        else if (unitType == "area") { return "sq miles"; }
                                        break;
                                    case "Mile_US":
                                        if (unitType == "length") { return "miles"; }
                                        else if (unitType == "area") { return "sq miles"; }
                                        break;
                                }// switch
                                // Fallback for names not matched exactly above. A name containing
                                // "Foot" is tested before "Meter", then "Mile", then "Yard", so
                                // the first fragment found decides the label. Yards are handled
                                // only here.
                                if (projectedCoordinateSystem.CoordinateUnit.Name.IndexOf("Foot") > -1)
                                {
                                    if (unitType == "length") { return "feet"; }
                                    else if (unitType == "area") { return "sq feet"; }
                                }
                                else if (projectedCoordinateSystem.CoordinateUnit.Name.IndexOf("Meter") > -1)
                                {
                                    if (unitType == "length") { return "meters"; }
                                    else if (unitType == "area") { return "sq meters"; }
                                }
                                else if (projectedCoordinateSystem.CoordinateUnit.Name.IndexOf("Mile") > -1)
                                {
                                    if (unitType == "length") { return "miles"; }
                                    else if (unitType == "area") { return "sq miles"; }
                                }
                                else if (projectedCoordinateSystem.CoordinateUnit.Name.IndexOf("Yard") > -1)
                                {
                                    if (unitType == "length") { return "yards"; }
                                    else if (unitType == "area") { return "sq yards"; }
                                }
                                // Reached when neither the switch nor the fallbacks returned a
                                // label. It clears the shared _outputUnits field, and the loop
                                // then goes on to any remaining layers.
                                _outputUnits = string.Empty;
                            }// if
                        }
                    }//foreach
                }
            }// try
            catch (Exception exc)
            {
                // The layer name is included in both the exception message and the display
                // message.
                Indicators360Exception ex = new Indicators360Exception("Error getting units for: " + layerName, exc, ecv_ErrorLevel.Fatal);
                ex.DisplayMessage = "Error getting units for: " + layerName;
                throw ex;
            }// catch
            // Null tells the caller that no label could be resolved.
            return null;
        }// GetUnit

    }
}
