using System;

namespace RenmeLix.BuildOut
{
    /// <summary>
    /// NONE is 0, so an uninitialised or default value of these enums means nothing was chosen.
    /// </summary>
    public enum ecv_BuildOutAreaUnits
    {
        NONE,
        ACRES,
        HECTARES,
        SQ_FEET,
        SQ_METERS
    }

    public enum ecv_BuildOutDensityTypes
    {
        NONE,
        DUpA,
        EXACT,
        FAR,
        MINLOT,
        UpA
    }

    /// <summary>
    /// Values are powers of two so levels combine, e.g. Numeric | Spatial = 3. A new level needs
    /// the next power, 8.
    /// </summary>
    [Flags]
    public enum ecv_BuildOutExecution
    {
        None = 0,
        Numeric = 1,
        Spatial = 2,
        Visual = 4
    }

    public enum ecv_BuildOutLinearUnits
    {
        NONE,
        FEET,
        METERS,
        MILES
    }

    public enum ecv_BuildOutSpatialBuildingType
    {
        POINTS,
        FOOTPRINTS
    }

    public enum ecv_BuildOutSpatialLayoutPatterns
    {
        NONE,
        FOLLOW_ROADS,
        GRID,
        RANDOM
    }

    /// <summary>
    /// Sequential values 0, 1, 2, not flags; they do not match ecv_BuildOutExecution values and
    /// must not be cast between them.
    /// </summary>
    public enum ecv_BuildOutStartPage
    {
        Numeric,
        Spatial,
        Visual
    }

    public enum ecv_BuildOutUnitDimension
    {
        NONE,
        LINEAR,
        AREA
    }

    public enum ecv_BuildOutValueType
    {
        Designation,
        DUMeasurement,
        DUQuantity,
        DUDensityType,
        DUDensityUnits,
        ResidentialPct,
        FAMeasurement,
        FAQuantity,
        FADensityType,
        FADensityUnits,
        NonResidentialPct,
        EfficiencyPct,
        DUPerBuilding,
        FootprintArea,
        FootprintFloors,
        MinimumSeparation,
        LayoutPattern,
        RoadSetback,
        RoadSetbackUnits,
        ModelFile,
        RoadLayer,
        MixedUseBldgUses,
        BuildingType
    }

    public enum ecv_BuildingPlacementAlgorithm
    {
        Random,
        Grid,
        FollowRoads
    }

    public enum ecv_ConstraintDensityTransfer
    {
        All,
        DensityTransfersOnly,
        NonDensityTransfersOnly
    }
}
