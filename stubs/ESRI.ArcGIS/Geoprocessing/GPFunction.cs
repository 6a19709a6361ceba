// Stand-in for the ArcObjects API (ESRI.ArcGIS.Geoprocessing), written for part 012, not the real library: a
// geoprocessing function (a toolbox tool run in-process) with its parameters, their data types and text values,
// the geoprocessing environment and its settings, and the location lookup of GPUtilities.
using System;
using System.Globalization;
using System.IO;
using ESRI.ArcGIS.Catalog;
using ESRI.ArcGIS.esriSystem;
using ESRI.ArcGIS.Geodatabase;

namespace ESRI.ArcGIS.Geoprocessing
{
    public partial interface IGPFunction
    {
        string Name { get; }
        IArray ParameterInfo { get; }
        void Execute(IArray paramvalues, ITrackCancel trackcancel, IGPEnvironmentManager envMgr, IGPMessages message);
    }

    public partial interface IGPFunctionFactory
    {
        IGPFunction GetFunction(string Name);
    }

    public partial interface IGPValue
    {
        string GetAsText();
        bool IsEmpty();
    }

    public partial interface IGPDataType
    {
        string Name { get; }
        IGPValue CreateValue(string text);
    }

    public partial interface IGPParameter
    {
        string Name { get; }
        IGPDataType DataType { get; }
        IGPValue Value { get; }
    }

    public partial interface IGPParameterEdit
    {
        string Name { get; set; }
        IGPDataType DataType { get; set; }
        IGPValue Value { get; set; }
    }

    public partial class GPParameterClass : IGPParameter, IGPParameterEdit
    {
        public string Name { get; set; }
        public IGPDataType DataType { get; set; }
        public IGPValue Value { get; set; }
    }

    /// <summary>A value kept as its text.</summary>
    internal class GPTextValue : IGPValue
    {
        private readonly string _text;
        public GPTextValue(string text) { _text = text ?? ""; }
        public string GetAsText() { return _text; }
        public bool IsEmpty() { return _text.Length == 0; }
    }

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
    }

    public partial class GPLongTypeClass : GPTextDataType
    {
        public override string Name { get { return "GPLong"; } }
        protected override bool Accepts(string text) { int v; return int.TryParse(text, NumberStyles.Integer, CultureInfo.CurrentCulture, out v); }
    }

    public partial class GPDoubleTypeClass : GPTextDataType
    {
        public override string Name { get { return "GPDouble"; } }
        protected override bool Accepts(string text) { double v; return double.TryParse(text, NumberStyles.Float, CultureInfo.CurrentCulture, out v); }
    }

    /// <summary>A raster dataset, named by its path.</summary>
    public partial class DERasterDatasetTypeClass : GPTextDataType
    {
        public override string Name { get { return "DERasterDataset"; } }
    }

    public partial interface IGPEnvironmentManager
    {
    }

    public partial interface IGeoProcessorSettings
    {
        bool AddOutputsToMap { get; set; }
        bool OverwriteOutput { get; set; }
    }

    public partial class GPEnvironmentManagerClass : IGPEnvironmentManager, IGeoProcessorSettings
    {
        public bool AddOutputsToMap { get; set; }
        public bool OverwriteOutput { get; set; }
    }

    /// <summary>The geoprocessor's scripting object; the parts take its environment.</summary>
    public partial class GpDispatchClass
    {
        private readonly GPEnvironmentManagerClass _env = new GPEnvironmentManagerClass();
        public IGPEnvironmentManager EnvironmentManager { get { return _env; } }
    }

    public partial interface IGPUtilities
    {
        IGxObject GetGxObjectFromLocation(string catalogPath);
    }

    public partial class GPUtilities
    {
        /// <summary>The catalog object of an existing raster file (or other dataset file); none for a path that isn't there.</summary>
        public IGxObject GetGxObjectFromLocation(string catalogPath)
        {
            if (string.IsNullOrEmpty(catalogPath) || !File.Exists(catalogPath))
                throw new System.Runtime.InteropServices.COMException("The location does not exist: " + catalogPath, -2147467259);
            return new GxDatasetObject(DataSourcesRaster.AsciiGridRaster.NameOf(catalogPath), catalogPath);
        }
    }
}

namespace ESRI.ArcGIS.esriSystem
{
    /// <summary>A list of objects.</summary>
    public partial class ArrayClass : IArray
    {
        private readonly System.Collections.Generic.List<object> _items = new System.Collections.Generic.List<object>();
        public int Count { get { return _items.Count; } }
        public object get_Element(int index) { return _items[index]; }
        public void Add(object unk) { _items.Add(unk); }
    }
}
