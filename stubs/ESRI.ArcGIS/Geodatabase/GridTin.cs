// Stand-in for the ArcObjects TIN engine (ESRI.ArcGIS.Geodatabase TIN types), written for part 017, not the real
// library: a TIN is read from an ESRI ASCII grid file (.asc, read by AsciiGrid) in a folder, its TIN workspace. Its
// nodes are the cell centres; each square of four neighbouring nodes is split into two triangles along the diagonal
// from its lower left to its upper right, and a height is interpolated linearly in the triangle that holds the point
// (NaN outside the nodes or on a triangle with a NoData node).
using System;
using System.Collections.Generic;
using System.IO;
using ESRI.ArcGIS.DataSourcesRaster;
using ESRI.ArcGIS.esriSystem;

namespace ESRI.ArcGIS.Geodatabase
{
    public class GridTin : ITin, IDataset, IFunctionalSurface
    {
        public const string FactoryProgId = "esriDataSourcesFile.TinWorkspaceFactory";
        private readonly AsciiGrid _grid;
        private readonly string _path;

        public GridTin(string path)
        {
            if (!File.Exists(path)) throw new System.Runtime.InteropServices.COMException("The TIN cannot be found: " + path, -2147220655);
            _path = Path.GetFullPath(path);
            _grid = AsciiGrid.Read(path);
            BrowseName = Path.GetFileNameWithoutExtension(path);
        }

        /// <summary>The names of the TINs (ASCII grid files) in a folder.</summary>
        public static IEnumerable<IDatasetName> NamesIn(string folder)
        {
            foreach (string f in Directory.GetFiles(folder, "*.asc")) yield return NameOf(f);
        }

        private static TinNameClass NameOf(string path)
        {
            return new TinNameClass
            {
                Name = Path.GetFileName(path),
                WorkspaceName = new WorkspaceNameClass { PathName = Path.GetDirectoryName(path), WorkspaceFactoryProgID = FactoryProgId }
            };
        }

        public string Name { get { return Path.GetFileName(_path); } }
        public string BrowseName { get; set; }
        public string Category { get { return "TIN"; } }
        public esriDatasetType Type { get { return esriDatasetType.esriDTTin; } }
        public IName FullName { get { return NameOf(_path); } }
        public IWorkspace Workspace { get { return null; } }
        public IEnumDataset Subsets { get { return null; } }
        public bool CanDelete() { return false; }
        public void Delete() { throw new NotSupportedException(); }
        public bool CanRename() { return false; }
        public void Rename(string name) { throw new NotSupportedException(); }

        public double get_Z(double x, double y)
        {
            AsciiGrid g = _grid;
            // node coordinates: column u from the left, row v from the bottom
            double u = (x - g.XllCorner) / g.CellSize - 0.5, v = (y - g.YllCorner) / g.CellSize - 0.5;
            if (u < 0 || v < 0 || u > g.Columns - 1 || v > g.Rows - 1) return double.NaN;
            int i = Math.Min((int)u, g.Columns - 2), j = Math.Min((int)v, g.Rows - 2);
            if (i < 0 || j < 0) return double.NaN;
            double fu = u - i, fv = v - j;
            double z00 = Node(i, j), z10 = Node(i + 1, j), z01 = Node(i, j + 1), z11 = Node(i + 1, j + 1);
            return fu >= fv ? z00 + fu * (z10 - z00) + fv * (z11 - z10) : z00 + fv * (z01 - z00) + fu * (z11 - z01);
        }

        /// <summary>The height of a node (column, row from the bottom); NaN for NoData.</summary>
        private double Node(int col, int rowFromBottom)
        {
            int row = _grid.Rows - 1 - rowFromBottom;
            return _grid.IsNoData(row, col) ? double.NaN : _grid.Cells[row, col];
        }
    }

    public partial class TinNameClass
    {
        /// <summary>The TIN of the ASCII grid file of this name in the workspace's folder.</summary>
        public override object Open()
        {
            return new GridTin(Path.Combine(WorkspaceName.PathName, Name));
        }
    }
}
