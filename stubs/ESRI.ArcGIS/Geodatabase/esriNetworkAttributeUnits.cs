// Stand-in for the ArcObjects API (ESRI.ArcGIS.Geodatabase): the units of a network attribute, as
// part 010 keeps them; a plain replacement written from the callers, not the real library.
namespace ESRI.ArcGIS.Geodatabase
{
    public enum esriNetworkAttributeUnits
    {
        esriNAUUnknown = 0,
        esriNAUInches = 1,
        esriNAUPoints = 2,
        esriNAUFeet = 3,
        esriNAUYards = 4,
        esriNAUMiles = 5,
        esriNAUNauticalMiles = 6,
        esriNAUMillimeters = 7,
        esriNAUCentimeters = 8,
        esriNAUMeters = 9,
        esriNAUKilometers = 10,
        esriNAUDecimalDegrees = 11,
        esriNAUDecimeters = 12,
        esriNAUSeconds = 20,
        esriNAUMinutes = 21,
        esriNAUHours = 22,
        esriNAUDays = 23
    }
}
