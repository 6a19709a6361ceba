// Stand-in for the ArcObjects API (ESRI.ArcGIS.SpatialAnalystTools), written for part 012, not the real library:
// Spatial Analyst's Reclassify tool on the stand-in's rasters (ASCII grid files), run by the Geoprocessor.
using System;
using System.Collections.Generic;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Runtime.InteropServices;
using ESRI.ArcGIS.DataSourcesRaster;
using ESRI.ArcGIS.esriSystem;

namespace ESRI.ArcGIS.SpatialAnalystTools
{
    /// <summary>
    /// Reclassify: each cell whose value lies in a range of the remap ("from to new" items separated by ";", a
    /// single value written "v v new") takes that range's new value. The field is the band (the cell values);
    /// values no range holds stay as they are when missing_values is "DATA" and become NoData otherwise.
    /// </summary>
    public partial class Reclassify
    {
        public object in_raster { get; set; }
        public object reclass_field { get; set; }
        public object remap { get; set; }
        public object out_raster { get; set; }
        public object missing_values { get; set; }

        internal object Run(Geoprocessor.Geoprocessor gp, Geoprocessing.GeoProcessorResult result, List<string> messages)
        {
            string input = Convert.ToString(in_raster), output = Convert.ToString(out_raster);
            if (File.Exists(output) && !gp.OverwriteOutput) throw new COMException("The output already exists: " + output, -2147467259);
            double[][] ranges = Convert.ToString(remap).Split(new[] { ';' }, StringSplitOptions.RemoveEmptyEntries)
                .Select(item => item.Split((char[])null, StringSplitOptions.RemoveEmptyEntries).Select(w => double.Parse(w, CultureInfo.InvariantCulture)).ToArray())
                .ToArray();
            bool keepMissing = string.Equals(Convert.ToString(missing_values), "DATA", StringComparison.OrdinalIgnoreCase);
            AsciiGrid grid = AsciiGrid.Read(input), outGrid = grid.Like();
            for (int r = 0; r < grid.Rows; r++)
                for (int c = 0; c < grid.Columns; c++)
                {
                    if (grid.IsNoData(r, c)) continue;
                    double v = grid.Cells[r, c];
                    double[] range = ranges.FirstOrDefault(x => x[0] <= v && v <= x[1]);
                    if (range != null) outGrid.Cells[r, c] = range[2];
                    else if (keepMissing) outGrid.Cells[r, c] = v;
                }
            outGrid.Write(output);
            messages.Add("Executing: Reclassify " + input + " " + reclass_field + " \"" + remap + "\" " + output);
            messages.Add("Succeeded");
            result.Messages.AddRange(messages);
            result.Outputs.Add(output);
            result.Status = esriJobStatus.esriJobSucceeded;
            return result;
        }
    }
}
