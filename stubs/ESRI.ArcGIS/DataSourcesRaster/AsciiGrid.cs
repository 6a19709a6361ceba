// Stand-in for the ArcObjects raster engine (ESRI.ArcGIS.DataSourcesRaster / Geodatabase raster types), written
// for part 012, not the real library: a raster is an ESRI ASCII grid file (header ncols, nrows, xllcorner,
// yllcorner, cellsize, NODATA_value, then the rows of cell values from the top). It is read and written whole;
// it has one band, whose attribute table lists each value (field "Value") and its cell count ("Count").
using System;
using System.Collections.Generic;
using System.Globalization;
using System.IO;
using System.Linq;
using ESRI.ArcGIS.Geodatabase;

namespace ESRI.ArcGIS.DataSourcesRaster
{
    /// <summary>The cells of an ASCII grid, by row (from the top) and column.</summary>
    public class AsciiGrid
    {
        public int Columns, Rows;
        public double XllCorner, YllCorner, CellSize = 1, NoData = -9999;
        public double[,] Cells;

        public AsciiGrid(int columns, int rows)
        {
            Columns = columns;
            Rows = rows;
            Cells = new double[rows, columns];
        }

        /// <summary>An empty grid of the same size and place, every cell NoData.</summary>
        public AsciiGrid Like()
        {
            AsciiGrid g = new AsciiGrid(Columns, Rows) { XllCorner = XllCorner, YllCorner = YllCorner, CellSize = CellSize, NoData = NoData };
            for (int r = 0; r < Rows; r++) for (int c = 0; c < Columns; c++) g.Cells[r, c] = NoData;
            return g;
        }

        public bool IsNoData(int row, int col) { return Cells[row, col] == NoData; }

        public static AsciiGrid Read(string path)
        {
            string[] words = File.ReadAllText(path).Split((char[])null, StringSplitOptions.RemoveEmptyEntries);
            Dictionary<string, double> header = new Dictionary<string, double>(StringComparer.OrdinalIgnoreCase);
            int i = 0;
            while (i + 1 < words.Length && char.IsLetter(words[i][0]))
            {
                header[words[i]] = double.Parse(words[i + 1], CultureInfo.InvariantCulture);
                i += 2;
            }
            if (!header.ContainsKey("ncols") || !header.ContainsKey("nrows"))
                throw new System.Runtime.InteropServices.COMException("Not an ASCII grid: " + path, -2147467259);
            AsciiGrid g = new AsciiGrid((int)header["ncols"], (int)header["nrows"]);
            double v;
            if (header.TryGetValue("xllcorner", out v)) g.XllCorner = v;
            if (header.TryGetValue("yllcorner", out v)) g.YllCorner = v;
            if (header.TryGetValue("cellsize", out v)) g.CellSize = v;
            if (header.TryGetValue("NODATA_value", out v)) g.NoData = v;
            for (int r = 0; r < g.Rows; r++)
                for (int c = 0; c < g.Columns; c++)
                    g.Cells[r, c] = double.Parse(words[i++], CultureInfo.InvariantCulture);
            return g;
        }

        public void Write(string path)
        {
            using (StreamWriter w = new StreamWriter(path))
            {
                w.WriteLine("ncols {0}", Columns);
                w.WriteLine("nrows {0}", Rows);
                w.WriteLine(string.Format(CultureInfo.InvariantCulture, "xllcorner {0}", XllCorner));
                w.WriteLine(string.Format(CultureInfo.InvariantCulture, "yllcorner {0}", YllCorner));
                w.WriteLine(string.Format(CultureInfo.InvariantCulture, "cellsize {0}", CellSize));
                w.WriteLine(string.Format(CultureInfo.InvariantCulture, "NODATA_value {0}", NoData));
                for (int r = 0; r < Rows; r++)
                    w.WriteLine(string.Join(" ", Enumerable.Range(0, Columns).Select(c => Cells[r, c].ToString("R", CultureInfo.InvariantCulture))));
            }
        }
    }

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

    public partial interface IRasterBand
    {
        string Bandname { get; }
        ITable AttributeTable { get; }
    }
}

namespace ESRI.ArcGIS.Geodatabase
{
    public partial interface IRasterProps
    {
        object NoDataValue { get; }
    }
}
