// Stand-in for the ArcObjects API (ESRI.ArcGIS.esriSystem): the types part 004 uses, with the members
// its callers use; a plain working replacement written from the callers, not the real library.
using System;
using System.Collections.Generic;

namespace ESRI.ArcGIS.esriSystem
{
    public partial interface IPropertySet
    {
    }

    public partial class PropertySetClass
    {
    }


    public partial interface IPersist
    {
    }

    public partial interface IPersistStream
    {
    }

    public partial interface IStream
    {
    }

    public partial interface ISet
    {
    }

    public partial class SetClass
    {
    }

    public partial class Set : SetClass { }

    public partial interface IClone
    {
    }

    public partial interface IObjectCopy
    {
    }

    public partial class ObjectCopyClass
    {
    }

    public partial interface IMemoryBlobStream
    {
    }

    public partial class MemoryBlobStreamClass
    {
    }

    public partial interface ICategoryFactory
    {
    }

    public partial class CategoryFactoryClass
    {
    }

    public partial interface IStatisticsResults
    {
    }

    public partial interface ITrackCancel2
    {
    }

    public partial interface IStringArray
    {
    }

    public partial interface INumberFormat
    {
    }

    public partial interface INumericFormat
    {
    }

    public partial class NumericFormatClass
    {
    }

    public enum esriRoundingOptionEnum
    {
        esriRoundNumberOfDecimals = 0,
        esriRoundNumberOfSignificantDigits = 1,
    }

    public enum esriUnits
    {
        esriCentimeters,
        esriDecimalDegrees,
        esriDecimeters,
        esriFeet,
        esriInches,
        esriKilometers,
        esriMeters,
        esriMiles,
        esriMillimeters,
        esriNauticalMiles,
        esriUnknownUnits,
        esriYards,
        esriPoints,
    }

    public partial interface IName
    {
    }

    public partial interface IEnumName
    {
    }

    public partial interface IEnumNameEdit
    {
    }

    public partial class NamesEnumeratorClass
    {
    }

    public partial struct tagRECT
    {
        public int left;
        public int top;
        public int right;
        public int bottom;
    }

}
