/*
 * Builds a pair of HTML scenario reports, one for the screen and one for printing, by filling
 * named keys in two ScenarioReport objects and then saving both. MakeReport hands off to
 * MakeDetailReport, which reads the user's choices through GetField. For each section it either
 * adds text, markup or an image under a key, or removes that key so the section drops out. The
 * table builders return HTML strings and take the output file name constant, so the screen and
 * print variants differ only in image sizes and print-only CSS classes. Helper methods collect the
 * selected assumptions, indicators, attributes and charts by count-and-index fields, and copy,
 * export or render images into an Images folder beside the reports.
 */
using System;
using System.Collections.Generic;
using System.Collections;
using System.IO;

using Microsoft.VisualBasic;

using ESRI.ArcGIS.Geodatabase;
using ESRI.ArcGIS.Geometry;

using RenmeLix.Utility;

namespace RenmeLix.Analysis
{
	/// <summary>
	/// Creates a report on the user's current scenarios in a Web-based format.
	/// </summary>
	internal class CVScenarioDetailReport : CVReport
	{
		/// <summary>
		/// File name of the screen report. The constant is also a switch label in every table
		/// builder, where it selects the screen variant of a section, so renaming it changes both
		/// the output file and which branch runs.
		/// </summary>
		private const string _sREPORTNAME = "Report.htm";
		/// <summary>
		/// File name of the printable report. As a switch label it selects the variant whose
		/// section toggle icons carry the NOPRINT class and whose chart images are saved at the
		/// smaller print size.
		/// </summary>
		private const string _sPRINTNAME = "PrintReport.htm";
		/// <summary>
		/// The colour strings carry their own double quotes, so they can be joined straight after
		/// color= in a font tag, as the alert markup does.
		/// </summary>
		protected const string _sOrange = "\"#DE8055\"";
		protected const string _sGrey = "\"#D3D6D9\"";
		protected const string _sLightGrey = "\"#DDDDDD\"";

		#region constructors
		/// <summary>
		/// Delegates to the two-argument constructor with an empty name.
		/// </summary>
		public CVScenarioDetailReport(ICVAnalysis analysis)
			: this(analysis, "")
		{
		}
		/// <summary>
		/// Passes the report type ScenarioDetail to the base class together with the analysis and
		/// the name.
		/// </summary>
		public CVScenarioDetailReport(ICVAnalysis analysis, string name) : base(analysis, name, ecv_ReportType.ScenarioDetail)
		{
		}
		#endregion

		#region ICVComponent implementations
		#region constructors
		/// <summary>
		/// The copy is built from the same analysis through the one-argument constructor, so it
		/// starts with an empty name rather than this report's name.
		/// </summary>
		public override ICVReport Clone()
		{
			return new CVScenarioDetailReport(Analysis);
		}
		#endregion
		#endregion

		#region Component overrides
		/// <summary>
		/// Returns the full path of the screen report produced by MakeDetailReport; the print
		/// report is written to the same folder along the way.
		/// </summary>
		protected override string MakeReport(string Folder)
		{
			return MakeDetailReport(Analysis, Folder);
		}
		#endregion

		/// <summary>
		/// Fills both report objects in one pass and then saves them. Every section key is either
		/// given content or removed, for the screen and print copies alike, and the screen report
		/// path is returned. The ReportType field picks the section set. A value other than Detail
		/// or Summary leaves only the title, date, summary, title image, analysis description and
		/// table of contents handling. Calls that write to only one report (PrintURL, GlossaryLink,
		/// the scenario descriptions flag and the scenario lists) are screen-only features.
		/// </summary>
		private string MakeDetailReport(ICVAnalysis Analysis, string sFolder)
		{
			string strTable = null;
			string strImagePath = null;
			// Set once any values or info table is emitted. When it stays false, the ElementReturn
			// key is removed near the end of the Detail branch.
			bool bAssumeErLoop = false;
			int iWidth = 0;

			// Each report object gets the output folder, its own output file name and a second
			// .htm name. The two objects must be kept in step, because almost every later call is
			// made on both.
			ScenarioReport ScenarioReport = new ScenarioReport(sFolder, _sREPORTNAME, "ScenarioReport.htm");
			ScenarioReport PrintScenarioReport = new ScenarioReport(sFolder, _sPRINTNAME, "ScenarioReport_Print.htm");

			// Stores the analysis in the field that the table builders read for alerts, categories
			// and the scenario list.
			_Analysis = Analysis;

			// From here on sFolder is the folder the report object reports. Images and the
			// returned path therefore land beside the saved HTML rather than in the caller's
			// folder string.
			sFolder = ScenarioReport.ReportPath;

			// Every copied, exported or rendered image goes into this Images subfolder, and the
			// HTML refers to it by a relative Images path.
			strImagePath = Path.Combine(sFolder, "Images");

			// The name is HTML-encoded before it goes into both the visible title and the document
			// title element.
			ScenarioReport.AddText(_Name.ToHTML(), "ReportTitle");
			PrintScenarioReport.AddText(_Name.ToHTML(), "ReportTitle");

			ScenarioReport.AddMarkup("<title>" + _Name.ToHTML() + "</title>", "doctitle");
			PrintScenarioReport.AddMarkup("<title>" + _Name.ToHTML() + "</title>", "doctitle");

			// Only the screen report gets the link to the print page; the print page has no
			// PrintURL entry.
			ScenarioReport.AddMarkup(StringMod.JavaScriptPath(_sPRINTNAME), "PrintURL");

			// There are four cases, on whether Summary and DateTime are non-blank after trimming.
			// With both set, the date is followed by two line breaks and then the summary. With
			// only DateTime, the date stands alone and the description key is removed. With only
			// Summary, the summary appears without a date. With neither, the whole summary section
			// and its table-of-contents entry are removed. The date shown is the current time at
			// report creation.
			if (GetField("Summary").Trim() != "" && GetField("DateTime").Trim() != "")
			{
				// Added as markup rather than text, because the encoded date is followed by
				// literal br tags that must not be escaped.
				ScenarioReport.AddMarkup(((System.DateTime.Now.ToLongDateString()) + " " + System.DateTime.Now.ToShortTimeString()).ToHTML() + "<br /><br />", "ReportDate");
				ScenarioReport.AddText(GetField("Summary").Trim(), "ReportDescription");

				PrintScenarioReport.AddMarkup(((System.DateTime.Now.ToLongDateString()) + " " + System.DateTime.Now.ToShortTimeString()).ToHTML() + "<br /><br />", "ReportDate");
				PrintScenarioReport.AddText(GetField("Summary").Trim(), "ReportDescription");

			}
			else if (GetField("Summary").Trim() == "" && GetField("DateTime").Trim() != "")
			{
				ScenarioReport.AddText((System.DateTime.Now.ToLongDateString() + " " + System.DateTime.Now.ToShortTimeString()).ToHTML(), "ReportDate");
				ScenarioReport.RemoveKey("ReportDescription");

				PrintScenarioReport.AddText((System.DateTime.Now.ToLongDateString() + " " + System.DateTime.Now.ToShortTimeString()).ToHTML(), "ReportDate");
				PrintScenarioReport.RemoveKey("ReportDescription");
			}
			else if (GetField("Summary").Trim() != "" && GetField("DateTime").Trim() == "")
			{
				ScenarioReport.AddText(GetField("Summary").Trim(), "ReportDescription");
				ScenarioReport.RemoveKey("DateTime");

				PrintScenarioReport.AddText(GetField("Summary").Trim(), "ReportDescription");
				PrintScenarioReport.RemoveKey("DateTime");

			}
			else
			{
				ScenarioReport.RemoveKey("ReportSummary");
				ScenarioReport.RemoveKey("TOCReportSummary");

				PrintScenarioReport.RemoveKey("ReportSummary");
				PrintScenarioReport.RemoveKey("TOCReportSummary");
			}

			// CopyImage is called once per report, so the same file is copied into the Images
			// folder twice; the second copy overwrites the first.
			if (GetField("TitleImage") != "")
			{
				ScenarioReport.AddImage(@"Images\" + CopyImage(GetField("TitleImage"), strImagePath), _Name, "ReportTitleImage");
				PrintScenarioReport.AddImage(@"Images\" + CopyImage(GetField("TitleImage"), strImagePath), _Name, "ReportTitleImage");
			}
			else
			{
				ScenarioReport.RemoveKey("ReportTitleImage");
				PrintScenarioReport.RemoveKey("ReportTitleImage");
			}

			if (GetField("AnalysisDescription") != "")
			{
				ScenarioReport.AddText(GetField("AnalysisDescription"), "AnalysisDescription");
				PrintScenarioReport.AddText(GetField("AnalysisDescription"), "AnalysisDescription");

			}
			else
			{
				// With no analysis description, the whole DescribeAnalysis section is removed, not
				// just the text slot.
				ScenarioReport.RemoveKey("DescribeAnalysis");
				PrintScenarioReport.RemoveKey("DescribeAnalysis");
			}

			// The glossary link exists only in the screen report, so only that report loses the
			// key when Glossary is blank.
			if (GetField("Glossary") == "")
			{
				ScenarioReport.RemoveKey("GlossaryLink");
			}

			// A blank TOC field drops the table of contents from both outputs. The individual TOC
			// entries removed later then refer to a list that is already gone.
			if (GetField("TOC") == "")
			{
				ScenarioReport.RemoveKey("TableOfContents");
				PrintScenarioReport.RemoveKey("TableOfContents");
			}

			// The Detail layout shows per-scenario values, maps, 3D views, images, alerts and
			// charts. The attribute section and the plain scenario listing are always removed in
			// this branch.
			if (GetField("ReportType") == "Detail")
			{
				// Width is parsed with Int32.Parse, so a non-numeric value throws FormatException.
				// A blank field means 0, which later selects the default-size map export.
				if (GetField("Width") != "")
				{
					iWidth = System.Int32.Parse(GetField("Width"));
				}
				else
				{
					iWidth = 0;
				}

				// Only the literal T turns this on; any other value, including blank, writes
				// false. The line is a JavaScript variable declaration placed into the screen
				// report only.
				if (GetField("ScenarioDescriptions") == "T")
				{
					ScenarioReport.AddMarkup("var _bIncludeDescriptions = true", "IncludeScenarioDescriptions");
				}
				else
				{
					ScenarioReport.AddMarkup("var _bIncludeDescriptions = false", "IncludeScenarioDescriptions");
				}

				// Fills the hidden scenario inputs and the left and right scenario and map
				// drop-downs. The print report is passed in but never written to.
				PopulateScenarioNames(ScenarioReport, PrintScenarioReport);

				// Each scenario gets two exported map images. The print copy, named
				// scenario_map_print.jpg, is exported with 300 as the last argument. The screen
				// copy, scenario_map.jpg, uses the requested width, or the shorter overload when
				// the width is 0 or less. Convert.ToInt16 throws OverflowException for widths
				// above 32767.
				if (GetField("IncludeMaps") != "")
				{
					foreach (ICVScenario scenario in Analysis.Scenarios)
					{
						ArcHelper.ExportDataframe(this.Analysis, scenario.Name, Path.Combine(strImagePath, scenario.Name + "_map_print.jpg"), 0, 300);

						if (iWidth > 0)
						{
							ArcHelper.ExportDataframe(this.Analysis, scenario.Name, Path.Combine(strImagePath, scenario.Name + "_map.jpg"), 0, System.Convert.ToInt16(iWidth));
						}
						else
						{
							ArcHelper.ExportDataframe(this.Analysis, scenario.Name, Path.Combine(strImagePath, scenario.Name + "_map.jpg"));
						}
					}
				}
				else
				{
					ScenarioReport.RemoveKey("ScenarioMaps");
					PrintScenarioReport.RemoveKey("ScenarioMaps");
				}

				// Left 3D view: the caption label is kept only when a caption is given. The
				// caption is still passed to AddImage even when it is blank.
				if (GetField("Left3DPath") != "")
				{
					if (GetField("Left3DCaption") != "")
					{
						ScenarioReport.AddText(GetField("Left3DCaption").ToHTML(), "3DLabel1");
						PrintScenarioReport.AddText(GetField("Left3DCaption").ToHTML(), "3DLabel1");
					}
					else
					{
						ScenarioReport.RemoveKey("3DLabel1");
						PrintScenarioReport.RemoveKey("3DLabel1");
					}

					ScenarioReport.AddImage("Images/" + CopyImage(GetField("Left3DPath"), strImagePath), GetField("Left3DCaption"), "3DView1");
					PrintScenarioReport.AddImage("Images/" + CopyImage(GetField("Left3DPath"), strImagePath), GetField("Left3DCaption"), "3DView1");

				}
				else
				{
					ScenarioReport.RemoveKey("3DLabel1");
					ScenarioReport.RemoveKey("3DView1");

					PrintScenarioReport.RemoveKey("3DLabel1");
					PrintScenarioReport.RemoveKey("3DView1");
				}

				if (GetField("LeftImagePath") != "")
				{
					if (GetField("LeftImageCaption") != "")
					{
						ScenarioReport.AddText(GetField("LeftImageCaption").ToHTML(), "ImageLabel1");
						PrintScenarioReport.AddText(GetField("LeftImageCaption").ToHTML(), "ImageLabel1");
					}
					else
					{
						ScenarioReport.RemoveKey("ImageLabel1");
						PrintScenarioReport.RemoveKey("ImageLabel1");
					}

					ScenarioReport.AddImage("Images/" + CopyImage(GetField("LeftImagePath"), strImagePath), GetField("LeftImageCaption"), "Image1");
					PrintScenarioReport.AddImage("Images/" + CopyImage(GetField("LeftImagePath"), strImagePath), GetField("LeftImageCaption"), "Image1");
				}
				else
				{
					ScenarioReport.RemoveKey("ImageLabel1");
					ScenarioReport.RemoveKey("Image1");

					PrintScenarioReport.RemoveKey("ImageLabel1");
					PrintScenarioReport.RemoveKey("Image1");
				}

				// The right-hand 3D view and image are offered only when there are at least two
				// scenarios. With one scenario both right-hand slots are removed, whatever the
				// Right fields hold.
				if (Analysis.Scenarios.Count > 1)
				{
					if (GetField("Right3DPath") != "")
					{
						if (GetField("Right3DCaption") != "")
						{
							ScenarioReport.AddText(GetField("Right3DCaption").ToHTML(), "3DLabel2");
							PrintScenarioReport.AddText(GetField("Right3DCaption").ToHTML(), "3DLabel2");
						}
						else
						{
							ScenarioReport.RemoveKey("3DLabel2");
							PrintScenarioReport.RemoveKey("3DLabel2");
						}
						ScenarioReport.AddImage("Images/" + CopyImage(GetField("Right3DPath"), strImagePath), GetField("Right3DCaption"), "3DView2");
						PrintScenarioReport.AddImage("Images/" + CopyImage(GetField("Right3DPath"), strImagePath), GetField("Right3DCaption"), "3DView2");
						
					}
					else
					{
						ScenarioReport.RemoveKey("3DLabel2");
						ScenarioReport.RemoveKey("3DView2");

						PrintScenarioReport.RemoveKey("3DLabel2");
						PrintScenarioReport.RemoveKey("3DView2");
					}

					if (GetField("RightImagePath") != "")
					{
						if (GetField("RightImageCaption") != "")
						{
							ScenarioReport.AddText(GetField("RightImageCaption").ToHTML(), "ImageLabel2");
							PrintScenarioReport.AddText(GetField("RightImageCaption").ToHTML(), "ImageLabel2");
						}
						else
						{
							ScenarioReport.RemoveKey("ImageLabel2");
							PrintScenarioReport.RemoveKey("ImageLabel2");
						}

						ScenarioReport.AddImage("Images/" + CopyImage(GetField("RightImagePath"), strImagePath), GetField("RightImageCaption"), "Image2");
						PrintScenarioReport.AddImage("Images/" + CopyImage(GetField("RightImagePath"), strImagePath), GetField("RightImageCaption"), "Image2");
					}
					else
					{
						ScenarioReport.RemoveKey("ImageLabel2");
						ScenarioReport.RemoveKey("Image2");

						PrintScenarioReport.RemoveKey("ImageLabel2");
						PrintScenarioReport.RemoveKey("Image2");
					}
				}
				else
				{
					ScenarioReport.RemoveKey("3DLabel2");
					ScenarioReport.RemoveKey("3DView2");

					PrintScenarioReport.RemoveKey("3DLabel2");
					PrintScenarioReport.RemoveKey("3DView2");


					ScenarioReport.RemoveKey("ImageLabel2");
					ScenarioReport.RemoveKey("Image2");

					PrintScenarioReport.RemoveKey("ImageLabel2");
					PrintScenarioReport.RemoveKey("Image2");

				}

				// The Indicators field holds the number of selected indicators, and
				// GetCVIndicators reads that count and the indexed names. The same list is
				// rendered twice, once per output file name, and the print variant differs only in
				// its section icon class.
				if (GetField("Indicators") != "")
				{
					bAssumeErLoop = true;
					ArrayList alIndicators = new ArrayList();

					GetCVIndicators(alIndicators);

					strTable = CreateValueTable(alIndicators, true, _sREPORTNAME);
					ScenarioReport.AddMarkup(strTable, "IndicatorsGrid");

					strTable = CreateValueTable(alIndicators, true, _sPRINTNAME);
					PrintScenarioReport.AddMarkup(strTable, "IndicatorsGrid");
				}
				else
				{
					ScenarioReport.RemoveKey("Indicators");
					ScenarioReport.RemoveKey("TOCIndicators");

					PrintScenarioReport.RemoveKey("Indicators");
					PrintScenarioReport.RemoveKey("TOCIndicators");
				}

				// Assumptions use the same full table as indicators: a values grid plus a
				// description grid with tooltips.
				if (GetField("Assumptions") != "")
				{
					bAssumeErLoop = true;
					ArrayList alAssumptions = new ArrayList();

					GetCVAssumptions(alAssumptions);
					strTable = CreateValueTable(alAssumptions, true, _sREPORTNAME);
					ScenarioReport.AddMarkup(strTable, "AssumptionsGrid");
					
					strTable = CreateValueTable(alAssumptions, true, _sPRINTNAME);
					PrintScenarioReport.AddMarkup(strTable, "AssumptionsGrid");
					
				}
				else
				{
					ScenarioReport.RemoveKey("Assumptions");
					ScenarioReport.RemoveKey("TOCAssumptions");
					
					PrintScenarioReport.RemoveKey("Assumptions");
					PrintScenarioReport.RemoveKey("TOCAssumptions");
				}

				// Alerts appear only if the Alerts field is set and the analysis has at least one
				// alert. TriggeredAlerts wins over AllAlerts when both are set. With neither set,
				// the empty-table placeholder stays and the section is removed below.
				if (GetField("Alerts") != "" && _Analysis.Alerts.Count > 0)
				{
					strTable = "<table></table>";
					if (GetField("TriggeredAlerts") != "")
					{
						strTable = CreateAlertTable(false);
					}
					else if (GetField("AllAlerts") != "")
					{
						strTable = CreateAlertTable(true);
					}

					// CreateAlertTable returns exactly this empty-table string when no alert row
					// qualifies. Comparing against it is how an empty alert list removes the whole
					// section.
					if (strTable != "<table></table>")
					{
						ScenarioReport.AddMarkup(strTable, "ListOfAlerts");
						PrintScenarioReport.AddMarkup(strTable, "ListOfAlerts");
					}
					else
					{
						ScenarioReport.RemoveKey("Alerts");
						ScenarioReport.RemoveKey("TOCAlerts");

						PrintScenarioReport.RemoveKey("Alerts");
						PrintScenarioReport.RemoveKey("TOCAlerts");

					}
				}
				else
				{
					ScenarioReport.RemoveKey("Alerts");
					ScenarioReport.RemoveKey("TOCAlerts");

					PrintScenarioReport.RemoveKey("Alerts");
					PrintScenarioReport.RemoveKey("TOCAlerts");
				}

				// CreateChartTable renders the chart images into the Images folder, at the size
				// that matches each output file name.
				if (GetField("Charts") != "")
				{
					ArrayList alCharts = new ArrayList();

					GetCVCharts(alCharts);

					strTable = CreateChartTable(alCharts, strImagePath, _sREPORTNAME);
					ScenarioReport.AddMarkup(strTable, "ChartsGrid");

					strTable = CreateChartTable(alCharts, strImagePath, _sPRINTNAME);
					PrintScenarioReport.AddMarkup(strTable, "ChartsGrid");
				}
				else
				{
					ScenarioReport.RemoveKey("Charts");
					ScenarioReport.RemoveKey("TOCCharts");

					PrintScenarioReport.RemoveKey("Charts");
					PrintScenarioReport.RemoveKey("TOCCharts");
				}

				// When IncludeMaps is blank, this removes the maps table-of-contents entry along
				// with the section.
				if (GetField("IncludeMaps") == "")
				{
					ScenarioReport.RemoveKey("ScenarioMaps");
					ScenarioReport.RemoveKey("TOCMaps");

					PrintScenarioReport.RemoveKey("ScenarioMaps");
					PrintScenarioReport.RemoveKey("TOCMaps");
				}

				// The 3D section heading goes only when both sides are blank. With one side set,
				// the section stays and only the other slot was removed above.
				if (GetField("Left3DPath") == "" && GetField("Right3DPath") == "")
				{
					ScenarioReport.RemoveKey("3DView");
					ScenarioReport.RemoveKey("TOC3D");

					PrintScenarioReport.RemoveKey("3DView");
					PrintScenarioReport.RemoveKey("TOC3D");
				}

				if (GetField("LeftImagePath") == "" && GetField("RightImagePath") == "")
				{
					ScenarioReport.RemoveKey("Images");
					ScenarioReport.RemoveKey("TOCImages");

					PrintScenarioReport.RemoveKey("Images");
					PrintScenarioReport.RemoveKey("TOCImages");
				}

				// ElementReturn is kept whenever the indicators or assumptions table was produced.
				if (bAssumeErLoop == false)
				{
					ScenarioReport.RemoveKey("ElementReturn");
					PrintScenarioReport.RemoveKey("ElementReturn");
				}

				// The north arrow gif is extracted from embedded resources into the Images folder
				// under the name NorthArrow.gif.
				if (GetField("NorthArrow") != "")
				{
					CVResourceLoader.SaveResource("images.NorthArrow.gif", Path.Combine(strImagePath, "NorthArrow.gif"));

				}
				else
				{
					ScenarioReport.RemoveKey("NorthArrow");

					PrintScenarioReport.RemoveKey("NorthArrow");
				}

				// The Detail layout has no attribute section and no plain scenario list; those
				// appear only in the Summary branch.
				ScenarioReport.RemoveKey("Attributes");
				ScenarioReport.RemoveKey("TOCAttributes");
				ScenarioReport.RemoveKey("AnalysisScenarios");

				PrintScenarioReport.RemoveKey("Attributes");
				PrintScenarioReport.RemoveKey("TOCAttributes");
				PrintScenarioReport.RemoveKey("AnalysisScenarios");
			}
			else if (GetField("ReportType") == "Summary")
			{
				ScenarioReport.RemoveKey("Scenarios");
				ScenarioReport.RemoveKey("3DView");
				ScenarioReport.RemoveKey("TOC3D");
				ScenarioReport.RemoveKey("Images");
				ScenarioReport.RemoveKey("TOCImages");
				ScenarioReport.RemoveKey("ScenarioMaps");
				ScenarioReport.RemoveKey("TOCMaps");
				ScenarioReport.RemoveKey("Charts");
				ScenarioReport.RemoveKey("TOCCharts");
				ScenarioReport.RemoveKey("DetailReport");
				// Only the screen report's key is removed here; the print report has no matching
				// removal.
				ScenarioReport.RemoveKey("IncludeScenarioDescriptions");

				PrintScenarioReport.RemoveKey("Scenarios");
				PrintScenarioReport.RemoveKey("3DView");
				PrintScenarioReport.RemoveKey("TOC3D");
				PrintScenarioReport.RemoveKey("Images");
				PrintScenarioReport.RemoveKey("TOCImages");
				PrintScenarioReport.RemoveKey("ScenarioMaps");
				PrintScenarioReport.RemoveKey("TOCMaps");
				PrintScenarioReport.RemoveKey("Charts");
				PrintScenarioReport.RemoveKey("TOCCharts");
				PrintScenarioReport.RemoveKey("DetailReport");

				// ScenarioInfoList produces the same markup for both outputs, so it is built once
				// and added to each.
				if (GetField("IncludeScenarios") != "")
				{
					strTable = ScenarioInfoList();
					ScenarioReport.AddMarkup(strTable, "ScenarioGrid");
					PrintScenarioReport.AddMarkup(strTable, "ScenarioGrid");

				}
				else
				{
					ScenarioReport.RemoveKey("TOCScenarios");
					ScenarioReport.RemoveKey("AnalysisScenarios");

					PrintScenarioReport.RemoveKey("TOCScenarios");
					PrintScenarioReport.RemoveKey("AnalysisScenarios");
				}

				// Assumptions appear twice: a values grid under AssumptionValues and the
				// category-grouped info table with descriptions under AssumptionsGrid.
				if (GetField("Assumptions") != "")
				{
					bAssumeErLoop = true;
					ArrayList alAssumptions = new ArrayList();

					GetCVAssumptions(alAssumptions);

					strTable = CreateValueTableWithoutDesciptions(alAssumptions, true, _sREPORTNAME);
					ScenarioReport.AddMarkup(strTable, "AssumptionValues");

					strTable = CreateValueTableWithoutDesciptions(alAssumptions, true, _sPRINTNAME);
					PrintScenarioReport.AddMarkup(strTable, "AssumptionValues");

					strTable = AssumptionInfoTable(alAssumptions, _sREPORTNAME);
					ScenarioReport.AddMarkup(strTable, "AssumptionsGrid");

					strTable = AssumptionInfoTable(alAssumptions, _sPRINTNAME);
					PrintScenarioReport.AddMarkup(strTable, "AssumptionsGrid");
				}
				else
				{
					ScenarioReport.RemoveKey("Assumptions");
					ScenarioReport.RemoveKey("TOCAssumptions");

					PrintScenarioReport.RemoveKey("Assumptions");
					PrintScenarioReport.RemoveKey("TOCAssumptions");
				}

				// Indicators follow the same two-part pattern, with the values under
				// IndicatorValues and the info table under IndicatorsGrid.
				if (GetField("Indicators") != "")
				{
					bAssumeErLoop = true;
					ArrayList alIndicators = new ArrayList();

					GetCVIndicators(alIndicators);

					strTable = CreateValueTableWithoutDesciptions(alIndicators, true, _sREPORTNAME);
					ScenarioReport.AddMarkup(strTable, "IndicatorValues");

					strTable = CreateValueTableWithoutDesciptions(alIndicators, true, _sPRINTNAME);
					PrintScenarioReport.AddMarkup(strTable, "IndicatorValues");

					strTable = IndicatorInfoTable(alIndicators, _sREPORTNAME);
					ScenarioReport.AddMarkup(strTable, "IndicatorsGrid");

					strTable = IndicatorInfoTable(alIndicators, _sPRINTNAME);
					PrintScenarioReport.AddMarkup(strTable, "IndicatorsGrid");
				}
				else
				{
					ScenarioReport.RemoveKey("Indicators");
					ScenarioReport.RemoveKey("TOCIndicators");

					PrintScenarioReport.RemoveKey("Indicators");
					PrintScenarioReport.RemoveKey("TOCIndicators");
				}

				// Attributes are shown only in the Summary layout; AttributeInfoTable groups them
				// by layer. The count field is parsed inside GetCVAttributes.
				if (GetField("Attributes") != "")
				{
					bAssumeErLoop = true;
					ArrayList alAttributes = new ArrayList();

					GetCVAttributes(alAttributes);

					strTable = AttributeInfoTable(alAttributes, _sREPORTNAME);
					ScenarioReport.AddMarkup(strTable, "AttributesGrid");

					strTable = AttributeInfoTable(alAttributes, _sPRINTNAME);
					PrintScenarioReport.AddMarkup(strTable, "AttributesGrid");
				}
				else
				{
					ScenarioReport.RemoveKey("Attributes");
					ScenarioReport.RemoveKey("TOCAttributes");

					PrintScenarioReport.RemoveKey("Attributes");
					PrintScenarioReport.RemoveKey("TOCAttributes");
				}

				// Alert handling matches the Detail branch, including the empty-table check.
				if (GetField("Alerts") != "" && _Analysis.Alerts.Count > 0)
				{
					strTable = "<table></table>";
					if (GetField("TriggeredAlerts") != "")
					{
						strTable = CreateAlertTable(false);
					}
					else if (GetField("AllAlerts") != "")
					{
						strTable = CreateAlertTable(true);
					}

					if (strTable != "<table></table>")
					{
						ScenarioReport.AddMarkup(strTable, "ListOfAlerts");
						PrintScenarioReport.AddMarkup(strTable, "ListOfAlerts");
					}
					else
					{
						ScenarioReport.RemoveKey("Alerts");
						ScenarioReport.RemoveKey("TOCAlerts");

						PrintScenarioReport.RemoveKey("Alerts");
						PrintScenarioReport.RemoveKey("TOCAlerts");
					}
				}
				else
				{
					ScenarioReport.RemoveKey("Alerts");
					ScenarioReport.RemoveKey("TOCAlerts");

					PrintScenarioReport.RemoveKey("Alerts");
					PrintScenarioReport.RemoveKey("TOCAlerts");
				}
			}

			// Both files are written only after every key has been set or removed. The returned
			// path is the screen report, although the print file is saved as well.
			ScenarioReport.SaveReport();
			PrintScenarioReport.SaveReport();

			return Path.Combine(sFolder, _sREPORTNAME);
		}

		/// <summary>
		/// Returns an empty string for an empty list. Otherwise the first element decides the
		/// labels by its type and the alerts by its ComponentType, so the list must hold one kind
		/// of element only. The output has two collapsible sections, the values grid and a name and
		/// description grid. Hidden popup divs follow, with ids that match the tooltip calls on
		/// rows that have a description.
		/// </summary>
		private string CreateValueTable(ArrayList alElements, bool bShowAlerts, string sRepName)
		{
			if (alElements.Count == 0)
			{
				return "";
			}

			IList ilRelevantAlerts = null;
			ArrayList alAlerts = new ArrayList();
			bool bIsAlert = false;
			bool bIndicators = false;
			int iColumns = 0;
			string sTd = null;
			string sComponentType = null;
			string sSectionName = null;
			string sDescriptionSection = null;
			string sShortComponentType = null;
			string sHTML = null;
			string sDescription = "";

			if (bShowAlerts)
			{
				// Only alerts for the first element's component type are fetched. Each row then
				// keeps those whose LinkElement is the very same object as the row's element.
				ilRelevantAlerts = _Analysis.Alerts.GetAlerts(((ICVElement)alElements[0]).ComponentType);
			}

			// Any element that is not an indicator is labelled as an assumption. That branch sets
			// bIndicators, which adds the Default column and casts every element to ICVAssumption
			// to read its DefaultLabel.
			if (alElements[0] is ICVIndicator)
			{
				sComponentType = CVResourceLoader.LoadString("str_report_indicator", true);
				sShortComponentType = "_Indctr";
				sSectionName = CVResourceLoader.LoadString("str_report_indicatorsection");
				sDescriptionSection = CVResourceLoader.LoadString("str_report_indicdescsection");
			}
			else
			{
				sComponentType = CVResourceLoader.LoadString("str_report_assumption", true);
				sShortComponentType = "_Asmptn";

				sSectionName = CVResourceLoader.LoadString("str_report_assumptionsection");
				sDescriptionSection = CVResourceLoader.LoadString("str_report_asmptndescsection");

				bIndicators = true;
			}

			// iColumns counts the cells per row and becomes the colspan of the alert message row.
			// Example: an assumption list with 3 scenarios gives 1 name + 1 default + 3 left + 3
			// right + 1 units = 9.
			iColumns = 1;

			sDescription = "<div id=\"" + sSectionName + "CONTAINER\">" + Environment.NewLine;
			sDescription += "<table border=\"0\">" + Environment.NewLine;
			sDescription += "<tr>" + Environment.NewLine;
			sDescription += "<td width=\"5\"></td>" + Environment.NewLine;
			sDescription += "<td class=\"ReportHeading\">" + Environment.NewLine;
			sDescription += "<div onclick=\"toggle('" + sSectionName + "Section')\">" + Environment.NewLine;

			// The screen and print headings differ only in the NOPRINT class on the toggle icon.
			// Any other sRepName adds no heading image or label at all.
			switch (sRepName)
			{
				case _sREPORTNAME:
					{
						sDescription += "<img src=\"Images/Section_minus.gif\" align=\"left\"alt=\"click icon to open or close this section\" id=\"" + sSectionName + "IMG\" />" + sComponentType + "s</div></td>" + Environment.NewLine;
						break;
					}
				case _sPRINTNAME:
					{
						sDescription += "<img src=\"Images/Section_minus.gif\" align=\"left\"alt=\"click icon to open or close this section\" id=\"" + sSectionName + "IMG\" class=\"NOPRINT\"/>" + sComponentType + "s</div></td>" + Environment.NewLine;
						break;
					}
			}

			sDescription += "</tr>" + Environment.NewLine;
			sDescription += "<tr>" + Environment.NewLine;
			sDescription += "<td width=\"5\"></td>" + Environment.NewLine;
			sDescription += "<td>" + Environment.NewLine;
			sDescription += "<div id=\"" + sSectionName + "Section\" name=\"" + sSectionName + "Section\" style=\"display:block\">";
			sDescription += "<table class=\"ReportBody\" border=\"1\" style=\"cursor:default\">" + Environment.NewLine;
			sDescription += "<colgroup>" + Environment.NewLine;
			// Each scenario gets a LEFT and a RIGHT column, built in two separate passes. The
			// order is therefore all LEFT columns, then all RIGHT columns, and the header and data
			// cells below follow the same order.
			sDescription += "\t<col id=\"" + sComponentType + CVResourceLoader.LoadString("str_report_Name") + "\" >";

			if (bIndicators)
			{
				sDescription += "\t<col id=\"" + CVResourceLoader.LoadString("str_report_default") + sShortComponentType + "\" >";
			}
			foreach (ICVScenario scenario in Analysis.Scenarios)
			{
				sDescription += "\t<col id=\"" + scenario.Name + sShortComponentType + CVResourceLoader.LoadString("str_report_LEFT") + "\" >";
			}
			foreach (ICVScenario scenario in Analysis.Scenarios)
			{
				sDescription += "\t<col id=\"" + scenario.Name + sShortComponentType + CVResourceLoader.LoadString("str_report_RIGHT") + "\" >";
			}
			sDescription += "\t<col id=\"" + CVResourceLoader.LoadString("str_report_units") + sShortComponentType + "\" >";
			sDescription += "</colgroup>" + Environment.NewLine;
			sDescription += "\t<tr bgcolor=\"#D3D6D9\">" + Environment.NewLine;
			sDescription += "\t<td><b>" + sComponentType + "</b></td>" + Environment.NewLine;

			if (bIndicators)
			{
				sDescription += "\t<td id=\"" + CVResourceLoader.LoadString("str_report_default") + sShortComponentType + "_Header\"><b>" + CVResourceLoader.LoadString("str_report_default") + "</b></td>" + Environment.NewLine;
				iColumns++;
			}

			foreach (ICVScenario scenario in Analysis.Scenarios)
			{
				sDescription += "\t<td id=\"" + scenario.Name + sShortComponentType + CVResourceLoader.LoadString("str_report_LEFT") + CVResourceLoader.LoadString("str_report_header") + "\"><b>" + scenario.Name + "</b></td>" + Environment.NewLine;
				iColumns++;
			}
			foreach (ICVScenario scenario in Analysis.Scenarios)
			{
				sDescription += "\t<td id=\"" + scenario.Name + sShortComponentType + CVResourceLoader.LoadString("str_report_RIGHT") + CVResourceLoader.LoadString("str_report_header") + "\"><b>" + scenario.Name + "</b></td>" + Environment.NewLine;
				iColumns++;
			}
			sDescription += "\t<td><b>" + CVResourceLoader.LoadString("str_report_units") + "</b></td>" + Environment.NewLine;
			iColumns++;
			sDescription += "\t</tr>" + Environment.NewLine;
			// For each element the alert flag and message buffer are reset first. The row then
			// gets the name cell, with a tooltip only when the description is non-blank, followed
			// by the default for assumptions, the left values, the right values and the units.
			foreach (ICVElement element in alElements)
			{
				bIsAlert = false;
				sHTML = "";
				alAlerts.Clear();

				if (element.Description.Trim() != "")
				{
					sDescription += "\t<tr><td width=\"34%\" onmousemove=\"ShowTooltip(event,'" + element.Name + "')\" onmouseout=\"HideTooltip('" + element.Name + "')\">" + element.Name.ToHTML() + "</td>" + Environment.NewLine;
				}
				else
				{
					sDescription += "\t<tr><td width=\"34%\">" + element.Name.ToHTML() + "</td>" + Environment.NewLine;
				}
				if (bIndicators)
				{
					sDescription += "\t<td>" + StringMod.NumberAsFormattedString(((ICVAssumption)element).DefaultLabel).ToHTML() + "</td>" + Environment.NewLine;
				}

				// Left pass: an active alert colours the value orange, HTML-encodes it and appends
				// one Alert line per active alert per scenario. An alert active in two scenarios
				// therefore adds two message lines. Values with no active alert go in as GetValue
				// returned them.
				foreach (ICVScenario scenario in Analysis.Scenarios)
				{
					sTd = GetValue(element, scenario);
					if (bShowAlerts)
					{
						foreach (ICVAlert alert in ilRelevantAlerts)
						{
							if (object.ReferenceEquals(alert.LinkElement, element))
							{
								if (alert.GetIsActive(scenario))
								{
									sTd = "<font color=" + _sOrange + ">" + sTd.ToHTML() + "</font>";
									sHTML += "Alert: " + alert.UserMessage.ToHTML() + "<br />" + Environment.NewLine;
									bIsAlert = true;

									alAlerts.Add(alert);
								}
							}
						}
					}
					sDescription += "\t<td>" + sTd + "</td>" + Environment.NewLine;
				}
				// The right pass repeats the values with the same colouring but collects no
				// messages, so each message comes only from the left-hand pass.
				foreach (ICVScenario scenario in Analysis.Scenarios)
				{
					sTd = GetValue(element, scenario);
					if (bShowAlerts)
					{
						foreach (ICVAlert alert in ilRelevantAlerts)
						{
							if (object.ReferenceEquals(alert.LinkElement, element))
							{
								if (alert.GetIsActive(scenario))
								{
									sTd = "<font color=" + _sOrange + ">" + sTd.ToHTML() + "</font>";
								}
							}
						}
					}
					sDescription += "\t<td>" + sTd + "</td>" + Environment.NewLine;
				}

				sDescription += "\t<td>" + element.Units.ToHTML() + "</td>" + Environment.NewLine;
				sDescription += "\t</tr>" + Environment.NewLine;
				// The collected messages go in an extra full-width row under the element, indented
				// by an empty cell 10% wide.
				if (bIsAlert)
				{
					sDescription += "\t<tr><td colspan=\"" + iColumns.ToString() + "\">" + Environment.NewLine;
					sDescription += "\t<table class=\"ReportBody\" width=\"100%\" border=\"0\">" + Environment.NewLine;
					sDescription += "\t<tr><td width=\"10%\"></td><td width=\"90%\"><font color=" + _sOrange + ">";
					sDescription += sHTML + "</font></td></tr>" + Environment.NewLine;
					sDescription += "\t</table></td></tr>" + Environment.NewLine;
				}
			}
			sDescription += "</table>" + Environment.NewLine;
			sDescription += "</div>" + Environment.NewLine;
			sDescription += "</td>" + Environment.NewLine;
			sDescription += "</tr>" + Environment.NewLine;
			sDescription += "</table>" + Environment.NewLine;
			sDescription += "</div>" + Environment.NewLine;


			// The second section lists each element's name with its trimmed description. A blank
			// description shows an encoded none marker.
			sDescription += "<div id=\"" + sDescriptionSection + "CONTAINER\">" + Environment.NewLine;
			sDescription += "<table border=\"0\">" + Environment.NewLine;
			sDescription += "<tr>" + Environment.NewLine;
			sDescription += "<td width=\"5\"></td>" + Environment.NewLine;
			sDescription += "<td class=\"ReportHeading\">" + Environment.NewLine;
			sDescription += "<div onclick=\"toggle('" + sDescriptionSection + "Section')\">" + Environment.NewLine;

			switch (sRepName)
			{
				case _sREPORTNAME:
					{
						sDescription += "<img src=\"Images/Section_minus.gif\" align=\"left\"alt=\"click icon to open or close this section\" id=\"" + sDescriptionSection + "IMG\" />" + sComponentType + " " + CVResourceLoader.LoadString("str_report_descriptions") + "</div></td>" + Environment.NewLine;
						break;
					}
				case _sPRINTNAME:
					{
						sDescription += "<img src=\"Images/Section_minus.gif\" align=\"left\"alt=\"click icon to open or close this section\" id=\"" + sDescriptionSection + "IMG\" class=\"NOPRINT\" />" + sComponentType + " " + CVResourceLoader.LoadString("str_report_descriptions") + "</div></td>" + Environment.NewLine;
						break;
					}

			}

			sDescription += "</tr>" + Environment.NewLine;
			sDescription += "<tr>" + Environment.NewLine;
			sDescription += "<td width=\"5\"></td>" + Environment.NewLine;
			sDescription += "<td>" + Environment.NewLine;
			sDescription += "<div id=\"" + sDescriptionSection + "Section\" name=\"" + sDescriptionSection + "Section\" style=\"display:block\">";
			sDescription += "<table class=\"ReportBody\" border=\"1\" width=\"100%\">" + Environment.NewLine;
			sDescription += "\t<tr bgcolor=\"#D3D6D9\">" + Environment.NewLine;
			sDescription += "\t<td style=\"text-align:left\"><b>" + sComponentType + "</b></td>";
			sDescription += "\t<td style=\"text-align:left\"><b>" + CVResourceLoader.LoadString("str_report_description") + "</b></td>";
			foreach (ICVElement element in alElements)
			{
				sHTML = element.Description.Trim();
				if (sHTML == "")
				{
					sHTML = "<none>".ToHTML();
				}

				sDescription += "<tr>" + Environment.NewLine;
				sDescription += "<td width=\"330\">" + element.Name + "</td>" + Environment.NewLine;
				sDescription += "<td>" + sHTML + "</td>" + Environment.NewLine;
				sDescription += "</tr>" + Environment.NewLine;
			}

			sDescription += "</table>" + Environment.NewLine;
			sDescription += "</div>" + Environment.NewLine;
			sDescription += "</td>" + Environment.NewLine;
			sDescription += "</tr>" + Environment.NewLine;
			sDescription += "</table>" + Environment.NewLine;
			sDescription += "</div>" + Environment.NewLine;

			// Each popup div uses the element name as its id, matching the ShowTooltip argument
			// above; the description goes in without encoding.
			foreach (ICVElement element in alElements)
			{
				if (element.Description.Trim() != "")
				{
					sDescription += "<div class=\"popup\" id=\"" + element.Name + "\">" + element.Description + "</div>" + Environment.NewLine;
				}
			}

			return sDescription;
		}

		/// <summary>
		/// Builds the same values grid as CreateValueTable, with the same column layout, colouring
		/// and alert rows. It stops after that first section: there is no description grid and
		/// there are no popup divs. In the Summary report those come from the info table built
		/// right after it.
		/// </summary>
		private string CreateValueTableWithoutDesciptions(ArrayList alElements, bool bShowAlerts, string sRepName)
		{
			if (alElements.Count == 0)
			{
				return "";
			}

			IList ilRelevantAlerts = null;
			ArrayList alAlerts = new ArrayList();
			bool bIsAlert = false;
			bool bIndicators = false;
			int iColumns = 0;
			string sTd = null;
			string sComponentType = null;
			string sSectionName = null;
			string sDescriptionSection = null;
			string sShortComponentType = null;
			string sHTML = null;
			string sDescription = "";

			if (bShowAlerts)
			{
				ilRelevantAlerts = _Analysis.Alerts.GetAlerts(((ICVElement)alElements[0]).ComponentType);
			}

			if (alElements[0] is ICVIndicator)
			{
				sComponentType = CVResourceLoader.LoadString("str_report_indicator", true);
				sShortComponentType = "_Indctr";
				sSectionName = CVResourceLoader.LoadString("str_report_indicatorsection");
				sDescriptionSection = CVResourceLoader.LoadString("str_report_indicdescsection");
			}
			else
			{
				sComponentType = CVResourceLoader.LoadString("str_report_assumption", true);

				sShortComponentType = "_Asmptn";
				sSectionName = CVResourceLoader.LoadString("str_report_assumptionsection");
				sDescriptionSection = CVResourceLoader.LoadString("str_report_asmptndescsection");

				bIndicators = true;
			}

			iColumns = 1;

			sDescription = "<div id=\"" + sSectionName + "CONTAINER\">" + Environment.NewLine;
			sDescription += "<table border=\"0\">" + Environment.NewLine;
			sDescription += "<tr>" + Environment.NewLine;
			sDescription += "<td width=\"5\"></td>" + Environment.NewLine;
			sDescription += "<td class=\"ReportHeading\">" + Environment.NewLine;
			sDescription += "<div onclick=\"toggle('" + sSectionName + "Section')\">" + Environment.NewLine;

			switch (sRepName)
			{
				case _sREPORTNAME:
					{
						sDescription += "<img src=\"Images/Section_minus.gif\" align=\"left\"alt=\"click icon to open or close this section\" id=\"" + sSectionName + "IMG\" />" + sComponentType + "s</div></td>" + Environment.NewLine;
						break;
					}
				case _sPRINTNAME:
					{
						sDescription += "<img src=\"Images/Section_minus.gif\" align=\"left\"alt=\"click icon to open or close this section\" id=\"" + sSectionName + "IMG\" class=\"NOPRINT\"/>" + sComponentType + "s</div></td>" + Environment.NewLine;
						break;
					}

			}

			sDescription += "</tr>" + Environment.NewLine;
			sDescription += "<tr>" + Environment.NewLine;
			sDescription += "<td width=\"5\"></td>" + Environment.NewLine;
			sDescription += "<td>" + Environment.NewLine;
			sDescription += "<div id=\"" + sSectionName + "Section\" name=\"" + sSectionName + "Section\" style=\"display:block\">";
			sDescription += "<table class=\"ReportBody\" border=\"1\" style=\"cursor:default\">" + Environment.NewLine;
			sDescription += "<colgroup>" + Environment.NewLine;
			sDescription += "\t<col id=\"" + sComponentType + CVResourceLoader.LoadString("str_report_Name") + "\" >";
			if (bIndicators)
			{
				sDescription += "\t<col id=\"" + CVResourceLoader.LoadString("str_report_default") + sShortComponentType + "\" >";
			}
			foreach (ICVScenario scenario in Analysis.Scenarios)
			{
				sDescription += "\t<col id=\"" + scenario.Name + sShortComponentType + CVResourceLoader.LoadString("str_report_LEFT") + "\" >";
			}
			foreach (ICVScenario scenario in Analysis.Scenarios)
			{
				sDescription += "\t<col id=\"" + scenario.Name + sShortComponentType + CVResourceLoader.LoadString("str_report_RIGHT") + "\" >";
			}
			sDescription += "\t<col id=\"" + CVResourceLoader.LoadString("str_report_units") + sShortComponentType + "\" >";
			sDescription += "</colgroup>" + Environment.NewLine;

			sDescription += "\t<tr bgcolor=\"#D3D6D9\">" + Environment.NewLine;
			sDescription += "\t<td><b>" + sComponentType + "</b></td>" + Environment.NewLine;
			if (bIndicators)
			{
				sDescription += "\t<td id=\"" + CVResourceLoader.LoadString("str_report_default") + sShortComponentType + "_Header\"><b>" + CVResourceLoader.LoadString("str_report_default") + "</b></td>" + Environment.NewLine;
				iColumns++;
			}
			foreach (ICVScenario scenario in Analysis.Scenarios)
			{
				sDescription += "\t<td id=\"" + scenario.Name + sShortComponentType + CVResourceLoader.LoadString("str_report_LEFT") + CVResourceLoader.LoadString("str_report_header") + "\"><b>" + scenario.Name + "</b></td>" + Environment.NewLine;
				iColumns++;
			}
			foreach (ICVScenario scenario in Analysis.Scenarios)
			{
				sDescription += "\t<td id=\"" + scenario.Name + sShortComponentType + CVResourceLoader.LoadString("str_report_RIGHT") + CVResourceLoader.LoadString("str_report_header") + "\"><b>" + scenario.Name + "</b></td>" + Environment.NewLine;
				iColumns++;
			}
			sDescription += "\t<td><b>" + CVResourceLoader.LoadString("str_report_units") + "</b></td>" + Environment.NewLine;
			iColumns++;
			sDescription += "\t</tr>" + Environment.NewLine;
			foreach (ICVElement element in alElements)
			{
				bIsAlert = false;
				sHTML = "";
				alAlerts.Clear();

				if (element.Description.Trim() != "")
				{
					sDescription += "\t<tr><td width=\"34%\" onmousemove=\"ShowTooltip(event,'" + element.Name + "')\" onmouseout=\"HideTooltip('" + element.Name + "')\">" + element.Name.ToHTML() + "</td>" + Environment.NewLine;
				}
				else
				{
					sDescription += "\t<tr><td width=\"34%\">" + element.Name.ToHTML() + "</td>" + Environment.NewLine;
				}
				if (bIndicators)
				{
					sDescription += "\t<td>" + StringMod.NumberAsFormattedString(((ICVAssumption)element).DefaultLabel).ToHTML() + "</td>" + Environment.NewLine;
				}

				foreach (ICVScenario scenario in Analysis.Scenarios)
				{
					sTd = GetValue(element, scenario);
					if (bShowAlerts)
					{
						foreach (ICVAlert alert in ilRelevantAlerts)
						{
							if (object.ReferenceEquals(alert.LinkElement, element))
							{
								if (alert.GetIsActive(scenario))
								{
									sTd = "<font color=" + _sOrange + ">" + sTd.ToHTML() + "</font>";
									sHTML += "Alert: " + alert.UserMessage.ToHTML() + "<br />" + Environment.NewLine;
									bIsAlert = true;

									alAlerts.Add(alert);
								}
							}
						}
					}
					sDescription += "\t<td>" + sTd + "</td>" + Environment.NewLine;
				}
				foreach (ICVScenario scenario in Analysis.Scenarios)
				{
					sTd = GetValue(element, scenario);
					if (bShowAlerts)
					{
						foreach (ICVAlert alert in ilRelevantAlerts)
						{
							if (object.ReferenceEquals(alert.LinkElement, element))
							{
								if (alert.GetIsActive(scenario))
								{
									sTd = "<font color=" + _sOrange + ">" + sTd.ToHTML() + "</font>";
								}
							}
						}
					}
					sDescription += "\t<td>" + sTd + "</td>" + Environment.NewLine;
				}

				sDescription += "\t<td>" + element.Units.ToHTML() + "</td>" + Environment.NewLine;
				sDescription += "\t</tr>" + Environment.NewLine;
				if (bIsAlert)
				{
					sDescription += "\t<tr><td colspan=\"" + iColumns.ToString() + "\">" + Environment.NewLine;
					sDescription += "\t<table class=\"ReportBody\" width=\"100%\" border=\"0\">" + Environment.NewLine;
					sDescription += "\t<tr><td width=\"10%\"></td><td width=\"90%\"><font color=" + _sOrange + ">";
					sDescription += sHTML + "</font></td></tr>" + Environment.NewLine;
					sDescription += "\t</table></td></tr>" + Environment.NewLine;
				}
			}
			sDescription += "</table>" + Environment.NewLine;
			sDescription += "</div>" + Environment.NewLine;
			sDescription += "</td>" + Environment.NewLine;
			sDescription += "</tr>" + Environment.NewLine;
			sDescription += "</table>" + Environment.NewLine;
			sDescription += "</div>" + Environment.NewLine;

			return sDescription;
		}

		/// <summary>
		/// Builds one row per alert, grouped under Attribute, Indicator and Assumption headings in
		/// that order, with a cell per scenario in a LEFT pass and again in a RIGHT pass. With bAll
		/// false, only alerts active in at least one scenario are kept. Returns the exact
		/// empty-table string when no row qualifies, which the caller tests for.
		/// </summary>
		private string CreateAlertTable(bool bAll)
		{
			bool bIsAlert = false;
			int iColumns = 0;
			string sAlertInfo = null;
			string sAttributeAlerts = "";
			string sIndicatorAlerts = "";
			string sAssumptionAlerts = "";
			string sListOfAlerts = null;

			sListOfAlerts = "<table class=\"ReportBody\" border=\"1\">" + Environment.NewLine;
			sListOfAlerts += "<colgroup>" + Environment.NewLine;
			sListOfAlerts += "\t<col id=\"" + CVResourceLoader.LoadString("str_report_AlertsName") + "\" >";
			// iColumns ends as 1 + 2 × the scenario count, e.g. 5 for two scenarios. It is the
			// colspan of the group heading rows.
			iColumns++;
			foreach (ICVScenario scenario in Analysis.Scenarios)
			{
				sListOfAlerts += "\t<col id=\"" + scenario.Name + CVResourceLoader.LoadString("str_report_Alerts") + CVResourceLoader.LoadString("str_report_LEFT") + "\" >";
				iColumns++;
			}
			foreach (ICVScenario scenario in Analysis.Scenarios)
			{
				sListOfAlerts += "\t<col id=\"" + scenario.Name + CVResourceLoader.LoadString("str_report_Alerts") + CVResourceLoader.LoadString("str_report_RIGHT") + "\" >";
				iColumns++;
			}
			sListOfAlerts += "</colgroup>" + Environment.NewLine;
			sListOfAlerts += "<tr bgcolor=\"#D3D6D9\">" + Environment.NewLine;
			sListOfAlerts += "<td width=\"1*\"><b>Alerts</b></td>";
			foreach (ICVScenario scenario in Analysis.Scenarios)
			{
				sListOfAlerts += "\t<td id=\"" + scenario.Name + CVResourceLoader.LoadString("str_report_Alerts") + CVResourceLoader.LoadString("str_report_LEFT") + CVResourceLoader.LoadString("str_report_header") + "\" width=\"1*\"><b>" + scenario.Name + "</b></td>" + Environment.NewLine;
			}
			foreach (ICVScenario scenario in Analysis.Scenarios)
			{
				sListOfAlerts += "\t<td id=\"" + scenario.Name + CVResourceLoader.LoadString("str_report_Alerts") + CVResourceLoader.LoadString("str_report_RIGHT") + CVResourceLoader.LoadString("str_report_header") + "\"><b>" + scenario.Name + "</b></td>" + Environment.NewLine;
			}
			sListOfAlerts += "</tr>" + Environment.NewLine;
			foreach (ICVAlert alert in _Analysis.Alerts)
			{
				sAlertInfo = "";
				// Starting from bAll means that when all alerts are requested, an alert with no
				// active scenario still gets a row.
				bIsAlert = bAll;

				foreach (ICVScenario scenario in Analysis.Scenarios)
				{
					if (alert.GetIsActive(scenario))
					{
						// The cell text depends on the linked element's type. Active attribute
						// alerts show the alerted records out of all records for that scenario,
						// such as 12 of 40 records. Active indicator and assumption alerts show 1.
						// Inactive cells show 0 of the matching unit, and other component types
						// add no cell.
						switch (alert.LinkElement.ComponentType)
						{
							case ecv_ComponentType.Attribute:
								sAlertInfo += "<td>" + alert.GetAlertRecordCount(scenario) + " of " + alert.GetRecordCount(scenario) + " records</td>";
								break;
							case ecv_ComponentType.Indicator:
								sAlertInfo += "<td>1 indicator</td>";
								break;
							case ecv_ComponentType.Assumption:
								sAlertInfo += "<td>1 assumption</td>";
								break;
						}

						bIsAlert = true;
					}
					else
					{
						switch (alert.LinkElement.ComponentType)
						{
							case ecv_ComponentType.Attribute:
								sAlertInfo += "<td>0 records</td>";
								break;
							case ecv_ComponentType.Indicator:
								sAlertInfo += "<td>0 indicators</td>";
								break;
							case ecv_ComponentType.Assumption:
								sAlertInfo += "<td>0 assumptions</td>";
								break;
						}

					}
				}
				foreach (ICVScenario scenario in Analysis.Scenarios)
				{
					if (alert.GetIsActive(scenario))
					{
						switch (alert.LinkElement.ComponentType)
						{
							case ecv_ComponentType.Attribute:
								sAlertInfo += "<td>" + alert.GetAlertRecordCount(scenario) + " of " + alert.GetRecordCount(scenario) + " records</td>";
								break;
							case ecv_ComponentType.Indicator:
								sAlertInfo += "<td>1 indicator</td>";
								break;
							case ecv_ComponentType.Assumption:
								sAlertInfo += "<td>1 assumption</td>";
								break;
						}

						bIsAlert = true;
					}
					else
					{
						switch (alert.LinkElement.ComponentType)
						{
							case ecv_ComponentType.Attribute:
								sAlertInfo += "<td>0 records</td>";
								break;
							case ecv_ComponentType.Indicator:
								sAlertInfo += "<td>0 indicators</td>";
								break;
							case ecv_ComponentType.Assumption:
								sAlertInfo += "<td>0 assumptions</td>";
								break;
						}

					}
				}
				if (bIsAlert)
				{
					// The finished row holds the alert name with its message in orange below it,
					// then the scenario cells gathered above.
					sAlertInfo = "<tr><td>" + alert.Name.ToHTML() + "<br /><font color=" + _sOrange + ">" + alert.UserMessage.ToHTML() + "</font></td>" + sAlertInfo + "</tr>";

					switch (alert.LinkElement.ComponentType)
					{
						case ecv_ComponentType.Attribute:
							sAttributeAlerts += sAlertInfo + Environment.NewLine;
							break;
						case ecv_ComponentType.Indicator:
							sIndicatorAlerts += sAlertInfo + Environment.NewLine;
							break;
						case ecv_ComponentType.Assumption:
							sAssumptionAlerts += sAlertInfo + Environment.NewLine;
							break;
					}
				}
			}

			// When no group has a row, the sentinel is returned and the header built so far is
			// discarded.
			if (sAttributeAlerts == "" && sIndicatorAlerts == "" && sAssumptionAlerts == "")
			{
				return "<table></table>";
			}

			// Each non-empty group gets a bold heading row spanning every column, placed ahead of
			// its rows.
			if (sAttributeAlerts != "")
			{
				sListOfAlerts += "<tr><td colspan=\"" + Convert.ToString(iColumns) + "\"><b>Attribute Alerts</b></td></tr>" + Environment.NewLine + sAttributeAlerts;
			}
			if (sIndicatorAlerts != "")
			{
				sListOfAlerts += "<tr><td colspan=\"" + Convert.ToString(iColumns) + "\"><b>Indicator Alerts</b></td></tr>" + Environment.NewLine + sIndicatorAlerts;
			}
			if (sAssumptionAlerts != "")
			{
				sListOfAlerts += "<tr><td colspan=\"" + Convert.ToString(iColumns) + "\"><b>Assumption Alerts</b></td></tr>" + Environment.NewLine + sAssumptionAlerts;
			}
			sListOfAlerts += Environment.NewLine + "</table>";
			return sListOfAlerts;
		}

		/// <summary>
		/// Builds one row per chart: a rendered image per scenario, then a combined image of all
		/// scenarios when there are two or more, then the per-scenario images again on the right.
		/// sFolder is the folder the images are saved into, and the img tags use the relative
		/// Images path. One hidden popup div per chart follows the table.
		/// </summary>
		private string CreateChartTable(ArrayList charts, string sFolder, string sRepName)
		{
			CVChartCapturer capturer = null;
			int iColumns = 0;
			string sFileName = null;
			string chartTable = null;
			string sHTML = null;

			chartTable = "<table>" + Environment.NewLine;
			chartTable += "<colgroup>" + Environment.NewLine;
			// The column order mirrors the cells: all LEFT columns, the optional AllScenarios
			// column, then all RIGHT columns.
			foreach (ICVScenario scenario in Analysis.Scenarios)
			{
				chartTable += "\t<col id=\"" + scenario.Name + "_Chart_LEFT\" width=\"50%\">" + Environment.NewLine;
			}
			if (Analysis.Scenarios.Count > 1)
			{
				chartTable += "\t<col id=\"AllScenarios_Chart\" width=\"50%\" >" + Environment.NewLine;
			}
			foreach (ICVScenario scenario in Analysis.Scenarios)
			{
				chartTable += "\t<col id=\"" + scenario.Name + "_Chart_RIGHT\" width=\"50%\" >" + Environment.NewLine;
			}
			chartTable += "</colgroup>" + Environment.NewLine;
			chartTable += "<tr>" + Environment.NewLine;
			foreach (ICVScenario scenario in Analysis.Scenarios)
			{
				chartTable += "\t<td align=\"center\"><b>" + scenario.Name.ToHTML() + "</b></td>";
			}
			if (Analysis.Scenarios.Count > 1)
			{
				chartTable += "\t<td align=\"center\"><b>All Scenarios</b></td>";
			}
			foreach (ICVScenario scenario in Analysis.Scenarios)
			{
				chartTable += "\t<td align=\"center\"><b>" + scenario.Name.ToHTML() + "</b></td>";
			}
			chartTable += "</tr>" + Environment.NewLine;

			foreach (ICVChart chart in charts)
			{
				iColumns = 1;
				sHTML = "<tr>";
				foreach (ICVScenario scenario in Analysis.Scenarios)
				{
					// The capturer from the last scenario pass is the one reused for the combined
					// image below and disposed at the end of the chart's row.
					capturer = new CVChartCapturer(chart);

					switch (sRepName)
					{
						case _sREPORTNAME:
							{
								// File names join the chart and scenario names and pass through
								// StringMod.ValidateName; the name actually used is whatever
								// SaveImage returns. Screen images are 375 by 375 and print images
								// 300 by 300, both PNG, and print names carry a _print suffix.
								sFileName = StringMod.ValidateName(chart.Name + "_" + scenario.Name + ".png");
								sFileName = capturer.SaveImage(scenario, Path.Combine(sFolder, sFileName), 375, 375, System.Drawing.Imaging.ImageFormat.Png);

								break;
							}
						case _sPRINTNAME:
							{
								sFileName = StringMod.ValidateName(chart.Name + "_" + scenario.Name + "_print.png");
								sFileName = capturer.SaveImage(scenario, Path.Combine(sFolder, sFileName), 300, 300, System.Drawing.Imaging.ImageFormat.Png);
								break;
							}

					}

					sHTML += "<td width=\"50%\" onmousemove=\"ShowTooltip(event,'" + chart.Name + "')\" onmouseout=\"HideTooltip('" + chart.Name + "')\">";
					sHTML += "<img src=\"Images/" + sFileName + "\" /></td>";
					iColumns++;
				}

				if (Analysis.Scenarios.Count > 1)
				{
					// The combined image is drawn in AllByScenario mode across all scenarios, with
					// the legend turned on for the chart object.
					chart.ShowLegend = true;

					switch (sRepName)
					{
						case _sREPORTNAME:
							{
								sFileName = StringMod.ValidateName(chart.Name + "_AllScenarios.png");


								sFileName = capturer.SaveImage(ecv_ChartMode.AllByScenario, Analysis.Scenarios, Path.Combine(sFolder, sFileName), 375, 375, System.Drawing.Imaging.ImageFormat.Png);

								break;
							}
						case _sPRINTNAME:
							{
								sFileName = StringMod.ValidateName(chart.Name + "_AllScenarios_print.png");

								sFileName = capturer.SaveImage(ecv_ChartMode.AllByScenario, Analysis.Scenarios, Path.Combine(sFolder, sFileName), 300, 300, System.Drawing.Imaging.ImageFormat.Png);

								break;
							}

					}

					sHTML += "<td width=\"50%\" onmousemove=\"ShowTooltip(event,'" + chart.Name + "')\" onmouseout=\"HideTooltip('" + chart.Name + "')\">";
					sHTML += "<img src=\"Images/" + sFileName + "\" /></td>";
				}

				// The right-hand cells render nothing new. They rebuild file names from the same
				// pattern and point at the images saved in the first loop, so the two name
				// patterns must stay identical. These cells use the validated name, not the value
				// SaveImage returned.
				foreach (ICVScenario scenario in Analysis.Scenarios)
				{
					switch (sRepName)
					{
						case _sREPORTNAME:
							{
								sFileName = StringMod.ValidateName(chart.Name + "_" + scenario.Name + ".png");

								break;
							}
						case _sPRINTNAME:
							{
								sFileName = StringMod.ValidateName(chart.Name + "_" + scenario.Name + "_print.png");

								break;
							}

					}

					sHTML += "<td width=\"50%\" onmousemove=\"ShowTooltip(event,'" + chart.Name + "')\" onmouseout=\"HideTooltip('" + chart.Name + "')\">";
					sHTML += "<img src=\"Images/" + sFileName + "\" /></td>";
				}
				sHTML += "</tr>" + Environment.NewLine;
				chartTable += sHTML;
				capturer.Dispose(); capturer = null;
			}
			chartTable += "</table>";

			string sDescription = null;
			// The popup text is the chart name, plus a colon, a newline and the description when
			// the description is non-blank. The id is the chart name that ShowTooltip receives.
			foreach (ICVChart chart in charts)
			{
				sDescription = chart.Name;
				if (chart.Description.Trim() != "")
				{
					sDescription += ":" + Environment.NewLine + chart.Description;
				}

				chartTable += "<div class=\"popup\" id=\"" + chart.Name + "\">" + sDescription + "</div>" + Environment.NewLine;
			}
			return chartTable;
		}

		/// <summary>
		/// Builds two collapsible sections for the Summary report. The info grid is grouped by
		/// category and shows each assumption's type, its choices or range, its default and its
		/// units. The second section is a name and description grid. Popup divs follow for
		/// assumptions that have a description.
		/// </summary>
		private string AssumptionInfoTable(ArrayList assumptions, string sRepName)
		{
			ICVAssumption assum = null;

			bool bIsRange = false;
			bool bFirstColumn = false;
			string sTable = null;
			string sAssumptionTable = null;
			string sDescriptionSection = null;
			string sInfoSection = null;
			string sComponentType = null;
			string sHTML = null;

			sDescriptionSection = CVResourceLoader.LoadString("str_report_asmptndescsection");
			sInfoSection = CVResourceLoader.LoadString("str_report_asmptninfosection");
			sComponentType = CVResourceLoader.LoadString("str_report_assumption", true);


			sAssumptionTable = "<div id=\"" + sInfoSection + "CONTAINER\">" + Environment.NewLine;
			sAssumptionTable += "<table border=\"0\">" + Environment.NewLine;
			sAssumptionTable += "<tr>" + Environment.NewLine;
			sAssumptionTable += "<td width=\"5\"></td>" + Environment.NewLine;
			sAssumptionTable += "<td class=\"ReportHeading\">" + Environment.NewLine;
			sAssumptionTable += "<div onclick=\"toggle('" + sInfoSection + "Section')\">" + Environment.NewLine;

			switch (sRepName)
			{
				case _sREPORTNAME:
					{
						sAssumptionTable += "<img src=\"Images/Section_minus.gif\" align=\"left\"alt=\"click icon to open or close this section\" id=\"" + sInfoSection + "IMG\" />" + sComponentType + " Info</div></td>" + Environment.NewLine;
						break;
					}
				case _sPRINTNAME:
					{
						sAssumptionTable += "<img src=\"Images/Section_minus.gif\" align=\"left\"alt=\"click icon to open or close this section\" id=\"" + sInfoSection + "IMG\" class=\"NOPRINT\"/>" + sComponentType + " Info</div></td>" + Environment.NewLine;
						break;
					}
			}
			sAssumptionTable += "</tr>" + Environment.NewLine;
			sAssumptionTable += "<tr>" + Environment.NewLine;
			sAssumptionTable += "<td width=\"5\"></td>" + Environment.NewLine;
			sAssumptionTable += "<td>" + Environment.NewLine;
			sAssumptionTable += "<div id=\"" + sInfoSection + "Section\" name=\"" + sInfoSection + "Section\" style=\"display:block\">";
			sAssumptionTable += "<table class=\"ReportBody\" border=\"1\" width=\"100%\">" + Environment.NewLine;
			sAssumptionTable += "<tr bgcolor=\"#D3D6D9\"><td><b>" + CVResourceLoader.LoadString("str_assumption", true) + "</b></td><td><b>" + CVResourceLoader.LoadString("str_details") + "</b></td></tr>" + Environment.NewLine;

			// Categories are visited in the analysis category order, and within each category the
			// assumptions keep their list order. An assumption whose category is not among
			// CategoryNames gets no info row but still appears in the description grid.
			foreach (string sCategory in _Analysis.Categories.CategoryNames)
			{
				bFirstColumn = true;

				foreach (ICVAssumption assumption in assumptions)
				{
					assum = assumption;
					if (assumption.Category == sCategory)
					{
						// The grey category heading row is written once, before the first
						// assumption found in that category. Categories with no selected
						// assumption get no heading.
						if (bFirstColumn)
						{
							bFirstColumn = false;

							sTable = "<tr bgcolor=\"#DDDDDD\"><td colspan=\"2\">" + Environment.NewLine;
							sTable += "<img src=\"Images/FolderOpen-16.gif\" />&nbsp;&nbsp;<b>" + sCategory.ToHTML() + "</b></td></tr>" + Environment.NewLine;

							sAssumptionTable += sTable;
						}
						sTable = "<tr>" + Environment.NewLine;
						if (assumption.Description.Trim() != "")
						{
							sTable = sTable + "<td onmousemove=\"ShowTooltip(event,'" + assumption.Name + "')\" onmouseout=\"HideTooltip('" + assumption.Name + "')\">" + assumption.Name.ToHTML() + "</td>" + Environment.NewLine;
						}
						else
						{
							sTable = sTable + "<td>" + assumption.Name.ToHTML() + "</td>" + Environment.NewLine;
						}
						sTable = sTable + "<td>" + CVResourceLoader.LoadString("str_type", true) + ": ";

						// Range types not listed here add nothing after the Type label.
						switch (assumption.Range.Type)
						{
							case ecv_RangeType.ChoiceBoolean:
								sTable += CVResourceLoader.LoadString("str_yesno");
								break;
							case ecv_RangeType.ChoiceNumber:
								sTable += CVResourceLoader.LoadString("str_listofnumbers");
								break;
							case ecv_RangeType.ChoiceString:
								sTable += CVResourceLoader.LoadString("str_listofstrings");
								break;
							case ecv_RangeType.Continuous:
								sTable += CVResourceLoader.LoadString("str_number");
								break;
						}

						sTable += "<br />";

						// Discrete ranges list their choices separated by a comma and space,
						// followed by the formatted default. bIsRange marks the first choice so it
						// gets no leading separator; for example, choices 1, 2 and 5 give "1, 2,
						// 5". Continuous ranges show minimum - maximum, the default and the units.
						// Yes/No ranges show only their type.
						if (assumption.Range.Type == ecv_RangeType.ChoiceNumber || assumption.Range.Type == ecv_RangeType.ChoiceString)
						{
							ICVDiscreteRange range = (ICVDiscreteRange)assum.Range;
							bIsRange = true;

							sTable = sTable + CVResourceLoader.LoadString("str_choices") + ": ";

							foreach (object o in range.Choices)
							{
								if (bIsRange)
								{
									bIsRange = false;

									sTable += o.ToString().ToHTML();
								}
								else
								{
									sTable = sTable + ", " + o.ToString().ToHTML();
								}
							}

							sTable = sTable + "<br />" + CVResourceLoader.LoadString("str_default") + ": " + range.Default.AsFormattedString().ToHTML();
						}
						else if (assumption.Range.Type == ecv_RangeType.Continuous)
						{
							ICVContinuousRange range = (ICVContinuousRange)assum.Range;

							// Minimum, maximum and default are written with plain ToString, while
							// the discrete default uses its formatted string.
							sTable = sTable + CVResourceLoader.LoadString("str_range") + ": " + range.Minimum.ToString() + " - " + range.Maximum.ToString() + "<br />";

							sTable = sTable + CVResourceLoader.LoadString("str_default") + ": " + range.Default.ToString() + "<br />";

							sTable = sTable + CVResourceLoader.LoadString("str_units") + ": " + assumption.Units.ToHTML();
						}

						sTable = sTable + "</td>" + Environment.NewLine;
						sTable = sTable + "</tr>" + Environment.NewLine;

						sAssumptionTable += sTable;
					}
				}
			}

			sAssumptionTable = sAssumptionTable + "</table>" + Environment.NewLine;
			sAssumptionTable = sAssumptionTable + "</div>" + Environment.NewLine;
			sAssumptionTable = sAssumptionTable + "</td>" + Environment.NewLine;
			sAssumptionTable = sAssumptionTable + "</tr>" + Environment.NewLine;
			sAssumptionTable = sAssumptionTable + "</table>" + Environment.NewLine;
			sAssumptionTable = sAssumptionTable + "</div>" + Environment.NewLine;

			sAssumptionTable = sAssumptionTable + "<div id=\"" + sDescriptionSection + "CONTAINER\">" + Environment.NewLine;
			sAssumptionTable = sAssumptionTable + "<table border=\"0\">" + Environment.NewLine;
			sAssumptionTable = sAssumptionTable + "<tr>" + Environment.NewLine;
			sAssumptionTable = sAssumptionTable + "<td width=\"5\"></td>" + Environment.NewLine;
			sAssumptionTable = sAssumptionTable + "<td class=\"ReportHeading\">" + Environment.NewLine;
			sAssumptionTable = sAssumptionTable + "<div onclick=\"toggle('" + sDescriptionSection + "Section')\">" + Environment.NewLine;

			switch (sRepName)
			{
				case _sREPORTNAME:
					{
						sAssumptionTable = sAssumptionTable + "<img src=\"Images/Section_minus.gif\" align=\"left\"alt=\"click icon to open or close this section\" id=\"" + sDescriptionSection + "IMG\" />" + sComponentType + " " + CVResourceLoader.LoadString("str_report_descriptions") + "</div></td>" + Environment.NewLine;
						break;
					}
				case _sPRINTNAME:
					{
						sAssumptionTable = sAssumptionTable + "<img src=\"Images/Section_minus.gif\" align=\"left\"alt=\"click icon to open or close this section\" id=\"" + sDescriptionSection + "IMG\" class=\"NOPRINT\" />" + sComponentType + " " + CVResourceLoader.LoadString("str_report_descriptions") + "</div></td>" + Environment.NewLine;
						break;
					}
			}
			sAssumptionTable = sAssumptionTable + "</tr>" + Environment.NewLine;
			sAssumptionTable = sAssumptionTable + "<tr>" + Environment.NewLine;
			sAssumptionTable = sAssumptionTable + "<td width=\"5\"></td>" + Environment.NewLine;
			sAssumptionTable = sAssumptionTable + "<td>" + Environment.NewLine;
			sAssumptionTable = sAssumptionTable + "<div id=\"" + sDescriptionSection + "Section\" name=\"" + sDescriptionSection + "Section\" style=\"display:block\">";
			sAssumptionTable = sAssumptionTable + "<table class=\"ReportBody\" border=\"1\" width=\"100%\">" + Environment.NewLine;
			sAssumptionTable = sAssumptionTable + "\t<tr bgcolor=\"#D3D6D9\">" + Environment.NewLine;
			sAssumptionTable = sAssumptionTable + "\t<td style=\"text-align:left\"><b>" + sComponentType + "</b></td>";
			sAssumptionTable = sAssumptionTable + "\t<td style=\"text-align:left\"><b>" + CVResourceLoader.LoadString("str_report_description") + "</b></td>";
			foreach (ICVAssumption assumption in assumptions)
			{
				assum = assumption;
				sHTML = assumption.Description.Trim();
				if (sHTML == "")
				{
					sHTML = "<none>".ToHTML();
				}

				sAssumptionTable = sAssumptionTable + "<tr>" + Environment.NewLine;
				sAssumptionTable = sAssumptionTable + "<td width=\"330\">" + assumption.Name + "</td>" + Environment.NewLine;
				sAssumptionTable = sAssumptionTable + "<td>" + sHTML + "</td>" + Environment.NewLine;
				sAssumptionTable = sAssumptionTable + "</tr>" + Environment.NewLine;
			}


			sAssumptionTable = sAssumptionTable + "</table>" + Environment.NewLine;
			sAssumptionTable = sAssumptionTable + "</div>" + Environment.NewLine;
			sAssumptionTable = sAssumptionTable + "</td>" + Environment.NewLine;
			sAssumptionTable = sAssumptionTable + "</tr>" + Environment.NewLine;
			sAssumptionTable = sAssumptionTable + "</table>" + Environment.NewLine;
			sAssumptionTable = sAssumptionTable + "</div>" + Environment.NewLine;

			foreach (ICVAssumption assumption in assumptions)
			{
				assum = assumption;
				if (assumption.Description.Trim() != "")
				{
					sAssumptionTable = sAssumptionTable + "<div class=\"popup\" id=\"" + assumption.Name + "\">" + assumption.Description + "</div>" + Environment.NewLine;
				}
			}

			return sAssumptionTable;
		}

		/// <summary>
		/// Uses the same two-section layout as AssumptionInfoTable, for indicators. The info grid
		/// groups by category and shows the units and the encoded formula text in an indented inner
		/// table.
		/// </summary>
		private string IndicatorInfoTable(ArrayList indicators, string sRepName)
		{
			bool bFirstColumn = false;
			string sTable = null;
			string sIndicatorTable = null;
			string sDescriptionSection = null;
			string sInfoSection = null;
			string sComponentType = null;
			string sHTML = null;

			sComponentType = CVResourceLoader.LoadString("str_report_indicator", true);
			sInfoSection = CVResourceLoader.LoadString("str_report_indicinfosection");
			sDescriptionSection = CVResourceLoader.LoadString("str_report_indicdescsection");

			sIndicatorTable = "<div id=\"" + sInfoSection + "CONTAINER\">" + Environment.NewLine;
			sIndicatorTable = sIndicatorTable + "<table border=\"0\">" + Environment.NewLine;
			sIndicatorTable = sIndicatorTable + "<tr>" + Environment.NewLine;
			sIndicatorTable = sIndicatorTable + "<td width=\"5\"></td>" + Environment.NewLine;
			sIndicatorTable = sIndicatorTable + "<td class=\"ReportHeading\">" + Environment.NewLine;
			sIndicatorTable = sIndicatorTable + "<div onclick=\"toggle('" + sInfoSection + "Section')\">" + Environment.NewLine;

			switch (sRepName)
			{
				case _sREPORTNAME:
					{
						sIndicatorTable = sIndicatorTable + "<img src=\"Images/Section_minus.gif\" align=\"left\" alt=\"click icon to open or close this section\" id=\"" + sInfoSection + "IMG\" />" + sComponentType + " Info</div></td>" + Environment.NewLine;
						break;
					}
				case _sPRINTNAME:
					{
						sIndicatorTable = sIndicatorTable + "<img src=\"Images/Section_minus.gif\" align=\"left\" alt=\"click icon to open or close this section\" id=\"" + sInfoSection + "IMG\" class=\"NOPRINT\"/>" + sComponentType + " Info</div></td>" + Environment.NewLine;
						break;
					}
			}
			sIndicatorTable = sIndicatorTable + "</tr>" + Environment.NewLine;
			sIndicatorTable = sIndicatorTable + "<tr>" + Environment.NewLine;
			sIndicatorTable = sIndicatorTable + "<td width=\"5\"></td>" + Environment.NewLine;
			sIndicatorTable = sIndicatorTable + "<td>" + Environment.NewLine;
			sIndicatorTable = sIndicatorTable + "<div id=\"" + sInfoSection + "Section\" name=\"" + sInfoSection + "Section\" style=\"display:block\">";
			sIndicatorTable = sIndicatorTable + "<table class=\"ReportBody\" border=\"1\" width=\"100%\">" + Environment.NewLine;
			sIndicatorTable = sIndicatorTable + "<tr bgcolor=\"#D3D6D9\"><td><b>" + CVResourceLoader.LoadString("str_indicator", true) + "</b></td><td><b>" + CVResourceLoader.LoadString("str_details") + "</b></td></tr>" + Environment.NewLine;

			// Indicators whose category is not in CategoryNames are left out of the info grid but
			// still listed in the description grid below.
			foreach (string sCategory in _Analysis.Categories.CategoryNames)
			{
				bFirstColumn = true;

				foreach (ICVIndicator indicator in indicators)
				{
					if (indicator.Category == sCategory)
					{
						if (bFirstColumn)
						{
							bFirstColumn = false;

							sTable = "<tr bgcolor=\"#DDDDDD\"><td colspan=\"2\">" + Environment.NewLine;
							sTable = sTable + "<img src=\"Images/FolderOpen-16.gif\" />&nbsp;&nbsp;<b>" + sCategory + "</b></td></tr>" + Environment.NewLine;

							sIndicatorTable += sTable;
						}
						sTable = "<tr>" + Environment.NewLine;
						if (indicator.Description.Trim() != "")
						{
							sTable = sTable + "<td onmousemove=\"ShowTooltip(event,'" + indicator.Name + "')\" onmouseout=\"HideTooltip('" + indicator.Name + "')\">" + indicator.Name.ToHTML() + "</td>" + Environment.NewLine;
						}
						else
						{
							sTable = sTable + "<td>" + indicator.Name.ToHTML() + "</td>" + Environment.NewLine;
						}
						sTable = sTable + "<td>" + Environment.NewLine;
						sTable = sTable + CVResourceLoader.LoadString("str_units") + ": " + indicator.Units.ToHTML() + "<br />";
						sTable = sTable + CVResourceLoader.LoadString("str_formula") + ":<br />" + Environment.NewLine;
						sTable = sTable + "<table border=\"0\" class=\"ReportBody\"><tr><td width=\"20\"></td><td>" + indicator.FormulaString.ToHTML() + "</td></tr></table>" + Environment.NewLine;
						sTable = sTable + "</td>" + Environment.NewLine;
						sTable = sTable + "</tr>" + Environment.NewLine;

						sIndicatorTable += sTable;
					}
				}
			}

			sIndicatorTable += "</table>";
			sIndicatorTable = sIndicatorTable + "</div>" + Environment.NewLine;
			sIndicatorTable = sIndicatorTable + "</td>" + Environment.NewLine;
			sIndicatorTable = sIndicatorTable + "</tr>" + Environment.NewLine;
			sIndicatorTable = sIndicatorTable + "</table>" + Environment.NewLine;
			sIndicatorTable = sIndicatorTable + "</div>" + Environment.NewLine;
			sIndicatorTable = sIndicatorTable + "<div id=\"" + sDescriptionSection + "CONTAINER\">" + Environment.NewLine;
			sIndicatorTable = sIndicatorTable + "<table border=\"0\">" + Environment.NewLine;
			sIndicatorTable = sIndicatorTable + "<tr>" + Environment.NewLine;
			sIndicatorTable = sIndicatorTable + "<td width=\"5\"></td>" + Environment.NewLine;
			sIndicatorTable = sIndicatorTable + "<td class=\"ReportHeading\">" + Environment.NewLine;
			sIndicatorTable = sIndicatorTable + "<div onclick=\"toggle('" + sDescriptionSection + "Section')\">" + Environment.NewLine;

			switch (sRepName)
			{
				case _sREPORTNAME:
					{
						sIndicatorTable = sIndicatorTable + "<img src=\"Images/Section_minus.gif\" align=\"left\"alt=\"click icon to open or close this section\" id=\"" + sDescriptionSection + "IMG\" />" + sComponentType + " " + CVResourceLoader.LoadString("str_report_descriptions") + "</div></td>" + Environment.NewLine;
						break;
					}
				case _sPRINTNAME:
					{
						sIndicatorTable = sIndicatorTable + "<img src=\"Images/Section_minus.gif\" align=\"left\"alt=\"click icon to open or close this section\" id=\"" + sDescriptionSection + "IMG\" class=\"NOPRINT\" />" + sComponentType + " " + CVResourceLoader.LoadString("str_report_descriptions") + "</div></td>" + Environment.NewLine;
						break;
					}
			}

			sIndicatorTable = sIndicatorTable + "</tr>" + Environment.NewLine;
			sIndicatorTable = sIndicatorTable + "<tr>" + Environment.NewLine;
			sIndicatorTable = sIndicatorTable + "<td width=\"5\"></td>" + Environment.NewLine;
			sIndicatorTable = sIndicatorTable + "<td>" + Environment.NewLine;
			sIndicatorTable = sIndicatorTable + "<div id=\"" + sDescriptionSection + "Section\" name=\"" + sDescriptionSection + "Section\" style=\"display:block\">";
			sIndicatorTable = sIndicatorTable + "<table class=\"ReportBody\" border=\"1\" width=\"100%\">" + Environment.NewLine;
			sIndicatorTable = sIndicatorTable + "\t<tr bgcolor=\"#D3D6D9\">" + Environment.NewLine;
			sIndicatorTable = sIndicatorTable + "\t<td style=\"text-align:left\"><b>" + sComponentType + "</b></td>";
			sIndicatorTable = sIndicatorTable + "\t<td style=\"text-align:left\"><b>" + CVResourceLoader.LoadString("str_report_description") + "</b></td>";
			foreach (ICVIndicator indicator in indicators)
			{
				sHTML = indicator.Description.Trim();
				if (sHTML == "")
				{
					sHTML = "<none>".ToHTML();
				}

				sIndicatorTable = sIndicatorTable + "<tr>" + Environment.NewLine;
				sIndicatorTable = sIndicatorTable + "<td width=\"330\">" + indicator.Name + "</td>" + Environment.NewLine;
				sIndicatorTable = sIndicatorTable + "<td>" + sHTML + "</td>" + Environment.NewLine;
				sIndicatorTable = sIndicatorTable + "</tr>" + Environment.NewLine;
			}


			sIndicatorTable = sIndicatorTable + "</table>" + Environment.NewLine;
			sIndicatorTable = sIndicatorTable + "</div>" + Environment.NewLine;
			sIndicatorTable = sIndicatorTable + "</td>" + Environment.NewLine;
			sIndicatorTable = sIndicatorTable + "</tr>" + Environment.NewLine;
			sIndicatorTable = sIndicatorTable + "</table>" + Environment.NewLine;
			sIndicatorTable = sIndicatorTable + "</div>" + Environment.NewLine;

			foreach (ICVIndicator indicator in indicators)
			{
				if (indicator.Description.Trim() != "")
				{
					sIndicatorTable = sIndicatorTable + "<div class=\"popup\" id=\"" + indicator.Name + "\">" + indicator.Description + "</div>" + Environment.NewLine;
				}
			}

			return sIndicatorTable;
		}

		/// <summary>
		/// Uses the same two-section layout for attributes, but groups them by layer in
		/// Analysis.Layers order instead of by category. The description grid is grouped by layer
		/// as well.
		/// </summary>
		private string AttributeInfoTable(ArrayList attributes, string sRepName)
		{
			bool bFirstColumn = false;
			string sTable = null;
			string sAttributeTable = null;
			string sDescriptionSection = null;
			string sInfoSection = null;
			string sComponentType = null;
			string sHTML = null;

			sComponentType = CVResourceLoader.LoadString("str_report_attribute");
			sInfoSection = CVResourceLoader.LoadString("str_report_attributesection");
			sDescriptionSection = CVResourceLoader.LoadString("str_report_attrdescsection");

			sAttributeTable = "<div id=\"" + sInfoSection + "CONTAINER\">" + Environment.NewLine;
			sAttributeTable = sAttributeTable + "<table border=\"0\">" + Environment.NewLine;
			sAttributeTable = sAttributeTable + "<tr>" + Environment.NewLine;
			sAttributeTable = sAttributeTable + "<td width=\"5\"></td>" + Environment.NewLine;
			sAttributeTable = sAttributeTable + "<td class=\"ReportHeading\">" + Environment.NewLine;
			sAttributeTable = sAttributeTable + "<div onclick=\"toggle('" + sInfoSection + "Section')\">" + Environment.NewLine;

			switch (sRepName)
			{
				case _sREPORTNAME:
					{
						sAttributeTable = sAttributeTable + "<img src=\"Images/Section_minus.gif\" align=\"left\"alt=\"click icon to open or close this section\" id=\"" + sInfoSection + "IMG\" />" + sComponentType + " Info</div></td>" + Environment.NewLine;
						break;
					}
				case _sPRINTNAME:
					{
						sAttributeTable = sAttributeTable + "<img src=\"Images/Section_minus.gif\" align=\"left\"alt=\"click icon to open or close this section\" id=\"" + sInfoSection + "IMG\" class=\"NOPRINT\" />" + sComponentType + " Info</div></td>" + Environment.NewLine;
						break;
					}
			}

			sAttributeTable = sAttributeTable + "</tr>" + Environment.NewLine;
			sAttributeTable = sAttributeTable + "<tr>" + Environment.NewLine;
			sAttributeTable = sAttributeTable + "<td width=\"5\"></td>" + Environment.NewLine;
			sAttributeTable = sAttributeTable + "<td>" + Environment.NewLine;
			sAttributeTable = sAttributeTable + "<div id=\"" + sInfoSection + "Section\" name=\"" + sInfoSection + "Section\" style=\"display:block\">";
			sAttributeTable = sAttributeTable + "<table border=\"1\" class=\"ReportBody\" width=\"100%\">" + Environment.NewLine;
			sAttributeTable = sAttributeTable + "<tr bgcolor=\"#D3D6D9\"><td><b>" + CVResourceLoader.LoadString("str_report_attribute") + "</b></td>";
			sAttributeTable = sAttributeTable + "<td><b>" + CVResourceLoader.LoadString("str_report_details") + "</b></td></tr>" + Environment.NewLine;

			foreach (ICVLayer layer in Analysis.Layers)
			{
				bFirstColumn = true;
				foreach (ICVAttribute attribute in attributes)
				{
					// This is a reference comparison with the layer objects in Analysis.Layers.
					// Attributes whose layer is not in that collection appear in neither grid,
					// although their popup is still written at the end.
					if (attribute.Layer == layer)
					{
						sTable = "";
						if (bFirstColumn)
						{
							sTable = "<tr bgcolor=\"#DDDDDD\">" + Environment.NewLine;
							sTable = sTable + "<td colspan=\"2\"><img src=\"Images/DynamicLayer-16.gif\" />&nbsp;&nbsp;<b>" + layer.Name.ToHTML() + "</b></td>" + Environment.NewLine;
							sTable = sTable + "</tr>" + Environment.NewLine;

							sAttributeTable += sTable;
							bFirstColumn = false;
						}
						sTable = "<tr>" + Environment.NewLine;
						if (attribute.Description.Trim() != "")
						{
							// Tooltip and popup ids are the layer name, a colon and the attribute
							// name. Attributes with the same name on different layers therefore
							// get distinct popups.
							sTable = sTable + "<td onmousemove=\"ShowTooltip(event,'" + attribute.Layer.Name + ":" + attribute.Name + "')\" onmouseout=\"HideTooltip('" + attribute.Layer.Name + ":" + attribute.Name + "')\">" + attribute.Name.ToHTML() + "</td>" + Environment.NewLine;
						}
						else
						{
							sTable = sTable + "<td>" + attribute.Name.ToHTML() + "</td>" + Environment.NewLine;
						}
						sTable = sTable + "<td>" + Environment.NewLine;
						// The type text comes from GetDataTypeString, which gives Yes/No for
						// boolean attributes and otherwise maps the field type.
						sTable = sTable + CVResourceLoader.LoadString("str_report_type") + ": " + GetDataTypeString(attribute) + "<br />" + Environment.NewLine;
						sTable = sTable + CVResourceLoader.LoadString("str_report_formula") + ":<br />" + Environment.NewLine;
						sTable = sTable + "<table border=\"0\" class=\"ReportBody\"><tr><td width=\"20\"></td><td>" + attribute.FormulaString.ToHTML() + "</td></tr></table>" + Environment.NewLine;
						sTable = sTable + "</td>" + Environment.NewLine;
						sTable = sTable + "</tr>" + Environment.NewLine;

						sAttributeTable += sTable;
					}
				}
			}

			sAttributeTable = sAttributeTable + "</table>" + Environment.NewLine;
			sAttributeTable = sAttributeTable + "</div>" + Environment.NewLine;
			sAttributeTable = sAttributeTable + "</td>" + Environment.NewLine;
			sAttributeTable = sAttributeTable + "</tr>" + Environment.NewLine;
			sAttributeTable = sAttributeTable + "</table>" + Environment.NewLine;
			sAttributeTable = sAttributeTable + "</div>" + Environment.NewLine;

			sAttributeTable = sAttributeTable + "<div id=\"" + sDescriptionSection + "CONTAINER\">" + Environment.NewLine;
			sAttributeTable = sAttributeTable + "<table border=\"0\">" + Environment.NewLine;
			sAttributeTable = sAttributeTable + "<tr>" + Environment.NewLine;
			sAttributeTable = sAttributeTable + "<td width=\"5\"></td>" + Environment.NewLine;
			sAttributeTable = sAttributeTable + "<td class=\"ReportHeading\">" + Environment.NewLine;
			sAttributeTable = sAttributeTable + "<div onclick=\"toggle('" + sDescriptionSection + "Section')\">" + Environment.NewLine;

			switch (sRepName)
			{
				case _sREPORTNAME:
					{
						sAttributeTable = sAttributeTable + "<img src=\"Images/Section_minus.gif\" align=\"left\"alt=\"click icon to open or close this section\" id=\"" + sDescriptionSection + "IMG\" />" + sComponentType + " " + CVResourceLoader.LoadString("str_report_descriptions") + "</div></td>" + Environment.NewLine;
						break;
					}
				case _sPRINTNAME:
					{
						sAttributeTable = sAttributeTable + "<img src=\"Images/Section_minus.gif\" align=\"left\"alt=\"click icon to open or close this section\" id=\"" + sDescriptionSection + "IMG\" class=\"NOPRINT\" />" + sComponentType + " " + CVResourceLoader.LoadString("str_report_descriptions") + "</div></td>" + Environment.NewLine;
						break;
					}
			}

			sAttributeTable = sAttributeTable + "</tr>" + Environment.NewLine;
			sAttributeTable = sAttributeTable + "<tr>" + Environment.NewLine;
			sAttributeTable = sAttributeTable + "<td width=\"5\"></td>" + Environment.NewLine;
			sAttributeTable = sAttributeTable + "<td>" + Environment.NewLine;
			sAttributeTable = sAttributeTable + "<div id=\"" + sDescriptionSection + "Section\" name=\"" + sDescriptionSection + "Section\" style=\"display:block\">";
			sAttributeTable = sAttributeTable + "<table class=\"ReportBody\" border=\"1\" width=\"100%\">" + Environment.NewLine;
			sAttributeTable = sAttributeTable + "\t<tr bgcolor=\"#D3D6D9\">" + Environment.NewLine;
			sAttributeTable = sAttributeTable + "\t<td style=\"text-align:left\"><b>" + sComponentType + "</b></td>";
			sAttributeTable = sAttributeTable + "\t<td style=\"text-align:left\"><b>" + CVResourceLoader.LoadString("str_report_description") + "</b></td>";
			foreach (ICVLayer layer in Analysis.Layers)
			{
				bFirstColumn = true;
				foreach (ICVAttribute attribute in attributes)
				{
					if (attribute.Layer == layer)
					{
						if (bFirstColumn)
						{
							sTable = "<tr bgcolor=\"#DDDDDD\"><td colspan=\"2\"><img src=\"Images/DynamicLayer-16.gif\" />&nbsp;&nbsp;<b>" + layer.Name.ToHTML() + "</b></td></tr>" + Environment.NewLine;
							sAttributeTable += sTable;

							bFirstColumn = false;
						}

						sHTML = attribute.Description.Trim();
						if (sHTML == "")
						{
							sHTML = "<none>".ToHTML();
						}

						sAttributeTable = sAttributeTable + "<tr>" + Environment.NewLine;
						sAttributeTable = sAttributeTable + "<td width=\"330\">" + attribute.Name + "</td>" + Environment.NewLine;
						sAttributeTable = sAttributeTable + "<td>" + sHTML + "</td>" + Environment.NewLine;
						sAttributeTable = sAttributeTable + "</tr>" + Environment.NewLine;
					}
				}
			}


			sAttributeTable = sAttributeTable + "</table>" + Environment.NewLine;
			sAttributeTable = sAttributeTable + "</div>" + Environment.NewLine;
			sAttributeTable = sAttributeTable + "</td>" + Environment.NewLine;
			sAttributeTable = sAttributeTable + "</tr>" + Environment.NewLine;
			sAttributeTable = sAttributeTable + "</table>" + Environment.NewLine;
			sAttributeTable = sAttributeTable + "</div>" + Environment.NewLine;

			foreach (ICVAttribute attribute in attributes)
			{
				if (attribute.Description.Trim() != "")
				{
					sAttributeTable = sAttributeTable + "<div class=\"popup\" id=\"" + attribute.Layer.Name + ":" + attribute.Name + "\">" + attribute.Description + "</div>" + Environment.NewLine;
				}
			}

			return sAttributeTable;
		}

		/// <summary>
		/// For each scenario, writes one row with the encoded name and one indented row with the
		/// encoded description. The Summary layout shares this markup between both reports.
		/// </summary>
		private string ScenarioInfoList()
		{
			string sScenarioList = null;

			sScenarioList = "<table border=\"0\" class=\"ReportBody\">" + Environment.NewLine;
			foreach (ICVScenario scenario in _Analysis.Scenarios)
			{
				sScenarioList = sScenarioList + "<tr><td colspan=\"2\">" + scenario.Name.ToHTML() + "</td></tr>" + Environment.NewLine;
				sScenarioList = sScenarioList + "<tr><td width=\"20\"></td><td>" + scenario.Description.ToHTML() + "</td></tr>" + Environment.NewLine;
			}
			sScenarioList = sScenarioList + "</table>" + Environment.NewLine;
			return sScenarioList;
		}

		/// <summary>
		/// Writes four screen-only pieces: hidden inputs per scenario with ids name and name_Desc,
		/// the left and right scenario drop-downs, and the left and right map drop-downs. With
		/// scenarios A and B, the scenario lists hold A, B, [all scenarios], [none] and the map
		/// lists hold A, B, [none]. With one scenario there is no [all scenarios] option.
		/// </summary>
		private void PopulateScenarioNames(ScenarioReport rpt, ScenarioReport rpt_print)
		{
			string sNames = "";
			string sNone = "";
			string sAll = "";

			foreach (ICVScenario scenario in Analysis.Scenarios)
			{
				sNames = sNames + "<input type=\"hidden\" id=\"" + scenario.Name + "\" value =\"" + scenario.Name.ToHTML() + "\">" + Environment.NewLine;
				sNames = sNames + "<input type=\"hidden\" id=\"" + scenario.Name + "_Desc\" value =\"" + scenario.Description.ToHTML() + "\">" + Environment.NewLine;
			}


			rpt.AddMarkup(sNames, "ScenarioNameDesc");

			sNames = "";
			foreach (ICVScenario scenario in Analysis.Scenarios)
			{
				sNames = sNames + "<option value=\"" + scenario.Name + "\">" + scenario.Name.ToHTML() + "</option>" + Environment.NewLine;
			}
			sNone = "<option value = \"[none]\">[none]</option>" + Environment.NewLine;

			if (Analysis.Scenarios.Count > 1)
			{
				sAll = "<option value = \"[all scenarios]\">[all scenarios]</option>" + Environment.NewLine;
			}
			else
			{
				sAll = "";
			}

			rpt.AddMarkup(sNames + sAll + sNone, "LeftScenarioList");
			rpt.AddMarkup(sNames + sAll + sNone, "RightScenarioList");

			rpt.AddMarkup(sNames + sNone, "LeftMapList");
			rpt.AddMarkup(sNames + sNone, "RightMapList");
		}

		/// <summary>
		/// Returns only the part after the last backslash, which callers prefix with Images. The
		/// return value is the same whether or not anything was copied.
		/// </summary>
		protected string CopyImage(string sFromPath, string sToFolder)
		{
			string sFileName = null;
			int nSlashPos = 0;

			nSlashPos = sFromPath.LastIndexOf(@"\");
			if (nSlashPos >= 0)
			{
				sFileName = sFromPath.Substring(nSlashPos + 1);
			}
			else
			{
				sFileName = sFromPath;
			}

			// An existing file is copied, with overwrite, when the target folder exists and the
			// target path differs from the source ignoring case. Copying a file onto itself is
			// skipped.
			if (File.Exists(sFromPath))
			{
				if(Directory.Exists(sToFolder))
				{
					if (sFromPath.ToLower() != Path.Combine(sToFolder, sFileName).ToLower())
					{
						File.Copy(sFromPath, Path.Combine(sToFolder, sFileName), true);
					}
				}
			}
			else
			{
				// A path that is not a file on disk is tried as an embedded bitmap name and saved
				// under the same file name. Any exception is swallowed, so the report still builds
				// even if the image never reaches the folder.
				try
				{
					System.Drawing.Image image = CVResourceLoader.LoadBitmap(sFromPath);

					if (image != null)
					{
						image.Save(Path.Combine(sToFolder, sFileName));
					}
				}
				catch (Exception)
				{
				}
			}

			return sFileName;
		}

		/// <summary>
		/// The Assumptions field holds a count n, and fields Assumption0 to Assumption(n-1) hold
		/// the names; for example, Assumptions = 2 reads Assumption0 and Assumption1. Names not
		/// found in Analysis.Assumptions are skipped, and int.Parse throws on a non-integer count.
		/// The list is then sorted with AssumptionComparer.
		/// </summary>
		private void GetCVAssumptions(ArrayList alAssumptions)
		{
			int iCount = 0;
			int iHack = 0;

			iCount = int.Parse(GetField("Assumptions"));

			for (iHack = 0; iHack < iCount; iHack++)
			{
				if (Analysis.Assumptions.Contains(GetField("Assumption" + iHack)))
				{
					alAssumptions.Add(Analysis.Assumptions[GetField("Assumption" + iHack)]);
				}
			}

			alAssumptions.Sort(new AssumptionComparer());
		}

		/// <summary>
		/// Attributes are selected by paired fields Layer i and Attribute i, with no existence
		/// check before the lookups. The list is then sorted with AttributeComparer.
		/// </summary>
		private void GetCVAttributes(ArrayList alAttributes)
		{
			int iCount = 0;
			int iHack = 0;

			iCount = int.Parse(GetField("Attributes"));

			for (iHack = 0; iHack < iCount; iHack++)
			{
				alAttributes.Add(Analysis.Layers[GetField("Layer" + iHack)].Attributes[GetField("Attribute" + iHack)]);
			}

			alAttributes.Sort(new AttributeComparer());
		}

		/// <summary>
		/// Charts come from fields Chart0 to Chart(n-1) and are not sorted, so the report keeps the
		/// selection order.
		/// </summary>
		private void GetCVCharts(ArrayList alCharts)
		{
			int iCount = 0;
			int iHack = 0;

			iCount = int.Parse(GetField("Charts"));

			for (iHack = 0; iHack < iCount; iHack++)
			{
				alCharts.Add(Analysis.Charts[GetField("Chart" + iHack)]);
			}
		}

		/// <summary>
		/// Follows the same count-and-index pattern with Indicator i fields. Unknown names are
		/// skipped and the result is sorted with IndicatorComparer.
		/// </summary>
		private void GetCVIndicators(ArrayList alIndicators)
		{
			int iCount = 0;
			int iHack = 0;

			iCount = int.Parse(GetField("Indicators"));

			for (iHack = 0; iHack < iCount; iHack++)
			{
				if (Analysis.Indicators.Contains(GetField("Indicator" + iHack)))
				{
					alIndicators.Add(Analysis.Indicators[GetField("Indicator" + iHack)]);
				}
			}

			alIndicators.Sort(new IndicatorComparer());
		}

		/// <summary>
		/// Assumptions return their own formatted string. Indicator values that IsNumeric accepts
		/// are parsed with the invariant culture and reformatted with the N format and the
		/// indicator's decimal count; a negative count gives N0. For example, "1234.5" with 2
		/// decimals becomes 1,234.50 in a culture with comma grouping. Non-numeric indicator values
		/// come back unchanged, and any other component type gives an empty string.
		/// </summary>
		protected string GetValue(ICVElement Element, ICVScenario Scenario)
		{
			double dValue = 0;
			string strValue = null;
			string strFormat = "N";

			if (Element.ComponentType == ecv_ComponentType.Assumption)
			{
				strValue = Element.GetValue(Scenario).AsFormattedString();
			}
			else if (Element.ComponentType == ecv_ComponentType.Indicator)
			{
				ICVIndicator Indicator = (ICVIndicator)Element;
				strValue = Indicator.GetValue(Scenario).AsString();

				if (Information.IsNumeric(strValue) == true)
				{
					dValue = Convert.ToDouble(strValue, System.Globalization.CultureInfo.InvariantCulture);

					if (Indicator.Decimals < 0)
					{
						strFormat += "0";
					}
					else
					{
						strFormat += Indicator.Decimals;
					}

					strValue = dValue.ToString(strFormat);
				}
			}
			else
			{
				strValue = "";
			}

			return strValue;
		}

		/// <summary>
		/// Boolean attributes are reported as Yes/No before their field type is consulted.
		/// </summary>
		protected string GetDataTypeString(ICVAttribute attr)
		{
			if (attr.IsBoolean)
			{
				return CVResourceLoader.LoadString("str_yesno");
			}
			else
			{
				return GetDataTypeString(attr.FieldProps.DataType);
			}
		}

		/// <summary>
		/// Maps each field type to a resource string; a type not listed returns null.
		/// </summary>
		protected string GetDataTypeString(ecv_FieldType type)
		{
			switch (type)
			{
				case ecv_FieldType.Blob: return CVResourceLoader.LoadString("str_blob");
				case ecv_FieldType.Date: return CVResourceLoader.LoadString("str_date");
				case ecv_FieldType.Double: return CVResourceLoader.LoadString("str_double");
				case ecv_FieldType.Geometry: return CVResourceLoader.LoadString("str_geometry");
				case ecv_FieldType.Integer: return CVResourceLoader.LoadString("str_integer");
				case ecv_FieldType.OID: return CVResourceLoader.LoadString("str_oid");
				case ecv_FieldType.Single: return CVResourceLoader.LoadString("str_single");
				case ecv_FieldType.SmallInteger: return CVResourceLoader.LoadString("str_smallinteger");
				case ecv_FieldType.String: return CVResourceLoader.LoadString("str_string");
			}
			return null;
		}

	}
}
