/*
 * Helpers used around an allocation run on ArcGIS data: locating the allocation feature layer in a
 * scenario map, setting a formula that sums per-cycle growth into the total attribute, resetting
 * leftover growth and assigned land use fields on each scenario's rows, creating the results
 * report under a dated, de-duplicated name, reading the capacity attribute name from the capacity
 * table, and small numeric helpers. Field and attribute names come from Allocator5Elements, so
 * they must match what that class generates. ZeroOutUnusedCycles relies on GetAllocationLayer
 * finding the layer in the active map.
 */
using System;
using System.IO;
using System.Collections.Generic;
using System.Windows.Forms;

using RenmeLix.Analysis;
using RenmeLix.BasicUI;
using RenmeLix.Utility;

using ESRI.ArcGIS.Geodatabase;
using ESRI.ArcGIS.Carto;
using MessageBoxButtons = System.Windows.Forms.MessageBoxButtons;
using MessageBoxIcon = System.Windows.Forms.MessageBoxIcon;

namespace RenmeLix.Allocator5
{
	public class Allocator5Utility
    {

        #region Public methods

        /// <summary>
        /// Returns the first layer whose name equals layerName exactly (case-sensitive), or null
        /// when none matches.
        /// </summary>
        public static IFeatureLayer GetAllocationLayer(ICVScenario scenario, string layerName)
        {
            ILayer[] layers = (ILayer[])ArcHelper.GetLayerArray(scenario.Map, ArcID.IFeatureLayer).ToArray(typeof(ILayer));

            foreach (ILayer layer in layers)
            {
                if (layer.Name == layerName)
                {
                    return layer as IFeatureLayer;
                }
            }

            return null;
        }


        /// <summary>
        /// Sets the formula of the AlctdGrowth_Total attribute to the sum of the per-cycle
        /// attributes up to cycle, then has the analysis recompute that one attribute.
        /// </summary>
        public static void CalcTotalGrowth(Allocator5Settings settings, ICVAnalysis analysis, int cycle)
        {
            ICVAttribute attribute = null;
            try
            {
                

                string attributeString = string.Empty;

                // Looked up inside the try so a missing layer or attribute is also reported as the
                // allocator exception below.
                attribute = analysis.Layers[settings.AllocationLayerName].Attributes[Allocator5Elements.AllocatedGrowthAttribute];


                List<ICVAttribute> attList = new List<ICVAttribute>();
                attList.Add(attribute);

                // Cycle 2 on layer "P" gives "[ Attribute:P:AlctdGrowth_1 ] + [
                // Attribute:P:AlctdGrowth_2 ]"; a cycle outside 1 to 5 leaves the formula empty.
                switch (cycle)
                {
                    case 1:
                        attributeString = attributeString + "[ Attribute:" + settings.AllocationLayerName + ":" + Allocator5Elements.AllocatedGrowthPrefix_Attribute + "1 ]";
                        break;
                    case 2:
                        attributeString = attributeString + "[ Attribute:" + settings.AllocationLayerName + ":" + Allocator5Elements.AllocatedGrowthPrefix_Attribute + "1 ] + [ Attribute:" + settings.AllocationLayerName + ":" + Allocator5Elements.AllocatedGrowthPrefix_Attribute + "2 ]";
                        break;
                    case 3:
                        attributeString = attributeString + "[ Attribute:" + settings.AllocationLayerName + ":" + Allocator5Elements.AllocatedGrowthPrefix_Attribute + "1 ] + [ Attribute:" + settings.AllocationLayerName + ":" + Allocator5Elements.AllocatedGrowthPrefix_Attribute + "2 ] + [ Attribute:" + settings.AllocationLayerName + ":" + Allocator5Elements.AllocatedGrowthPrefix_Attribute + "3 ]";
                        break;
                    case 4:
                        attributeString = attributeString + "[ Attribute:" + settings.AllocationLayerName + ":" + Allocator5Elements.AllocatedGrowthPrefix_Attribute + "1 ] + [ Attribute:" + settings.AllocationLayerName + ":" + Allocator5Elements.AllocatedGrowthPrefix_Attribute + "2 ] + [ Attribute:" + settings.AllocationLayerName + ":" + Allocator5Elements.AllocatedGrowthPrefix_Attribute + "3 ] + [ Attribute:" + settings.AllocationLayerName + ":" + Allocator5Elements.AllocatedGrowthPrefix_Attribute + "4 ]";
                        break;
                    case 5:
                        attributeString = attributeString + "[ Attribute:" + settings.AllocationLayerName + ":" + Allocator5Elements.AllocatedGrowthPrefix_Attribute + "1 ] + [ Attribute:" + settings.AllocationLayerName + ":" + Allocator5Elements.AllocatedGrowthPrefix_Attribute + "2 ] + [ Attribute:" + settings.AllocationLayerName + ":" + Allocator5Elements.AllocatedGrowthPrefix_Attribute + "3 ] + [ Attribute:" + settings.AllocationLayerName + ":" + Allocator5Elements.AllocatedGrowthPrefix_Attribute + "4 ] + [ Attribute:" + settings.AllocationLayerName + ":" + Allocator5Elements.AllocatedGrowthPrefix_Attribute + "5 ]";
                        break;
                }

                attribute.SetFormulaString(attributeString);
                // attList holds only the total attribute, so only its formula is executed.
                analysis.UpdateElements(attList, ecv_FormulaExecutionCondition.Automatic, true);
            }
            catch (Exception e)
            {
                string message = "Error writing total allocated growth to allocation layer";
                // The same text serves as exception message and DisplayMessage; the original
                // exception is kept as the inner exception.
                throw new Allocator5Exception(message, e, ecv_ErrorLevel.Critical) { DisplayMessage = message };
            }
        }
        
        /// <summary>
        /// Sets any unused attributes attributable to growth to 0 so that if results are held over from a previous
        /// run that used more cycles, they won't affect subsequent runs.
        /// </summary>
        public static void ZeroOutUnusedCycles(Allocator5Settings settings, ICVAnalysis analysis)
        {
            //Following will work for multiple scenarios....
            foreach (RenmeLix.Analysis.ICVScenario scenario in analysis.Scenarios)
            {
                // The flags depend only on the analysis attributes and settings, so they come out
                // the same for every scenario. Flag n is set when some attribute name contains
                // "AlctdGrowth_n" and the run uses fewer than n cycles; for cycle 1 the test is
                // Cycles == 1. Example: Cycles 3 with AlctdGrowth_1 to _5 present sets only the
                // flags for cycles 4 and 5.
                bool cycle11 = false;
                bool cycle12 = false;
                bool cycle13 = false;
                bool cycle14 = false;
                bool cycle15 = false;

                foreach (ICVAttribute attrib in analysis.Attributes)
                {
                    // Containment, not equality, so per-land-use names like "AlctdGrowth_2_R" also
                    // match.
                    if (attrib.Name.IndexOf("AlctdGrowth_1") > -1 )
                    {
                        if (settings.Cycles == 1)
                            cycle11 = true;
                    }
                    else if (attrib.Name.IndexOf("AlctdGrowth_2") > -1 )
                    {
                        if (settings.Cycles < 2)
                            cycle12 = true;
                    }
                    else if (attrib.Name.IndexOf("AlctdGrowth_3") > -1 )
                    {
                        if (settings.Cycles < 3)
                            cycle13 = true;
                    }
                    else if (attrib.Name.IndexOf("AlctdGrowth_4") > -1 )
                    {
                        if (settings.Cycles < 4)
                            cycle14 = true;
                    }
                    else if (attrib.Name.IndexOf("AlctdGrowth_5") > -1 )
                    {
                        if (settings.Cycles < 5)
                            cycle15 = true;
                    }
                }

                // The feature class always comes from the active map's layer; the where clause
                // below picks the rows of the current loop scenario. If the layer is missing,
                // GetAllocationLayer returns null and this line throws.
                IFeatureClass fClass = GetAllocationLayer(analysis.Scenarios[analysis.ActiveMapName], settings.AllocationLayerName).FeatureClass;

                IQueryFilter qFilter = new QueryFilterClass();
                // Doubling single quotes keeps the scenario name a valid SQL literal: A'B becomes
                // 'A''B'.
                qFilter.WhereClause = AnalysisWorkspace.ScenarioFieldName + " = '" + (scenario.Name ?? string.Empty).Replace("'", "''") + "'";

                // A recycling update cursor reuses one row object, so rows must be changed and
                // written back inside the loop.
                ICursor cursor = fClass.Update(qFilter, true) as ICursor;

                int cycle1Index = -1;
                int cycle2Index = -1;
                int cycle3Index = -1;
                int cycle4Index = -1;
                int cycle5Index = -1;
                int previousAllocation = -1;

                int assignedIndex = -1;

                // FindField returns -1 for a missing field, and the row checks skip -1, so fields
                // absent from the layer are left alone. With IncrementGrowth on, these stay -1 and
                // nothing growth-related is reset.
                if (!settings.IncrementGrowth)
                {
                    cycle1Index = fClass.FindField(Allocator5Elements.AllocatedGrowthPrefix_Attribute+"1");
                    cycle2Index = fClass.FindField(Allocator5Elements.AllocatedGrowthPrefix_Attribute + "2");
                    cycle3Index = fClass.FindField(Allocator5Elements.AllocatedGrowthPrefix_Attribute + "3");
                    cycle4Index = fClass.FindField(Allocator5Elements.AllocatedGrowthPrefix_Attribute + "4");
                    cycle5Index = fClass.FindField(Allocator5Elements.AllocatedGrowthPrefix_Attribute + "5");
                    previousAllocation = fClass.FindField(Allocator5Elements.AllocatedGrowth_Previous);
                }

                // Assigned land use is cleared only for runs where the allocator does not assign
                // land uses.
                if (!settings.AllocatorAssignsLUs)
                    assignedIndex = fClass.FindField(Allocator5Elements.AssignedLandUse);

                IRow row;

                while ((row = cursor.NextRow()) != null)
                {
                    if (cycle1Index > -1 & cycle11)
                        row.set_Value(cycle1Index, 0);

                    if (cycle2Index > -1 & cycle12)
                        row.set_Value(cycle2Index, 0);

                    if (cycle3Index > -1 & cycle13)
                        row.set_Value(cycle3Index, 0);

                    if (cycle4Index > -1 & cycle14)
                        row.set_Value(cycle4Index, 0);
                    
                    if (cycle5Index > -1 & cycle15)
                        row.set_Value(cycle5Index, 0);

                    // Previous growth is zeroed on every row whenever the field exists and growth
                    // is not incremented, regardless of cycle count.
                    if (previousAllocation > -1 && !settings.IncrementGrowth)
                        row.set_Value(previousAllocation, 0);

                    if (assignedIndex > -1 && !settings.AllocatorAssignsLUs)
                        row.set_Value(assignedIndex, string.Empty);

                    // Without UpdateRow the set values are not written to the table.
                    cursor.UpdateRow(row);
                }
            }
        }



        /// <summary>
        /// Creates the allocation report that shows the attributes of the final allocation layer.
        /// </summary>
        /// <param name="wizard"></param>
        /// <param name="settings"></param>
        /// <param name="suppressMsgTitles"></param>
        /// <returns>If there is already a report with the same name, this is the name of
        /// that existing report.  Otherwise, it is an empty string.</returns>
        public static string CreateReport(Allocator5Wizard wizard, Allocator5Settings settings, List<string> suppressMsgTitles, ICVAnalysis analysis)
        {
            // create the report
            Allocator5Report reportObj = null;
            string abbreviatedLayerName = Allocator5Elements.GetAbbreviatedName(settings.AllocationLayerName);
            // The name becomes a folder under Reports, so slashes in the culture's short date are
            // turned into dots.
            string reportName = Allocator5Elements.ReportNamePrefix + abbreviatedLayerName + " " + DateTime.Now.ToShortDateString().Replace("/", ".");//bad char
            string path = Path.Combine(analysis.Path, "Reports");
            string existingReport = string.Empty;

            // A null wizard means a rollback: the name gets "_Rollback" and is made unique by the
            // report collection without asking the user.
            if (wizard == null)  // rolling back
            {
                reportName += "_Rollback";
                reportName = analysis.Reports.GetValidName(reportName);
                existingReport = Path.Combine(path,reportName); 
            }
            else
            {
                // existingReport is still empty here, so in practice only the report collection
                // decides whether the name clashes.
                if (analysis.Reports.Contains(reportName) || Directory.Exists(existingReport))
                {
                    DialogResult result = DialogResult.Yes;
                    string msgTitle = "Allocator 5 Report";
                    // The prompt appears only when a suppress list is given and does not yet hold
                    // this title; otherwise the stored OverwriteReport answer is used.
                    if (suppressMsgTitles != null && suppressMsgTitles.Contains(msgTitle) == false)
                    {
                        string msg = "An Allocation Report already exisits in this analysis with today's date.  Do you want to overwrite it?";
                        bool suppressMsg;

                        RenmeLix.BasicUI.MessageBox.ShowWithSuppressOption(wizard,
                            msg, msgTitle, Allocator5Wizard.SuppressMsg, MessageBoxButtons.YesNo, MessageBoxIcon.Question,
                            out result, out suppressMsg);

                        // Choosing suppress stores the title and the answer, so later calls in the
                        // same session reuse it through the else branch without prompting.
                        if (suppressMsg)
                        {
                            suppressMsgTitles.Add(msgTitle);
                            settings.OverwriteReport = (result == DialogResult.Yes);
                        }
                    }
                    else
                    {
                        result = (settings.OverwriteReport) ? DialogResult.Yes : DialogResult.No;
                    }

                    if (result == DialogResult.Yes)
                    {
                        // overwrite it
                        analysis.Reports.Remove(reportName);
                    }
                    else if (result == DialogResult.No)
                    {
                        // need to append number for new report name
                        reportName += "_1";
                        // After GetValidName, AppendNumber is applied again while a folder of that
                        // name still exists on disk, so the new report cannot overwrite an old
                        // folder.
                        reportName = analysis.Reports.GetValidName(reportName);
                        existingReport = Path.Combine(path,reportName);
                        while (Directory.Exists(existingReport))
                        {
                            reportName = StringMod.AppendNumber(reportName);
                            existingReport = Path.Combine(path,reportName);
                        }
                    }
                }
            }

            reportObj = (Allocator5Report)analysis.Reports.NewReport(reportName, ecv_ReportType.AllocatorResults);
            // The folder path uses reportObj.Name, the name the report collection actually gave
            // the report.
            path = Path.Combine(path,reportObj.Name);
            reportObj.CreateReport(analysis, settings, path);

            // Holds a path when a rollback or a renamed report was created; when there was no
            // clash or the user chose to overwrite, it is an empty string.
            return existingReport;
        }

        /// <summary>
        /// Scans every row of the capacity table and keeps the CapAttribute_Alctr value of the last
        /// row. An empty table gives an empty string; a DBNull or non-string value gives null
        /// through the as cast.
        /// </summary>
        public static string GetCapacityAttributeName(ICVAnalysis analysis, Allocator5Settings settings)
        {
            ICursor cursor = null;
            IRow row;

            string val = string.Empty;
            ITable table = analysis.Layers[settings.CapacityTable].GetArcLayer() as ITable;

            cursor = table.Search(null, true);

            int capAlctrindex = table.FindField("CapAttribute_Alctr");

            while ((row = cursor.NextRow()) != null)
            {
                val =  row.get_Value(capAlctrindex) as string;
            }

            return val;
        }

        /// <summary>
        /// Increments the run of digits at the end of the trimmed string. "Report12" keeps "Report"
        /// and appends 13; "Report" has no digits, so the default "1" becomes 2 and gives
        /// "Report2"; "99" gives "100".
        /// </summary>
        private string AppendNumber(string inString, int MaxLength)
        {
            int i = 0;
            int iConvRes = -1;
            int strLen = 0;
            string append = "1";
            inString = inString.Trim(' ');
            strLen = inString.Length;
            i = strLen;

            for (i = strLen; i >= 1; i-=1)
            {
                if (int.TryParse(inString.Substring(i - 1, 1), out iConvRes) == false)
                    break;

                append = inString.Substring(inString.Length - (strLen - i + 1));
            }

            // BigInteger keeps long digit runs from overflowing int during the increment.
            append = (System.Numerics.BigInteger.Parse(append) + 1).ToString("D");

            // MaxLength 0 means no limit on the result length.
            if (MaxLength == 0)
            {
                inString = inString.Substring(0, i) + append;
            }
            else
            {
                // The prefix is cut so that prefix plus number fits MaxLength: "Report12" with
                // MaxLength 7 gives "Repor13". A MaxLength shorter than the number makes Substring
                // throw.
                inString = inString.Substring(0, i);
                //Have to truncate
                if (MaxLength > inString.Length + append.Length)
                    inString = inString + append;
                else
                    inString = inString.Substring(0, MaxLength - append.Length) + append;
            }
            return inString;
        }
        /// <summary>
        /// Swaps a database null for the given default and passes any other value through
        /// unchanged.
        /// </summary>
        public static object DBNullValueCheck(object value, object defaultValue)
        {
            if (Convert.IsDBNull(value))
                return defaultValue;
            else
                return value;
        }

        /// <summary>
        /// Returns 0.5 times (1 + sign × v), where v combines a polynomial in y with exp(−x²).
        /// Flipping the sign of z gives 1 minus the result, and the value tends to 1 for large
        /// positive z and to 0 for large negative z.
        /// </summary>
        public static double Phi(double z)
        {
            double p = 0.254829592;
            double q = -0.284496736;
            double r = 1.421413741;
            double s = -1.453152027;
            double t = 1.061405429;
            double u = 0.3275911;
            int sign = 1;

            if (z < 0)
                sign = -1;

            double x = Math.Abs(z) / Math.Sqrt(2.0);
            double y = 1.0 / (1.0 + u * x);
            // At z = 0, x is 0 and y is 1, so v is 1 minus the coefficient sum (about
            // 0.999999999), which leaves v near 1e-9 and the result near 0.5.
            double v = 1.0 - (((((t * y + s) * y) + r) * y + q) * y + p) * y * Math.Exp(-x * x);

            return 0.5 * (1.0 + sign * v);
        }
        #endregion
    }
}
