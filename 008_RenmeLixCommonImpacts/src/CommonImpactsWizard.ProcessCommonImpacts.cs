/*
 * Builds the Common Impacts analysis from the wizard's current settings. ProcessCommonImpacts is
 * the driver and runs the stages in a fixed order: it removes old elements, saves settings and
 * writes assumptions, then builds the standard indicators and finally the optional sensitive
 * lands, points of interest and tax indicators. Each stage method reads shared wizard state, such
 * as the requested-indicator hashtables, combo boxes, check boxes and the BuildingsLayer name. It
 * builds formula text in the bracket syntax ([ Assumption: … ], [ Indicator: … ], [ Conversion: …
 * ]) from resource strings and hands that text to generator methods. Each stage catches its own
 * exceptions and shows an error, so a failing stage does not stop the later ones. After the
 * stages, the elements in _alCommonImpacts are scheduled under forced execution, charts are built,
 * indicator names are recorded on the tool, and a report is written before the wizard closes.
 */
using System;
using System.Collections;
using System.Diagnostics;
using System.IO;
using System.Resources;
using System.Windows.Forms;

using RenmeLix.Analysis;
using RenmeLix.AnalysisUI;
using RenmeLix.BasicUI;
using RenmeLix.Utility;

using ProgressBar = RenmeLix.BasicUI.ProgressBar;

namespace RenmeLix.CommonImpacts
{
    #region CommonImpactsWizard Class
    public partial class CommonImpactsWizard : Form
    {
        #region Methods
        #region InitializeCommonImpacts
        /// <summary>
        /// Builds one formula per standard indicator whose resource key maps to true in
        /// _htReqIndicators. Each formula is assembled from two shared building blocks: the
        /// dwelling-unit element (sComPerHH) and the floor-area element (sTripsPerDay). Some
        /// formulas refer to other indicators by their loaded display name, for example [
        /// Indicator: population name ], so the resource strings used for those names must match
        /// the names given to the referenced indicators. Every formula is passed through
        /// AddTimeScopeComment with BuildingsLayer before GenerateCommonImpact receives it.
        /// </summary>
        private void InitializeCommonImpacts()
        {
            try
            {
                // Column value passed to GenerateCommonImpact by every block except the
                // jobs/housing ratio, which passes 2.
                int iGridCol = 0;

                ICVLayer lBldgs = null;
                string sComment = null;
                string sAssumption = null;
                string sComPerHH = null;
                string sConversionFactor = null;
                string sFormula = null;
                string sIndName = null;
                string sMPGAssumption = null;
                string sMPGAssumptionID = null;
                string sTripLYrAssumption = null;
                string sTripLYrAssumptionID = null;
                string sTripsPerDay = null;
                string sTripsPerDay_Actual = null;
                string sUnits = null;

                // get source code element for number of dwelling units indicator
                sComPerHH = GetDUIndcFormulaElem();
                // sTripsPerDay holds the formula element that the total floor area indicator uses
                // on its own and that the commercial jobs and commercial energy formulas divide or
                // scale. Vehicle trips are referenced separately through sTripsPerDay_Actual.
                sTripsPerDay = GetFAIndcFormulaElem();

                // Picks the buildings layer from the wizard's radio choice: either the analysis
                // layer named BuildingsLayer or the object wrapped in the selected combo item. If
                // nothing is selected in the combo, the cast path throws, and the catch at the end
                // reports it.
                if (this.rdoUseExistingLayer.Checked)
                {
                    lBldgs = Analysis.Layers[BuildingsLayer];
                }
                else
                {
                    lBldgs = (ICVLayer)((ObjectComboItem)cboBldgsLayer.SelectedItem).Object;
                }

                switch (CVFormulaHelper.GetUnits(lBldgs).ToUpper())
                {
                    case "FOOT":
                    case "MILE":
                    case "KILOMETER":
                    case "METER":
                    case "ACRE":
                    case "YARD":
                        break;
                }

                // Divisor shared by the CO, hydrocarbon and NO formulas. The CO2 formula uses the
                // literal 2000 instead.
                sConversionFactor = "453.6";

                // A key missing from _htReqIndicators gives a null value, and
                // Convert.ToBoolean(null) returns false, so an absent indicator is simply skipped.
                if (Convert.ToBoolean(_htReqIndicators["str_commonimpact_POPULATION"]))
                {
                    sIndName = CIResourceLoader.LoadString("str_commonimpact_POPULATION");
                    sAssumption = CIResourceLoader.LoadString("str_assumption_PERSONSPERHOUSEHOLD");
                    // Population is the persons-per-household assumption times the dwelling-unit
                    // element. For example, 2.5 persons and 400 units give 1000 persons.
                    sFormula = "[ Assumption:" + sAssumption + " ] * " + sComPerHH;
                    sFormula = AddTimeScopeComment(sFormula, BuildingsLayer);

                    // use people units

                    sUnits = "persons";

                    GenerateCommonImpact(sIndName, "str_commonimpact_POPULATION", sFormula, sUnits, iGridCol);
                }

                if (Convert.ToBoolean(_htReqIndicators["str_commonimpact_SCHOOLKIDS"]))
                {
                    sIndName = CIResourceLoader.LoadString("str_commonimpact_SCHOOLKIDS");
                    sAssumption = CIResourceLoader.LoadString("str_assumption_PERCENTSCHOOLKIDS");
                    sComment = CIResourceLoader.LoadString("str_commonimpact_POPULATION");
                    // The percentage assumption is applied to the population indicator and divided
                    // by 100. For example, 20 (percent) with a population of 1000 gives (20 *
                    // 1000) / 100 = 200 school children.
                    sFormula = "( [ Assumption:" + sAssumption + " ] * [ Indicator:" + sComment + " ] ) / 100";
                    sFormula = AddTimeScopeComment(sFormula, BuildingsLayer);

                    // use school children units

                    sUnits = "school children";

                    GenerateCommonImpact(sIndName, "str_commonimpact_SCHOOLKIDS", sFormula, sUnits, iGridCol);
                }

                if (Convert.ToBoolean(_htReqIndicators["str_commonimpact_LABORFORCE"]))
                {
                    sIndName = CIResourceLoader.LoadString("str_commonimpact_LABORFORCE");
                    sAssumption = CIResourceLoader.LoadString("str_assumption_PERCENTEMPLOYED");
                    sComment = CIResourceLoader.LoadString("str_commonimpact_POPULATION");
                    // Same percentage pattern as school children, applied to population. For
                    // example, 60 percent of 1000 persons gives 600 workers.
                    sFormula = "( [ Assumption:" + sAssumption + " ] * [ Indicator:" + sComment + " ] ) / 100";
                    sFormula = AddTimeScopeComment(sFormula, BuildingsLayer);

                    // use workers units

                    sUnits = "workers";

                    GenerateCommonImpact(sIndName, "str_commonimpact_LABORFORCE", sFormula, sUnits, iGridCol);
                }

                if (Convert.ToBoolean(_htReqIndicators["str_commonimpact_VEHICLETRIPS"]))
                {
                    sIndName = CIResourceLoader.LoadString("str_commonimpact_VEHICLETRIPS");
                    sAssumption = CIResourceLoader.LoadString("str_assumption_HHVEHICLETRIPSPERDAY");
                    // Household trips per day times the dwelling-unit element. This indicator's
                    // display name is what the pollution formulas below reference.
                    sFormula = "[ Assumption:" + sAssumption + " ] * " + sComPerHH;
                    sFormula = AddTimeScopeComment(sFormula, BuildingsLayer);

                    // use vehicle trips/day units

                    sUnits = "vehicle trips / day";

                    GenerateCommonImpact(sIndName, "str_commonimpact_VEHICLETRIPS", sFormula, sUnits, iGridCol);
                }

                if (Convert.ToBoolean(_htReqIndicators["str_commonimpact_POLLUTION_CO"]))
                {
                    sIndName = CIResourceLoader.LoadString("str_commonimpact_POLLUTION_CO");
                    sAssumption = CIResourceLoader.LoadString("str_assumption_POLLUTION_CO");
                    // The resource keys for the fuel-economy and trip-length assumptions are held
                    // in variables, but only their loaded display names go into the formula.
                    sMPGAssumptionID = "str_assumption_PASSENGERCAR_MPG";
                    sTripLYrAssumptionID = "str_assumption_AVGVEHICLETRIP";
                    sMPGAssumption = CIResourceLoader.LoadString(sMPGAssumptionID);
                    sTripLYrAssumption = CIResourceLoader.LoadString(sTripLYrAssumptionID);
                    sTripsPerDay_Actual = CIResourceLoader.LoadString("str_commonimpact_VEHICLETRIPS");
                    // The If guard returns 0 when the fuel-economy assumption is 0, which avoids
                    // dividing by zero. Otherwise the formula computes trip length / mpg *
                    // emission assumption / conversion factor * 365 * vehicle trips per day. For
                    // example, trip length 10, mpg 25, assumption 9 and 1000 trips/day give (10 /
                    // 25) * 9 = 3.6, then 3.6 / 453.6 ≈ 0.00794, then × 365 ≈ 2.897, then × 1000 ≈
                    // 2897 lbs.
                    sFormula = "If( [ Assumption:" + sMPGAssumption + " ] = 0, Then ( 0 ), Else( ( ( ( [ Assumption:" + sTripLYrAssumption + " ] / [ Assumption:" + sMPGAssumption + " ] ) * [ Assumption:" + sAssumption + " ] ) / " + sConversionFactor + " ) * 365 * [ Indicator:" + sTripsPerDay_Actual + " ] ) )";
                    sFormula = AddTimeScopeComment(sFormula, BuildingsLayer);

                    // use lbs units

                    sUnits = "lbs";

                    GenerateCommonImpact(sIndName, "str_commonimpact_POLLUTION_CO", sFormula, sUnits, iGridCol);
                }

                if (Convert.ToBoolean(_htReqIndicators["str_commonimpact_POLLUTION_CO2"]))
                {
                    sIndName = CIResourceLoader.LoadString("str_commonimpact_POLLUTION_CO2");
                    sAssumption = CIResourceLoader.LoadString("str_assumption_POLLUTION_CO2");
                    sMPGAssumptionID = "str_assumption_PASSENGERCAR_MPG";
                    sTripLYrAssumptionID = "str_assumption_AVGVEHICLETRIP";
                    sMPGAssumption = CIResourceLoader.LoadString(sMPGAssumptionID);
                    sTripLYrAssumption = CIResourceLoader.LoadString(sTripLYrAssumptionID);
                    sTripsPerDay_Actual = CIResourceLoader.LoadString("str_commonimpact_VEHICLETRIPS");
                    // Same structure as the CO formula, but the divisor is 2000 and the result is
                    // labelled in tons. The same example inputs give 3.6 / 2000 * 365 * 1000 =
                    // 657.
                    sFormula = "If( [ Assumption:" + sMPGAssumption + " ] = 0, Then ( 0 ), Else( ( ( ( [ Assumption:" + sTripLYrAssumption + " ] / [ Assumption:" + sMPGAssumption + " ] ) * [ Assumption:" + sAssumption + " ] ) / 2000 ) * 365 * [ Indicator:" + sTripsPerDay_Actual + " ] ) )";
                    sFormula = AddTimeScopeComment(sFormula, BuildingsLayer);

                    // use tons

                    sUnits = "tons";

                    GenerateCommonImpact(sIndName, "str_commonimpact_POLLUTION_CO2", sFormula, sUnits, iGridCol);
                }

                if (Convert.ToBoolean(_htReqIndicators["str_commonimpact_POLLUTION_HYDROCARBON"]))
                {
                    sIndName = CIResourceLoader.LoadString("str_commonimpact_POLLUTION_HYDROCARBON");
                    sAssumption = CIResourceLoader.LoadString("str_assumption_POLLUTION_HYDROCARBON");
                    sMPGAssumptionID = "str_assumption_PASSENGERCAR_MPG";
                    sTripLYrAssumptionID = "str_assumption_AVGVEHICLETRIP";
                    sMPGAssumption = CIResourceLoader.LoadString(sMPGAssumptionID);
                    sTripLYrAssumption = CIResourceLoader.LoadString(sTripLYrAssumptionID);
                    sTripsPerDay_Actual = CIResourceLoader.LoadString("str_commonimpact_VEHICLETRIPS");
                    // Identical to the CO formula except that it uses the hydrocarbon emission
                    // assumption.
                    sFormula = "If( [ Assumption:" + sMPGAssumption + " ] = 0, Then ( 0 ), Else( ( ( ( [ Assumption:" + sTripLYrAssumption + " ] / [ Assumption:" + sMPGAssumption + " ] ) * [ Assumption:" + sAssumption + " ] ) / " + sConversionFactor + " ) * 365 * [ Indicator:" + sTripsPerDay_Actual + " ] ) )";
                    sFormula = AddTimeScopeComment(sFormula, BuildingsLayer);

                    // use lbs units

                    sUnits = "lbs";

                    GenerateCommonImpact(sIndName, "str_commonimpact_POLLUTION_HYDROCARBON", sFormula, sUnits, iGridCol);
                }

                if (Convert.ToBoolean(_htReqIndicators["str_commonimpact_POLLUTION_NO"]))
                {
                    sIndName = CIResourceLoader.LoadString("str_commonimpact_POLLUTION_NO");
                    sAssumption = CIResourceLoader.LoadString("str_assumption_POLLUTION_NO");
                    sMPGAssumptionID = "str_assumption_PASSENGERCAR_MPG";
                    sTripLYrAssumptionID = "str_assumption_AVGVEHICLETRIP";
                    sMPGAssumption = CIResourceLoader.LoadString(sMPGAssumptionID);
                    sTripLYrAssumption = CIResourceLoader.LoadString(sTripLYrAssumptionID);
                    sTripsPerDay_Actual = CIResourceLoader.LoadString("str_commonimpact_VEHICLETRIPS");
                    // Identical to the CO formula except that it uses the NO emission assumption.
                    sFormula = "If( [ Assumption:" + sMPGAssumption + " ] = 0, Then ( 0 ), Else( ( ( ( [ Assumption:" + sTripLYrAssumption + " ] / [ Assumption:" + sMPGAssumption + " ] ) * [ Assumption:" + sAssumption + " ] ) / " + sConversionFactor + " ) * 365 * [ Indicator:" + sTripsPerDay_Actual + " ] ) )";
                    sFormula = AddTimeScopeComment(sFormula, BuildingsLayer);

                    // use lbs units

                    sUnits = "lbs";

                    GenerateCommonImpact(sIndName, "str_commonimpact_POLLUTION_NO", sFormula, sUnits, iGridCol);
                }

                if (Convert.ToBoolean(_htReqIndicators["str_commonimpact_RESENERGYUSAGE"]))
                {
                    sIndName = CIResourceLoader.LoadString("str_commonimpact_RESENERGYUSAGE");
                    sAssumption = CIResourceLoader.LoadString("str_assumption_HHANNUALENERGYUSAGE");
                    // Annual household energy assumption times the dwelling-unit element, with no
                    // day-to-year factor because the assumption is already per year.
                    sFormula = "[ Assumption:" + sAssumption + " ] * " + sComPerHH;
                    sFormula = AddTimeScopeComment(sFormula, BuildingsLayer);

                    // use million BTU/year units

                    sUnits = "million BTU / year";

                    GenerateCommonImpact(sIndName, "str_commonimpact_RESENERGYUSAGE", sFormula, sUnits, iGridCol);
                }

                if (Convert.ToBoolean(_htReqIndicators["str_commonimpact_RESWATERUSAGE"]))
                {
                    sIndName = CIResourceLoader.LoadString("str_commonimpact_RESWATERUSAGE");
                    sAssumption = CIResourceLoader.LoadString("str_assumption_HHDAILYWATERUSAGE");
                    // The daily water assumption is multiplied by 365 so the result matches the
                    // gallons-per-year units. For example, 300 gallons/day and 100 units give 300
                    // * 365 * 100 = 10,950,000.
                    sFormula = "[ Assumption:" + sAssumption + " ] * 365 * " + sComPerHH;
                    sFormula = AddTimeScopeComment(sFormula, BuildingsLayer);

                    // use gallons/year units

                    sUnits = "gallons / year";

                    GenerateCommonImpact(sIndName, "str_commonimpact_RESWATERUSAGE", sFormula, sUnits, iGridCol);
                }

                if (Convert.ToBoolean(_htReqIndicators["str_commonimpact_RESDWELLINGUNITS"]))
                {
                    sIndName = CIResourceLoader.LoadString("str_commonimpact_RESDWELLINGUNITS");
                    // The dwelling-unit element becomes an indicator on its own. The jobs/housing
                    // ratio below refers to it by display name.
                    sFormula = AddTimeScopeComment(sComPerHH, BuildingsLayer);

                    // use dwelling units units

                    sUnits = "dwelling units";

                    GenerateCommonImpact(sIndName, "str_commonimpact_RESDWELLINGUNITS", sFormula, sUnits, iGridCol);
                }

                if (Convert.ToBoolean(_htReqIndicators["str_commonimpact_COMMERCIALJOBS"]))
                {
                    sIndName = CIResourceLoader.LoadString("str_commonimpact_COMMERCIALJOBS");
                    sAssumption = CIResourceLoader.LoadString("str_assumption_FLOORAREAPEREMPLOYEE");
                    // Floor area divided by floor area per employee, with an If guard that yields
                    // 0 when the assumption is 0. For example, 50,000 of floor area at 250 per
                    // employee gives 200 jobs.
                    sFormula = "If( [ Assumption:" + sAssumption + " ] = 0, Then ( 0 ), Else ( " + sTripsPerDay + " / [ Assumption:" + sAssumption + " ] ) )";
                    sFormula = AddTimeScopeComment(sFormula, BuildingsLayer);

                    // use commercial jobs units

                    sUnits = "commercial jobs";

                    GenerateCommonImpact(sIndName, "str_commonimpact_COMMERCIALJOBS", sFormula, sUnits, iGridCol);
                }

                if (Convert.ToBoolean(_htReqIndicators["str_commonimpact_TOTALFLOORAREA"]))
                {
                    sIndName = CIResourceLoader.LoadString("str_commonimpact_TOTALFLOORAREA");
                    // The floor-area element becomes an indicator unchanged. Only the unit label
                    // depends on the floor area units combo.
                    sFormula = AddTimeScopeComment(sTripsPerDay, BuildingsLayer);

                    // use totalfloorarea units

                    switch (cboFloorAreaUnits.Text)
                    {
                        case _sFLOORAREAUNITS_FEET:
                            sUnits = "sq feet";
                            break;
                        case _sFLOORAREAUNITS_METERS:
                            sUnits = "sq meters";
                            break;
                    }

                    GenerateCommonImpact(sIndName, "str_commonimpact_TOTALFLOORAREA", sFormula, sUnits, iGridCol);
                }

                if (Convert.ToBoolean(_htReqIndicators["str_commonimpact_COMENERGYUSAGE"]))
                {
                    sIndName = CIResourceLoader.LoadString("str_commonimpact_COMENERGYUSAGE");
                    sAssumption = CIResourceLoader.LoadString("str_assumption_COMENERGYUSAGE");
                    // The energy assumption times floor area, divided by 1000. For example, 80 ×
                    // 10,000 / 1000 = 800 million BTU / year.
                    sFormula = "( ( [ Assumption:" + sAssumption + " ] * " + sTripsPerDay + " ) / 1000 )";

                    // When floor area is entered in square meters, a conversion term to square
                    // feet is appended, so the product is scaled after the division.
                    if (cboFloorAreaUnits.Text == _sFLOORAREAUNITS_METERS)
                    {
                        sFormula += " * [ Conversion: sq meters to sq feet ]";
                    }

                    sFormula = AddTimeScopeComment(sFormula, BuildingsLayer);

                    // use comenergyusage units

                    sUnits = "million BTU / year";

                    GenerateCommonImpact(sIndName, "str_commonimpact_COMENERGYUSAGE", sFormula, sUnits, iGridCol);
                }

                if (Convert.ToBoolean(_htReqIndicators["str_commonimpact_JOBSHOUSINGRATIO"]))
                {
                    sIndName = CIResourceLoader.LoadString("str_commonimpact_JOBSHOUSINGRATIO");
                    // Commercial jobs divided by dwelling units, with a guard that gives 0 when
                    // there are no units. For example, 200 jobs and 100 units give a ratio of 2.
                    // Both operands are referenced by their loaded display names, so this relies
                    // on the same resource strings as the two indicators it reads.
                    sFormula = "If( [ Indicator:" + CIResourceLoader.LoadString("str_commonimpact_RESDWELLINGUNITS") + " ] = 0, Then ( 0 ), Else ( [ Indicator:" + CIResourceLoader.LoadString("str_commonimpact_COMMERCIALJOBS") + " ] / [ Indicator:" + CIResourceLoader.LoadString("str_commonimpact_RESDWELLINGUNITS") + " ] ) )";
                    sFormula = AddTimeScopeComment(sFormula, BuildingsLayer);

                    // use commercial jobs / dwelling unit units

                    sUnits = "commercial jobs / dwelling unit";

                    GenerateCommonImpact(sIndName, "str_commonimpact_JOBSHOUSINGRATIO", sFormula, sUnits, 2);
                }

                // Called again after all indicators have been generated, before the method returns
                // to ProcessCommonImpacts.
                ProgressBar.ShowIfOpen();
                WaitCursor.Show();
            }
            catch (Exception oException)
            {
                // Shows the error and returns normally, so ProcessCommonImpacts goes on to its
                // next stage.
                CVError.ShowError(this, CIResourceLoader.LoadString("err_InitializeIndicators"), oException);
                WaitCursor.Show();
            }
        }
        #endregion  // InitializeCommonImpacts

        #region InitializePointsOfInterest
        /// <summary>
        /// Builds the proximity-to-places-of-interest indicators for the layers in _htLyrs_POI. It
        /// reports them in the units chosen in cboPOI_Units and adds a conversion term when those
        /// units differ from the buildings layer's units. Unlike the other stages, it always reads
        /// the analysis layer named BuildingsLayer and ignores the radio choice.
        /// </summary>
        private void InitializePointsOfInterest()
        {
            try
            {
                ICVLayer lBldgs = null;
                string sAttName = null;
                string sConversion = null;
                string sLyrUnits = null;
                string sNewUnits = null;

                lBldgs = Analysis.Layers[BuildingsLayer];

                sNewUnits = cboPOI_Units.Text;
                sLyrUnits = CVFormulaHelper.GetUnits(lBldgs);

                // Maps the layer's unit name onto the plural spellings used by the combo, so the
                // two can be compared as strings. For example, "METER" becomes "meters". An
                // unmatched name is kept as returned.
                switch (sLyrUnits.ToUpper())
                {
                    case "FOOT":
                        sLyrUnits = _sDEFAULTUNITS;
                        break;
                    case "MILE":
                        sLyrUnits = "miles";
                        break;
                    case "KILOMETER":
                        sLyrUnits = "kilometers";
                        break;
                    case "METER":
                        sLyrUnits = "meters";
                        break;
                    case "ACRE":
                        sLyrUnits = "acres";
                        break;
                    case "YARD":
                        sLyrUnits = "yards";
                        break;
                }

                sAttName = "str_attribute_PROXPOI";

                // For example, layer units "meters" with "miles" chosen yield " * [ Conversion:
                // meters to miles ]". When the units match, sConversion stays null and no
                // conversion term is passed.
                if (sLyrUnits != sNewUnits)
                {
                    sConversion = " * [ Conversion: " + sLyrUnits + " to " + sNewUnits + " ]";
                }

                GenerateAvgIndicators(sNewUnits, sConversion, lBldgs, sAttName, _htLyrs_POI);

                ProgressBar.ShowIfOpen();
                WaitCursor.Show();
            }
            catch (Exception oException)
            {
                CVError.ShowError(this, CIResourceLoader.LoadString("err_InitializePointsOfInterest"), oException);
                WaitCursor.Show();
            }
        }
        #endregion  // InitializePointsOfInterest

        #region InitializeSensitiveLands
        /// <summary>
        /// Builds sensitive lands indicators whose kind depends on the buildings layer geometry. A
        /// point layer gets a single proximal-buildings sum over _htLyrs_SLand. Line and polygon
        /// layers get one indicator for each sensitive-land geometry type flagged in _htSLandTypes,
        /// each summed over that type's own layer table.
        /// </summary>
        private void InitializeSensitiveLands()
        {
            try
            {
                // Stays 0 for the buildings and sites indicators. Those always run before any
                // branch that changes it, so they are generated with 0 decimal places.
                int iDefaultDecPlace = 0;

                ICVLayer lBldgs = null;
                string sAttribute = null;
                string sDescription = null;
                string sIndName = null;
                string sTargetLayerUnits = null;

                if (this.rdoUseExistingLayer.Checked)
                {
                    lBldgs = Analysis.Layers[BuildingsLayer];
                }
                else
                {
                    lBldgs = (ICVLayer)((ObjectComboItem)cboBldgsLayer.SelectedItem).Object;
                }

                // A geometry type other than the three handled here creates no indicator.
                switch (lBldgs.GeometryType)
                {
                    case ecv_GeometryType.Point:
                        sAttribute = "str_attribute_BUILDINGIMPACTS";
                        sIndName = CIResourceLoader.LoadString("str_commonimpact_SLAND_BLDGPROX");
                        sDescription = CIResourceLoader.CreateString("str_commonimpact_targetdesc", sIndName);
                        sTargetLayerUnits = "proximal buildings";
                        GenerateSumIndicator(sIndName, "str_commonimpact_SLAND_BLDGPROX", sTargetLayerUnits, lBldgs, sAttribute, sDescription, _htLyrs_SLand, iDefaultDecPlace);
                        break;

                    case ecv_GeometryType.Polyline:

                        if (Convert.ToBoolean(_htSLandTypes[_sPOINT]))
                        {
                            sAttribute = "str_attribute_OVERLAPSITES";
                            sIndName = CIResourceLoader.LoadString("str_commonimpact_SLAND_SITES");
                            sDescription = CIResourceLoader.CreateString("str_commonimpact_targetdesc", sIndName);
                            sTargetLayerUnits = "sites";
                            GenerateSumIndicator(sIndName, "str_commonimpact_SLAND_SITES", sTargetLayerUnits, lBldgs, sAttribute, sDescription, _htSLand_Point, iDefaultDecPlace);
                        }

                        if (Convert.ToBoolean(_htSLandTypes[_sPOLY]))
                        {
                            sAttribute = "str_attribute_LENGTHDEV";
                            sIndName = CIResourceLoader.LoadString("str_commonimpact_SLAND_DEVPROX");
                            sDescription = CIResourceLoader.CreateString("str_commonimpact_targetdesc", sIndName);
                            sTargetLayerUnits = _sMAPUNITS;

                            // Chooses decimal places from the map units name: meters, the default
                            // units and yards get 0, acres gets 1, kilometers and miles get 2, and
                            // any other name gets 0.
                            switch (sTargetLayerUnits)
                            {
                                case "meters":
                                case _sDEFAULTUNITS:
                                case "yards":
                                    iDefaultDecPlace = 0;
                                    break;
                                case "acres":
                                    iDefaultDecPlace = 1;
                                    break;
                                case "kilometers":
                                case "miles":
                                    iDefaultDecPlace = 2;
                                    break;
                                default:
                                    iDefaultDecPlace = 0;
                                    break;
                            }

                            GenerateSumIndicator(sIndName, "str_commonimpact_SLAND_DEVPROX", sTargetLayerUnits, lBldgs, sAttribute, sDescription, _htSLand_Poly, iDefaultDecPlace);
                        }
                        break;

                    case ecv_GeometryType.Polygon:

                        if (Convert.ToBoolean(_htSLandTypes[_sPOINT]))
                        {
                            sAttribute = "str_attribute_OVERLAPSITES";
                            sIndName = CIResourceLoader.LoadString("str_commonimpact_SLAND_SITES");
                            sDescription = CIResourceLoader.CreateString("str_commonimpact_targetdesc", sIndName);
                            sTargetLayerUnits = "sites";
                            GenerateSumIndicator(sIndName, "str_commonimpact_SLAND_SITES", sTargetLayerUnits, lBldgs, sAttribute, sDescription, _htSLand_Point, iDefaultDecPlace);
                        }

                        if (Convert.ToBoolean(_htSLandTypes[_sLINE]))
                        {
                            sAttribute = "str_attribute_LENGTHSLAND";
                            sIndName = CIResourceLoader.LoadString("str_commonimpact_SLAND_REACHES");
                            sDescription = CIResourceLoader.CreateString("str_commonimpact_targetdesc", sIndName);
                            sTargetLayerUnits = _sMAPUNITS;

                            // Same decimal-place rule as the polyline branch, applied to the
                            // sensitive-land reach lengths.
                            switch (sTargetLayerUnits)
                            {
                                case "meters":
                                case _sDEFAULTUNITS:
                                case "yards":
                                    iDefaultDecPlace = 0;
                                    break;
                                case "acres":
                                    iDefaultDecPlace = 1;
                                    break;
                                case "kilometers":
                                case "miles":
                                    iDefaultDecPlace = 2;
                                    break;
                                default:
                                    iDefaultDecPlace = 0;
                                    break;
                            }

                            GenerateSumIndicator(sIndName, "str_commonimpact_SLAND_REACHES", sTargetLayerUnits, lBldgs, sAttribute, sDescription, _htSLand_Line, iDefaultDecPlace);
                        }

                        if (Convert.ToBoolean(_htSLandTypes[_sPOLY]))
                        {
                            sAttribute = "str_attribute_AREASLAND";
                            sIndName = CIResourceLoader.LoadString("str_commonimpact_SLAND_AREAS");
                            sDescription = CIResourceLoader.CreateString("str_commonimpact_targetdesc", sIndName);
                            sTargetLayerUnits = "acres";
                            // Areas are always reported in acres with 1 decimal place through
                            // GenerateSumIndicators3, which takes no indicator name argument.
                            GenerateSumIndicators3(sTargetLayerUnits, lBldgs, sAttribute, sDescription, _htSLand_Poly, 1);
                        }
                        break;
                }

                ProgressBar.ShowIfOpen();
                WaitCursor.Show();
            }
            catch (Exception oException)
            {
                // Reports the error and returns normally, so the points of interest and tax stages
                // still run.
                CVError.ShowError(this, CIResourceLoader.LoadString("err_InitializeSensitiveLands"), oException);
                WaitCursor.Show();
            }
        }
        #endregion  // InitializeSensitiveLands

        #region InitializeTaxes
        private void InitializeTaxes()
        {
            try 
            {
                double dValue = 0;
                Hashtable htLayers = new Hashtable();
                int iDefaultDecPlace = 0;

                ICVLayer lBuildingsLyr = null;
                string sAssumption = null;
                string sAttribute = null;
                string sDescription = null;
                string sIndName = null;
                string sMills = null;
                string sResValues = null;
                string sTargetLayerUnits = null;

                // A one-entry table, keyed by the BuildingsLayer name, that wraps the buildings
                // layer with the wizard's parser and error objects. It limits both tax sums to
                // that layer.
                htLayers.Add(BuildingsLayer, new CILayerItem(BuildingsLayer, this.Analysis.Layers[BuildingsLayer], BuildingsLayer, _Parser, _Errors));
                lBuildingsLyr = this.Analysis.Layers[BuildingsLayer];

                if (chkbxResTaxes.Checked)
                {
                    // set residential millage rate assumption

                    dValue = System.Convert.ToDouble(txtbxResMillageRate.Text);
                    sAssumption = "str_assumption_TAXES_RESMILLAGERATE";
                    GenerateTaxRateAssumption(sAssumption, dValue, "mills");
                    sMills = "[ Assumption:" + CIResourceLoader.LoadString(sAssumption) + " ]";

                    // set residential property value assumption

                    sResValues = cboResPropertyValue.Text;

                    // Only the first 11 characters are compared, which is enough to tell a
                    // bracketed formula reference from a plain number. For example, "[ Attribute:
                    // Value ]" is cut to "[ Attribute" and left unchanged, while "250000" is
                    // shorter than 11 characters and falls to the default case.
                    if (sResValues.Length > 11)
                    {
                        sResValues = sResValues.Substring(0, 11);
                    }

                    // Text that starts with an attribute, assumption or indicator prefix, written
                    // with or without the inner space, is kept as a formula reference. Any other
                    // text is parsed as a number and turned into the property value assumption.
                    switch (sResValues)
                    {
                        case "[ Attribute":
                        case "[Attribute:":
                        case "[ Assumptio":
                        case "[Assumption":
                        case "[ Indicator":
                        case "[Indicator:":
                            break;
                        default:
                            dValue = System.Convert.ToDouble(cboResPropertyValue.Text);
                            sAssumption = "str_assumption_TAXES_RESPROPVALUE";
                            GenerateTaxAssumption(sAssumption, dValue, cboCurrencyUnits.Text, 0);
                            sResValues = "[ Assumption:" + CIResourceLoader.LoadString(sAssumption) + " ]";
                            break;
                    }
                }

                if (chkbxComTaxes.Checked)
                {
                    // set commercial usage rate assumption

                    dValue = System.Convert.ToDouble(txtbxComSFootRate.Text);
                    sAssumption = "str_assumption_TAXES_COMUSAGERATE";
                    // The commercial rate's unit label is taken from the text of the label next to
                    // the rate box.
                    GenerateTaxRateAssumption(sAssumption, dValue, lblComSFootRate2.Text);
                }

                // Both revenue indicators use the selected currency as their units and 0 decimal
                // places.
                sTargetLayerUnits = cboCurrencyUnits.Text;
                iDefaultDecPlace = 0;

                if (chkbxResTaxes.Checked)
                {
                    // create total residential tax revenue indicator

                    sAttribute = "str_attribute_TOTALRESTAX";
                    sIndName = CIResourceLoader.LoadString("str_commonimpact_TOTALRESTAX");
                    sDescription = CIResourceLoader.CreateString("str_commonimpact_targetdesc", sIndName);
                    GenerateSumIndicator(sIndName, "str_commonimpact_TOTALRESTAX", sTargetLayerUnits, lBuildingsLyr, sAttribute, sDescription, htLayers, iDefaultDecPlace);
                }

                if (chkbxComTaxes.Checked)
                {
                    // create total commercial tax revenue indicator

                    sIndName = CIResourceLoader.LoadString("str_commonimpact_TOTALCOMTAX");
                    sDescription = CIResourceLoader.CreateString("str_commonimpact_targetdesc", sIndName);
                    sAttribute = "str_attribute_COMFATAX";
                    GenerateSumIndicator(sIndName, "str_commonimpact_TOTALCOMTAX", sTargetLayerUnits, lBuildingsLyr, sAttribute, sDescription, htLayers, iDefaultDecPlace);
                }

                ProgressBar.ShowIfOpen();
                WaitCursor.Show();
            }
            catch (Exception oException)
            {
                // Reports the error and returns normally, so ProcessCommonImpacts still schedules,
                // charts and reports whatever was created.
                CVError.ShowError(this, CIResourceLoader.LoadString("err_InitializeTaxes"), oException);
                WaitCursor.Show();
            }
        }
        #endregion  // InitializeTaxes

        #region ProcessCommonImpacts
        /// <summary>
        /// Runs the whole wizard pass between DecisionToolStart and DecisionToolFinish.
        /// DecisionToolFinish reports true on normal completion and false if an exception escapes
        /// to the outer catch. Two progress phases are shown: building elements, then processing
        /// results.
        /// </summary>
        private void ProcessCommonImpacts()
        {
            try
            {
                this.Analysis.DecisionToolStart(CommonImpactsDecisionTool.ToolName);

                ProgressBar.HideProgressBar();
                ProgressBar _ProgressBar = ProgressBar.Instance;
                // The bar range is 0 to 8 and is advanced once per stage. The three optional
                // stages only advance it when their flag in _htCommonImpacts is true.
                ProgressBar.ShowProgressBar("Common Impacts", "Processing impacts...", 0, 8, true);
                WaitCursor.Show();

                _ProgressBar.Increment("...removing old components");
                WaitCursor.Show();
                // Old elements are removed before settings are saved and assumptions written. The
                // later stages then generate fresh elements under the same names.
                this.RemoveOldElements();

                _ProgressBar.Increment("...saving wizard settings");
                WaitCursor.Show();
                this.SaveAnalysisSettings();

                _ProgressBar.Increment("...writing common impacts assumptions");
                WaitCursor.Show();
                this.InitializeAssumptions();

                _ProgressBar.Increment("...calculating standard common impacts");
                WaitCursor.Show();
                this.InitializeCommonImpacts();

                // A missing key in _htCommonImpacts converts to false, so that stage is skipped.
                if (Convert.ToBoolean(_htCommonImpacts[_sCUSTOM_SENSITIVELANDS]))
                {
                    _ProgressBar.Increment("...calculating sensitive lands impacts");
                    WaitCursor.Show();
                    this.InitializeSensitiveLands();
                }

                if (Convert.ToBoolean(_htCommonImpacts[_sCUSTOM_POINTSOFINTEREST]))
                {
                    _ProgressBar.Increment("...calculating distance to places of interest");
                    WaitCursor.Show();
                    this.InitializePointsOfInterest();
                }

                if (Convert.ToBoolean(_htCommonImpacts[_sCUSTOM_TAXREVENUE]))
                {
                    _ProgressBar.Increment("...calculating tax revenue");
                    WaitCursor.Show();
                    this.InitializeTaxes();
                }

                ProgressBar.HideProgressBar();

                // Execution is forced only while the collected elements are scheduled across all
                // scenarios, then set back to automatic.
                Analysis.CurrentExecutionConditions = ecv_FormulaExecutionCondition.Forced;
                Analysis.Scheduler.Update(Analysis.Scheduler.ScheduleElements(_alCommonImpacts, Analysis.Scenarios));
                Analysis.CurrentExecutionConditions = ecv_FormulaExecutionCondition.Automatic;

                ProgressBar.HideProgressBar();
                ProgressBar _oProgressBar = ProgressBar.Instance;
                ProgressBar.ShowProgressBar("Common Impacts", "Processing results...", 0, 6, true);
                WaitCursor.Show();

                _oProgressBar.Increment("...building common impacts charts");
                WaitCursor.Show();
                this.InitializeCharts();

                // relink if there are chart elements already -- this could happen if you create your own CI indicator and then hit go
                // before the charts were created
                if (_htLinkCharts.Count > 0)
                    this.RelinkCharts();

                ProgressBar.ShowIfOpen();
                WaitCursor.Show();

                _oProgressBar.Increment("...updating final settings");
                WaitCursor.Show();
                // Rebuilt from scratch on every run, so it lists only the indicators in the
                // current _alCommonImpacts. Non-indicator elements are skipped.
                _CommonImpactsTool.IndicatorNames = new Hashtable();

                foreach (ICVElement oElement in _alCommonImpacts)
                {
                    if (oElement is ICVIndicator)
                    {
                        _CommonImpactsTool.IndicatorNames[((ICVAnalysisComponent)oElement).Name] = true;
                    }
                }
                // Marks the tool as having run before the report is written. The report object is
                // constructed with this tool instance.
                _CommonImpactsTool.ToolRan = true;

                ProgressBar.ShowIfOpen();
                WaitCursor.Show();

                if (_CommonImpactsTool.OpenAssumptions)
                {
                    _oProgressBar.Increment("...opening assumptions window");
                    WaitCursor.Show();
                    // The assumptions and charts windows are shown only if they are not already
                    // visible, so a second run does not open them again.
                    if (!Analysis.Application.FormsManager.IsFormVisible(ecv_Form.AssumptionControl))
                    {
                        // Show the assumptions form
                        Analysis.Application.FormsManager.ShowForm(ecv_Form.AssumptionControl);
                    }
                    ProgressBar.ShowIfOpen();
                    WaitCursor.Show();
                }

                if (_CommonImpactsTool.OpenCharts)
                {
                    _oProgressBar.Increment("...opening charts window");
                    WaitCursor.Show();
                    if (!Analysis.Application.FormsManager.IsFormVisible(ecv_Form.ChartsGrid))
                    {
                        // Show the chart manager
                        Analysis.Application.FormsManager.ShowForm(ecv_Form.ChartsGrid);
                    }
                    ProgressBar.ShowIfOpen();
                    WaitCursor.Show();
                }
                const string writingReportMessage = "...writing common impacts report";
                CommonImpactsReport _Report = new CommonImpactsReport(Analysis, _CommonImpactsTool);
                // Report failures are caught here, so the progress bar is still hidden and the
                // decision tool is still finished as successful after the error is shown.
                try
                {
                    _oProgressBar.Increment(writingReportMessage);
                    WaitCursor.Show();
                    // The report goes under a "Reports" folder in the analysis path, using the
                    // file name stored on the tool.
                    string sDefaultReportPath = Path.Combine(Analysis.Path, "Reports");
                    string sReportFilePath = Path.Combine(sDefaultReportPath, _CommonImpactsTool.Report_ReportName);
                    string sDocumentPath = _Report.MakeCIReport(false, sReportFilePath);

                    // An empty returned path means no document was produced. In that case the
                    // report is not registered or opened, but the wizard still closes below.
                    if (sDocumentPath != "")
                    {
                        Analysis.Reports.NewReport(_CommonImpactsTool.Report_ReportName, ecv_ReportType.CommonImpactsResults);
                        if (_CommonImpactsTool.OpenReport)
                        {
                            Process.Start(sDocumentPath);
                        }
                        Close();
                    }
                }
                catch (Exception oException)
                {
                    CVError.ShowError(this, CIResourceLoader.LoadString("err_GenerateReport"), oException);
                }

                ProgressBar.HideProgressBar();
                this.Analysis.DecisionToolFinish(CommonImpactsDecisionTool.ToolName, true);
                Close();
            }
            catch (Exception oException)
            {
                // Hides the progress bar before the error dialog so it does not stay open, then
                // finishes the decision tool as failed.
                ProgressBar.HideProgressBar();
                CVError.ShowError(this, CIResourceLoader.LoadString("err_ProcessCommonImpacts"), oException);
                this.Analysis.DecisionToolFinish(CommonImpactsDecisionTool.ToolName, false);
                Close();
            }
        }
        #endregion  // ProcessCommonImpacts
        #endregion  // Methods
    }
    #endregion  // CommonImpactsWizard Class
}
