// Stand-in for the LandFragTools geoprocessing toolbox (an outside toolbox, not part of this project), written for
// part 012 from its calls: the factory hands out the one tool the part runs, ClassifyFrag, which classifies the
// fragmentation of a land-cover raster (an ASCII grid; see ESRI.ArcGIS.DataSourcesRaster.AsciiGrid) by the model
// of forest fragmentation of Riitters et al. (2000). Own code.
//
// Input coding: a cell below 0 or NoData is missing, 0 is not covered, above 0 is covered. For each cell a window
// of the given size (cells outside the grid are missing) gives
//   Pf  = covered cells / cells not missing, and
//   Pff = pairs of side-by-side cells (across and down, both in the window, neither missing) that are both
//         covered / such pairs with at least one covered cell.
// A covered cell is classed 5 Interior (Pf = 1), 1 Patch (Pf < 0.4), 2 Transitional (Pf < 0.6), else by
// Pf - Pff against the edge bias: above it 4 Perforated, below it 3 Edge, equal 6 Undetermined. A cell not
// covered is 0; a missing cell NoData. The optional outputs hold 100 Pf and 100 Pff (NoData without a pair).
using System;
using System.Collections.Generic;
using System.Globalization;
using System.IO;
using ESRI.ArcGIS.ArcMapUI;
using ESRI.ArcGIS.Carto;
using ESRI.ArcGIS.DataSourcesRaster;
using ESRI.ArcGIS.esriSystem;
using ESRI.ArcGIS.Framework;
using ESRI.ArcGIS.Geoprocessing;

namespace LandFragTools
{
    public class LandFragToolsFactory : IGPFunctionFactory
    {
        public IGPFunction GetFunction(string Name)
        {
            return Name == "ClassifyFrag" ? new ClassifyFrag() : null;
        }
    }

    public class ClassifyFrag : IGPFunction
    {
        public string Name { get { return "ClassifyFrag"; } }

        /// <summary>Input raster, window size, edge bias, output class raster, output % cover, output % connectivity.</summary>
        public IArray ParameterInfo
        {
            get
            {
                ArrayClass a = new ArrayClass();
                a.Add(new GPParameterClass { Name = "in_raster", DataType = new DERasterDatasetTypeClass() });
                a.Add(new GPParameterClass { Name = "window_size", DataType = new GPLongTypeClass() });
                a.Add(new GPParameterClass { Name = "edge_bias", DataType = new GPDoubleTypeClass() });
                a.Add(new GPParameterClass { Name = "out_class_raster", DataType = new DERasterDatasetTypeClass() });
                a.Add(new GPParameterClass { Name = "out_pct_cover", DataType = new DERasterDatasetTypeClass() });
                a.Add(new GPParameterClass { Name = "out_pct_connectivity", DataType = new DERasterDatasetTypeClass() });
                return a;
            }
        }

        public void Execute(IArray paramvalues, ITrackCancel trackcancel, IGPEnvironmentManager envMgr, IGPMessages message)
        {
            string[] p = new string[paramvalues.Count];
            for (int i = 0; i < p.Length; i++)
            {
                IGPValue v = ((IGPParameter)paramvalues.get_Element(i)).Value;
                p[i] = v == null ? "" : v.GetAsText();
            }
            IGeoProcessorSettings settings = (IGeoProcessorSettings)envMgr;
            List<string> outputs = new List<string> { p[3], p[4], p[5] }.FindAll(s => s != "");
            foreach (string output in outputs)
            {
                if (File.Exists(output) && !settings.OverwriteOutput)
                {
                    message.AddError(1, "The output already exists: " + output);
                    return;
                }
            }
            message.AddMessage("Executing: ClassifyFrag " + string.Join(" ", p));
            AsciiGrid input = AsciiGrid.Read(p[0]);
            AsciiGrid classes = input.Like(), cover = input.Like(), connectivity = input.Like();
            Classify(input, Convert.ToInt32(p[1], CultureInfo.CurrentCulture), Convert.ToDouble(p[2], CultureInfo.CurrentCulture), classes, cover, connectivity);
            classes.Write(p[3]);
            if (p[4] != "") cover.Write(p[4]);
            if (p[5] != "") connectivity.Write(p[5]);
            message.AddMessage("Succeeded");
            if (settings.AddOutputsToMap && AppROTClass.Running.Count > 0)
            {
                IMap map = ((IMxDocument)AppROTClass.Running[AppROTClass.Running.Count - 1].Document).FocusMap;
                foreach (string output in outputs)
                {
                    RasterLayerClass layer = new RasterLayerClass();
                    layer.CreateFromFilePath(output);
                    map.AddLayer(layer);
                }
            }
        }

        private static void Classify(AsciiGrid g, int window, double bias, AsciiGrid classes, AsciiGrid cover, AsciiGrid connectivity)
        {
            int lo = -(window / 2), hi = window - 1 - window / 2;
            for (int r = 0; r < g.Rows; r++)
                for (int c = 0; c < g.Columns; c++)
                {
                    if (State(g, r, c) < 0) continue;
                    int cells = 0, covered = 0, pairs = 0, bothCovered = 0;
                    for (int y = r + lo; y <= r + hi; y++)
                        for (int x = c + lo; x <= c + hi; x++)
                        {
                            int s = State(g, y, x);
                            if (s < 0) continue;
                            cells++;
                            covered += s;
                            foreach (int[] n in new[] { new[] { y, x + 1 }, new[] { y + 1, x } })
                            {
                                int t = n[0] <= r + hi && n[1] <= c + hi ? State(g, n[0], n[1]) : -1;
                                if (t < 0 || s + t == 0) continue;
                                pairs++;
                                if (s + t == 2) bothCovered++;
                            }
                        }
                    double pf = (double)covered / cells, pff = pairs == 0 ? double.NaN : (double)bothCovered / pairs;
                    cover.Cells[r, c] = 100 * pf;
                    if (pairs > 0) connectivity.Cells[r, c] = 100 * pff;
                    classes.Cells[r, c] = State(g, r, c) == 0 ? 0 : Class(pf, pff, bias);
                }
        }

        private static int Class(double pf, double pff, double bias)
        {
            const double tolerance = 1e-9;
            if (pf >= 1 - tolerance) return 5;
            if (pf < 0.4) return 1;
            if (pf < 0.6) return 2;
            double d = pf - pff;
            return d > bias + tolerance ? 4 : d < bias - tolerance ? 3 : 6;
        }

        /// <summary>-1 missing (outside, NoData or below 0), 0 not covered, 1 covered.</summary>
        private static int State(AsciiGrid g, int r, int c)
        {
            if (r < 0 || c < 0 || r >= g.Rows || c >= g.Columns || g.IsNoData(r, c) || g.Cells[r, c] < 0) return -1;
            return g.Cells[r, c] > 0 ? 1 : 0;
        }
    }
}
