/*
 * Builds the text expressions that the indicator calculations evaluate, and stores each one in a
 * field of Indicators360Manager. ModifyFormulas first asks GetUnit for each input layer's unit. It
 * then picks one of three unit branches from _outputUnits. Inside each branch, _useNetworkDistance
 * chooses network or straight-line distance, and a filter on the parcel bounding area is added
 * when _parcelsBoundingAreaLayerName is set. Layer, field and network names are read from instance
 * fields and spliced directly into the strings, so those fields need their values before the call;
 * unit-independent counts, sums and near tests follow, SetLandUsesFormula runs last, and any
 * exception is rethrown as a fatal Indicators360Exception.
 */
using RenmeLix.Analysis;
using RenmeLix.Utility;
using ESRI.ArcGIS.ArcMapUI;
using ESRI.ArcGIS.Carto;
using ESRI.ArcGIS.Framework;
using ESRI.ArcGIS.Geodatabase;
using ESRI.ArcGIS.Geometry;
using ESRI.ArcGIS.SystemUI;
using System;
using System.Windows.Forms;

namespace RenmeLix.Indicators360
{
    public partial class Indicators360Manager
    {
        /// <summary>
        /// Assigns fields and returns nothing; it evaluates no formula itself. Each string is
        /// concatenated from the current field values, so calling it again after units, distance
        /// mode or layer choices change rebuilds the formulas it covers. The strings share one
        /// bracketed token syntax, combined with functions such as Area, Length, MinDistance,
        /// NetworkMinDistance, Count, Sum, Where and If. The tokens are [ Layer:name ], [
        /// Attribute:layer:field ] (or [ Attribute:field ] for the feature at hand), [
        /// Conversion:from to target ] and [ Assumption:name ].
        /// </summary>
        private void ModifyFormulas()
        {
            // One try block covers the whole build. If a step throws partway, the fields assigned
            // before it keep their new strings and the fields after it keep whatever they held
            // before, because nothing here rolls back.
            try
            {
                #region Obtain units
                // Units are fetched before any formula is built because the english and metric
                // branches embed them in Conversion tokens. The second argument asks for an area
                // or a length unit, and the third is a readable label for the layer. Polygon
                // measures such as parcel area use "area". Layers that serve as distance targets
                // use "length", since their formulas measure how far a parcel is from them.
                _parcelUnits = GetUnit(_parcelLayerName, "area", "Parcels");
                // The streets unit is used twice below: once to convert street segment lengths and
                // once to convert straight-line distances to the nearest street.
                _streetsUnits = GetUnit(_streetsLayerName, "length", "Streets");
                _amenitiesUnits = GetUnit(_amenitiesLayerName, "length", "Amenities");
                _bicycleRoutesUnits = GetUnit(_bicycleRoutesLayerName, "length", "Bicycle Routes");
                _sidewalkUnits = GetUnit(_sidewalkLayerName, "length", "Sidewalks");
                _transitStopUnits = GetUnit(_transitStopsLayerName, "length", "Transit Stops");
                // The schools layer is queried twice. The distance formula converts a length
                // (_schoolLinearUnits), while the school area formula converts an area
                // (_schoolAreaUnits), and each conversion needs the matching kind of unit.
                _schoolLinearUnits = GetUnit(_schoolsLayerName, "length", "Schools");
                _schoolAreaUnits = GetUnit(_schoolsLayerName, "area", "Schools");
                // The floodplain unit is an area unit because it only feeds the floodplain area
                // formula.
                _floodplainUnits = GetUnit(_floodplainLayerName, "area", "Floodplains");
                _poiUnits = GetUnit(_pointsOfInterestLayerName, "length", "Points of Interest");
                _parksUnits = GetUnit(_parksLayerName, "length", "Parks");
                _cityCenterUnits = GetUnit(_cityCenterLayerName, "length", "City Center");
                _hazardsRisksUnits = GetUnit(_hazardsRisksLayerName, "length", "Hazards and Risks");
                _openSpaceUnits = GetUnit(_openSpaceLayerName, "area", "Open Space");
                _parcelBoundingAreaUnits = GetUnit(_parcelsBoundingAreaLayerName, "area", "Parcels Bounding Area");
                #endregion

                #region Edits to modify formulas by desired output units, transportation mode assumptions.
                // This comparison is exact and case-sensitive. "english" converts areas to acres
                // and lengths and straight-line distances to miles, "metric" uses hectares and
                // kilometers, and an empty string keeps native units with no Conversion token. Any
                // other value, including null, matches none of the three branches, and no
                // exception is raised. The area, length and distance formula fields then keep
                // whatever values they held before this call.
                if (_outputUnits == "english")
                {
                    //Legacy Parcel 360i Indicators modified formula.
                    _area360iModifiedFormula = "Area ( [ Attribute:Shape ] ) * [ Conversion:" + _parcelUnits + " to acres ]";

                    //School areas modified formula.
                    _schoolAreaModifiedFormula = "Area ( [ Attribute:Shape ] ) * [ Conversion:" + _schoolAreaUnits + " to acres ]";

                    //Floodplain area modified formula.
                    _floodplainAreaModifiedFormula = "Area ( [ Attribute:Shape ] ) * [ Conversion:" + _floodplainUnits + " to acres ]";

                    //Streets shape length modified formula.
                    _streetsShapeLengthFormula = "Length ( [ Attribute:Shape ] ) * [ Conversion:" + _streetsUnits + " to miles ]";

                    //Bicycle Routes shape length modified formula.
                    _bicycleRoutesShapeLengthFormula = "Length ( [ Attribute:Shape ] ) * [ Conversion:" + _bicycleRoutesUnits + " to miles ]";

                    #region Distance to Destination Formula Modifications

                    //Set the network distance formulas if checked in the Assumptions form.
                    if (_useNetworkDistance)
                    {
                        #region Transit Stop
                        // A null bounding-area layer name means no parcel bounding area is in use,
                        // so the search considers all features of the destination layer. Otherwise
                        // a Where clause limits candidates to features whose Intersects_PBA
                        // attribute equals 1. This null test and its two formula shapes repeat for
                        // transit stops, parks, schools, streets, bicycle routes and sidewalks in
                        // all six unit and distance-mode combinations.
                        if (_parcelsBoundingAreaLayerName == null)
                        {
                            // NetworkMinDistance takes the destination layer, the network cost
                            // attribute written as dataset:field, the search tolerance and the
                            // search distance, in that order. For example, with layer Stops,
                            // dataset Net, field Minutes, tolerance 100 and distance 5000, the
                            // string is NetworkMinDistance ( [ Layer:Stops ], [
                            // Attribute:Net:Minutes ], 100, 5000 ). No Conversion token is
                            // appended, so the output-unit choice leaves this string unchanged.
                            _distanceTransitStopsModifiedFormula = "NetworkMinDistance ( [ Layer:" + _transitStopsLayerName + " ], [ Attribute:" + _networkDatasetName + ":" +
                                _networkAttributeFieldName + " ], " + _networkSearchTolerance + ", " + _networkSearchDistance + " )";
                        }
                        else
                        {
                            // The filtered form adds a fifth argument inside the
                            // NetworkMinDistance parentheses: Where ( [
                            // Attribute:Stops:Intersects_PBA ] = 1 ). Only stops flagged with 1
                            // are then candidates for the nearest one. The formula reads a field
                            // named Intersects_PBA on the destination layer, so that field has to
                            // be present there when a bounding area is set.
                            _distanceTransitStopsModifiedFormula = "NetworkMinDistance ( [ Layer:" + _transitStopsLayerName + " ], [ Attribute:" + _networkDatasetName + ":" +
                                _networkAttributeFieldName + " ], " + _networkSearchTolerance + ", " + _networkSearchDistance + ", Where ( [ Attribute:" +
                                _transitStopsLayerName + ":Intersects_PBA ] = 1 ) )";
                        }

                        #endregion

                        #region Parks and Open Space
                        // Parks distance is built from the parks layer alone, in the same two
                        // shapes as transit stops.
                        if (_parcelsBoundingAreaLayerName == null)
                        {
                            _distanceParksModifiedFormula = "NetworkMinDistance ( [ Layer:" + _parksLayerName + " ], [ Attribute:" + _networkDatasetName + ":" +
                                _networkAttributeFieldName + " ], " + _networkSearchTolerance + ", " + _networkSearchDistance + " )";
                        }
                        else
                        {
                            _distanceParksModifiedFormula = "NetworkMinDistance ( [ Layer:" + _parksLayerName + " ], [ Attribute:" + _networkDatasetName + ":" +
                                _networkAttributeFieldName + " ], " + _networkSearchTolerance + ", " + _networkSearchDistance + ", Where ( [ Attribute:" +
                                _parksLayerName + ":Intersects_PBA ] = 1 ) )";
                        }

                        #endregion

                        #region Schools
                        // Schools distance is built the same way. In network mode the schools unit
                        // is not used, because no Conversion token is added.
                        if (_parcelsBoundingAreaLayerName == null)
                        {
                            _distanceSchoolsModifiedFormula = "NetworkMinDistance ( [ Layer:" + _schoolsLayerName + " ], [ Attribute:" + _networkDatasetName + ":" +
                                _networkAttributeFieldName + " ], " + _networkSearchTolerance + ", " + _networkSearchDistance + " )";
                        }
                        else
                        {
                            _distanceSchoolsModifiedFormula = "NetworkMinDistance ( [ Layer:" + _schoolsLayerName + " ], [ Attribute:" + _networkDatasetName + ":" +
                                _networkAttributeFieldName + " ], " + _networkSearchTolerance + ", " + _networkSearchDistance + ", Where ( [ Attribute:" +
                                _schoolsLayerName + ":Intersects_PBA ] = 1 ) )";
                        }

                        #endregion

                        #region Streets
                        // This is the distance from each parcel to the nearest street feature,
                        // which the near-streets test reads later. It is separate from the street
                        // length total built further down, which sums segment lengths.
                        if (_parcelsBoundingAreaLayerName == null)
                        {
                            _distanceStreetsModifiedFormula = "NetworkMinDistance ( [ Layer:" + _streetsLayerName + " ], [ Attribute:" + _networkDatasetName + ":" +
                                _networkAttributeFieldName + " ], " + _networkSearchTolerance + ", " + _networkSearchDistance + " )";
                        }
                        else
                        {
                            _distanceStreetsModifiedFormula = "NetworkMinDistance ( [ Layer:" + _streetsLayerName + " ], [ Attribute:" + _networkDatasetName + ":" +
                                _networkAttributeFieldName + " ], " + _networkSearchTolerance + ", " + _networkSearchDistance + ", Where ( [ Attribute:" +
                                _streetsLayerName + ":Intersects_PBA ] = 1 ) )";
                        }

                        #endregion

                        #region Bicycle Routes
                        // Bicycle routes are stored in _distanceBikeRoutesModifiedFormula, the
                        // field the near-bike-routes logic relies on through its own
                        // Distance_Bike_Routes attribute.
                        if (_parcelsBoundingAreaLayerName == null)
                        {
                            _distanceBikeRoutesModifiedFormula = "NetworkMinDistance ( [ Layer:" + _bicycleRoutesLayerName + " ], [ Attribute:" + _networkDatasetName + ":" +
                                _networkAttributeFieldName + " ], " + _networkSearchTolerance + ", " + _networkSearchDistance + " )";
                        }
                        else
                        {
                            _distanceBikeRoutesModifiedFormula = "NetworkMinDistance ( [ Layer:" + _bicycleRoutesLayerName + " ], [ Attribute:" + _networkDatasetName + ":" +
                                _networkAttributeFieldName + " ], " + _networkSearchTolerance + ", " + _networkSearchDistance + ", Where ( [ Attribute:" +
                                _bicycleRoutesLayerName + ":Intersects_PBA ] = 1 ) )";
                        }

                        #endregion

                        #region Sidewalks
                        // Sidewalks are the last of the six destinations that honour the
                        // bounding-area filter in network mode.
                        if (_parcelsBoundingAreaLayerName == null)
                        {
                            _distanceSidewalksModifiedFormula = "NetworkMinDistance ( [ Layer:" + _sidewalkLayerName + " ], [ Attribute:" + _networkDatasetName + ":" +
                                _networkAttributeFieldName + " ], " + _networkSearchTolerance + ", " + _networkSearchDistance + " )";
                        }
                        else
                        {
                            _distanceSidewalksModifiedFormula = "NetworkMinDistance ( [ Layer:" + _sidewalkLayerName + " ], [ Attribute:" + _networkDatasetName + ":" +
                                _networkAttributeFieldName + " ], " + _networkSearchTolerance + ", " + _networkSearchDistance + ", Where ( [ Attribute:" +
                                _sidewalkLayerName + ":Intersects_PBA ] = 1 ) )";
                        }

                        #endregion

                        #region Network Distance not affected by PBAs
                        // Points of interest, the city center, hazards and risks, and amenities
                        // never get the Intersects_PBA filter, in either distance mode or any unit
                        // branch. When a bounding area is set, their nearest feature may therefore
                        // lie outside it. Each of these also uses the same network dataset,
                        // attribute, tolerance and search distance as the filtered destinations.
                        _distancePointsOfInterestModifiedFormula = "NetworkMinDistance ( [ Layer:" + _pointsOfInterestLayerName + " ], [ Attribute:" + _networkDatasetName + ":" +
                                _networkAttributeFieldName + " ]," + _networkSearchTolerance + ", " + _networkSearchDistance + " )";
                        _distanceCityCenterModifiedFormula = "NetworkMinDistance ( [ Layer:" + _cityCenterLayerName + " ], [ Attribute:" + _networkDatasetName + ":" +
                                _networkAttributeFieldName + " ], " + _networkSearchTolerance + ", " + _networkSearchDistance + " )";
                        _distanceHazardsRisksModifiedFormula = "NetworkMinDistance ( [ Layer:" + _hazardsRisksLayerName + " ], [ Attribute:" + _networkDatasetName + ":" +
                                _networkAttributeFieldName + " ], " + _networkSearchTolerance + ", " + _networkSearchDistance + " )";
                        _distanceAmenitiesModifiedFormula = "NetworkMinDistance ( [ Layer:" + _amenitiesLayerName + " ], [ Attribute:" + _networkDatasetName + ":" +
                                _networkAttributeFieldName + " ], " + _networkSearchTolerance + ", " + _networkSearchDistance + " )";
                        #endregion
                    }

                    //Euclidean distance.
                    else
                    {
                        #region Transit Stops
                        // MinDistance gives the straight-line distance to the nearest feature,
                        // which is then multiplied by a factor that converts from that layer's own
                        // length unit to miles. With transit unit U and no bounding area, the
                        // string is MinDistance ( [ Layer:Stops ] ) * [ Conversion:U to miles ].
                        if (_parcelsBoundingAreaLayerName == null)
                        {
                            _distanceTransitStopsModifiedFormula = "MinDistance ( [ Layer:" + _transitStopsLayerName + " ] ) * [ Conversion:" + _transitStopUnits + " to miles ]";
                        }
                        else
                        {
                            // Here the Where clause sits inside MinDistance and the conversion
                            // multiplies the filtered result. The filter therefore decides which
                            // stop counts as nearest, and the factor only rescales that one
                            // distance.
                            _distanceTransitStopsModifiedFormula = "MinDistance ( [ Layer:" + _transitStopsLayerName + " ], Where ( [ Attribute:" + _transitStopsLayerName +
                                ":Intersects_PBA ] = 1 ) ) * [ Conversion:" + _transitStopUnits + " to miles ]";
                        }

                        #endregion

                        #region Parks and Open Space
                        if (_parcelsBoundingAreaLayerName == null)
                        {
                            // The parks conversion uses _parksUnits, the length unit fetched for
                            // the parks layer, so a parks layer stored in different units from the
                            // parcels still comes out in miles.
                            _distanceParksModifiedFormula = "MinDistance ( [ Layer:" + _parksLayerName + " ] ) * [ Conversion:" + _parksUnits + " to miles ]";
                        }
                        else
                        {
                            _distanceParksModifiedFormula = "MinDistance ( [ Layer:" + _parksLayerName + " ], Where ( [ Attribute:" + _parksLayerName +
                                ":Intersects_PBA ] = 1 ) ) * [ Conversion:" + _parksUnits + " to miles ]";
                        }

                        #endregion

                        #region Schools
                        if (_parcelsBoundingAreaLayerName == null)
                        {
                            // Schools use the linear unit here, not the area unit, because this
                            // value is a distance.
                            _distanceSchoolsModifiedFormula = "MinDistance ( [ Layer:" + _schoolsLayerName + " ] ) * [ Conversion:" + _schoolLinearUnits + " to miles ]";
                        }
                        else
                        {
                            _distanceSchoolsModifiedFormula = "MinDistance ( [ Layer:" + _schoolsLayerName + " ], Where ( [ Attribute:" + _schoolsLayerName +
                                ":Intersects_PBA ] = 1 ) ) * [ Conversion:" + _schoolLinearUnits + " to miles ]";
                        }

                        #endregion

                        #region Streets
                        if (_parcelsBoundingAreaLayerName == null)
                        {
                            // Streets use _streetsUnits, the same unit that converts street
                            // segment lengths above.
                            _distanceStreetsModifiedFormula = "MinDistance ( [ Layer:" + _streetsLayerName + " ] ) * [ Conversion:" + _streetsUnits + " to miles ]";
                        }
                        else
                        {
                            _distanceStreetsModifiedFormula = "MinDistance ( [ Layer:" + _streetsLayerName + " ], Where ( [ Attribute:" + _streetsLayerName +
                                ":Intersects_PBA ] = 1 ) ) * [ Conversion:" + _streetsUnits + " to miles ]";
                        }

                        #endregion

                        #region Bicycle Routes
                        if (_parcelsBoundingAreaLayerName == null)
                        {
                            // Bicycle routes convert from _bicycleRoutesUnits, the unit also used
                            // for their shape length formula.
                            _distanceBikeRoutesModifiedFormula = "MinDistance ( [ Layer:" + _bicycleRoutesLayerName + " ] ) * [ Conversion:" +
                                _bicycleRoutesUnits + " to miles ]";
                        }
                        else
                        {
                            _distanceBikeRoutesModifiedFormula = "MinDistance ( [ Layer:" + _bicycleRoutesLayerName + " ], Where ( [ Attribute:" +
                                _bicycleRoutesLayerName + ":Intersects_PBA ] = 1 ) ) * [ Conversion:" + _bicycleRoutesUnits + " to miles ]";
                        }

                        #endregion

                        #region Sidewalks
                        if (_parcelsBoundingAreaLayerName == null)
                        {
                            // Sidewalks convert from _sidewalkUnits in both the filtered and
                            // unfiltered forms.
                            _distanceSidewalksModifiedFormula = "MinDistance ( [ Layer:" + _sidewalkLayerName + " ] ) * [ Conversion:" + _sidewalkUnits + " to miles ]";
                        }
                        else
                        {
                            _distanceSidewalksModifiedFormula = "MinDistance ( [ Layer:" + _sidewalkLayerName + " ], Where ( [ Attribute:" + _sidewalkLayerName +
                                ":Intersects_PBA ] = 1 ) ) * [ Conversion:" + _sidewalkUnits + " to miles ]";
                        }

                        #endregion

                        #region Euclidean Distance not affected by PBAs
                        // The four unfiltered destinations each convert from their own layer's
                        // unit, so mixed source units all end up in miles.
                        _distancePointsOfInterestModifiedFormula = "MinDistance ( [ Layer:" + _pointsOfInterestLayerName + " ] ) * [ Conversion:" +
                            _poiUnits + " to miles ]";
                        _distanceCityCenterModifiedFormula = "MinDistance ( [ Layer:" + _cityCenterLayerName + " ] ) * [ Conversion:" +
                            _cityCenterUnits + " to miles ]";
                        _distanceHazardsRisksModifiedFormula = "MinDistance ( [ Layer:" + _hazardsRisksLayerName + " ] ) * [ Conversion:" +
                            _hazardsRisksUnits + " to miles ]";
                        _distanceAmenitiesModifiedFormula = "MinDistance ( [ Layer:" + _amenitiesLayerName + " ] ) * [ Conversion:" + _amenitiesUnits + " to miles ]";
                        #endregion
                    }
                    #endregion
                }

                else if (_outputUnits == "metric")
                {
                    //Legacy Parcel 360i Indicators modified formula.
                    _area360iModifiedFormula = "Area ( [ Attribute:Shape ] ) * [ Conversion:" + _parcelUnits + " to hectares ]";

                    //School areas modified formula.
                    _schoolAreaModifiedFormula = "Area ( [ Attribute:Shape ] ) * [ Conversion:" + _schoolAreaUnits + " to hectares ]";

                    //Floodplain area modified formula.
                    _floodplainAreaModifiedFormula = "Area ( [ Attribute:Shape ] ) * [ Conversion:" + _floodplainUnits + " to hectares ]";

                    //Streets shape length modified formula.
                    _streetsShapeLengthFormula = "Length ( [ Attribute:Shape ] ) * [ Conversion:" + _streetsUnits + " to kilometers ]";

                    //Bicycle Routes shape length modified formula.
                    _bicycleRoutesShapeLengthFormula = "Length ( [ Attribute:Shape ] ) * [ Conversion:" + _bicycleRoutesUnits + " to kilometers ]";

                    #region Distance to Destination Formula Modifications

                    //Set the network distance formulas if checked in the Assumptions form.
                    if (_useNetworkDistance)
                    {
                        #region Transit Stops
                        // The metric network formulas are built the same way as the english ones
                        // and carry no conversion. Sidewalks are assigned before streets here,
                        // unlike the english branch. The order has no effect, because each
                        // assignment writes its own field and none reads another.
                        if (_parcelsBoundingAreaLayerName == null)
                        {
                            _distanceTransitStopsModifiedFormula = "NetworkMinDistance ( [ Layer:" + _transitStopsLayerName + " ], [ Attribute:" + _networkDatasetName + ":" +
                                _networkAttributeFieldName + " ], " + _networkSearchTolerance + ", " + _networkSearchDistance + " )";
                        }
                        else
                        {
                            _distanceTransitStopsModifiedFormula = "NetworkMinDistance ( [ Layer:" + _transitStopsLayerName + " ], [ Attribute:" + _networkDatasetName + ":" +
                                _networkAttributeFieldName + " ], " + _networkSearchTolerance + ", " + _networkSearchDistance + ", Where ( [ Attribute:" +
                                _transitStopsLayerName + ":Intersects_PBA ] = 1 ) )";
                        }
                        #endregion

                        #region Parks and Open Space
                        // Parks again use the Intersects_PBA filter only when a bounding area
                        // layer name is present.
                        if (_parcelsBoundingAreaLayerName == null)
                        {
                            _distanceParksModifiedFormula = "NetworkMinDistance ( [ Layer:" + _parksLayerName + " ], [ Attribute:" + _networkDatasetName + ":" +
                                _networkAttributeFieldName + " ], " + _networkSearchTolerance + ", " + _networkSearchDistance + " )";
                        }
                        else
                        {
                            _distanceParksModifiedFormula = "NetworkMinDistance ( [ Layer:" + _parksLayerName + " ], [ Attribute:" + _networkDatasetName + ":" +
                                _networkAttributeFieldName + " ], " + _networkSearchTolerance + ", " + _networkSearchDistance + ", Where ( [ Attribute:" +
                                _parksLayerName + ":Intersects_PBA ] = 1 ) )";
                        }

                        #endregion

                        #region Schools
                        // The schools network formula does not depend on either schools unit.
                        if (_parcelsBoundingAreaLayerName == null)
                        {
                            _distanceSchoolsModifiedFormula = "NetworkMinDistance ( [ Layer:" + _schoolsLayerName + " ], [ Attribute:" + _networkDatasetName + ":" +
                                _networkAttributeFieldName + " ], " + _networkSearchTolerance + ", " + _networkSearchDistance + " )";
                        }
                        else
                        {
                            _distanceSchoolsModifiedFormula = "NetworkMinDistance ( [ Layer:" + _schoolsLayerName + " ], [ Attribute:" + _networkDatasetName + ":" +
                                _networkAttributeFieldName + " ], " + _networkSearchTolerance + ", " + _networkSearchDistance + ", Where ( [ Attribute:" +
                                _schoolsLayerName + ":Intersects_PBA ] = 1 ) )";
                        }
                        #endregion

                        #region Sidewalks
                        // Sidewalks in metric network mode use the same two shapes as every other
                        // PBA-aware destination.
                        if (_parcelsBoundingAreaLayerName == null)
                        {
                            _distanceSidewalksModifiedFormula = "NetworkMinDistance ( [ Layer:" + _sidewalkLayerName + " ], [ Attribute:" + _networkDatasetName + ":" +
                                _networkAttributeFieldName + " ], " + _networkSearchTolerance + ", " + _networkSearchDistance + " )";
                        }
                        else
                        {
                            _distanceSidewalksModifiedFormula = "NetworkMinDistance ( [ Layer:" + _sidewalkLayerName + " ], [ Attribute:" + _networkDatasetName + ":" +
                                _networkAttributeFieldName + " ], " + _networkSearchTolerance + ", " + _networkSearchDistance + ", Where ( [ Attribute:" +
                                _sidewalkLayerName + ":Intersects_PBA ] = 1 ) )";
                        }

                        #endregion

                        #region Streets
                        // Streets distance in metric network mode, filtered by Intersects_PBA when
                        // a bounding area is set.
                        if (_parcelsBoundingAreaLayerName == null)
                        {
                            _distanceStreetsModifiedFormula = "NetworkMinDistance ( [ Layer:" + _streetsLayerName + " ], [ Attribute:" + _networkDatasetName + ":" +
                                _networkAttributeFieldName + " ], " + _networkSearchTolerance + ", " + _networkSearchDistance + " )";
                        }
                        else
                        {
                            _distanceStreetsModifiedFormula = "NetworkMinDistance ( [ Layer:" + _streetsLayerName + " ], [ Attribute:" + _networkDatasetName + ":" +
                                _networkAttributeFieldName + " ], " + _networkSearchTolerance + ", " + _networkSearchDistance + ", Where ( [ Attribute:" +
                                _streetsLayerName + ":Intersects_PBA ] = 1 ) )";
                        }

                        #endregion

                        #region Bicycle Routes
                        // The bicycle routes strings match the shape of the others, with the
                        // expression split across lines at a different point.
                        if (_parcelsBoundingAreaLayerName == null)
                        {
                            _distanceBikeRoutesModifiedFormula = "NetworkMinDistance ( [ Layer:" + _bicycleRoutesLayerName +
                            " ], [ Attribute:" + _networkDatasetName + ":" + _networkAttributeFieldName + " ], " + _networkSearchTolerance + ", " + _networkSearchDistance + " )";
                        }
                        else
                        {
                            _distanceBikeRoutesModifiedFormula = "NetworkMinDistance ( [ Layer:" + _bicycleRoutesLayerName + " ], [ Attribute:" + _networkDatasetName + ":" +
                            _networkAttributeFieldName + " ], " + _networkSearchTolerance + ", " + _networkSearchDistance + ", Where ( [ Attribute:" + _bicycleRoutesLayerName + ":Intersects_PBA ] = 1 ) )";
                        }

                        #endregion

                        #region Network Distance not affected by PBAs
                        // The unfiltered network destinations are assigned here in a different
                        // order than in the english branch. Only the field written by each line
                        // matters.
                        _distanceAmenitiesModifiedFormula = "NetworkMinDistance ( [ Layer:" + _amenitiesLayerName + " ], [ Attribute:" + _networkDatasetName + ":" +
                        _networkAttributeFieldName + " ], " + _networkSearchTolerance + ", " + _networkSearchDistance + " )";
                        _distanceCityCenterModifiedFormula = "NetworkMinDistance ( [ Layer:" + _cityCenterLayerName + " ], [ Attribute:" + _networkDatasetName + ":" +
                        _networkAttributeFieldName + " ], " + _networkSearchTolerance + ", " + _networkSearchDistance + " )";
                        _distanceHazardsRisksModifiedFormula = "NetworkMinDistance ( [ Layer:" + _hazardsRisksLayerName + " ], [ Attribute:" + _networkDatasetName + ":" +
                        _networkAttributeFieldName + " ], " + _networkSearchTolerance + ", " + _networkSearchDistance + " )";
                        _distancePointsOfInterestModifiedFormula = "NetworkMinDistance ( [ Layer:" + _pointsOfInterestLayerName + " ], [ Attribute:" + _networkDatasetName + ":" +
                        _networkAttributeFieldName + " ], " + _networkSearchTolerance + ", " + _networkSearchDistance + " )";
                        #endregion
                    }
                    //Euclidean distance.
                    else
                    {
                        #region Transit Stops
                        // This is the metric straight-line case. Nearest distances are multiplied
                        // by a conversion to kilometers, so with transit unit U the string is
                        // MinDistance ( [ Layer:Stops ] ) * [ Conversion:U to kilometers ].
                        if (_parcelsBoundingAreaLayerName == null)
                        {
                            _distanceTransitStopsModifiedFormula = "MinDistance ( [ Layer:" + _transitStopsLayerName + " ] ) * [ Conversion:" +
                                _transitStopUnits + " to kilometers ]";
                        }
                        else
                        {
                            _distanceTransitStopsModifiedFormula = "MinDistance ( [ Layer:" + _transitStopsLayerName + " ], Where ( [ Attribute:" + _transitStopsLayerName +
                                ":Intersects_PBA ] = 1 ) ) * [ Conversion:" + _transitStopUnits + " to kilometers ]";
                        }
                        #endregion

                        #region Parks and Open Space
                        // The parks conversion to kilometers uses the parks layer's own length
                        // unit.
                        if (_parcelsBoundingAreaLayerName == null)
                        {
                            _distanceParksModifiedFormula = "MinDistance ( [ Layer:" + _parksLayerName + " ] ) * [ Conversion:" + _parksUnits +
                                " to kilometers ]";
                        }
                        else
                        {
                            _distanceParksModifiedFormula = "MinDistance ( [ Layer:" + _parksLayerName + " ], Where ( [ Attribute:" + _parksLayerName +
                                ":Intersects_PBA ] = 1 ) ) * [ Conversion:" + _parksUnits + " to kilometers ]";
                        }

                        #endregion

                        #region Schools
                        // Schools again use the linear unit, because the value converted is a
                        // distance, not an area.
                        if (_parcelsBoundingAreaLayerName == null)
                        {
                            _distanceSchoolsModifiedFormula = "MinDistance ( [ Layer:" + _schoolsLayerName + " ] ) * [ Conversion:" + _schoolLinearUnits + " to kilometers ]";
                        }
                        else
                        {
                            _distanceSchoolsModifiedFormula = "MinDistance ( [ Layer:" + _schoolsLayerName + " ], Where ( [ Attribute:" + _schoolsLayerName + ":Intersects_PBA ] = 1 ) ) * [ Conversion:" +
                                _schoolLinearUnits + " to kilometers ]";
                        }

                        #endregion

                        #region Sidewalks
                        // Sidewalks are converted from _sidewalkUnits to kilometers.
                        if (_parcelsBoundingAreaLayerName == null)
                        {
                            _distanceSidewalksModifiedFormula = "MinDistance ( [ Layer:" + _sidewalkLayerName + " ] ) * [ Conversion:" + _sidewalkUnits + " to kilometers ]";
                        }
                        else
                        {
                            _distanceSidewalksModifiedFormula = "MinDistance ( [ Layer:" + _sidewalkLayerName + " ], Where ( [ Attribute:" + _sidewalkLayerName +
                                ":Intersects_PBA ] = 1 ) ) * [ Conversion:" + _sidewalkUnits + " to kilometers ]";
                        }

                        #endregion

                        #region Streets
                        // Streets are converted from _streetsUnits to kilometers, whether or not
                        // the bounding-area filter is applied.
                        if (_parcelsBoundingAreaLayerName == null)
                        {
                            _distanceStreetsModifiedFormula = "MinDistance ( [ Layer:" + _streetsLayerName + " ] ) * [ Conversion:" + _streetsUnits + " to kilometers ]";
                        }
                        else
                        {
                            _distanceStreetsModifiedFormula = "MinDistance ( [ Layer:" + _streetsLayerName + " ], Where ( [ Attribute:" + _streetsLayerName + ":Intersects_PBA ] = 1 ) ) * [ Conversion:" + _streetsUnits + " to kilometers ]";
                        }

                        #endregion

                        #region Bicycle Routes
                        // Bicycle routes are converted from _bicycleRoutesUnits to kilometers.
                        if (_parcelsBoundingAreaLayerName == null)
                        {
                            _distanceBikeRoutesModifiedFormula = "MinDistance ( [ Layer:" + _bicycleRoutesLayerName + " ] ) * [ Conversion:" +
                                _bicycleRoutesUnits + " to kilometers ]";
                        }
                        else
                        {
                            _distanceBikeRoutesModifiedFormula = "MinDistance ( [ Layer:" + _bicycleRoutesLayerName + " ], Where ( [ Attribute:" +
                                _bicycleRoutesLayerName + ":Intersects_PBA ] = 1 ) ) * [ Conversion:" + _bicycleRoutesUnits + " to kilometers ]";
                        }

                        #endregion

                        #region Euclidean Distance not affected by PBAs
                        // Points of interest, city center, hazards and amenities stay unfiltered
                        // in metric straight-line mode as well, each converted from its own unit.
                        _distancePointsOfInterestModifiedFormula = "MinDistance ( [ Layer:" + _pointsOfInterestLayerName + " ] ) * [ Conversion:" +
                            _poiUnits + " to kilometers ]";
                        _distanceCityCenterModifiedFormula = "MinDistance ( [ Layer:" + _cityCenterLayerName + " ] ) * [ Conversion:" +
                            _cityCenterUnits + " to kilometers ]";
                        _distanceHazardsRisksModifiedFormula = "MinDistance ( [ Layer:" + _hazardsRisksLayerName + " ] ) * [ Conversion:" +
                            _hazardsRisksUnits + " to kilometers ]";
                        _distanceAmenitiesModifiedFormula = "MinDistance ( [ Layer:" + _amenitiesLayerName + " ] ) * [ Conversion:" + _amenitiesUnits + " to kilometers ]";
                        #endregion
                    }
                    #endregion
                }

                else if (_outputUnits == String.Empty) //Native units.
                {
                    //Legacy Parcel 360i Indicators modified formula.
                    _area360iModifiedFormula = "Area ( [ Attribute:Shape ] )";

                    //School areas modified formula.
                    _schoolAreaModifiedFormula = "Area ( [ Attribute:Shape ] )";

                    //Floodplain area modified formula.
                    _floodplainAreaModifiedFormula = "Area ( [ Attribute:Shape ] )";

                    //Streets shape length modified formula.
                    _streetsShapeLengthFormula = "Length ( [ Attribute:Shape ] )";

                    //Bicycle Routes shape length modified formula.
                    _bicycleRoutesShapeLengthFormula = "Length ( [ Attribute:Shape ] )";

                    #region Distance to Destination Formula Modifications
                    //Set the network distance formulas if checked in the Assumptions form.
                    if (_useNetworkDistance)
                    {
                        #region Transit Stops
                        // In native-unit network mode the strings are built the same way as in the
                        // two other branches. Only the straight-line formulas change between unit
                        // branches.
                        if (_parcelsBoundingAreaLayerName == null)
                        {
                            _distanceTransitStopsModifiedFormula = "NetworkMinDistance ( [ Layer:" + _transitStopsLayerName + " ], [ Attribute:" + _networkDatasetName + ":" +
                                _networkAttributeFieldName + " ], " + _networkSearchTolerance + ", " + _networkSearchDistance + " )";
                        }
                        else
                        {
                            _distanceTransitStopsModifiedFormula = "NetworkMinDistance ( [ Layer:" + _transitStopsLayerName + " ], [ Attribute:" + _networkDatasetName + ":" +
                                _networkAttributeFieldName + " ], " + _networkSearchTolerance + ", " + _networkSearchDistance + ", Where ( [ Attribute:" +
                                _transitStopsLayerName + ":Intersects_PBA ] = 1 ) )";
                        }
                        #endregion

                        #region Parks and Open Space
                        // Parks are filtered by Intersects_PBA only when a bounding area is in
                        // use.
                        if (_parcelsBoundingAreaLayerName == null)
                        {
                            _distanceParksModifiedFormula = "NetworkMinDistance ( [ Layer:" + _parksLayerName + " ], [ Attribute:" + _networkDatasetName + ":" +
                                _networkAttributeFieldName + " ], " + _networkSearchTolerance + ", " + _networkSearchDistance + " )";
                        }
                        else
                        {
                            _distanceParksModifiedFormula = "NetworkMinDistance ( [ Layer:" + _parksLayerName + " ], [ Attribute:" + _networkDatasetName + ":" +
                                _networkAttributeFieldName + " ], " + _networkSearchTolerance + ", " + _networkSearchDistance + ", Where ( [ Attribute:" +
                                _parksLayerName + ":Intersects_PBA ] = 1 ) )";
                        }
                        #endregion

                        #region Schools
                        // The same two-shape choice for schools, with no unit involved.
                        if (_parcelsBoundingAreaLayerName == null)
                        {
                            _distanceSchoolsModifiedFormula = "NetworkMinDistance ( [ Layer:" + _schoolsLayerName + " ], [ Attribute:" + _networkDatasetName + ":" +
                                _networkAttributeFieldName + " ], " + _networkSearchTolerance + ", " + _networkSearchDistance + " )";
                        }
                        else
                        {
                            _distanceSchoolsModifiedFormula = "NetworkMinDistance ( [ Layer:" + _schoolsLayerName + " ], [ Attribute:" + _networkDatasetName + ":" +
                                _networkAttributeFieldName + " ], " + _networkSearchTolerance + ", " + _networkSearchDistance + ", Where ( [ Attribute:" +
                                _schoolsLayerName + ":Intersects_PBA ] = 1 ) )";
                        }
                        #endregion

                        #region Streets
                        // The streets network distance in native mode.
                        if (_parcelsBoundingAreaLayerName == null)
                        {
                            _distanceStreetsModifiedFormula = "NetworkMinDistance ( [ Layer:" + _streetsLayerName + " ], [ Attribute:" + _networkDatasetName + ":" +
                                _networkAttributeFieldName + " ], " + _networkSearchTolerance + ", " + _networkSearchDistance + " )";
                        }
                        else
                        {
                            _distanceStreetsModifiedFormula = "NetworkMinDistance ( [ Layer:" + _streetsLayerName + " ], [ Attribute:" + _networkDatasetName + ":" +
                                _networkAttributeFieldName + " ], " + _networkSearchTolerance + ", " + _networkSearchDistance + ", Where ( [ Attribute:" +
                                _streetsLayerName + ":Intersects_PBA ] = 1 ) )";
                        }
                        #endregion

                        #region Bicycle Routes
                        // The bicycle routes network distance in native mode.
                        if (_parcelsBoundingAreaLayerName == null)
                        {
                            _distanceBikeRoutesModifiedFormula = "NetworkMinDistance ( [ Layer:" + _bicycleRoutesLayerName + " ], [ Attribute:" + _networkDatasetName + ":" +
                                _networkAttributeFieldName + " ], " + _networkSearchTolerance + ", " + _networkSearchDistance + " )";
                        }
                        else
                        {
                            _distanceBikeRoutesModifiedFormula = "NetworkMinDistance ( [ Layer:" + _bicycleRoutesLayerName + " ], [ Attribute:" + _networkDatasetName + ":" +
                                _networkAttributeFieldName + " ], " + _networkSearchTolerance + ", " + _networkSearchDistance + ", Where ( [ Attribute:" +
                                _bicycleRoutesLayerName + ":Intersects_PBA ] = 1 ) )";
                        }
                        #endregion

                        #region Sidewalks
                        // The sidewalks network distance in native mode.
                        if (_parcelsBoundingAreaLayerName == null)
                        {
                            _distanceSidewalksModifiedFormula = "NetworkMinDistance ( [ Layer:" + _sidewalkLayerName + " ], [ Attribute:" + _networkDatasetName + ":" +
                                _networkAttributeFieldName + " ], " + _networkSearchTolerance + ", " + _networkSearchDistance + " )";
                        }
                        else
                        {
                            _distanceSidewalksModifiedFormula = "NetworkMinDistance ( [ Layer:" + _sidewalkLayerName + " ], [ Attribute:" + _networkDatasetName + ":" +
                                _networkAttributeFieldName + " ], " + _networkSearchTolerance + ", " + _networkSearchDistance + ", Where ( [ Attribute:" +
                                _sidewalkLayerName + ":Intersects_PBA ] = 1 ) )";
                        }
                        #endregion

                        #region Network Distance Not affected by PBAs
                        // The four destinations that ignore the bounding area in native network
                        // mode.
                        _distancePointsOfInterestModifiedFormula = "NetworkMinDistance ( [ Layer:" + _pointsOfInterestLayerName + " ], [ Attribute:" + _networkDatasetName + ":" +
                                _networkAttributeFieldName + " ], " + _networkSearchTolerance + ", " + _networkSearchDistance + " )";
                        _distanceCityCenterModifiedFormula = "NetworkMinDistance ( [ Layer:" + _cityCenterLayerName + " ], [ Attribute:" + _networkDatasetName + ":" +
                                _networkAttributeFieldName + " ], " + _networkSearchTolerance + ", " + _networkSearchDistance + " )";
                        _distanceHazardsRisksModifiedFormula = "NetworkMinDistance ( [ Layer:" + _hazardsRisksLayerName + " ], [ Attribute:" + _networkDatasetName + ":" +
                                _networkAttributeFieldName + " ], " + _networkSearchTolerance + ", " + _networkSearchDistance + " )";
                        _distanceAmenitiesModifiedFormula = "NetworkMinDistance ( [ Layer:" + _amenitiesLayerName + " ], [ Attribute:" + _networkDatasetName + ":" +
                                _networkAttributeFieldName + " ], " + _networkSearchTolerance + ", " + _networkSearchDistance + " )";
                        #endregion
                    }

                    //Euclidean distance.
                    else
                    {
                        #region Transit Stops
                        // With native units no Conversion token is appended. The distance
                        // therefore comes out in whatever units the geometry is measured in, for
                        // example MinDistance ( [ Layer:Stops ] ) with no multiplier.
                        if (_parcelsBoundingAreaLayerName == null)
                        {
                            _distanceTransitStopsModifiedFormula = "MinDistance ( [ Layer:" + _transitStopsLayerName + " ] )";
                        }
                        else
                        {
                            _distanceTransitStopsModifiedFormula = "MinDistance ( [ Layer:" + _transitStopsLayerName + " ], Where ( [ Attribute:" + _transitStopsLayerName +
                                ":Intersects_PBA ] = 1 ) )";
                        }
                        #endregion

                        #region Parks and Open Space
                        // The parks straight-line distance without conversion.
                        if (_parcelsBoundingAreaLayerName == null)
                        {
                            _distanceParksModifiedFormula = "MinDistance ( [ Layer:" + _parksLayerName + " ] )";
                        }
                        else
                        {
                            _distanceParksModifiedFormula = "MinDistance ( [ Layer:" + _parksLayerName + " ], Where ( [ Attribute:" + _parksLayerName +
                                ":Intersects_PBA ] = 1 ) )";
                        }
                        #endregion

                        #region Schools
                        // Schools use neither unit value in native mode.
                        if (_parcelsBoundingAreaLayerName == null)
                        {
                            _distanceSchoolsModifiedFormula = "MinDistance ( [ Layer:" + _schoolsLayerName + " ] )";
                        }
                        else
                        {
                            _distanceSchoolsModifiedFormula = "MinDistance ( [ Layer:" + _schoolsLayerName + " ], Where ( [ Attribute:" + _schoolsLayerName +
                                ":Intersects_PBA ] = 1 ) )";
                        }
                        #endregion

                        #region Sidewalks
                        // The sidewalks straight-line distance without conversion.
                        if (_parcelsBoundingAreaLayerName == null)
                        {
                            _distanceSidewalksModifiedFormula = "MinDistance ( [ Layer:" + _sidewalkLayerName + " ] )";
                        }
                        else
                        {
                            _distanceSidewalksModifiedFormula = "MinDistance ( [ Layer:" + _sidewalkLayerName + " ], Where ( [ Attribute:" + _sidewalkLayerName +
                                ":Intersects_PBA ] = 1 ) )";
                        }
                        #endregion

                        #region Streets
                        // The streets straight-line distance without conversion.
                        if (_parcelsBoundingAreaLayerName == null)
                        {
                            _distanceStreetsModifiedFormula = "MinDistance ( [ Layer:" + _streetsLayerName + " ] )";
                        }
                        else
                        {
                            _distanceStreetsModifiedFormula = "MinDistance ( [ Layer:" + _streetsLayerName + " ], Where ( [ Attribute:" + _streetsLayerName +
                                ":Intersects_PBA ] = 1 ) )";
                        }
                        #endregion

                        #region Bicycle Routes
                        // The bicycle routes straight-line distance without conversion.
                        if (_parcelsBoundingAreaLayerName == null)
                        {
                            _distanceBikeRoutesModifiedFormula = "MinDistance ( [ Layer:" + _bicycleRoutesLayerName + " ] )";
                        }
                        else
                        {
                            _distanceBikeRoutesModifiedFormula = "MinDistance ( [ Layer:" + _bicycleRoutesLayerName + " ], Where ( [ Attribute:" + _bicycleRoutesLayerName +
                                ":Intersects_PBA ] = 1 ) )";
                        }
                        #endregion

                        #region Euclidean Distance not affected by PBAs
                        // These four plain MinDistance calls take no filter and no conversion.
                        _distancePointsOfInterestModifiedFormula = "MinDistance ( [ Layer:" + _pointsOfInterestLayerName + " ] )";
                        // The city center nearest distance in native units.
                        _distanceCityCenterModifiedFormula = "MinDistance ( [ Layer:" + _cityCenterLayerName + " ] )";
                        // The hazards and risks nearest distance in native units.
                        _distanceHazardsRisksModifiedFormula = "MinDistance ( [ Layer:" + _hazardsRisksLayerName + " ] )";
                        // The amenities nearest distance in native units.
                        _distanceAmenitiesModifiedFormula = "MinDistance ( [ Layer:" + _amenitiesLayerName + " ] )";
                        #endregion
                    }
                    #endregion
                }
                #endregion

                //To see if checkbox context menu for Intersection Attribute layer was checked.

                #region Total True Intersections, Street Length Total, Bicycle Routes
                if (_culdesacFieldName == null)
                {
                    // A null _culdesacFieldName means no cul-de-sac flag field was chosen, so all
                    // intersection points are counted. With no bounding area the string is simply
                    // Count ( [ Layer:Intersections ] ) for an intersections layer named
                    // Intersections.
                    if (_parcelsBoundingAreaLayerName == null)
                    {
                        _totalTrueIntersectionsModifiedFormula = "Count ( [ Layer:" + _intersectionsLayerName + " ] )";
                    }
                    else
                    {
                        // Without a flag field, the bounding-area filter is the spatial test
                        // Intersects ( [ Layer:PBA ] ), evaluated inside the formula. This differs
                        // from the stored Intersects_PBA attribute that the flagged form below
                        // uses.
                        _totalTrueIntersectionsModifiedFormula = "Count ( [ Layer:" + _intersectionsLayerName + " ], Where ( Intersects ( [ Layer:" + _parcelsBoundingAreaLayerName + " ] ) ) )";
                    }
                }
                else
                {
                    if (_parcelsBoundingAreaLayerName == null)
                    {
                        // With a flag field, only intersections whose flag equals 0 are counted.
                        // For example, if 10 points exist and 3 have the field set to 1, the count
                        // is 7.
                        _totalTrueIntersectionsModifiedFormula = "Count ( [ Layer:" + _intersectionsLayerName + " ], Where ( [ Attribute:" + _intersectionsLayerName + ":" +
                        _culdesacFieldName + " ] = 0 ) )";
                    }
                    else
                    {
                        // Both conditions are joined with And: the flag equals 0 and
                        // Intersects_PBA equals 1. So of those 7 unflagged points, only the ones
                        // marked as touching the bounding area are counted.
                        _totalTrueIntersectionsModifiedFormula = "Count ( [ Layer:" + _intersectionsLayerName + " ], Where ( [ Attribute:" + _intersectionsLayerName + ":" +
                        _culdesacFieldName + " ] = 0 And [ Attribute:" + _intersectionsLayerName + ":Intersects_PBA ] = 1) )";
                    }
                }

                //To see if checkbox context menu was checked.
                if (_excludedStreetsFieldName == null)
                {
                    // A null _excludedStreetsFieldName means no exclusion field was chosen, so the
                    // total sums Length_360I over all street features. Length_360I is read from
                    // the layer and is not computed by this method.
                    if (_parcelsBoundingAreaLayerName == null)
                    {
                        _streetLengthTotalModifiedFormula = "Sum ( [ Attribute:" + _streetsLayerName + ":Length_360I ] )";
                    }
                    else
                    {
                        // The bounding-area case again uses a spatial Intersects test on the
                        // bounding-area layer when no exclusion field is set.
                        _streetLengthTotalModifiedFormula = "Sum ( [ Attribute:" + _streetsLayerName + ":Length_360I ], Where ( Intersects ( [ Layer:" + _parcelsBoundingAreaLayerName + " ] ) ) )";
                    }
                }
                else
                {
                    if (_parcelsBoundingAreaLayerName == null)
                    {
                        // With an exclusion field, only streets whose field equals 0 are added.
                        // For example, segments of 0.5, 1.2 and 0.3 where the 1.2 segment is
                        // flagged 1 sum to 0.8.
                        _streetLengthTotalModifiedFormula = "Sum ( [ Attribute:" + _streetsLayerName + ":Length_360I ], Where ( [ Attribute:" + _streetsLayerName + ":" +
                        _excludedStreetsFieldName + " ] = 0 ) )";
                    }
                    else
                    {
                        // When both an exclusion field and a bounding area are present, a segment
                        // must have the exclusion field at 0 and Intersects_PBA at 1 to be added.
                        _streetLengthTotalModifiedFormula = "Sum ( [ Attribute:" + _streetsLayerName + ":Length_360I ], Where ( [ Attribute:" + _streetsLayerName + ":" +
                        _excludedStreetsFieldName + " ] = 0 And [ Attribute:" + _streetsLayerName + ":Intersects_PBA ] = 1 ) )";
                    }
                }

                // Bicycle route length has no exclusion option. Only the bounding area changes the
                // formula, using the spatial Intersects test.
                if (_parcelsBoundingAreaLayerName == null)
                {
                    _bicycleRoutesLengthModifiedFormula = "Sum ( [ Attribute:" + _bicycleRoutesLayerName + ":Length_360I ] )";
                }
                else
                {
                    _bicycleRoutesLengthModifiedFormula = "Sum ( [ Attribute:" + _bicycleRoutesLayerName + ":Length_360I ], Where ( Intersects ( [ Layer:" + _parcelsBoundingAreaLayerName + " ] ) ) )";
                }

                #endregion

                #region Near layer indicator formulas
                // The near tests are unit-free and built once for all branches. Each yields 1 when
                // the stored distance is between 0 and the Walkable Distance assumption inclusive,
                // and 0 otherwise. For example, with a walkable distance of 0.25, a
                // Distance_Bike_Routes of 0.2 gives 1, 0.3 gives 0, and any negative value gives 0
                // because of the >= 0 check.
                _nearBikeRoutesFormula = "If ( [ Attribute:Distance_Bike_Routes ] <= [ Assumption:Walkable Distance ] And [ Attribute:Distance_Bike_Routes ] >= 0, Then ( 1 ), Else ( 0 ) )";
                // The distance and the threshold are compared as plain numbers, so the walkable
                // distance assumption has to be in the same units as the distance attributes.
                _nearStreetsFormula = "If ( [ Attribute:Distance_Streets ] <= [ Assumption:Walkable Distance ] And [ Attribute:Distance_Streets ] >= 0, Then ( 1 ), Else ( 0 ) )";
                _nearSidewalksFormula = "If ( [ Attribute:Distance_Sidewalks ] <= [ Assumption:Walkable Distance ] And [ Attribute:Distance_Sidewalks ] >= 0, Then ( 1 ), Else ( 0 ) )";
                _nearTransitFormula = "If ( [ Attribute:Distance_Transit ] <= [ Assumption:Walkable Distance ] And [ Attribute:Distance_Transit ] >= 0, Then ( 1 ), Else ( 0 ) )";
                _nearAmenitiesFormula = "If ( [ Attribute:Distance_Amenities ] <= [ Assumption:Walkable Distance ] And [ Attribute:Distance_Amenities ] >= 0, Then ( 1 ), Else ( 0 ) )";
                _nearPointsOfInterestFormula = "If ( [ Attribute:Distance_Points_of_Interest ] <= [ Assumption:Walkable Distance ] And [ Attribute:Distance_Points_of_Interest ] >= 0, Then ( 1 ), Else ( 0 ) )";
                // Parks use the same walkable threshold as every other destination; there is no
                // separate distance per destination.
                _nearParksFormula = "If ( [ Attribute:Distance_Parks ] <= [ Assumption:Walkable Distance ] And [ Attribute:Distance_Parks ] >= 0, Then ( 1 ), Else ( 0 ) )";
                _nearSchoolsFormula = "If ( [ Attribute:Distance_Schools ] <= [ Assumption:Walkable Distance ] And [ Attribute:Distance_Schools ] >= 0, Then ( 1 ), Else ( 0 ) )";
                _nearCityCenterFormula = "If ( [ Attribute:Distance_City_Center ] <= [ Assumption:Walkable Distance ] And [ Attribute:Distance_City_Center ] >= 0, Then ( 1 ), Else ( 0 ) )";
                // The transportation-mode total built next adds Near_Streets, Near_Sidewalks,
                // Near_Bike_Routes and Near_Transit. If those attributes hold the 0/1 results of
                // these tests, the total ranges from 0 to 4; for example, near streets and transit
                // only gives 2.
                _nearHazardsRisksFormula = "If ( [ Attribute:Distance_Hazards_Risks ] <= [ Assumption:Walkable Distance ] And [ Attribute:Distance_Hazards_Risks ] >= 0, Then ( 1 ), Else ( 0 ) )";
                #endregion

                //Transportation mode total formula.
                _sumTransportaionModesFormula = "[ Attribute:Near_Streets ] + [ Attribute:Near_Sidewalks ] + [ Attribute:Near_Bike_Routes ] + [ Attribute:Near_Transit ]";
                // The parcel area total sums the stored Area_360I attribute over the parcel layer
                // with no bounding-area filter.
                _parcelsAreaTotalModifiedFormula = "Sum ( [ Attribute:" + _parcelLayerName + ":Area_360I ] )";
                // Population, dwelling units and jobs are plain sums of whichever fields the user
                // chose, spliced in by name.
                _populationModifiedFormula = "Sum ( [ Attribute:" + _parcelLayerName + ":" + _populationFieldName + " ] )";
                _duModifiedFormula = "Sum ( [ Attribute:" + _parcelLayerName + ":" + _duFieldName + " ] )";
                // Single-family units are the dwelling-unit sum restricted to parcels whose type
                // field equals the literal text "Single". Any other spelling or case is not
                // matched by this comparison.
                _singleFamilyDusModifiedFormula = "Sum ( [ Attribute:" + _parcelLayerName + ":" + _duFieldName +
                    " ], Where ( [ Attribute:" + _parcelLayerName + ":" + _duTypeFieldName + "] = \"Single\" ) )";
                // Multifamily units use the same sum with the type compared to the literal
                // "Multi". Parcels with any other type value fall into neither total.
                _multifamilyDusModifiedFormula = "Sum ( [ Attribute:" + _parcelLayerName + ":" + _duFieldName +
                    " ], Where ( [ Attribute:" + _parcelLayerName + ":" + _duTypeFieldName + " ] = \"Multi\" ) )";
                // Jobs are the sum of the employees field over the parcel layer.
                _jobsModifiedFormula = "Sum ( [ Attribute:" + _parcelLayerName + ":" + _employeesFieldName + " ] )";
                // Developed land area sums Area_360I only where Dev_Land_Use equals 1. If
                // Dev_Land_Use holds the result of the developed land use test below, parcels of
                // 2.0 and 3.5 flagged 1 and one of 4.0 flagged 0 give 5.5.
                _developedLandAreaModifiedFormula = "( Sum ( [ Attribute:" + _parcelLayerName +
                    ":Area_360I ], Where ([ Attribute:" + _parcelLayerName + ":Dev_Land_Use ] = 1 ) ) )";
                // The test yields 1 unless Land_Use_360_Indicators is one of six excluded values:
                // Vacant, Agriculture, Open Space, ROW, Rural or None. For example, "Vacant" gives
                // 0, while "Commercial" gives 1. The six comparisons are joined with And, so a
                // single match is enough to produce 0.
                _developedLandUseModifiedFormula = "If ( ( [ Attribute:" + _parcelLayerName + ":Land_Use_360_Indicators ] <>" +
                    " \"Vacant\" And [ Attribute:" + _parcelLayerName + ":Land_Use_360_Indicators ] <>" +
                    " \"Agriculture\" And [ Attribute:" + _parcelLayerName + ":Land_Use_360_Indicators ] <>" +
                    " \"Open Space\" And [ Attribute:" + _parcelLayerName + ":Land_Use_360_Indicators ] <>" +
                    " \"ROW\" And [ Attribute:" + _parcelLayerName + ":Land_Use_360_Indicators ] <>" +
                    " \"Rural\" And [ Attribute:" + _parcelLayerName + ":Land_Use_360_Indicators ] <>" +
                    " \"None\" ), Then ( 1 ), Else ( 0 ) )";
                // Vehicle trips per day multiply the household trip assumption by the total
                // dwelling units. For example, 8 trips and 1,200 units give 9,600.
                _vehicleTripsPerDayModifieldFormula = "[ Assumption:Household Vehicle Trips per Day ] * Sum ( [ Attribute:" +
                    _parcelLayerName + ":" + _duFieldName + " ] )";
                // This per-feature spatial test references the bounding-area layer by name. It is
                // assigned on every call, whether or not a bounding area layer name is set.
                _intersectsPbaModifiedFormula = "Intersects ( [ Layer:" + _parcelsBoundingAreaLayerName + " ] )";

                // Runs only after all the assignments above complete without an exception. An
                // exception thrown inside it is caught by the same handler below.
                SetLandUsesFormula();
            }
            catch (Exception ex)
            {
                // Any exception from GetUnit, the string building or SetLandUsesFormula is wrapped
                // as a fatal Indicators360Exception, with the caught exception passed along and a
                // user-facing DisplayMessage. The method therefore never returns after a failure.
                throw new Indicators360Exception("Error modifying formulas...", ex, ecv_ErrorLevel.Fatal)
                {
                    DisplayMessage = "Error modifying formulas..."
                };
            }
        }

    }
}
