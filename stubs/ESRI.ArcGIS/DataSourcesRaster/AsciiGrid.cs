// Stand-in for the ArcObjects raster engine (ESRI.ArcGIS.DataSourcesRaster / Geodatabase raster types), written for
// part 012, not the real library: a raster is an ESRI ASCII grid file (header ncols, nrows, xllcorner, yllcorner,
// cellsize, NODATA_value, then the rows of cell values from the top). It is read and written whole.
using System;
using System.Collections.Generic;
using System.Globalization;
using System.IO;
using System.Linq;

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
}
