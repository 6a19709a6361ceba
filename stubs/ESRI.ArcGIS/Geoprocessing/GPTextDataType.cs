// Stand-in for the ArcObjects API (ESRI.ArcGIS.Geoprocessing), written for part 012, not the real library: the base
// of the data types (GPLongTypeClass, GPDoubleTypeClass, DERasterDatasetTypeClass), whose values are kept as text.
using System;

namespace ESRI.ArcGIS.Geoprocessing
{
    /// <summary>A data type whose values are text that its parser accepts.</summary>
    public abstract partial class GPTextDataType : IGPDataType
    {
        public abstract string Name { get; }
        protected virtual bool Accepts(string text) { return true; }

        public IGPValue CreateValue(string text)
        {
            if (!Accepts(text)) throw new ArgumentException("'" + text + "' is not a value of type " + Name);
            return new GPTextValue(text);
        }

        private class GPTextValue : IGPValue
        {
            private readonly string _text;
            public GPTextValue(string text) { _text = text ?? ""; }
            public string GetAsText() { return _text; }
            public bool IsEmpty() { return _text.Length == 0; }
        }
    }
}
