// Stand-in for the ArcObjects raster engine (ESRI.ArcGIS.DataSourcesRaster / Geodatabase raster types), written
// for part 012, not the real library: a raster opened from an ASCII grid file (AsciiGrid), with one band whose
// attribute table lists each value (field "Value") and its cell count ("Count").
using System;
using System.Collections.Generic;
using System.IO;
using ESRI.ArcGIS.Geodatabase;

namespace ESRI.ArcGIS.DataSourcesRaster
{
    /// <summary>A raster opened from an ASCII grid file.</summary>
    public class AsciiGridRaster : IRaster, IRaster2, IRasterProps, IRasterBandCollection
    {
        internal readonly AsciiGrid Grid;
        private readonly AsciiGridBand _band;

        public AsciiGridRaster(string path)
        {
            Grid = AsciiGrid.Read(path);
            _band = new AsciiGridBand(this);
        }

        /// <summary>The raster of the file, or null when there is no such file.</summary>
        public static AsciiGridRaster Open(string path)
        {
            return string.IsNullOrEmpty(path) || !File.Exists(path) ? null : new AsciiGridRaster(path);
        }

        /// <summary>The dataset name of a raster file: its file name in the raster workspace of its folder.</summary>
        public static RasterDatasetNameClass NameOf(string path)
        {
            return new RasterDatasetNameClass
            {
                Name = Path.GetFileName(path),
                WorkspaceName = new WorkspaceNameClass { PathName = Path.GetDirectoryName(path), WorkspaceFactoryProgID = "esriDataSourcesRaster.RasterWorkspaceFactory" }
            };
        }

        public int Width { get { return Grid.Columns; } }
        public int Height { get { return Grid.Rows; } }
        public object NoDataValue { get { return IntegerOrDouble(Grid.NoData); } }
        public object GetPixelValue(int band, int col, int row) { return Grid.IsNoData(row, col) ? null : IntegerOrDouble(Grid.Cells[row, col]); }
        public IEnumRasterBand Bands { get { return new AsciiGridBands(_band); } }
        public IRasterBand Item(int index) { return _band; }

        internal static object IntegerOrDouble(double v)
        {
            return v == Math.Floor(v) && Math.Abs(v) < int.MaxValue ? (object)(int)v : v;
        }
    }

    internal class AsciiGridBand : IRasterBand
    {
        private readonly AsciiGridRaster _raster;
        public AsciiGridBand(AsciiGridRaster raster) { _raster = raster; }

        public string Bandname { get { return "Band_1"; } }
        public IRasterColormap Colormap { get { return null; } }
        public IRasterStatistics Statistics { get { return null; } }

        /// <summary>Each value that occurs in the grid (NoData cells left out) with its cell count, by value.</summary>
        public ITable AttributeTable
        {
            get
            {
                AsciiGrid g = _raster.Grid;
                FieldsClass fields = new FieldsClass();
                fields.AddField(new FieldClass { Name = "Value", Type = esriFieldType.esriFieldTypeInteger });
                fields.AddField(new FieldClass { Name = "Count", Type = esriFieldType.esriFieldTypeInteger });
                GdbTable vat = new GdbTable(null, "VAT", fields);
                SortedDictionary<double, int> counts = new SortedDictionary<double, int>();
                for (int r = 0; r < g.Rows; r++)
                    for (int c = 0; c < g.Columns; c++)
                        if (!g.IsNoData(r, c)) counts[g.Cells[r, c]] = (counts.ContainsKey(g.Cells[r, c]) ? counts[g.Cells[r, c]] : 0) + 1;
                foreach (KeyValuePair<double, int> kv in counts)
                    vat.InsertValues(new object[] { null, AsciiGridRaster.IntegerOrDouble(kv.Key), kv.Value }, false);
                return vat;
            }
        }
    }

    internal class AsciiGridBands : IEnumRasterBand
    {
        private readonly IRasterBand _band;
        private bool _done;
        public AsciiGridBands(IRasterBand band) { _band = band; }
        public IRasterBand Next() { IRasterBand b = _done ? null : _band; _done = true; return b; }
        public void Reset() { _done = false; }
    }
}
