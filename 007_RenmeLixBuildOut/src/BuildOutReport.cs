/*
 * Builds an HTML build-out report from the analysis environment's land-use rules, layers and
 * statistics. MakeReport loads an HTML template from the assembly's embedded resources and writes
 * support files beside it. It fills simple text keys and strips template sections that do not
 * match the environment's execution level. It then calls the row builders, each of which walks a
 * collection from the environment and inserts table rows ahead of a named marker in the template.
 * The Environment property must be assigned before MakeReport runs, because every step reads it
 * without a null check. The three execution flags are the only state shared between MakeReport and
 * the rest of the class.
 */
using System;

using RenmeLix.Analysis;
using ESRI.ArcGIS.Display;
using System.IO;
using RenmeLix.Utility;
using System.Reflection;

namespace RenmeLix.BuildOut
{
	/// <summary>
	/// Report type for build-out results; the base class decides when MakeReport is called and in
	/// which folder.
	/// </summary>
	public class BuildOutReport : CVReport
	{
        /// <summary>
        /// Source of every value the report prints; it is set only through the Environment
        /// property.
        /// </summary>
        private IBuildOutAnalysisEnvironment _BOEnv;

        /// <summary>
        /// Each colour value carries its own double quotes, so it can be placed straight after an
        /// attribute's equals sign in generated markup.
        /// </summary>
        protected const string _sOrange   = "\"#DE8055\"";
        protected const string _sGrey     = "\"#D3D6D9\"";
        protected const string _sLightGrey = "\"#DDDDDD\"";

        /// <summary>
        /// These defaults are overwritten at the start of every MakeReport call, so they hold
        /// meaning only after a report has been built.
        /// </summary>
        private bool _bNumeric = true;
        private bool _bSpatial = true;
        private bool _bVisual = true;

        /// <summary>
        /// Chains to the two-argument constructor with an empty report name.
        /// </summary>
        public BuildOutReport(ICVAnalysis analysis) : this(analysis,"") {}

        /// <summary>
        /// Tags the report as BuildOutResults for the base class.
        /// </summary>
        public BuildOutReport(ICVAnalysis analysis, string name): base(analysis, name, ecv_ReportType.BuildOutResults)
        {}

        /// <summary>
        /// Must be set before MakeReport; Clone does not copy it.
        /// </summary>
        public IBuildOutAnalysisEnvironment Environment
        {
            get { return _BOEnv; }
            set { _BOEnv = value; }
        }

        /// <summary>
        /// Load a stream for a single resource file
        /// </summary>
        private Stream GetStream(string sResource)
        {
            // Resource names are the namespace prefix plus the file name, so a misspelt name
            // yields a null stream from GetManifestResourceStream rather than an exception.
            return Assembly.GetExecutingAssembly().GetManifestResourceStream( "RenmeLix.BuildOut.Resources." + sResource );
        }

        #region Report Copy

        public override ICVReport Clone()
        {
            // The copy gets the same analysis but an empty name and no environment, so Environment
            // has to be assigned again before the copy can build a report.
            return new BuildOutReport(Analysis);
        }

        #endregion

        #region Make Report

        /// <summary>
        /// Returns the full path of Report.htm in Folder, or an empty string when no land-use rules
        /// exist and nothing is written.
        /// </summary>
        protected override string MakeReport(String Folder)
        {
            HTMLReport report = new HTMLReport(Folder, "Report.htm");

            Stream stream = null;
            string sFileURL = null;

            //1. determine execution level
            _bNumeric = ((_BOEnv.ExecutionLevel & ecv_BuildOutExecution.Numeric) == ecv_BuildOutExecution.Numeric) ||
                       ((_BOEnv.ExecutionLevel & ecv_BuildOutExecution.Spatial) == ecv_BuildOutExecution.Spatial);
            // A Spatial run also sets the numeric flag on the line above, so spatial output always
            // comes with numeric output. For example, ExecutionLevel = Spatial gives numeric true,
            // spatial true and visual false.
            _bSpatial = ((_BOEnv.ExecutionLevel & ecv_BuildOutExecution.Spatial) == ecv_BuildOutExecution.Spatial);
            // Visual is tested on its own bit and does not depend on the other two.
            _bVisual = ((_BOEnv.ExecutionLevel & ecv_BuildOutExecution.Visual) == ecv_BuildOutExecution.Visual);

            // This check also protects the later LandUseRules[0] lookups for unit labels, which
            // would fail on an empty collection.
            if (_BOEnv.LandUseRules.Count == 0)
            {
                System.Windows.Forms.MessageBox.Show("There are no land-use parameters.", "Error Creating Report", System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Warning);
                return "";
            }

            //2. Load Report Template (on failure, throw)
            try
            {
                // The template must load before any key can be filled, so failure here is rethrown
                // with context instead of being shown and skipped.
                stream = Assembly.GetExecutingAssembly().GetManifestResourceStream("RenmeLix.BuildOut.Resources.BuildOutReport.htm");
                report.Template = stream;
            }
            catch (System.Exception ex)
            {
                // Unlike step 3, this path raises the error to the caller, and no report file is
                // saved.
                throw new System.Exception("Error loading build-out report template", ex);
            }

            //3. Fill in report codes from environment
            try
            {
                // The stylesheet and the two status icons are written next to the report so that
                // relative links in the template resolve.
                report.AddFile("BuildOutReport.css", GetStream("BuildOutReport.css"));
                report.AddFile("OutlineX-16.gif", GetStream("OutlineX-16.gif"));
                report.AddFile("OutlineCheck-16.gif", GetStream("OutlineCheck-16.gif"));

                // The logo bitmap goes into an Images subfolder, which is created on first use and
                // reused after that.
                sFileURL = Path.Combine(Folder, "Images");
                if (!Directory.Exists(sFileURL))
                {
                    Directory.CreateDirectory(sFileURL);
                }
                CVResourceLoader.LoadBitmap("comviz-300-spaced.gif").Save(Path.Combine(sFileURL, "comviz-300-spaced.gif"));

                //simple copy codes
                report.AddText("Build-Out Report - " + _BOEnv.Name, "HtmlTitle");
                // The same title text feeds both the HTML title key and the visible heading key.
                report.AddText("Build-Out Report - " + _BOEnv.Name, "ReportTitle");
                report.AddText(((ICVAnalysisComponent)Analysis).Name, "AnalysisName");
                // The creation stamp uses the current culture's long date and short time formats.
                report.AddText(DateTime.Now.ToLongDateString() + ", " + DateTime.Now.ToShortTimeString(), "CreateTime");
                report.AddText(_BOEnv.InputLayer.LayerName, "LandUseLayer");
                report.AddText(_BOEnv.InputLayer.DesignationAttribute, "LandUseField");
                report.AddText(_BOEnv.InputLayer.IDAttribute, "LandIDField");

                //strip out unused sections
                if (_bNumeric)
                    report.RemoveKey("NumericNotRun");
                else
                    report.RemoveKey("NumericRun");

                // Each stage has a Run and a NotRun variant in the template; removing the one that
                // does not apply leaves only the matching message.
                if (_bSpatial)
                    report.RemoveKey("SpatialNotRun");
                else
                    report.RemoveKey("SpatialRun");

                if (_bVisual)
                    report.RemoveKey("VisualNotRun");
                else
                    report.RemoveKey("VisualRun");

                // When numeric is off, the whole Numeric block is removed, which skips every rule
                // and parameter table below.
                if (_bNumeric)
                {
                    //4. Rule sections
                    MakeDensityRuleRows(report);

                    // The mixed-use table appears only when at least one rule has
                    // MixedUseBuildings set. Its unit label comes from the first mixed use of such
                    // a rule.
                    if (HasMixedUseDesignation())
                    {
                        MakeMixedUseRows(report);
                        report.AddText(GetMixedUseUnit(), "MixedUseFAUnit");
                    }
                    else
                    {
                        report.RemoveKey("MixedUse");
                    }

                    //5. Parameter codes
                    MakeBuildingInfoRows(report);
                    // One footprint unit label serves the whole table and is read from the first
                    // rule.
                    report.AddText(_BOEnv.LandUseRules[0].BuildingFootprintUnits.PluralName, "BuildingAreaUnit");

                    //- Constraints paramters
                    if (_BOEnv.ConstraintLayers.Count == 0)
                        report.RemoveKey("Constraints");
                    else
                        MakeConstraintRows(report);

                    //- Existing Building parameters
                    if (_BOEnv.ExistingBuildingLayers.Count == 0)
                        report.RemoveKey("ExistingBuildings");
                    else
                    {
                        MakeExistingBuildingRows(report);
                        // The floor-area unit label is read from the first building layer; the
                        // Count check above guarantees that layer exists.
                        report.AddText(_BOEnv.ExistingBuildingLayers[0].FloorAreaUnits.PluralName, "BuildingFloorAreaUnit");
                    }
                }
                else
                {
                    report.RemoveKey("Numeric");
                }

                if (_bSpatial)
                {
                    //6. Spatial parameters codes
                    MakeSpatialRows(report);
                    // The separation and setback unit labels are likewise taken from the first
                    // rule alone.
                    report.AddText(_BOEnv.LandUseRules[0].MinimumBuildingSeparationUnits.PluralName, "MinSepUnit");
                    report.AddText(_BOEnv.LandUseRules[0].SpatialLayoutRoadSetbackUnits.PluralName, "RoadSetbackUnit");
                }
                else
                {
                    report.RemoveKey("Spatial");
                }

                // The visual table is built only for runs with the Visual bit set.
                if (_bVisual)
                {
                    //7. Visual parameters
                    MakeVisualRows(report);
                }
                else
                {
                    report.RemoveKey("Visual");
                }

                //8. Stats codes
                //- simple copies
                report.AddText(_BOEnv.InputLayer.AreaUnits.PluralName, "GrossAreaUnit");
                report.AddText(_BOEnv.InputLayer.AreaUnits.PluralName, "BuildableAreaUnit");
                report.AddText(_BOEnv.InputLayer.AreaUnits.PluralName, "DifferenceAreaUnit");

                // The statistics tables are filled whatever the execution level, because their
                // template keys are not removed above.
                MakeDUQuantityRows(report);
                MakeCommercialFloorRows(report);
                MakeCommercialBuildingRows(report);
                MakeBuildableAreaRows(report);
                MakeExceptionRows(report);
            }
            catch (System.Exception ex)
            {
                // A failure anywhere in step 3 is shown to the user and then ignored. Execution
                // falls through to SaveReport, so a partly filled report is still written and its
                // path returned.
                System.Windows.Forms.MessageBox.Show(ex.Message + "\n\n" + ex.StackTrace, "Error Creating Report", System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Exclamation);
            }

            // Saving runs after both a successful fill and a caught failure.
            report.SaveReport();

            // The returned path matches the file name given to the HTMLReport constructor above.
            return Path.Combine(Folder, "Report.htm");
        }

        /// <summary>
        /// Emits one row per land-use rule: use code, residential measure, non-residential measure
        /// and composite efficiency percent. It returns the same rows joined by newlines, which
        /// MakeReport does not use.
        /// </summary>
        private string MakeDensityRuleRows(HTMLReport report)
        {
            string sRow = null;
            string sRow2 = null;
            string sReturn = null;

            ///<b>Development Rules Markup</b>
            sReturn = "";
            foreach (LandUseParameter Param in _BOEnv.LandUseRules)
            {
                sRow2 = "<tr><td class=\"TableBodyText\">" + StringMod.ToHTML(Param.UseCode) + "</td>";

                sRow = StringMod.ToHTML(Param.ResidentialMeasurementString);
                // A measurement text of exactly "None" after HTML conversion becomes a
                // non-breaking space, so the cell shows blank but keeps its border.
                if (sRow == "None")
                    sRow = "&nbsp;";
                sRow2 += "<td class=\"TableBodyNumber\">" + sRow + "</td>";

                sRow = StringMod.ToHTML(Param.NonResidentialMeasurementString);
                if (sRow == "None")
                    sRow = "&nbsp;";
                sRow2 += "<td class=\"TableBodyNumber\">" + sRow + "</td>";
                sRow2 += "<td class=\"TableBodyNumber\">" + Param.CompositeBuildoutEfficiencyPercent.ToString() + "</td>";
                sRow2 += "</tr>";
                
                // Every row is placed ahead of the DensityRuleRows marker in the template.
                report.InsertMarkupBefore(sRow2, "DensityRuleRows");

                sReturn += sRow2 + System.Environment.NewLine;
            }

            return sReturn;
        }

        /// <summary>
        /// For each rule with MixedUseBuildings set, writes a header row spanning four columns,
        /// then one row per mixed use.
        /// </summary>
        private string MakeMixedUseRows(HTMLReport report)
        {
            string sRow = null;
            string sReturn = null;
            bool bFirst = false;

            ///<b>Mixed Use Markup</b>
            sReturn = "";
            foreach (LandUseParameter Param in _BOEnv.LandUseRules)
            {
                if (Param.MixedUseBuildings)
                {
                    // bFirst is reset for each rule so that only the first row of each group
                    // carries the spanning cell.
                    bFirst = true;
                    sRow = "<tr><td colspan=\"4\" class=\"TableBodyText\">" + StringMod.ToHTML(Param.UseCode) + "</td></tr>";
                    report.InsertMarkupBefore(sRow, "MixedUseRows");

                    sReturn += sRow + System.Environment.NewLine;
                    foreach (MixedUseBuildingParameter MParam in Param.MixedUses)
                    {
                        sRow = "<tr>";
                        if (bFirst)
                        {
                            // The empty leading cell spans all of the rule's mixed uses. For
                            // example, three mixed uses give rowspan="3" on the first row, and the
                            // next two rows have only three cells each.
                            sRow += "<td rowspan=\"" + StringMod.ToHTML(Param.MixedUses.Count.ToString()) + "\"></td>";
                            bFirst = false;
                        }
                        sRow += "<td class=\"TableBodyText\">" + StringMod.ToHTML(MParam.UseCode) + "</td>";
                        sRow += "<td class=\"TableBodyNumber\">" + StringMod.ToHTML(MParam.UsePercent.ToString()) + "</td>";
                        sRow += "<td class=\"TableBodyNumber\">" + StringMod.ToHTML(MParam.DwellingUnitsFloorArea.ToString()) + "</td>";
                        sRow += "</tr>";
                        report.InsertMarkupBefore(sRow, "MixedUseRows");

                        sReturn += sRow + System.Environment.NewLine;
                    }
                }
            }

            return sReturn;
        }

        /// <summary>
        /// One row per rule showing dwelling units per building, footprint area and floors per
        /// building.
        /// </summary>
        private string MakeBuildingInfoRows(HTMLReport report)
        {
            string sRow = null;
            string sReturn = null;

            ///<b>Building Parameters Markup</b>
            sReturn = "";
            foreach (LandUseParameter Param in _BOEnv.LandUseRules)
            {
                sRow = "<tr><td class=\"TableBodyText\">" + StringMod.ToHTML(Param.UseCode) + "</td>";
                sRow += "<td class=\"TableBodyNumber\">" + StringMod.ToHTML(Param.DwellingUnitsPerBuilding.ToString()) + "</td>";
                sRow += "<td class=\"TableBodyNumber\">" + StringMod.ToHTML(Param.BuildingFootprintArea.ToString()) + "</td>";
                sRow += "<td class=\"TableBodyNumber\">" + StringMod.ToHTML(Param.FloorsPerBuilding.ToString()) + "</td>";
                sRow += "</tr>";
                report.InsertMarkupBefore(sRow, "BuildingInfoRows");

                sReturn += sRow + System.Environment.NewLine;
            }

            return sReturn;
        }

        /// <summary>
        /// One row per constraint layer, marking density transfer as the literal text yes or no.
        /// </summary>
        private string MakeConstraintRows(HTMLReport report)
        {
            string sReturn = null;
            string sRow = null;

            ///<b>Constraint Markup<b>
            sReturn = "";
            foreach (ConstraintLayerParameter Param in _BOEnv.ConstraintLayers)
            {
                sRow = "<tr><td class=\"TableBodyText\">" + StringMod.ToHTML(Param.LayerName) + "</td><td class=\"TableBodyText\">";
                if (Param.AllowDensityTransfer)
                    sRow += "yes";
                else
                    sRow += "no";
                sRow += "</td></tr>";

                report.InsertMarkupBefore(sRow, "ConstraintRows");
                sReturn += sRow + System.Environment.NewLine;
            }

            return sReturn;
        }

        /// <summary>
        /// The cells hold the attribute (field) names configured on each building layer, not values
        /// read from features.
        /// </summary>
        private string MakeExistingBuildingRows(HTMLReport report)
        {
            string sReturn = null;
            string sRow = null;

            ///<b>Existing Building Markup</b>
            sReturn = "";
            foreach (BuildingLayerParameter Param in _BOEnv.ExistingBuildingLayers) 
            {
                sRow = "<tr><td class=\"TableBodyText\">" + StringMod.ToHTML(Param.LayerName) + "</td>";
                sRow += "<td class=\"TableBodyNumber\">" + StringMod.ToHTML(Param.DwelllingUnitsAttribute) + "</td>";
                sRow += "<td class=\"TableBodyNumber\">" + StringMod.ToHTML(Param.FloorAreaAttribute) + "</td>";
                sRow += "</tr>";
                report.InsertMarkupBefore(sRow, "ExistingBuildingRows");
                sReturn += sRow + System.Environment.NewLine;
            }

            return sReturn;
        }

        /// <summary>
        /// One row per rule with minimum separation, layout pattern, roads layer and road setback.
        /// </summary>
        private string MakeSpatialRows(HTMLReport report)
        {
            string sReturn = null;
            string sRow = null;

            ///<b>Spatial Parameters Markup</b>
            sReturn = "";
            foreach (LandUseParameter Param in _BOEnv.LandUseRules)
            {
                sRow = "<tr><td class=\"TableBodyText\">" + StringMod.ToHTML(Param.UseCode) + "</td>";
                sRow += "<td class=\"TableBodyNumber\">" + StringMod.ToHTML(Param.MinimumBuildingSeparation.ToString()) + "</td>";
                sRow += "<td class=\"TableBodyText\">" + StringMod.ToHTML(Param.SpatialLayoutPatternString) + "</td>";
                
                // The roads cell is left blank when the rule has no roads parameter or that
                // parameter has no feature layer.
                if (Param.SpatialLayoutRoadsLayer == null || Param.SpatialLayoutRoadsLayer.FeatureLayer == null)
                    sRow += "<td class=\"TableBodyText\">&nbsp;</td>";
                else
                    sRow += "<td class=\"TableBodyText\">" + StringMod.ToHTML(Param.SpatialLayoutRoadsLayer.LayerName) + "</td>";

                sRow += "<td class=\"TableBodyNumber\">" + StringMod.ToHTML(Param.SpatialLayoutRoadSetbackDistance.ToString()) + "</td>";
                sRow += "</tr>";

                report.InsertMarkupBefore(sRow, "SpatialRows");

                sReturn += sRow + System.Environment.NewLine;
            }

            return sReturn;
        }

        /// <summary>
        /// Lists the 3D models of each rule, with a thumbnail where one can be read. Rules with no
        /// models produce no rows at all.
        /// </summary>
        private string MakeVisualRows(HTMLReport report)
        {
            string sReturn = null;
            string sRow = null;
            bool bFirst = false;
            ModelInfo mi = null;
            Stream stream = null;

            ///<b>Visual Markup</b>
            sReturn = "";
            foreach (LandUseParameter uParam in _BOEnv.LandUseRules)
            {
                // bFirst is reset per rule, so the spanning cell goes on the first model of that
                // rule with a non-empty path.
                bFirst = true;
                if (uParam.DDDModels.Count > 0)
                {
                    sRow = "<tr><td colspan=\"3\" class=\"TableBodyText\">" + StringMod.ToHTML(uParam.UseCode) + "</td></tr>";
                    report.InsertMarkupBefore(sRow, "VisualRows");

                    sReturn += sRow + System.Environment.NewLine;
                    foreach (DDDModelParameter mParam in uParam.DDDModels )
                    {
                        // Models with an empty path are skipped and add no row.
                        if (mParam.ModelPath.Length > 0)
                        {
                            sRow = "<tr>";
                            if (bFirst)
                            {
                                // The span is set to the rule's full DDDModels count.
                                sRow += "<td rowspan=\"" + StringMod.ToHTML(uParam.DDDModels.Count.ToString()) + "\"></td>";
                                bFirst = false;
                            }

                            //model thumb
                            mi = new ModelInfo(mParam.ModelPath);
                            // When a thumbnail exists, it is encoded as JPEG into memory and
                            // registered under the model name plus ".jpg". The img tag refers to
                            // that same name.
                            if (mi.Thumb != null)
                            {
                                stream = new MemoryStream();
                                mi.Thumb.Save(stream, System.Drawing.Imaging.ImageFormat.Jpeg);
                                report.AddFile(mi.Name + ".jpg", stream);
                                // The stream is handed to the report here and not closed; only the
                                // local reference is dropped.
                                stream = null;

                                sRow += "<td><img src=\"" + StringMod.ToHTML(mi.Name) + ".jpg\" /></td>";
                            }
                            else
                            {
                                // An empty cell keeps the column count the same when no thumbnail
                                // exists.
                                sRow += "<td> </td>";
                            }
                            mi = null;

                            sRow += "<td class=\"TableBodyText\">" + StringMod.ToHTML(mParam.ModelPath) + "</td>";
                            sRow += "</tr>";
                            report.InsertMarkupBefore(sRow, "VisualRows");

                            sReturn += sRow + System.Environment.NewLine;
                        }
                    }
                }
            }

            return sReturn;
        }

        /// <summary>
        /// Dwelling-unit table: numeric, spatial, numeric minus spatial and existing counts, then a
        /// Total row. The numeric and existing values are integers, while the spatial value is a
        /// double shown with format "0.#". For example, numeric 12 and spatial 9.5 print "12",
        /// "9.5" and "2.5", and a spatial value of 3.0 prints "3".
        /// </summary>
        private string MakeDUQuantityRows(HTMLReport report)
        {
            int iTotalNumerC = 0;
            int iTotalExistingC = 0;
            double iTotalSpatialC = 0.0;

            string sRow = null;
            string sReturn = null;

            ///<b>Statistics</b>
            sReturn = "";
            foreach (LandUseParameter Param in _BOEnv.LandUseRules)
            {
                iTotalNumerC += Param.Statistics.NumericDwellingUnits;
                iTotalSpatialC += Param.Statistics.SpatialDwellingUnits;
                iTotalExistingC += Param.Statistics.ExistingDwellingUnits;

                sRow = "<tr><td class=\"TableBodyText\">" + StringMod.ToHTML(Param.UseCode) + "</td>";
                sRow += "<td class=\"TableBodyNumber\">" + StringMod.ToHTML(Param.Statistics.NumericDwellingUnits.ToString()) + "</td>";
                sRow += "<td class=\"TableBodyNumber\">" + StringMod.ToHTML(Param.Statistics.SpatialDwellingUnits.ToString("0.#")) + "</td>";
                sRow += "<td class=\"TableBodyNumber\">" + StringMod.ToHTML((Convert.ToDouble(Param.Statistics.NumericDwellingUnits) - Param.Statistics.SpatialDwellingUnits).ToString("0.#")) + "</td>";
                sRow += "<td class=\"TableBodyNumber\">" + StringMod.ToHTML(Param.Statistics.ExistingDwellingUnits.ToString()) + "</td>";                sRow += "</tr>";

                report.InsertMarkupBefore(sRow, "DUQuantityRows");
                sReturn += sRow + System.Environment.NewLine;
            }

            //build total row
            sRow = "<tr><td class=\"TableTotal\">Total</td>";
            sRow += "<td class=\"TableTotal\">" + StringMod.ToHTML(iTotalNumerC.ToString()) + "</td>";
            sRow += "<td class=\"TableTotal\">" + StringMod.ToHTML(iTotalSpatialC.ToString("0.#")) + "</td>";
            // The total difference is total numeric minus total spatial, which equals the sum of
            // the per-rule differences before formatting.
            sRow += "<td class=\"TableTotal\">" + StringMod.ToHTML((Convert.ToDouble(iTotalNumerC) - iTotalSpatialC).ToString("0.#")) + "</td>";
            sRow += "<td class=\"TableTotal\">" + StringMod.ToHTML(iTotalExistingC.ToString()) + "</td>";
            sRow += "</tr>";

            // The Total row is inserted last, so it comes after the per-rule rows at the marker.
            report.InsertMarkupBefore(sRow, "DUQuantityRows");
            sReturn += sRow;

            return sReturn;
        }

        /// <summary>
        /// Floor-area table with the same column layout as the dwelling-unit table. Values are
        /// rounded to three decimals with Math.Round.
        /// </summary>
        private string MakeCommercialFloorRows(HTMLReport report)
        {
            double iTotalNumerC = 0.0;
            double iTotalSpatialC = 0.0;
            double iTotalExistingC = 0.0;

            string sRow = null;
            string sReturn = null;

            sReturn = "";
            foreach (LandUseParameter Param in _BOEnv.LandUseRules)
            {
                iTotalNumerC += Param.Statistics.NumericFloorArea;
                iTotalSpatialC += Param.Statistics.SpatialFloorArea;
                iTotalExistingC += Param.Statistics.ExistingFloorArea;

                sRow = "<tr><td class=\"TableBodyText\">" + StringMod.ToHTML(Param.UseCode) + "</td>";
                sRow += "<td class=\"TableBodyNumber\">" + StringMod.ToHTML(Math.Round(Param.Statistics.NumericFloorArea, 3).ToString()) + "</td>";
                sRow += "<td class=\"TableBodyNumber\">" + StringMod.ToHTML(Math.Round(Param.Statistics.SpatialFloorArea, 3).ToString()) + "</td>";
                sRow += "<td class=\"TableBodyNumber\">" + StringMod.ToHTML(Math.Round(Param.Statistics.NumericFloorArea - Param.Statistics.SpatialFloorArea, 3).ToString()) + "</td>";
                sRow += "<td class=\"TableBodyNumber\">" + StringMod.ToHTML(Math.Round(Param.Statistics.ExistingFloorArea, 3).ToString()) + "</td>";
                sRow += "</tr>";
                              
                report.InsertMarkupBefore(sRow, "CommercialFloorRows");
                sReturn += sRow + System.Environment.NewLine;
            }
            sRow = "<tr><td class=\"TableTotal\">Total</td>";
            // Totals are summed from unrounded values and rounded only at the end, so a total can
            // differ from the sum of the cells shown. For example, two rules of 0.0004 each show
            // 0, while their total shows 0.001.
            sRow += "<td class=\"TableTotal\">" + StringMod.ToHTML(Math.Round(iTotalNumerC, 3).ToString()) + "</td>";
            sRow += "<td class=\"TableTotal\">" + StringMod.ToHTML(Math.Round(iTotalSpatialC, 3).ToString()) + "</td>";
            sRow += "<td class=\"TableTotal\">" + StringMod.ToHTML(Math.Round(iTotalNumerC - iTotalSpatialC, 3).ToString()) + "</td>";
            sRow += "<td class=\"TableTotal\">" + StringMod.ToHTML(Math.Round(iTotalExistingC, 3).ToString()) + "</td>";
            sRow += "</tr>";

            report.InsertMarkupBefore(sRow, "CommercialFloorRows");
            sReturn += sRow;

            return sReturn;
        }

        /// <summary>
        /// Building-count table. Totals accumulate in doubles, and a whole double prints without
        /// decimals, so the Total row looks like the integer cells.
        /// </summary>
        private string MakeCommercialBuildingRows(HTMLReport report)
        {
            double iTotalNumerC = 0.0;
            double iTotalSpatialC = 0.0;
            double iTotalExistingC = 0.0;

            String sRow = null;
            string sReturn = null;

            sReturn = "";
            foreach (LandUseParameter Param in _BOEnv.LandUseRules)
            {
                iTotalNumerC += Param.Statistics.NumericBuildings;
                iTotalSpatialC += Param.Statistics.SpatialBuildings;
                iTotalExistingC += Param.Statistics.ExistingBuildings;

                sRow = "<tr><td class=\"TableBodyText\">" + StringMod.ToHTML(Param.UseCode) + "</td>";
                sRow += "<td class=\"TableBodyNumber\">" + StringMod.ToHTML(Param.Statistics.NumericBuildings.ToString()) + "</td>";
                sRow += "<td class=\"TableBodyNumber\">" + StringMod.ToHTML(Param.Statistics.SpatialBuildings.ToString()) + "</td>";
                // This difference prints as is, including negative values, unlike the exception
                // table, which shows 0 instead.
                sRow += "<td class=\"TableBodyNumber\">" + StringMod.ToHTML((Param.Statistics.NumericBuildings - Param.Statistics.SpatialBuildings).ToString()) + "</td>";
                sRow += "<td class=\"TableBodyNumber\">" + StringMod.ToHTML(Param.Statistics.ExistingBuildings.ToString()) + "</td>";
                sRow += "</tr>";

                report.InsertMarkupBefore(sRow, "CommercialBuildingRows");
                sReturn += sRow + System.Environment.NewLine;
            }
            sRow = "<tr><td class=\"TableTotal\">Total</td>";
            sRow += "<td class=\"TableTotal\">" + StringMod.ToHTML(iTotalNumerC.ToString()) + "</td>";
            sRow += "<td class=\"TableTotal\">" + StringMod.ToHTML(iTotalSpatialC.ToString()) + "</td>";
            sRow += "<td class=\"TableTotal\">" + StringMod.ToHTML((iTotalNumerC - iTotalSpatialC).ToString()) + "</td>";
            sRow += "<td class=\"TableTotal\">" + StringMod.ToHTML(iTotalExistingC.ToString()) + "</td>";
            sRow += "</tr>";

            report.InsertMarkupBefore(sRow, "CommercialBuildingRows");
            sReturn += sRow;

            return sReturn;
        }

        /// <summary>
        /// Area table: total area, buildable area and their difference per rule, all rounded to
        /// three decimals, followed by a Total row.
        /// </summary>
        private string MakeBuildableAreaRows(HTMLReport report)
        {
            double dTotalTA = 0.0;
            double dTotalBA = 0.0;
            
            string sRow = null;
            string sReturn = null;
            
            sReturn = "";
            foreach (LandUseParameter Param in _BOEnv.LandUseRules)
            {
                dTotalTA += Param.Statistics.TotalArea;
                dTotalBA += Param.Statistics.BuildableArea;
                
                sRow = "<tr><td class=\"TableBodyText\">" + StringMod.ToHTML(Param.UseCode) + "</td>";
                sRow += "<td class=\"TableBodyNumber\">" + StringMod.ToHTML(Math.Round(Param.Statistics.TotalArea, 3).ToString()) + "</td>";
                sRow += "<td class=\"TableBodyNumber\">" + StringMod.ToHTML(Math.Round(Param.Statistics.BuildableArea, 3).ToString()) + "</td>";
                sRow += "<td class=\"TableBodyNumber\">" + StringMod.ToHTML(Math.Round(Param.Statistics.TotalArea - Param.Statistics.BuildableArea, 3).ToString()) + "</td>";
                sRow += "</tr>";

                report.InsertMarkupBefore(sRow, "BuildableAreaRows");
                sReturn += sRow + System.Environment.NewLine;
            }

            sRow = "<tr><td class=\"TableTotal\">Total</td>";
            sRow += "<td class=\"TableTotal\">" + StringMod.ToHTML(Math.Round(dTotalTA, 3).ToString()) + "</td>";
            sRow += "<td class=\"TableTotal\">" + StringMod.ToHTML(Math.Round(dTotalBA, 3).ToString()) + "</td>";
            sRow += "<td class=\"TableTotal\">" + StringMod.ToHTML(Math.Round(dTotalTA - dTotalBA, 3).ToString()) + "</td>";
            sRow += "</tr>";

            report.InsertMarkupBefore(sRow, "BuildableAreaRows");
            sReturn += sRow;

            return sReturn;
        }

        /// <summary>
        /// Exception table: the shortfall of numeric over spatial dwelling units and buildings, and
        /// the existing buildings over capacity. Any value of zero or below prints as 0.
        /// </summary>
        private string MakeExceptionRows (HTMLReport report)
        {
            string sRow = null;
            string sReturn = null;

            double iTotalDU = 0.0;
            int iTotalBuildings = 0;
            int iTotalExistingBuildings = 0;
            int iBuildings = 0;
            int iExistingBuildings = 0;

            double dDUs = 0.0;
            
            sReturn = "";
            foreach (LandUseParameter Param in _BOEnv.LandUseRules)
            {
                // The dwelling-unit shortfall is computed in double because the spatial count is
                // fractional.
                dDUs = Convert.ToDouble(Param.Statistics.NumericDwellingUnits) - Param.Statistics.SpatialDwellingUnits;
                iBuildings = Param.Statistics.NumericBuildings - Param.Statistics.SpatialBuildings;
                iExistingBuildings = Param.Statistics.ExistingBuildingsExceedCapacity;

                // Totals add the signed per-rule values, so a negative rule offsets positive ones
                // before the total is clamped. For example, rule A with +3 and rule B with -5 show
                // 3 and 0, while the total is -2 and prints 0.
                iTotalDU += dDUs;
                iTotalBuildings += iBuildings;
                iTotalExistingBuildings += iExistingBuildings;

                sRow = "<tr><td class=\"TableBodyText\">" + StringMod.ToHTML(Param.UseCode) + "</td>";
                if (dDUs <= 0)
                    sRow += "<td class=\"TableBodyNumber\">0</td>";
                else
                    sRow += "<td class=\"TableBodyNumber\">" + StringMod.ToHTML(dDUs.ToString("0.#")) + "</td>";
                if (iBuildings <= 0)
                    sRow += "<td class=\"TableBodyNumber\">0</td>";
                else
                    sRow += "<td class=\"TableBodyNumber\">" + StringMod.ToHTML(iBuildings.ToString()) + "</td>";
                if (iExistingBuildings <= 0)
                    sRow += "<td class=\"TableBodyNumber\">0</td>";
                else
                    sRow += "<td class=\"TableBodyNumber\">" + StringMod.ToHTML(iExistingBuildings.ToString()) + "</td>";
                sRow += "</tr>";

                report.InsertMarkupBefore(sRow, "ExceptionRows");
                sReturn += sRow + System.Environment.NewLine;
            }

            sRow = "<tr><td class=\"TableTotal\">Total</td>";
            // The clamp on the total is applied separately from the per-row clamps above.
            if (iTotalDU <= 0)
                sRow += "<td class=\"TableTotal\">0</td>";
            else
                sRow += "<td class=\"TableTotal\">" + StringMod.ToHTML(iTotalDU.ToString("0.#")) + "</td>";
            if (iTotalBuildings <= 0)
                sRow += "<td class=\"TableTotal\">0</td>";
            else
                sRow += "<td class=\"TableTotal\">" + StringMod.ToHTML(iTotalBuildings.ToString()) + "</td>";
            if (iTotalExistingBuildings <= 0)
                sRow += "<td class=\"TableTotal\">0</td>";
            else
                sRow += "<td class=\"TableTotal\">" + StringMod.ToHTML(iTotalExistingBuildings.ToString()) + "</td>";
            sRow += "</tr>";

            report.InsertMarkupBefore(sRow, "ExceptionRows");
            sReturn += sRow;

            return sReturn;
        }

        /// <summary>
        /// Stops at the first rule with MixedUseBuildings set; an empty rule set gives false.
        /// </summary>
        private bool HasMixedUseDesignation()
        {
            foreach (LandUseParameter Param in _BOEnv.LandUseRules)
            {
                if (Param.MixedUseBuildings)
                    return true;
            }
            return false;
        }

        /// <summary>
        /// Returns the unit plural name of the first mixed use found on the first flagged rule that
        /// has any. A flagged rule with no mixed uses is passed over, and an empty string is
        /// returned when nothing is found.
        /// </summary>
        private string GetMixedUseUnit()
        {
            foreach (LandUseParameter Param in _BOEnv.LandUseRules)
            {
                if (Param.MixedUseBuildings)
                {
                    foreach (MixedUseBuildingParameter mParam in Param.MixedUses)
                    {
                        return mParam.DUFloorAreaUnits.PluralName;
                    }
                }
            }
            return "";
        }

        /// <summary>
        /// Escapes and formats plain text for HTML. For example, "a    b" with four spaces becomes
        /// "a &amp;nbsp; &amp;nbsp;b", because each non-overlapping pair of spaces is replaced from
        /// left to right.
        /// </summary>
        protected string HTML(string sText)
        {
            // ">" and "<" are escaped, but "&" is not. A double space becomes a space plus &nbsp;
            // so browsers keep the width. After "\r\n" is replaced, the regex turns any remaining
            // lone "\n" into a break.
            sText = sText.Replace(">", "&gt;").Replace("<", "&lt;").Replace(System.Environment.NewLine, "<br />").Replace("  ", " &nbsp;");
            // The pattern is the regex escape for a newline character, so a "\n" that was not part
            // of System.Environment.NewLine still becomes a break.
            sText = System.Text.RegularExpressions.Regex.Replace(sText, "\\n", "<br />");
            return sText;
        }

        /// <summary>
        /// Copies a file into a folder under its own name and returns that name, whether or not the
        /// copy happened.
        /// </summary>
        protected string CopyImage(string sFromPath, string sToFolder)
        {
            string sImageName = null;
            int iIndex = 0;

            // Only a backslash is treated as a separator, so the name is everything after the last
            // one. A path with no backslash is used whole.
            iIndex = sFromPath.LastIndexOf("\\");
            if (iIndex >= 0)
            {
                sImageName = sFromPath.Substring(iIndex + 1);
            }
            else
            {
                sImageName = sFromPath;
            }

            // The copy needs the source file and the target folder to exist, and the destination
            // must differ from the source when compared without regard to case. An existing target
            // file is overwritten. For example, copying "C:\pics\a.gif" to "D:\out" writes
            // "D:\out\a.gif" and returns "a.gif".
            if (File.Exists(sFromPath) && Directory.Exists(sToFolder) && (sFromPath.ToLower() != Path.Combine(sToFolder, sImageName).ToLower()))
                File.Copy(sFromPath, Path.Combine(sToFolder, sImageName), true);

            return sImageName;
        }

        #endregion
    }
}
