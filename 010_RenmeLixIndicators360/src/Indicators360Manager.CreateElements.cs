/*
 * Creates, for one catalogue indicator, the parcel and street attribute fields and assumptions its
 * formula reads, then the indicator and optionally its chart. CreateElements picks a formula and
 * units per name, mostly reading formula fields that ModifyFormulas fills, so those must already
 * be built. The helpers below add the parcel area, land use, near and floodplain fields and build
 * the Sum texts. GetIndicator then finds the catalogue entry and overwrites its ModifiedFormula,
 * and CreateIndicator takes the chosen units or the entry's own.
 */
using RenmeLix.Analysis;

namespace RenmeLix.Indicators360
{
    public partial class Indicators360Manager
    {
        /// <summary>
        /// Creates what one chosen indicator of the catalogue needs: the assumptions and the
        /// layers' dynamic attributes its formula reads, the indicator itself with the formula
        /// built for the chosen layers and units, and its bar chart.
        /// </summary>
        private void CreateElements(string indName)
        {
            // Both stay null for a name the switch does not list. GetIndicator then stores a null
            // ModifiedFormula, and the units fall back to the entry's.
            string formula = null;
            string units = null;
            // An open attribute reference on the parcel layer; each use appends a field name and
            // the closing " ]".
            string parcels = "[ Attribute:" + _parcelLayerName + ":";

            switch (indName)
            {
                case "Parcels Area Total":
                    CreateParcelArea();
                    formula = _parcelsAreaTotalModifiedFormula;
                    units = AreaUnits();
                    break;
                case "Population":
                    formula = _populationModifiedFormula;
                    break;
                case "Dwelling Units":
                    formula = _duModifiedFormula;
                    break;
                case "Jobs":
                    formula = _jobsModifiedFormula;
                    break;
                case "Developed Land Area":
                    CreateLandUses();
                    CreateAttributeField("Dev_Land_Use", _parcelLayerName, ecv_FieldType.Integer, _developedLandUseModifiedFormula);
                    formula = _developedLandAreaModifiedFormula;
                    units = AreaUnits();
                    break;
                case "Commercial Area":
                    CreateLandUses();
                    formula = LandUseArea("Commercial");
                    units = AreaUnits();
                    break;
                case "Commercial Percent":
                    CreateLandUses();
                    // Commercial area over all parcel area times 100. For example, 20 of 80
                    // hectares gives 25. No units are set, so the entry's own units are used.
                    formula = LandUseArea("Commercial") + " / Sum ( " + parcels + "Area_360I ] ) * 100";
                    break;
                case "Floodplain Area":
                    CreateParcelArea();
                    CreateAttributeField("Intersects_Floodplain", _parcelLayerName, ecv_FieldType.Integer, FloodplainFormula());
                    // Sums Area_360I only over parcels whose Intersects_Floodplain value is 1.
                    formula = "Sum ( " + parcels + "Area_360I ], Where ( " + parcels + "Intersects_Floodplain ] = 1 ) )";
                    units = AreaUnits();
                    break;
                case "Housing near Transit":
                    formula = CreateNear("Transit", _distanceTransitStopsModifiedFormula, _nearTransitFormula, _duFieldName);
                    break;
                case "Jobs near Transit":
                    formula = CreateNear("Transit", _distanceTransitStopsModifiedFormula, _nearTransitFormula, _employeesFieldName);
                    break;
                case "Housing near Parks":
                    formula = CreateNear("Parks", _distanceParksModifiedFormula, _nearParksFormula, _duFieldName);
                    break;
                case "Housing near Schools":
                    formula = CreateNear("Schools", _distanceSchoolsModifiedFormula, _nearSchoolsFormula, _duFieldName);
                    break;
                case "Street Length Total":
                    CreateAttributeField("Length_360I", _streetsLayerName, ecv_FieldType.Double, _streetsShapeLengthFormula);
                    formula = _streetLengthTotalModifiedFormula;
                    // Mirrors the length conversion in ModifyFormulas: kilometers for metric,
                    // miles for english, otherwise the streets layer's own unit.
                    units = _outputUnits == "metric" ? "kilometers" : _outputUnits == "english" ? "miles" : _streetsUnits;
                    break;
                case "Vehicle Trips per Day":
                    CreateAssumption("Household Vehicle Trips per Day");
                    formula = _vehicleTripsPerDayModifieldFormula;
                    break;
            }

            // A null result means the name is not in the catalogue. Fields and assumptions created
            // above are kept, but no indicator or chart is made.
            Indicators360Data data = GetIndicator(indName, formula);
            if (data == null)
                return;
            ICVIndicator ind = CreateIndicator(data, units ?? data.Units);
            // The chart is skipped when indicator creation returned null or charts are turned off.
            if (ind != null && _displayCharts)
                CreateChart(ind);
        }

        private string AreaUnits()
        {
            // Same choice as the area conversions: hectares, acres, or the parcel layer's own
            // unit.
            return _outputUnits == "metric" ? "hectares" : _outputUnits == "english" ? "acres" : _parcelUnits;
        }

        private void CreateParcelArea()
        {
            CreateAttributeField("Area_360I", _parcelLayerName, ecv_FieldType.Double, _area360iModifiedFormula);
        }

        /// <summary>The parcel area and the parcels' 360 land use mapped from the user's codes.</summary>
        private void CreateLandUses()
        {
            CreateParcelArea();
            CreateAttributeField("Land_Use_360_Indicators", _parcelLayerName, ecv_FieldType.String, _landUsesModifiedFormula);
        }

        private string LandUseArea(string landUse)
        {
            // The land use name is compared as an exact quoted string, so it must match the mapped
            // value in Land_Use_360_Indicators.
            return "Sum ( [ Attribute:" + _parcelLayerName + ":Area_360I ], Where ( [ Attribute:" + _parcelLayerName +
                ":Land_Use_360_Indicators ] = \"" + landUse + "\" ) )";
        }

        /// <summary>
        /// The distance of each parcel to the nearest feature of a layer and whether it is walkable;
        /// returns the sum of a parcel field over the parcels near it.
        /// </summary>
        private string CreateNear(string destination, string distanceFormula, string nearFormula, string sumField)
        {
            CreateAssumption("Walkable Distance");
            // The near formulas read fixed names such as Distance_Transit, Distance_Parks and
            // Distance_Schools. The destination passed in must therefore be exactly Transit, Parks
            // or Schools.
            CreateAttributeField("Distance_" + destination, _parcelLayerName, ecv_FieldType.Double, distanceFormula);
            CreateAttributeField("Near_" + destination, _parcelLayerName, ecv_FieldType.Integer, nearFormula);
            // Sums the given parcel field, such as dwelling units or employees, over parcels whose
            // Near_ value is 1.
            return "Sum ( [ Attribute:" + _parcelLayerName + ":" + sumField + " ], Where ( [ Attribute:" + _parcelLayerName +
                ":Near_" + destination + " ] = 1 ) )";
        }

        /// <summary>A parcel is in the floodplain when it meets one of its areas (those marked 1, or the 100-year FEMA zones).</summary>
        private string FloodplainFormula()
        {
            // Built before the null check, but only used when a type field is set.
            string field = "[ Attribute:" + _floodplainLayerName + ":" + _floodplainTypeFieldName + " ]";
            // With no type field, meeting any floodplain feature counts.
            if (_floodplainTypeFieldName == null)
                return "Intersects ( [ Layer:" + _floodplainLayerName + " ] )";
            // The type field must equal one of the six zone codes exactly, as text.
            if (_floodplainFieldType == "FEMA")
                return "Intersects ( [ Layer:" + _floodplainLayerName + " ], Where ( " + field + " = \"A\" Or " + field + " = \"AE\" Or " +
                    field + " = \"AH\" Or " + field + " = \"AO\" Or " + field + " = \"V\" Or " + field + " = \"VE\" ) )";
            // Any other type field is compared with the number 1.
            return "Intersects ( [ Layer:" + _floodplainLayerName + " ], Where ( " + field + " = 1 ) )";
        }
    }
}
