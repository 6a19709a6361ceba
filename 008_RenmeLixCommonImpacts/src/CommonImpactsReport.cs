/*
 * Builds a Common Impacts analysis report as two HTML files in one folder: a screen version and a
 * print version, each filled from its own embedded template. MakeCIReport calls MakeReport, which
 * may clear the output folder, loads both templates and copies the stylesheet, help page and
 * graphics. It then either fills each keyed template region or removes it (and its
 * table-of-contents entry) for the title, image, summary, scenarios, parameters, charts,
 * assumptions, indicators, attributes and alerts. Most table builders take the report file name
 * and compare it to _sREPORTNAME or _sPRINTNAME to choose between screen and print markup. Both
 * files are saved even when filling fails part way.
 */
using System;
using System.IO;
using System.Net;
using System.Drawing;
using System.Collections;
using System.Drawing.Imaging;
using System.Windows.Forms;
using System.Reflection;
using RenmeLix.Analysis;
using RenmeLix.BasicUI;
using RenmeLix.Utility;
using RenmeLix.AnalysisUI;

namespace RenmeLix.CommonImpacts
{
    using CVMath = RenmeLix.Utility.CVMath;
    using MessageBox = RenmeLix.BasicUI.MessageBox;
    using MessageBoxButtons = RenmeLix.BasicUI.MessageBoxButtons;
    using MessageBoxIcon = RenmeLix.BasicUI.MessageBoxIcon;
	/// <summary>
	/// Report type registered with the analysis as CommonImpactsResults; every section's content
	/// comes from the analysis and from the settings and name lists held by the decision tool.
	/// </summary>
	public class CommonImpactsReport : CVReport
	{
		/// <summary>
		/// Supplies the report options (name, graphic path, summary and include flags), the lists
		/// of chart, indicator and assumption names, and the parameter values shown in the
		/// parameters table.
		/// </summary>
		private CommonImpactsDecisionTool _CommonImpactsTool = null;
		/// <summary>
		/// Output file names. They are also the switch labels the table builders match against
		/// HTMLReport.ReportName to tell whether screen or print markup is being built.
		/// </summary>
		private const string _sREPORTNAME = "Report.htm";
		private const string _sPRINTNAME = "PrintReport.htm";
		/// <summary>
		/// Colour values already carry their surrounding double quotes, so they can be placed
		/// straight after an attribute's equals sign.
		/// </summary>
		protected const string _sOrange = "\"#DE8055\"";
		protected const string _sGrey = "\"#D3D6D9\"";
		protected const string _sLightGrey = "\"#DDDDDD\"";


		/// <summary>
		/// Uses the fixed display name "Common Impacts Report".
		/// </summary>
		public CommonImpactsReport(ICVAnalysis analysis, CommonImpactsDecisionTool CITool): this(analysis, CITool, "Common Impacts Report")
		{}
		
		/// <summary>
		/// The report type passed to the base class tags this report as Common Impacts results.
		/// </summary>
		public CommonImpactsReport(ICVAnalysis analysis, CommonImpactsDecisionTool CITool, string name) : base(analysis, name, ecv_ReportType.CommonImpactsResults)
		{
			_CommonImpactsTool = CITool;
		}
		
		#region "LoadStuff"
		/// <summary>
		/// Looks up the Common Impacts configuration in the application's settings collection by
		/// type; returns null when the application has no collection.
		/// </summary>
		private CIComponentsConfigurationManager GetConfiguration()
		{
			CIComponentsConfigurationManager config = null;
			ICVConfigCollection configCol = _Analysis.Application.ConfigurationSettingsCollection;
			if (configCol != null)
			{
				config = (CIComponentsConfigurationManager) configCol.GetItem(typeof(CIComponentsConfigurationManager));
			}
			return config;
		}

		/// <summary>
		/// Resource names are prefixed with the assembly's namespace, so callers pass only the file
		/// name, e.g. "CommonImpactsReport.css"; a name with no matching resource yields a null
		/// stream.
		/// </summary>
		private System.IO.Stream GetStream(string sResource)
		{
            return Assembly.GetExecutingAssembly().GetManifestResourceStream("RenmeLix.CommonImpacts." + sResource);
        }
		#endregion

		/// <summary>
		/// The copy shares the same analysis and tool but goes through the two-argument
		/// constructor, so its name is the default name rather than this instance's _Name.
		/// </summary>
		public override ICVReport Clone()
		{
			return new CommonImpactsReport(_Analysis, _CommonImpactsTool);
		}
				
		#region FUNCTIONS TO CREATE H-T-M-L 
		/// <summary>
		/// Builds the report and returns the screen report's path. Afterwards it calls
		/// ProgressBar.ShowIfOpen and WaitCursor.Show, since the error path inside MakeReport can
		/// show a message box.
		/// </summary>
		public string MakeCIReport(bool bPreview, string folder)
		{
			string sReport = MakeReport(bPreview,folder);
			RenmeLix.BasicUI.ProgressBar.ShowIfOpen();
			WaitCursor.Show();
			return sReport;
		}
		
		protected override string MakeReport(string folder)
		{	// Implemented here only to satisfy the abstract member of base class. Signature doesn't matter.
			return null;
		}
		
		/// <summary>
		/// Make the report
		/// </summary>
		/// <returns>The physical path of the report html file</returns>
		protected string MakeReport(bool bPreview, string Folder)
		{
			// Lists filled by the GetCI* helpers, each one already sorted by its comparer before a
			// table is built from it.
			ArrayList alAlerts = new ArrayList();
			ArrayList alAssumptions = new ArrayList();
			ArrayList alAttributes = new ArrayList();
			ArrayList alCharts = new ArrayList();
			ArrayList alIndicators = new ArrayList();
			Image img = null;
			HTMLReport oReport = null;
			HTMLReport oPrintReport = null;
			Stream stmTemplate = null;
			Stream stmPrintTemplate = null;
			string sTable = null;
			string sFolderName = null;
			string sRepName = null; ;
			string sDescription = null;
			string sDefaultDescription = null;

			try
			{
				if (bPreview == false)
				{	// The tool is actually running (not previewing), so the report will really be saved somewhere.
					// Delete the output folder if it exists.
					if (Directory.Exists(Folder))
					{
						Directory.Delete(Folder,true);
						{
							// A report already registered under the tool's report name is removed
							// only when the old folder existed and was deleted. In preview mode
							// neither the folder nor the registered report is touched.
							if(_Analysis.Reports.Contains(_CommonImpactsTool.Report_ReportName))
								_Analysis.Reports.Remove(_CommonImpactsTool.Report_ReportName);
						}					
					}
				}
				// Both reports write into the same Folder, so image files saved under
				// Folder\Images serve both pages.
				oReport = new HTMLReport(Folder,_sREPORTNAME);
				oPrintReport = new HTMLReport(Folder,_sPRINTNAME);
				stmTemplate = Assembly.GetExecutingAssembly().GetManifestResourceStream("RenmeLix.CommonImpacts.CommonImpactsReport.htm");
				stmPrintTemplate = Assembly.GetExecutingAssembly().GetManifestResourceStream("RenmeLix.CommonImpacts.CommonImpactsReport_Print.htm");
				oReport.Template = stmTemplate;
				oPrintReport.Template = stmPrintTemplate;
			}
			catch (Exception e)
			{
				// Any failure while clearing the folder or loading the templates is wrapped with a
				// localized message and rethrown, so nothing is saved in that case.
				throw new Exception(CIResourceLoader.LoadString("err_MakeReport_LoadTemplate"),
									e);
			}
			// From here on, any exception is reported in a message box. Execution then continues
			// to SaveReport, so a partly filled report is still written.
			try
			{
				//Create the folder for the report images and copy all the images that are needed
				sFolderName = System.IO.Path.Combine(Folder, "Images");
				if (!Directory.Exists(sFolderName))
				{
					Directory.CreateDirectory(sFolderName);
				}
				
				// Copy out the ReportObject stylesheet
				oReport.AddFile("CommonImpactsReport.css", GetStream("CommonImpactsReport.css"));
				oReport.AddFile("ReportHelp.htm", GetStream("ReportHelp.htm"));
								
				//Load all the graphics for the report
				img = CIResourceLoader.LoadBitmap("Help-16.gif");
				img.Save(System.IO.Path.Combine(sFolderName, "Help-16.gif"));
				img = CIResourceLoader.LoadBitmap("comviz-300-spaced.gif");
				img.Save(System.IO.Path.Combine(sFolderName, "comviz-300-spaced.gif"));
				img = CIResourceLoader.LoadBitmap("Section_plus.gif");
				img.Save(System.IO.Path.Combine(sFolderName,"Section_plus.gif"));
				img = CIResourceLoader.LoadBitmap("Section_minus.gif");
				img.Save(System.IO.Path.Combine(sFolderName,"Section_minus.gif"));
				img = CIResourceLoader.LoadBitmap("lock.gif");
				img.Save(System.IO.Path.Combine(sFolderName,"lock.gif"));
				img = CIResourceLoader.LoadBitmap("IE_ActiveContentAlert.gif");
				img.Save(System.IO.Path.Combine(sFolderName, "IE_ActiveContentAlert.gif"));

				// Gives the screen report the print report's full path, escaped for use inside
				// JavaScript, under the PrintURL key.
				oReport.AddMarkup(StringMod.JavaScriptPath(System.IO.Path.Combine(oReport.ReportPath,_sPRINTNAME)),"PrintURL");
				
				//Report title
				sRepName = StringMod.ToHTML(_CommonImpactsTool.Report_ReportName);
				oReport.AddText(sRepName,"ReportTitle");
				oReport.AddMarkup("<title>" + StringMod.ToHTML(sRepName) + "</title>","doctitle");
				oPrintReport.AddText(sRepName,"ReportTitle");
				oPrintReport.AddMarkup("<title>" + StringMod.ToHTML(sRepName) + "</title>","doctitle");

				//Report image
				img = null;
				bool bTitleImage = false;
				// The title graphic is looked up first as an embedded resource and then as a file
				// path. A file that fails to load leaves img null, and the image is then left out
				// without an error. For "C:\pics\logo.png" the copy is saved as Images\logo.png
				// and referenced by that relative path.
				string sImage = _CommonImpactsTool.Report_PathToGraphic;
				if (sImage.Trim() != "")
				{
					string sFile = Path.GetFileName(sImage);
					if (CIResourceLoader.GetStream(sImage)!=null)
					{
						img = CIResourceLoader.LoadBitmap(sImage);
					}
					if (img == null)
					{
						try
						{
							img = Image.FromFile(sImage);
						}
						catch (Exception)
						{
							img = null;
						}
					}
					if (img != null)
					{
						string sPath = System.IO.Path.Combine(sFolderName, sFile);
						img.Save(sPath);
						img.Dispose();
						img = null;
						bTitleImage = true;
						oReport.AddImage("Images\\" + sFile, _Name, "ReportTitleImage");
						oPrintReport.AddImage("Images\\" + sFile, _Name, "ReportTitleImage");
					}
				}
				// Removes the title image placeholder from both templates when no image was
				// produced, including when the path is blank.
				if (!bTitleImage)
				{
					oReport.RemoveKey("ReportTitleImage");
					oPrintReport.RemoveKey("ReportTitleImage");
				}

				//Analysis description(only if user checked box)
				if (_CommonImpactsTool.Report_IncludeAnalysisDesc & _Analysis.Description != "")
				{
					oReport.AddText(_Analysis.Description, "AnalysisDescription");
					oPrintReport.AddText(_Analysis.Description, "AnalysisDescription");
				}
				else
				{
					oReport.RemoveKey("DescribeAnalysis");
					oReport.RemoveKey("TOCDescribeAnalysis");
					oPrintReport.RemoveKey("DescribeAnalysis");
					oPrintReport.RemoveKey("TOCDescribeAnalysis");
				}

				// A summary that matches the localized default text, after trimming, is treated as
				// empty, so an unedited placeholder never reaches the report.
				sDefaultDescription = CIResourceLoader.LoadString("str_report_ReportSummary");
				sDescription = _CommonImpactsTool.Report_ReportSummary.Trim();
				if (sDescription == sDefaultDescription)
					sDescription = "";
				// Four cases. Summary and date: the date goes in as markup followed by two line
				// breaks, then the summary. Date only: the date goes in as text and
				// ReportDescription is removed. Summary only: DateTime is removed. Neither: the
				// whole ReportSummary section, its table-of-contents entry and DateTime are
				// removed.
				if (sDescription != "" & _CommonImpactsTool.Report_IncludeDateTime)
				{
					oReport.AddMarkup(StringMod.ToHTML(System.DateTime.Now.ToLongDateString() + " " + System.DateTime.Now.ToShortTimeString()) +
									  "<br /><br />", "ReportDate");
					oPrintReport.AddMarkup(StringMod.ToHTML(System.DateTime.Now.ToLongDateString() + " " + System.DateTime.Now.ToShortTimeString()) +
										   "<br /><br />", "ReportDate");
					oReport.AddText(StringMod.ToHTML(sDescription), "ReportDescription");
					oPrintReport.AddText(StringMod.ToHTML(sDescription), "ReportDescription");
				}
				else if (sDescription == "" & _CommonImpactsTool.Report_IncludeDateTime)
				{
					oReport.AddText(StringMod.ToHTML(System.DateTime.Now.ToLongDateString() + " " + 
                                     System.DateTime.Now.ToShortTimeString()), "ReportDate");
					oPrintReport.AddText(StringMod.ToHTML(System.DateTime.Now.ToLongDateString() + " " +
                                          System.DateTime.Now.ToShortTimeString()), "ReportDate");
					oReport.RemoveKey("ReportDescription");
					oPrintReport.RemoveKey("ReportDescription");
				}
				else if (sDescription != "" & _CommonImpactsTool.Report_IncludeDateTime == false)
				{
					oReport.AddText(StringMod.ToHTML(sDescription), "ReportDescription");
					oPrintReport.AddText(StringMod.ToHTML(sDescription), "ReportDescription");
					oReport.RemoveKey("DateTime");
					oPrintReport.RemoveKey("DateTime");
				}
				else
				{
					oReport.RemoveKey("ReportSummary");
					oReport.RemoveKey("TOCReportSummary");
					oPrintReport.RemoveKey("ReportSummary");
					oPrintReport.RemoveKey("TOCReportSummary");
					oReport.RemoveKey("DateTime");
					oPrintReport.RemoveKey("DateTime");
				}

				// Scenario names are listed only when the analysis has at least one scenario;
				// otherwise the Scenarios region is dropped.
				if (_Analysis.Scenarios.Count > 0)
				{
					sTable = CreateScenarioTable();
					oReport.AddMarkup(sTable,"ScenarioEntries");
					oPrintReport.AddMarkup(sTable,"ScenarioEntries");
				}
				else
				{
					oReport.RemoveKey("Scenarios");
					oPrintReport.RemoveKey("Scenarios");
				}

				//ADD PARAMETER TABLE================================================
				sTable = CreateParametersTable();
				oReport.AddMarkup(sTable, "ParameterEntries");
				oPrintReport.AddMarkup(sTable, "ParameterEntries");

				//ADD CHARTS
				GetCICharts(alCharts);
				if (alCharts.Count > 0)
				{
					sTable = CreateChartTable(alCharts,sFolderName,oReport.ReportName);
					oReport.AddMarkup(sTable,"ChartsGrid");
					sTable = CreateChartTable(alCharts,sFolderName,oPrintReport.ReportName);
					oPrintReport.AddMarkup(sTable,"ChartsGrid");
				}
				else
				{
					oReport.RemoveKey("Charts");
					oReport.RemoveKey("TOCCharts");
					oPrintReport.RemoveKey("Charts");
					oPrintReport.RemoveKey("TOCCharts");
				}

				//ADD ASSUMPTIONS
				GetCIAssumptions(alAssumptions);
				if (alAssumptions.Count > 0)
				{
					sTable = CreateValueTable(alAssumptions, true, oReport.ReportName);
					oReport.AddMarkup(sTable,"AssumptionsGrid");
					sTable = CreateValueTable(alAssumptions, true, oPrintReport.ReportName);
					oPrintReport.AddMarkup(sTable,"AssumptionsGrid");
					sTable = CreateLitCited(alAssumptions);
					oReport.AddMarkup(sTable,"SourceEntries");
					oPrintReport.AddMarkup(sTable,"SourceEntries");
				}
				else
				{
					oReport.RemoveKey("Assumptions");
					oReport.RemoveKey("TOCAssumptions");
					oReport.RemoveKey("Sources");
					oReport.RemoveKey("TOCSources");
					oPrintReport.RemoveKey("Assumptions");
					oPrintReport.RemoveKey("TOCAssumptions");
					oPrintReport.RemoveKey("Sources");
					oPrintReport.RemoveKey("TOCSources");
				}

				//ADD INDICATORS
				GetCIIndicators(alIndicators);
				if (alIndicators.Count > 0)
				{
					sTable = CreateValueTable(alIndicators, true, oReport.ReportName);
					oReport.AddMarkup(sTable,"IndicatorsGrid");
					sTable = CreateValueTable(alIndicators, true, oPrintReport.ReportName);
					oPrintReport.AddMarkup(sTable,"IndicatorsGrid");
				}
				else
				{
					oReport.RemoveKey("Indicators");
					oReport.RemoveKey("TOCIndicators");
					oPrintReport.RemoveKey("Indicators");
					oPrintReport.RemoveKey("TOCIndicators");
				}

				//ADD ATTRIBUTES
				GetCIAttributes(alAttributes);
				if (alAttributes.Count > 0)
				{
					img = CIResourceLoader.LoadBitmap("DynamicLayer-16.gif");
					img.Save(System.IO.Path.Combine(sFolderName, "DynamicLayer-16.gif"));
					
					sTable = AttributeInfoTable(alAttributes, oReport.ReportName);
					oReport.AddMarkup(sTable, "AttributesGrid");
					sTable = AttributeInfoTable(alAttributes, oPrintReport.ReportName);
					oPrintReport.AddMarkup(sTable, "AttributesGrid");				
				}
				else
				{
					oReport.RemoveKey("Attributes");
					oReport.RemoveKey("TOCAttributes");
					oPrintReport.RemoveKey("Attributes");
					oPrintReport.RemoveKey("TOCAttributes");
				}

				//ADD ALERTS
				GetCIAlerts(alAlerts);
				if (_CommonImpactsTool.Report_IncludeAlerts & alAlerts.Count > 0)
				{	
					sTable = CreateAlertTable(alAlerts);
					oReport.AddMarkup(sTable,"ListOfAlerts");
					oPrintReport.AddMarkup(sTable,"ListOfAlerts");
				}
				else
				{
					oReport.RemoveKey("Alerts");
					oReport.RemoveKey("TOCAlerts");
					oPrintReport.RemoveKey("Alerts");
					oPrintReport.RemoveKey("TOCAlerts");
				}				
			}
			catch (Exception e)
			{
				// The message box includes the stack trace. WaitCursor.Show is then called again
				// after the dialog closes.
				MessageBox.Show(e.Message+Environment.NewLine+Environment.NewLine+e.StackTrace, CIResourceLoader.LoadString("err_MakeReport_CreateReport"), MessageBoxButtons.OK, MessageBoxIcon.Warning);
				WaitCursor.Show();
			}
			// Saving happens outside both try blocks, so an exception thrown while saving
			// propagates to the caller.
			oReport.SaveReport();
			oPrintReport.SaveReport();

            // Returns the expected screen report path whether or not any section failed to build.
            return System.IO.Path.Combine(Folder, _sREPORTNAME);
		}
	
		
		/// <summary>
		/// Returns two collapsible sections followed by hidden popup divs. The first section lists
		/// each attribute with its data type and formula, the second lists each description, and
		/// both group attributes under a grey header row for their layer. With _sPRINTNAME the
		/// section toggle icons get the NOPRINT class. A name matching neither constant adds no
		/// heading icon or title text.
		/// </summary>
		private string AttributeInfoTable(ArrayList attributes, string sRepName)
		{
			bool bFirst = false;
			string sRow = null;
			string sTable = null;
			string sAttr = null;
			string sSection = null;
			string sSecDesc = null;
			string sHTML = null;

			sAttr = CIResourceLoader.LoadString("str_report_attribute");
			sSection = CIResourceLoader.LoadString("str_report_attributesection");
			sSecDesc = CIResourceLoader.LoadString("str_report_attrdescsection");

			// The container, toggle target, icon and section ids are all built from the same
			// localized section name, so toggle('…Section') finds the div created further down.
			sTable = "<div id=\"" + sSection + "CONTAINER\">" + Environment.NewLine;
			sTable += "<table>" + Environment.NewLine;
			sTable += "<tr>" + Environment.NewLine;
			sTable += "<td width=\"5\"></td>" + Environment.NewLine;
			sTable += "<td class=\"ReportHeading\">" + Environment.NewLine;
			sTable += "<div onclick=\"toggle('" + sSection + "Section')\">" + Environment.NewLine;
			switch (sRepName)
			{
				case _sREPORTNAME:
					sTable += "<img src=\"Images/Section_minus.gif\" align=\"left\"" +
							 "alt=\"click icon to open or close this section\" " +
							 "id=\"" + sSection + "IMG\" />" + sAttr + "s</div></td>" + Environment.NewLine;
					break;

				case _sPRINTNAME:
					sTable += "<img src=\"Images/Section_minus.gif\" align=\"left\"" +
						 "alt=\"click icon to open or close this section\" " +
						 "id=\"" + sSection + "IMG\" class=\"NOPRINT\" />" + sAttr + "s</div></td>" + Environment.NewLine;
					break;
			}
			sTable += "</tr>" + Environment.NewLine;
			sTable += "<tr>" + Environment.NewLine;
			sTable += "<td width=\"5\"></td>" + Environment.NewLine;
			sTable += "<td>" + Environment.NewLine;
			sTable += "<div id=\"" + sSection + "Section\" name=\"" + sSection + "Section\" style=\"display:block\">";
			
			sTable += "<table border=\"1\" class=\"ReportBody\" width=\"100%\">" + Environment.NewLine;
			sTable += "<tr bgcolor=\"#D3D6D9\"><td><b>" +
                        CIResourceLoader.LoadString("str_report_attribute") + "</b></td>";
			sTable += "<td><b>" +
                            CIResourceLoader.LoadString("str_report_details") + "</b></td></tr>" + Environment.NewLine;
			// Layers are walked in analysis order, and for each layer the sorted attribute list is
			// scanned in full. An attribute whose layer is not in _Analysis.Layers is never
			// listed. For example, with layers A and B and attributes a1(A), b1(B), a2(A), the
			// output is: header A, a1, a2, header B, b1.
			foreach (ICVLayer lyrTemp in _Analysis.Layers)
			{
				// bFirst is reset for each layer, so a header row is written once per layer, and
				// only for layers that have at least one matching attribute.
				bFirst = true;
				foreach (ICVAttribute attrTemp in attributes)
				{
					if (attrTemp.Layer == lyrTemp)
					{
						//List the Layer the attributes belongs to
						sRow = "";
						if (bFirst)
						{
							sRow = "<tr bgcolor=\"#DDDDDD\">" + Environment.NewLine;
							sRow += "<td colspan=\"2\">" +
									"<img src=\"Images/DynamicLayer-16.gif\" />" +
									"&nbsp;&nbsp;<b>" + StringMod.ToHTML(lyrTemp.Name) + "</b></td>" +
									Environment.NewLine;
							sRow += "</tr>" + Environment.NewLine;
							sTable += sRow;
							bFirst = false;
						}

						//Handle colors
						sRow = "<tr>" + Environment.NewLine;
						// Tooltip handlers are attached only to described attributes, because
						// popup divs are created only for those. The escaped "Layer:Name" argument
						// decodes back to the same text as the popup div id.
						if (attrTemp.Description.Trim() != "")
						{
							sRow += "<td onmousemove=\"ShowTooltip(event,'" + ToTooltipArgument(attrTemp.Layer.Name + ":" + attrTemp.Name) + "')\"" +
									" onmouseout=\"HideTooltip('" + ToTooltipArgument(attrTemp.Layer.Name + ":" + attrTemp.Name) + "')\">" +
										StringMod.ToHTML(attrTemp.Name) +
									"</td>" + Environment.NewLine;
						}
						else
						{
							sRow += "<td>" +
										StringMod.ToHTML(attrTemp.Name) +
									"</td>" + Environment.NewLine;
						}
						sRow += "<td>" + Environment.NewLine;
						// The data type label comes from GUIHelper.GetDataTypeString, not from
						// this class's own overloads.
						sRow += CIResourceLoader.LoadString("str_report_type") + ": " +
								GUIHelper.GetDataTypeString(attrTemp) + "<br />" +
								Environment.NewLine;
						sRow += CIResourceLoader.LoadString("str_report_formula") + ":<br />" + Environment.NewLine+
								"<table border=\"0\" class=\"ReportBody\"><tr><td width=\"20\"></td><td>"+
								StringMod.ToHTML(attrTemp.FormulaString)+"</td></tr></table>" + Environment.NewLine;
						sRow += "</td>" + Environment.NewLine;
						sRow += "</tr>" + Environment.NewLine;
						sTable += sRow;
					}
				}
			}
			sTable += "</table>" + Environment.NewLine;

			sTable += "</div>" + Environment.NewLine;
			sTable += "</td>" + Environment.NewLine;
			sTable += "</tr>" + Environment.NewLine;
			sTable += "</table>" + Environment.NewLine;



			sTable += "</div>" + Environment.NewLine;

			sTable += "<div id=\"" + sSecDesc + "CONTAINER\">" + Environment.NewLine;
			sTable += "<table>" + Environment.NewLine;
			sTable += "<tr>" + Environment.NewLine;
			sTable += "<td width=\"5\"></td>" + Environment.NewLine;
			sTable += "<td class=\"ReportHeading\">" + Environment.NewLine;
			sTable += "<div onclick=\"toggle('" + sSecDesc + "Section')\">" + Environment.NewLine;
			switch (sRepName)
			{
				case _sREPORTNAME:
					sTable += "<img src=\"Images/Section_minus.gif\" align=\"left\"" +
                                     "alt=\"click icon to open or close this section\" " +
                                     "id=\"" + sSecDesc + "IMG\" />" + sAttr + " " + 
							 CIResourceLoader.LoadString("str_report_descriptions") + "</div></td>" + Environment.NewLine;
					break;

				case _sPRINTNAME:
					sTable += "<img src=\"Images/Section_minus.gif\" align=\"left\"" +
						 "alt=\"click icon to open or close this section\" " +
						 "id=\"" + sSecDesc + "IMG\" class=\"NOPRINT\" />" + sAttr + " " + 
							 CIResourceLoader.LoadString("str_report_descriptions") + "</div></td>" + Environment.NewLine;
					break;
			}
			sTable += "</tr>" + Environment.NewLine;
			sTable += "<tr>" + Environment.NewLine;
			sTable += "<td width=\"5\"></td>" + Environment.NewLine;
			sTable += "<td>" + Environment.NewLine;
			sTable += "<div id=\"" + sSecDesc + "Section\" name=\"" + sSecDesc + "Section\" style=\"display:block\">";

			sTable += "<table class=\"ReportBody\" border=\"1\" width=\"100%\">" + Environment.NewLine;
			sTable += "\t<tr bgcolor=\"#D3D6D9\">" + Environment.NewLine;

			sTable += "\t<td style=\"text-align:left\"><b>" + sAttr + "</b></td>";
			sTable += "\t<td style=\"text-align:left\"><b>" +
                        CIResourceLoader.LoadString("str_report_description") + "</b></td>";

			foreach (ICVLayer lyrTemp in _Analysis.Layers)
			{
				bFirst = true;
				foreach (ICVAttribute attrTemp in attributes)
				{
					if (attrTemp.Layer == lyrTemp)
					{
						if (bFirst)
						{
							sRow = "<tr bgcolor=\"#DDDDDD\">" +
								   "<td colspan=\"2\"><img src=\"Images/DynamicLayer-16.gif\" />&nbsp;&nbsp;<b>" + StringMod.ToHTML(lyrTemp.Name) + "</b></td>" +
								   "</tr>" + Environment.NewLine;
							sTable += sRow;
							bFirst = false;
						}
						sHTML = attrTemp.Description.Trim();
						if (sHTML == "")
						{
							sHTML = StringMod.ToHTML("<none>");
						}

						sTable += "<tr>" + Environment.NewLine;

						sTable += "<td width=\"330\">" + StringMod.ToHTML(attrTemp.Name) + "</td>" + Environment.NewLine;
						sTable += "<td>" + sHTML + "</td>" + Environment.NewLine;
						sTable += "</tr>" + Environment.NewLine;
					}
				}
			}
			sTable += "</table>" + Environment.NewLine;
			sTable += "</div>" + Environment.NewLine;
			sTable += "</td>" + Environment.NewLine;
			sTable += "</tr>" + Environment.NewLine;
			sTable += "</table>" + Environment.NewLine;

			sTable += "</div>" + Environment.NewLine;

			// One hidden popup div per described attribute, with id "Layer:Name" HTML-encoded,
			// matching the tooltip arguments written in the first section.
			foreach (ICVAttribute attrTemp in attributes)
			{
				if (attrTemp.Description.Trim() != "")
				{
					sTable += "<div class=\"popup\" id=\"" + WebUtility.HtmlEncode(attrTemp.Layer.Name + ":" + attrTemp.Name) + "\">" +
							  attrTemp.Description +
							  "</div>" + Environment.NewLine;
				}
			}
			
			return sTable;
		}
			
		/// <summary>
		/// Builds one row per alert with one cell per non-null scenario. Active cells show counts,
		/// for example "3 of 40 records" for an attribute alert; inactive cells show zero counts.
		/// Rows are grouped into attribute, indicator and assumption blocks, in that order.
		/// </summary>
		private string CreateAlertTable(ArrayList alAlerts)
		{
			bool bShow = false;
			string sRow = null;
			string sRelevantTable = null;
			string sIndicTable = null;
			string sAssumptionTable = null;
			string sTable = null;
			string sNarrow = null;

			sRelevantTable = "";
			sIndicTable = "";
			sAssumptionTable = "";
			// The vertical scenario headings are chosen by the number of alerts, not the number of
			// scenarios: three or more alerts switch on the VerticalHeader class.
			if (alAlerts.Count <= 2)
			{
				sNarrow = "";
			}
			else
			{
				sNarrow = " class=\"VerticalHeader\"";
			}

			foreach (ICVAlert alertTemp in alAlerts)
			{
				sRow = "";
				// When every alert is to be listed, the row is kept even if it is inactive
				// everywhere; otherwise it is kept only if it is active in at least one scenario.
				if (_CommonImpactsTool.Report_IncludeAllAlerts)
					bShow = true;
				else
					bShow = false;
				foreach (ICVScenario scenTemp in _Analysis.Scenarios)
				{
					if (scenTemp == null) continue;
					if (alertTemp.GetIsActive(scenTemp))
					{
						// Alerts linked to any other component type add no cells and match no
						// group below, so they never appear in the table.
						switch (alertTemp.LinkElement.ComponentType)
						{
							case ecv_ComponentType.Attribute :
								sRow = sRow + "<td>" + alertTemp.GetAlertRecordCount(scenTemp) + " of "+ alertTemp.GetRecordCount(scenTemp) +" records</td>";
								break;
							case ecv_ComponentType.Indicator :
								sRow = sRow + "<td>1 indicator</td>";
								break;
							case ecv_ComponentType.Assumption :
								sRow = sRow + "<td>1 assumption</td>";
								break;
							default :
								break;
						}// END SWITCH
						bShow = true;
					}
					else
					{
						switch (alertTemp.LinkElement.ComponentType)
						{
							case ecv_ComponentType.Attribute :
								sRow = sRow + "<td>0 records</td>";
								break;
							case ecv_ComponentType.Indicator :
								sRow = sRow + "<td>0 indicators</td>";
								break;
							case ecv_ComponentType.Assumption :
								sRow = sRow + "<td>0 assumptions</td>";
								break;
							default :
								break;
						}// END SWITCH
					}// END IF
				}// END FOR
				if (bShow)
				{	
					sRow = "<tr><td>" + StringMod.ToHTML(alertTemp.Name) +
                            "<br /><font color=\"#DE8055\">" + StringMod.ToHTML(alertTemp.UserMessage) +
                            "</font></td>" + sRow + "</tr>";
					switch (alertTemp.LinkElement.ComponentType)
					{
						case ecv_ComponentType.Attribute :
							sRelevantTable = sRelevantTable + sRow + Environment.NewLine;
							break;
						case ecv_ComponentType.Indicator :
							sIndicTable = sIndicTable + sRow + Environment.NewLine;
							break;
						case ecv_ComponentType.Assumption :
							sAssumptionTable = sAssumptionTable + sRow + Environment.NewLine;
							break;
						default :
							break;
					}// END SWITCH
				}// END IF
			}// END FOR
			// No qualifying rows yields an empty table element, never null.
			if (sRelevantTable == "" && sIndicTable == "" && sAssumptionTable == "")
			{
				return "<table></table>";
			}

			sTable = "<table class=\"ReportBody\" border=\"1\" width=\"650\">" + Environment.NewLine +
                            "<tr bgcolor=\"#D3D6D9\"><td width=\"30%\"><b>Alerts</b></td>";
			foreach (ICVScenario scenTemp in _Analysis.Scenarios)
			{
				if (sNarrow != "")
				{
					if (scenTemp != null)
					{
						sTable = sTable + "<td" + sNarrow + " style=\"width:30px\"><b>" + StringMod.ToHTML(scenTemp.Name) + "</b></td>";
					}
				}
				else
				{
					if (scenTemp != null)
					{
						sTable = sTable + "<td width=\"35%\"><b>" + StringMod.ToHTML(scenTemp.Name) + "</b></td>";
					}
				}
			}
			sTable = sTable + "</tr>" + Environment.NewLine;
			
			if (sRelevantTable != "")
			{
				// Group heading rows use a fixed colspan of 3, whatever the number of scenario
				// columns.
				sTable = sTable + "<tr><td colspan=\"3\"><b>Attribute Alerts</b></td></tr>" +  Environment.NewLine + sRelevantTable;
			}
			if (sIndicTable != "")
			{
				sTable = sTable + "<tr><td colspan=\"3\"><b>Indicator Alerts</b></td></tr>" +  Environment.NewLine + sIndicTable;
			}
			if (sAssumptionTable != "")
			{
				sTable = sTable + "<tr><td colspan=\"3\"><b>Assumption Alerts</b></td></tr>" + Environment.NewLine + sAssumptionTable;
			}
			sTable += Environment.NewLine + "</table>";
			return sTable;
		}
		
		/// <summary>
		/// Requires at least one chart, because charts[0] supplies the forms manager; MakeReport
		/// calls this only when the list is non-empty. The screen report places two 375-pixel
		/// charts per row. The print report does the same with 300-pixel charts, but when there are
		/// more than three scenarios it uses 375-pixel charts, one per row.
		/// </summary>
		private string CreateChartTable(ArrayList charts, string sFolder,string sRepName)
		{
			bool bPrintExtraWide = false; //To be able to determine when to start a new row.
			int nRowNum = 0;
            int nChartsPerRow = 0;
			CVChartControl chartControl = null;
			string sImage = null;
			string sImageName = null;
			string sTable = null;
			string sText = null;
			string sPopup = null;
			ICVFormsManager oFMgr = null;

			oFMgr = ((ICVChart)charts[0]).Analysis.Application.FormsManager;
			switch (sRepName)
			{
				case _sREPORTNAME :
					sTable = "<table width=\"780\">" + Environment.NewLine;
					break;
				case _sPRINTNAME :
					sTable = "<table width=\"650\">" + Environment.NewLine;
					break;
			}
            
			foreach(ICVChart chart in charts)
			{	
                nRowNum++;
				// The legend is switched on for the chart object itself when there are more than
				// two scenarios, so the setting persists after the report is built.
				if(_Analysis.Scenarios.Count > 2)
				    chart.ShowLegend = true;
				chartControl = new CVChartControl(chart,oFMgr);
				switch (sRepName)
				{
					case _sREPORTNAME :
						chartControl.Size = new System.Drawing.Size(375, 375);
						break;
					case _sPRINTNAME :
						if (_Analysis.Scenarios.Count > 3)
						{
							chartControl.Size = new System.Drawing.Size(375, 375);
							bPrintExtraWide = true;
						}
						else
						{
							chartControl.Size = new System.Drawing.Size(300, 300);
						}
						break;
				}
                // Several scenarios are drawn together. With exactly one, the control is set to
                // the first scenario; with none, the mode is Scenario and no scenario is set.
                if(_Analysis.Scenarios.Count > 1)
					chartControl.ChartMode = ecv_ChartMode.AllByScenario;
				else
				{
					foreach(ICVScenario scenario in chart.Analysis.Scenarios)
					{
						chartControl.Scenario = scenario;
						break;
					}
					chartControl.ChartMode = ecv_ChartMode.Scenario;
				}
				switch (sRepName)
				{
					case _sREPORTNAME :
						// Distinct suffixes keep the two calls from overwriting each other's
						// images: chart "Cost" becomes Cost.png for screen and Cost_print.png for
						// print, after ValidateName. The img src uses the name SaveImage returns.
						sImageName = StringMod.ValidateName(chart.Name + ".png");
						break;
					case _sPRINTNAME :
						sImageName = StringMod.ValidateName(chart.Name + "_print.png");
						break;
				}
				sImage = chartControl.SaveImage(System.IO.Path.Combine(sFolder, sImageName), System.Drawing.Imaging.ImageFormat.Png);

				// nChartsPerRow alternates between 0 and 1: 0 opens a row and 1 closes it. With
				// three charts, row one holds charts 1 and 2, and row two holds chart 3 plus an
				// empty padding cell added because nRowNum reached the chart count.
				if (nChartsPerRow == 0)
				{
					sText = "<tr>" + Environment.NewLine;
				}
				
			    sText = sText + "<td width=\"50%\" onmousemove=\"ShowTooltip(event,'" + ToTooltipArgument(chart.Name) + "')\"" +
				" onmouseout=\"HideTooltip('" + ToTooltipArgument(chart.Name) + "')\">";
				sText = sText + "<img src=\"Images/" + sImage + "\" /></td>" + Environment.NewLine;

                // In the extra-wide print layout the counter is never advanced, so every chart
                // opens and closes its own row.
                if (bPrintExtraWide)
				{
					// One chart per row for large sizes.
					sText += "</tr>" + Environment.NewLine;
					sTable += sText;
				}
				else
				{
					if (nChartsPerRow == 1)
					{
						sText = sText + "</tr>" + Environment.NewLine;
						sTable += sText;
					}
					else
					{	// nChartsPerRow == 0
						if (nRowNum == charts.Count)
						{
							sText = sText + "<td></td>" + Environment.NewLine;
							sText = sText + "</tr>" + Environment.NewLine;
							sTable += sText;
						}
					}
	
					chartControl.Dispose();
					chartControl = null;
					nChartsPerRow++;
					if (nChartsPerRow == 2)
					{
						nChartsPerRow = 0;
					}
				}
			}
			sTable = sTable + "</table>" + Environment.NewLine;


			// Popup text is the encoded chart name, plus a colon, a newline and the raw
			// description when one exists. The div id is the HTML-encoded name that the tooltip
			// arguments decode to.
			foreach (ICVChart chartTemp in charts)
			{
				sPopup = StringMod.ToHTML(chartTemp.Name);
				if (chartTemp.Description.Trim() != "")
				{
					sPopup = sPopup + ":" + Environment.NewLine + chartTemp.Description;
				}
				sTable = sTable + "<div class=\"popup\" id=\""+
					WebUtility.HtmlEncode(chartTemp.Name) + "\">" + sPopup + "</div>" +
					Environment.NewLine;
			}
			return sTable;
		}
		
		/// <summary>
		/// Builds the sources table with one row per distinct reference markup string. Assumptions
		/// in the four-name emissions list get no rows of their own; instead a single localized row
		/// is added at the end, showing the references of the last emissions assumption whose
		/// references were new.
		/// </summary>
		private string CreateLitCited(ArrayList alAssumptions)
		{
			ArrayList alUsedLitCited = new ArrayList();
			ArrayList alEmissionsAssumptions = new ArrayList();
			bool bAddedEmission = false;
			bool bAddToReport = false;
			string sText = null;
			string sTable = null;

			// These entries are compared directly against assumption names as they stand.
			alEmissionsAssumptions.Add("str_assumption_POLLUTION_CO");
			alEmissionsAssumptions.Add("str_assumption_POLLUTION_CO2");
			alEmissionsAssumptions.Add("str_assumption_POLLUTION_HYDROCARBON");
			alEmissionsAssumptions.Add("str_assumption_POLLUTION_NO");
			CIComponentsConfigurationManager configFromTool = GetConfiguration();
			// sTable starts as null; concatenating null with a string in C# yields just the
			// string.
			sTable = sTable + "<table class=\"ReportBody\" border=\"1\" width=\"100%\">" + Environment.NewLine;
			sTable = sTable + "\t<tr bgcolor=\"#D3D6D9\">" + Environment.NewLine;

			sTable = sTable + "\t<td><b>" +
                            CIResourceLoader.LoadString("str_report_assumption") + "</b></td>";
			sTable = sTable + "\t<td><b>" +
                            CIResourceLoader.LoadString("str_report_source") + "</b></td>";

			CIAssumptionProperty ciAssumProp = null;
			string sLitCite = "";
			string sEmissionLitCite = "";
			foreach (ICVAssumption assumTemp in alAssumptions)
			{
				bAddToReport = true;
				// Assumptions with no configuration property or no formatted references are
				// skipped.
				ciAssumProp = configFromTool.GetAssumptionProperty(assumTemp.Name);
				if (ciAssumProp != null)
				{
					if (string.IsNullOrEmpty(ciAssumProp.HTMLFormattedReferences) == false)
					{
						sLitCite = ciAssumProp.HTMLFormattedReferences;
						// Deduplication happens before the emissions check. If CO and CO2 share
						// identical references, CO marks the emissions row and CO2 is skipped. Any
						// later assumption, emissions or not, whose references were already used
						// gets no row.
						if (alUsedLitCited.Contains(sLitCite) == false)
						{
							alUsedLitCited.Add(sLitCite);
							if (alEmissionsAssumptions.Contains(assumTemp.Name))
							{
								bAddedEmission = true;
								bAddToReport = false;
								sEmissionLitCite = sLitCite;
							}
							// ADD ALL EXCEPT THE EMISSIONS ASSUMPTIONS
							if (bAddToReport)
							{
								sText = "\t<tr>" + Environment.NewLine;
								sText = sText + "\t<td>" + StringMod.ToHTML(assumTemp.Name) + "</td>" +
								"<td>" + sLitCite + "</td>" + Environment.NewLine;
								sText = sText + "\t</tr>" + Environment.NewLine;
								sTable = sTable + sText;
							}
						}
					}
				}
			}
			if (bAddedEmission)
			{
				sText = "\t<tr>" + Environment.NewLine;
				sText = sText + "\t<td>" + CIResourceLoader.LoadString("str_report_autoemissions") + "</td>" +
						"<td>" + sEmissionLitCite + "</td>" + Environment.NewLine;
				sText = sText + "\t</tr>" + Environment.NewLine;
				sTable = sTable + sText;
			}
			sTable = sTable + "</table>";
			return sTable;
		}
		
		/// <summary>
		/// Always emits the basic parameters table. It then adds a distance-to-places-of-interest
		/// table and a sensitive-lands table when their names are flagged in CommonImpactsIndex,
		/// and a time-scope table when a tool registered as "TimeScope" exposes the assumption
		/// through reflection.
		/// </summary>
		private string CreateParametersTable()
		{
			string inset = "\t\t\t";
			string sTable = "";
			const string sPOIParm = "Distance To Places of Interest";
			const string sSLandParm = "Sensitive Lands Impact";
			ICVAssumption assumTSA = null;
			object tool = null;
			System.Reflection.PropertyInfo pi;
			object oTSObj;

			// Reads the property chain TSA then Assumption by reflection. Any exception along the
			// chain is swallowed and leaves assumTSA null, which drops the time-scope table.
			tool = _Analysis.Tools["TimeScope"];
			if (tool != null)
			{
                try
                {
                    pi = tool.GetType().GetProperty("TSA");
                    if (pi != null)
                    {
                        oTSObj = pi.GetValue(tool, null);
                        assumTSA = (ICVAssumption)oTSObj.GetType().GetProperty("Assumption").GetValue(oTSObj, null);
                    }
                }
                catch (Exception) { }
			}
			sTable = inset + "<table class=\"ReportBody\" border=\"1\" width=\"433\">" + Environment.NewLine;
			sTable += inset + "\t<tr bgcolor=\"#D3D6D9\">" + Environment.NewLine;
			sTable += inset + "\t\t<td colspan=\"2\"><b>" +
                        CIResourceLoader.LoadString("str_report_BasicParameters") + "</b></td>" + Environment.NewLine;
			sTable += inset + "\t</tr>" + Environment.NewLine;
			sTable += inset + "\t<tr>" + Environment.NewLine;
			sTable += inset + "\t\t<td width=\"50%\"><font color=\"#DE8055\"><b>" +
                            "Buildings Layer" + "</b></font></td>" + Environment.NewLine;
			sTable += inset + "\t\t<td>" + StringMod.ToHTML(_CommonImpactsTool.CommonImpactsLayer.Name) +
                            "</td>" + Environment.NewLine;
			sTable += inset + "\t</tr>" + Environment.NewLine;
			sTable += inset + "\t<tr>" + Environment.NewLine;
			sTable += inset + "\t\t<td width=\"50%\"><font color=\"#DE8055\"><b>" +
                            "Dwelling Units per Building" + "</b></font></td>" + Environment.NewLine;
			sTable += inset + "\t\t<td>";
			// A DwellingUnitsValue of -1 or lower falls back to the DwellingUnits property; floor
			// area follows the same rule below.
			if (_CommonImpactsTool.DwellingUnitsValue > -1)
			{
				sTable += StringMod.ToHTML(_CommonImpactsTool.DwellingUnitsValue.ToString());
			}
			else
			{
				sTable += StringMod.ToHTML(_CommonImpactsTool.DwellingUnits.ToString());
			}
            sTable += "</td>" + Environment.NewLine;
            sTable += inset + "\t</tr>" + Environment.NewLine;
            sTable += inset + "\t<tr>" + Environment.NewLine;
            sTable += inset + "\t\t<td width=\"50%\"><font color=\"#DE8055\"><b>" +
                            "Commercial Floor Area per Building" + "</b></font></td>" + Environment.NewLine;
            sTable += inset + "\t\t<td>";
            if (_CommonImpactsTool.FloorAreaValue > -1)
            {
                sTable += StringMod.ToHTML(_CommonImpactsTool.FloorAreaValue.ToString());
            }
            else { 
                sTable += StringMod.ToHTML(_CommonImpactsTool.FloorArea.ToString());
            }

            sTable += "</td>" + Environment.NewLine;
			sTable += inset + "\t</tr>" + Environment.NewLine;
			sTable += inset + "\t<tr>" + Environment.NewLine;

			sTable += inset + "\t\t<td width=\"50%\"><font color=\"#DE8055\"><b>" +
                            "Commercial Floor Area Units" + "</b></font></td>" + Environment.NewLine;
			sTable += inset + "\t\t<td>" + StringMod.ToHTML(_CommonImpactsTool.FloorAreaUnits) + "</td>" + Environment.NewLine;
			sTable += inset + "\t</tr>" + Environment.NewLine;

			sTable += inset + "</table>" + Environment.NewLine;
			// Convert.ToBoolean of a missing (null) index entry is false, so the table appears
			// only when the entry for this exact name is true.
			if (Convert.ToBoolean(_CommonImpactsTool.CommonImpactsIndex[sPOIParm]) == true)
			{	// Conditional on whether the Distance To POI pillar was included in this run of CI.
				sTable += inset + "<br /><br />" + Environment.NewLine;
				sTable += inset + "<table class=\"ReportBody\" border=\"1\" width=\"650\">" + Environment.NewLine;
				sTable += inset + "\t<tr bgcolor=\"#D3D6D9\">" + Environment.NewLine;
				sTable += inset + "\t\t<td colspan=\"2\"><b>" +
						    CIResourceLoader.LoadString("str_report_Distance2POI") + "</b></td>" + Environment.NewLine;
				sTable += inset + "\t</tr>" + Environment.NewLine;
				sTable += inset + "\t<tr>" + Environment.NewLine;
				sTable += inset + "\t\t<td width=\"50%\">Distance Units</td>" +
					Environment.NewLine;
				sTable += inset + "\t\t<td>" + StringMod.ToHTML(_CommonImpactsTool.POIUnits) + "</td>" +
					Environment.NewLine;
				sTable += inset + "\t</tr>" + Environment.NewLine;
				sTable += inset + "\t<tr>" + Environment.NewLine;
				sTable += inset + "\t\t<td width=\"50%\"><font color=\"#DE8055\"><b>" +
                            "Layer" + "</b></font></td>" + Environment.NewLine;
				sTable += inset + "\t\t<td><font color=\"#DE8055\"><b>" + 
                            "Where Clause" + "</b></font></td>" + Environment.NewLine;
				sTable += inset + "\t</tr>" + Environment.NewLine;
				foreach (string sPOIName in _CommonImpactsTool.PointsOfInterest.Keys)
				{
					sTable += inset + "\t<tr>" + Environment.NewLine;
					sTable += inset + "\t\t<td width=\"50%\">" + StringMod.ToHTML(sPOIName) + "</td>" + Environment.NewLine;
					if (Convert.ToString(_CommonImpactsTool.PointsOfInterest[sPOIName]) == "")
					{
						sTable += inset + "\t\t<td>" + StringMod.ToHTML("<none>") + "</td>" + Environment.NewLine;
					}
					else
					{
						sTable += inset + "\t\t<td>" + StringMod.ToHTML(Convert.ToString(_CommonImpactsTool.PointsOfInterest[sPOIName]))
								   + "</td>" + Environment.NewLine;
					}
					sTable += inset + "\t</tr>" + Environment.NewLine;
				}
				sTable += inset + "</table>" + Environment.NewLine;
			}
			if (Convert.ToBoolean(_CommonImpactsTool.CommonImpactsIndex[sSLandParm]) == true)
			{	// Conditional on whether the Sensitive Lands pillar was included in this run of CI.
				sTable += inset + "<br /><br />" + Environment.NewLine;
				sTable += inset + "<table class=\"ReportBody\" border=\"1\" width=\"650\">" + Environment.NewLine;
				sTable += inset + "\t<tr bgcolor=\"#D3D6D9\">" + Environment.NewLine;
				sTable += inset + "\t\t<td colspan=\"3\"><b>" +
                            CIResourceLoader.LoadString("str_report_SLands") + "</b></td>" + Environment.NewLine;
				sTable += inset + "\t</tr>" + Environment.NewLine;
				sTable += inset + "\t<tr>" + Environment.NewLine;
				sTable += inset + "\t\t<td width=\"34%\">Development Impact Layer</td>" + Environment.NewLine;

				sTable += inset + "\t\t<td colspan=\"2\">" + StringMod.ToHTML(_CommonImpactsTool.BuildingAreaLayer.Name) + "</td>" + Environment.NewLine;
				sTable += inset + "\t</tr>" + Environment.NewLine;

				sTable += inset + "\t<tr>" + Environment.NewLine;
				sTable += inset + "\t\t<td width=\"34%\"><font color=\"#DE8055\"><b>" +
                            "Layer" + "</b></font></td>" + Environment.NewLine;
				sTable += inset + "\t\t<td><font color=\"#DE8055\"><b>" +
                             "Where Clause" + "</b></font></td>" + Environment.NewLine;
				sTable += inset + "\t\t<td><font color=\"#DE8055\"><b>" + 
                              "Impact Proximity" + "</b></font></td>" + Environment.NewLine;
				sTable += inset + "\t</tr>" + Environment.NewLine;
				foreach (string sSlanName in _CommonImpactsTool.SensitiveLands.Keys)
				{
					sTable += inset + "\t<tr>" + Environment.NewLine;
					sTable += inset + "\t\t<td width=\"216\">" + StringMod.ToHTML(sSlanName) + "</td>" + Environment.NewLine;
					if (Convert.ToString(_CommonImpactsTool.SensitiveLands[sSlanName]) == "")
					{
						sTable += inset + "\t\t<td>" + StringMod.ToHTML("<none>") + "</td>" + Environment.NewLine;
					}
					else
					{
						sTable += inset + "\t\t<td>" + StringMod.ToHTML(Convert.ToString(_CommonImpactsTool.SensitiveLands[sSlanName]))
								   + "</td>" + Environment.NewLine;
					}

					// The | operator evaluates both sides. The proximity cell is blank when the
					// name is missing from SLandValidBuffers or its buffer is empty. Otherwise it
					// shows buffer and unit joined by a non-breaking space, e.g. "100&nbsp;feet".
					if (!_CommonImpactsTool.SLandValidBuffers.ContainsKey(sSlanName) |
						Convert.ToString(_CommonImpactsTool.SLandBuffers[sSlanName]) == "")
					{
						sTable += inset + "\t\t<td></td>" + Environment.NewLine;
					}
					else
					{
						sTable += inset + "\t\t<td>" + StringMod.ToHTML(Convert.ToString(_CommonImpactsTool.SLandBuffers[sSlanName])) 
							+ "&nbsp;" + StringMod.ToHTML(Convert.ToString(_CommonImpactsTool.SLandBufferUnits[sSlanName])) + 
							"</td>" + Environment.NewLine;
					}
					sTable += inset + "\t</tr>" + Environment.NewLine;
				}

				sTable += inset + "</table>" + Environment.NewLine;
			}
			// Lists the time-scope assumption's value for each scenario, as a string, in analysis
			// scenario order.
			if (assumTSA != null)
			{	// The default TSA assumption for this instance of CI.
				sTable += inset + "<br /><br />" + Environment.NewLine;
				sTable += inset + "<table class=\"ReportBody\" border=\"1\" width=\"650\">" + Environment.NewLine;
				sTable += inset + "\t<tr bgcolor=\"#D3D6D9\">" + Environment.NewLine;
				sTable += inset + "\t\t<td colspan=\"2\"><b>" +
                                CIResourceLoader.LoadString("str_report_TimeScope") + "</b></td>" + Environment.NewLine;
				sTable += inset + "\t</tr>" + Environment.NewLine;
				sTable += inset + "\t<tr>" + Environment.NewLine;
				sTable += inset + "\t\t<td><font color=\"#DE8055\"><b>" + 
                                CIResourceLoader.LoadString("str_report_Scenario") + "</b></font></td>" + Environment.NewLine;
				sTable += inset + "\t\t<td align=\"center\"><font color=\"#DE8055\"><b>" +  
                                    CIResourceLoader.LoadString("str_report_TSDate") +
					"</b></font></td>" + Environment.NewLine;
				sTable += inset + "\t</tr>" + Environment.NewLine;
				foreach (ICVScenario scen in _Analysis.Scenarios)
				{
					sTable += inset + "\t<tr>" + Environment.NewLine;
					sTable += inset + "\t\t<td>" + StringMod.ToHTML(scen.Name) + "</td>" + Environment.NewLine;
					sTable += inset + "\t\t<td align=\"center\">" +  
							  StringMod.ToHTML(assumTSA.GetValue(scen).AsString()) + "</td>" + Environment.NewLine;
					sTable += inset + "\t</tr>" + Environment.NewLine;
				}
				sTable += inset + "</table>" + Environment.NewLine;
			}
			return sTable;
		}

		/// <summary>
		/// Description rows are added for every scenario, or for none. They appear only when the
		/// option is on and at least one scenario has a description. For example, if A is described
		/// and B is not, both get a description row and B's is empty.
		/// </summary>
		private string CreateScenarioTable()
		{
			bool bDescriptions = false;
			string sInset = "\t\t\t";
			string sTable = "";

			// Figure out if we have descriptions to include
			foreach (ICVScenario scenTemp in _Analysis.Scenarios)
			{
				if (scenTemp.Description.Trim() != "")
				{
					bDescriptions = true;
					break;
				}
			}

			sTable = sTable + "\t\t" + "<table class=\"ReportBody\" border=\"0\">" + Environment.NewLine;
			foreach (ICVScenario scenTemp in _Analysis.Scenarios)
			{
				sTable = sTable + sInset + "<tr>" + Environment.NewLine;
				sTable = sTable + sInset + "\t<td colspan=\"2\">" +
						StringMod.ToHTML(scenTemp.Name) + "</td>" + Environment.NewLine;
				sTable = sTable + sInset + "</tr>" + Environment.NewLine;
				if (bDescriptions & _CommonImpactsTool.Report_IncludeScenarioDesc)
				{
					sTable = sTable + sInset + "<tr>" + Environment.NewLine;
					sTable = sTable + sInset + "\t<td width=\"20\"></td>" + Environment.NewLine;
					sTable = sTable + sInset + "\t<td>" + StringMod.ToHTML(scenTemp.Description) + "</td>" + Environment.NewLine;
					sTable = sTable + sInset + "</tr>" + Environment.NewLine;
				}
			}
			sTable = sTable + "\t\t</table>" + Environment.NewLine;
			return sTable;
		}

		/// <summary>
		/// The first element decides the layout: an indicator gives indicator sections, and
		/// anything else is treated as a list of assumptions. The alerts consulted are those of the
		/// first element's component type. An empty list returns an empty string.
		/// </summary>
		private string CreateValueTable(ArrayList alElements, bool bShowAlerts, string sRepName)
		{
			if (alElements.Count == 0) return "";

			ArrayList alRelAlerts = null; 
			ArrayList alMyAlerts = new ArrayList();
			bool bMyAlerts = false;
			bool bOnlyAssumptions = false;
			int nExtraCols = 0;
			ICVIndicator indic = null;
			string sRow = null;
			string sAlertRow = null;
			string sElementName = null;
			string sValue = null;
			string sTable = null;
			string sNarrow = null;
			string sHTML = null;
			string sSection = null;
			string sSecDesc = null;

			if (bShowAlerts)
			{
				alRelAlerts = _Analysis.Alerts.GetAlerts(((ICVElement)alElements[0]).ComponentType);
			}
			if (alElements[0] is ICVIndicator)
			{
				sElementName = CIResourceLoader.LoadString("str_report_indicator", true);
				sSection = CIResourceLoader.LoadString("str_report_indicatorsection");
				sSecDesc = CIResourceLoader.LoadString("str_report_indicdescsection");
			}
			else
			{
				sElementName = CIResourceLoader.LoadString("str_report_assumption", true);
				sSection = CIResourceLoader.LoadString("str_report_assumptionsection");
				sSecDesc = CIResourceLoader.LoadString("str_report_asmptndescsection");
				bOnlyAssumptions = true;
			}
			// Three or more scenarios switch the value headings to the VerticalHeader class.
			if (_Analysis.Scenarios.Count <= 2)
			{
				sNarrow = "";
			}
			else
			{
				sNarrow = " class=\"VerticalHeader\"";
			}

			// nExtraCols counts the value table's columns so alert rows can span all of them:
			// name, default (assumptions only), one per scenario, and units. Assumptions with
			// three scenarios give 1+1+3+1 = 6.
			nExtraCols = 1;

			sTable = "<div id=\"" + sSection + "CONTAINER\">" + Environment.NewLine;
			sTable += "<table border=\"0\">" + Environment.NewLine;
			sTable += "<tr>" + Environment.NewLine;
			sTable += "<td width=\"5\"></td>" + Environment.NewLine;
			sTable += "<td class=\"ReportHeading\">" + Environment.NewLine;
			sTable += "<div onclick=\"toggle('" + sSection + "Section')\">" + Environment.NewLine;
			switch (sRepName)
			{
				case _sREPORTNAME:
					sTable += "<img src=\"Images/Section_minus.gif\" align=\"left\"" +
							 "alt=\"click icon to open or close this section\" " +
							 "id=\"" + sSection + "IMG\" />" + sElementName + "s</div></td>" + Environment.NewLine;
					break;

				case _sPRINTNAME:
					sTable += "<img src=\"Images/Section_minus.gif\" align=\"left\"" +
						 "alt=\"click icon to open or close this section\" " +
						 "id=\"" + sSection + "IMG\" class=\"NOPRINT\"/>" + sElementName + "s</div></td>" + Environment.NewLine;
					break;
			}
			sTable += "</tr>" + Environment.NewLine;
			sTable += "<tr>" + Environment.NewLine;
			sTable += "<td width=\"5\"></td>" + Environment.NewLine;
			sTable += "<td>" + Environment.NewLine;
			sTable += "<div id=\"" + sSection + "Section\" name=\"" + sSection + "Section\" style=\"display:block\">";

			sTable += "<table class=\"ReportBody\" border=\"1\" style=\"cursor:default\">" + Environment.NewLine;
			sTable += "\t<tr bgcolor=\"#D3D6D9\">" + Environment.NewLine;
			sTable += "\t<td><b>" + sElementName + "</b></td>" + Environment.NewLine;

			if (bOnlyAssumptions)
			{	// Show the default column
				sTable += "\t<td" + sNarrow + ">";
				// With vertical headings, the default heading also gets a line break before its
				// text.
				if (sNarrow != "")
					sTable += "<br />";
				sTable += "<b>" + CIResourceLoader.LoadString("str_report_default") + "</b></td>" + Environment.NewLine;
                nExtraCols++;
			}

			foreach (ICVScenario ascen in _Analysis.Scenarios)
			{
				sTable += "\t<td" + sNarrow + "><b>" + StringMod.ToHTML(ascen.Name) + "</b></td>" + Environment.NewLine;
                nExtraCols++;
			}

			sTable += "\t<td><b>" + 
                        CIResourceLoader.LoadString("str_report_units") + "</b></td>" + Environment.NewLine;
            nExtraCols++;
			sTable += "\t</tr>" + Environment.NewLine;

			foreach (ICVElement ele in alElements)
			{
				bMyAlerts = false;
				sAlertRow = "";
				alMyAlerts.Clear();
				if (ele.Description.Trim() != "")
				{
					sTable = sTable + "\t<tr><td width=\"34%\" onmousemove=\"ShowTooltip(event,'" + ToTooltipArgument(ele.Name) + "')\"" +
						" onmouseout=\"HideTooltip('" + ToTooltipArgument(ele.Name) + "')\">" + StringMod.ToHTML(ele.Name) + "</td>" + Environment.NewLine;
				}
				else
				{
					sTable = sTable + "\t<tr><td width=\"34%\">" + StringMod.ToHTML(ele.Name) + "</td>" + Environment.NewLine;
				}
				if (bOnlyAssumptions)
				{
					sTable = sTable + "\t<td>" + StringMod.ToHTML(((ICVAssumption)ele).DefaultLabel) + "</td>" + Environment.NewLine;
				}

				foreach (ICVScenario scen in _Analysis.Scenarios)
				{
					sValue = StringMod.ToHTML(GetValue(ele, scen));
					if (bShowAlerts)
					{
						// Every alert linked to this element and active in this scenario wraps the
						// value in another orange font tag and adds its message. An alert active
						// in two scenarios therefore appears twice in the alert row.
						foreach (ICVAlert alert in alRelAlerts)
						{
							if (alert.LinkElement == ele && alert.GetIsActive(scen))
							{
								sValue = "<font color=\"#DE8055\">" + sValue + "</font>";
								sAlertRow = sAlertRow + "Alert: " + StringMod.ToHTML(alert.UserMessage) +
									"<br />" + Environment.NewLine;
								bMyAlerts = true; alMyAlerts.Add(alert);
							}
						}
					}
					sTable = sTable + "\t<td>" + sValue + "</td>" + Environment.NewLine;
				}
				sTable = sTable + "\t<td>" + StringMod.ToHTML(ele.Units) + "</td>" + Environment.NewLine;
				sTable += "\t</tr>" + Environment.NewLine;

				// Alert messages go in a full-width row directly under the element's value row.
				if (bMyAlerts)
				{
					sTable = sTable + "\t<tr><td colspan=\"" + nExtraCols.ToString() + "\">" + Environment.NewLine;
					sTable += "\t<table class=\"ReportBody\" width=\"100%\" border=\"0\">" + Environment.NewLine;
					sTable += "\t<tr><td width=\"10%\"></td><td width=\"90%\"><font color=\"#DE8055\">";
					sTable += sAlertRow + "</font></td></tr>" + Environment.NewLine;
					sTable += "\t</table></td></tr>" + Environment.NewLine;
				}
			}
			sTable += "</table>" + Environment.NewLine;

			sTable += "</div>" + Environment.NewLine;
			sTable += "</td>" + Environment.NewLine;
			sTable += "</tr>" + Environment.NewLine;
			sTable += "</table>" + Environment.NewLine;
			sTable += "</div>" + Environment.NewLine;

			// Only indicator lists get the details section, which shows units and formula. Its
			// rows cast each element to ICVIndicator.
			if (bOnlyAssumptions == false)
			{
				sTable += "<div id=\"" + CIResourceLoader.LoadString("str_report_indicdetailssection") + "CONTAINER\">" + Environment.NewLine;
				sTable += "<table border=\"0\">" + Environment.NewLine;
				sTable += "<tr>" + Environment.NewLine;
				sTable += "<td width=\"5\"></td>" + Environment.NewLine;
				sTable += "<td class=\"ReportHeading\">" + Environment.NewLine;
				sTable += "<div onclick=\"toggle('" + CIResourceLoader.LoadString("str_report_indicdetailssection") + "Section')\">" + Environment.NewLine;
				switch (sRepName)
				{
					case _sREPORTNAME:
						sTable += "<img src=\"Images/Section_minus.gif\" align=\"left\"" +
                                  "alt=\"click icon to open or close this section\" " +
                                  "id=\"" + CIResourceLoader.LoadString("str_report_indicdetailssection") + 
							      "IMG\" />" + CIResourceLoader.LoadString("str_report_details") + "</div></td>" + Environment.NewLine;
						break;

					case _sPRINTNAME:
						sTable += "<img src=\"Images/Section_minus.gif\" align=\"left\"" +
							 "alt=\"click icon to open or close this section\" " +
							 "id=\"" + CIResourceLoader.LoadString("str_report_indicdetailssection") +
							 "IMG\" class=\"NOPRINT\" />" + CIResourceLoader.LoadString("str_report_details") + "</div></td>" + Environment.NewLine;
						break;
				}
				sTable += "</tr>" + Environment.NewLine;
				sTable += "<tr>" + Environment.NewLine;
				sTable += "<td width=\"5\"></td>" + Environment.NewLine;
				sTable += "<td>" + Environment.NewLine;
				sTable += "<div id=\"" + CIResourceLoader.LoadString("str_report_indicdetailssection") + 
                                "Section\" name=\"" + 
						        CIResourceLoader.LoadString("str_report_indicdetailssection") + 
                                "Section\" style=\"display:block\">";

				nExtraCols = 1;

				sTable = sTable + "<table class=\"ReportBody\" border=\"1\" width=\"100%\">" + Environment.NewLine;
				sTable = sTable + "\t<tr bgcolor=\"#D3D6D9\"><td><b>" + sElementName + "</b></td>";

				sTable = sTable + "\t<td><b>" +
                            CIResourceLoader.LoadString("str_report_details") + "</b></td>";

				sTable = sTable + "\t</tr>" + Environment.NewLine;

				foreach (object oTemp in alElements)
				{
					indic = (ICVIndicator)oTemp;
					sRow = "<tr><td>" + StringMod.ToHTML(indic.Name) + "</td><td>";	// Don't show tooltip 
					sRow = sRow + CIResourceLoader.LoadString("str_report_units") + ": " + StringMod.ToHTML(indic.Units) + "<br />";
					sRow = sRow + CIResourceLoader.LoadString("str_report_formula") + ":<br />" + Environment.NewLine +
							"<table border=\"0\" class=\"ReportBody\"><tr><td width=\"20\"></td><td>" +
							StringMod.ToHTML(indic.FormulaString) + "</td></tr></table>" + Environment.NewLine;
					sRow = sRow + "</td></tr>" + Environment.NewLine;
					sTable += sRow;
				}
				sTable = sTable + "</table>" + Environment.NewLine;

				sTable = sTable + "</div>" + Environment.NewLine;
				sTable = sTable + "</td>" + Environment.NewLine;
				sTable = sTable + "</tr>" + Environment.NewLine;
				sTable = sTable + "</table>" + Environment.NewLine;
				sTable = sTable + "</div>" + Environment.NewLine;
			}
			sTable += "<div id=\"" + sSecDesc + "CONTAINER\">" + Environment.NewLine;
			sTable += "<table border=\"0\">" + Environment.NewLine;
			sTable += "<tr>" + Environment.NewLine;
			sTable += "<td width=\"5\"></td>" + Environment.NewLine;
			sTable += "<td class=\"ReportHeading\">" + Environment.NewLine;
			sTable += "<div onclick=\"toggle('" + sSecDesc + "Section')\">" + Environment.NewLine;
			switch (sRepName)
			{
				case _sREPORTNAME:
					sTable += "<img src=\"Images/Section_minus.gif\" align=\"left\"" +
                                     "alt=\"click icon to open or close this section\" " +
                        "id=\"" + sSecDesc + "IMG\" />" + sElementName + " " +
							 CIResourceLoader.LoadString("str_report_descriptions") + "</div></td>" + Environment.NewLine;
					break;

				case _sPRINTNAME:
					sTable += "<img src=\"Images/Section_minus.gif\" align=\"left\"" +
						 "alt=\"click icon to open or close this section\" " +
						 "id=\"" + sSecDesc + "IMG\" class=\"NOPRINT\" />" + sElementName + " " +
							 CIResourceLoader.LoadString("str_report_descriptions") + "</div></td>" + Environment.NewLine;
					break;
			}
			sTable += "</tr>" + Environment.NewLine;
			sTable += "<tr>" + Environment.NewLine;
			sTable += "<td width=\"5\"></td>" + Environment.NewLine;
			sTable += "<td>" + Environment.NewLine;
			sTable += "<div id=\"" + sSecDesc + "Section\" name=\"" + sSecDesc + "Section\" style=\"display:block\">";

			sTable += "<table class=\"ReportBody\" border=\"1\" width=\"100%\">" + Environment.NewLine;
			sTable = sTable + "\t<tr bgcolor=\"#D3D6D9\">" + Environment.NewLine;

			sTable = sTable + "\t<td style=\"text-align:left\"><b>" + sElementName + "</b></td>";
			sTable = sTable + "\t<td style=\"text-align:left\"><b>" +
                            CIResourceLoader.LoadString("str_report_description") + "</b></td>";

			foreach (ICVElement ele in alElements)
			{
				sHTML = ele.Description.Trim();
				if (sHTML == "")
				{
					sHTML = StringMod.ToHTML("<none>");
				}

				sTable += "<tr>" + Environment.NewLine;
				sTable += "<td width=\"330\">" + StringMod.ToHTML(ele.Name) + "</td>" + Environment.NewLine;
				sTable += "<td>" + sHTML + "</td>" + Environment.NewLine;
				sTable += "</tr>" + Environment.NewLine;
			}

			sTable += "</table>" + Environment.NewLine;

			sTable += "</div>" + Environment.NewLine;
			sTable += "</td>" + Environment.NewLine;
			sTable += "</tr>" + Environment.NewLine;
			sTable += "</table>" + Environment.NewLine;
			sTable = sTable + "</div>" + Environment.NewLine;
			
			// Popup divs use the HTML-encoded element name as id, matching the decoded tooltip
			// arguments written in the value table.
			foreach (ICVElement ele in alElements)
			{
				if (ele.Description.Trim() != "")
				{
					sTable = sTable + "<div class=\"popup\" id=\"" + WebUtility.HtmlEncode(ele.Name) + "\">" + ele.Description +
						"</div>" + Environment.NewLine;
				}
			}
			return sTable;
		}

		private static string ToTooltipArgument(string sId)
		{
			System.Text.StringBuilder sb = new System.Text.StringBuilder();
			foreach (char c in sId ?? "")
			{
				if (char.IsLetterOrDigit(c) || c == ' ')
					sb.Append(c);
				else
					sb.AppendFormat("\\u{0:x4}", (int)c);
			}
			return WebUtility.HtmlEncode(sb.ToString());
		}

		/// <summary>
		/// Takes the text after the last backslash as the file name, so "C:\img\a.gif" gives
		/// "a.gif"; forward slashes are not split. It copies, overwriting, only when the source and
		/// target folder exist and the paths differ ignoring case. The name is returned even when
		/// nothing is copied.
		/// </summary>
		protected string CopyImage(string sFromPath, string sToFolder)
		{
			string sFile = null;
			int istart = 0;

			istart = sFromPath.LastIndexOf("\\");
			if (istart >= 0)
			{
				sFile = sFromPath.Substring(istart + 1);
			}
			else
			{
				sFile = sFromPath;
			}

			if (File.Exists(sFromPath) && Directory.Exists(sToFolder) && 
                                      (sFromPath.ToLower() != System.IO.Path.Combine(sToFolder, sFile).ToLower()))
			{     //copy the file, and overwrite it if it exists
				System.IO.File.Copy(sFromPath, System.IO.Path.Combine(sToFolder, sFile), true);
			}
			return sFile;
		}

		/// <summary>
		/// Keeps alerts whose linked element's category equals the localized Common Impacts
		/// category, then sorts them with AlertComparer.
		/// </summary>
		private void GetCIAlerts(System.Collections.ArrayList alAlerts)
		{
			foreach (ICVAlert alertTemp in _Analysis.Alerts)
			{
				if (alertTemp.LinkElement.Category == CIResourceLoader.LoadString("str_CommonImpactsCategory"))
				{
					alAlerts.Add(alertTemp);
				}
			}
			alAlerts.Sort(new AlertComparer());
		}

		/// <summary>
		/// Only names in the tool's list that exist in the analysis are added; unknown names are
		/// skipped silently.
		/// </summary>
		private void GetCIAssumptions(System.Collections.ArrayList alAssumptions)
		{
			// combine the collections.
			foreach (string sAssumptionName in _CommonImpactsTool.AssumptionNames.Keys)
			{
				if (_Analysis.Assumptions.Contains(sAssumptionName))
					alAssumptions.Add(_Analysis.Assumptions[sAssumptionName]);
			}
			alAssumptions.Sort(new AssumptionComparer());
		}

		/// <summary>
		/// Attributes are selected by category rather than by a name list from the tool.
		/// </summary>
		private void GetCIAttributes(ArrayList alAttributes)
		{
			foreach (ICVAttribute attrtemp in _Analysis.Attributes)
			{
				if (attrtemp.Category == CIResourceLoader.LoadString("str_CommonImpactsCategory"))
				{
					alAttributes.Add(attrtemp);
				}
			}
			alAttributes.Sort(new AttributeComparer());
		}

		/// <summary>
		/// Chart names from the tool that are missing in the analysis are skipped before sorting.
		/// </summary>
		private void GetCICharts(System.Collections.ArrayList alCharts)
		{
			foreach (string sChartName in _CommonImpactsTool.ChartNames.Keys)
			{
				if (_Analysis.Charts.Contains(sChartName))
					alCharts.Add(_Analysis.Charts[sChartName]);
			}
			alCharts.Sort(new ChartComparer());
		}

		private void GetCIIndicators(System.Collections.ArrayList alIndicators)
		{
			foreach (string sIndicatorName in _CommonImpactsTool.IndicatorNames.Keys)
			{
				if (_Analysis.Indicators.Contains(sIndicatorName))
					alIndicators.Add(_Analysis.Indicators[sIndicatorName]);
			}
			alIndicators.Sort(new IndicatorComparer());
		}

		/// <summary>
		/// Formats an assumption or indicator value for one scenario; any other element type gives
		/// an empty string. Numbers are rounded with CVMath.Round to the element's Decimals, then
		/// formatted with a leading zero, grouping and no parentheses for negatives. A negative
		/// Decimals formats with zero places. For example, 1234.567 with two decimals becomes
		/// "1,234.57" in a culture that groups with commas.
		/// </summary>
		protected string GetValue(ICVElement Element, ICVScenario Scenario)
		{
			double dblTemp = 0;
			string sValue = null;

			if (Element.ComponentType == ecv_ComponentType.Assumption)
			{
				ICVAssumption temp = (ICVAssumption)Element;

				if (temp.Range.Type == ecv_RangeType.Continuous)
				{
					dblTemp = temp.GetValue(Scenario).AsNumber();
					dblTemp = CVMath.Round(dblTemp, temp.Decimals);

					if (temp.Decimals < 0)
					{
						sValue = Microsoft.VisualBasic.Strings.FormatNumber(dblTemp, 0, Microsoft.VisualBasic.TriState.True, Microsoft.VisualBasic.TriState.False, Microsoft.VisualBasic.TriState.True);
					}
					else
					{
						sValue = Microsoft.VisualBasic.Strings.FormatNumber(dblTemp, temp.Decimals, Microsoft.VisualBasic.TriState.True, Microsoft.VisualBasic.TriState.False, Microsoft.VisualBasic.TriState.True);
					}
				}
				else
				{
					// Non-continuous assumptions are shown as their string value, without
					// rounding.
					sValue = temp.GetValue(Scenario).AsString();
				}
			}
			else if (Element.ComponentType == ecv_ComponentType.Indicator)
			{
				ICVIndicator temp = (ICVIndicator)Element;
				sValue = temp.GetValue(Scenario).AsString();
				// Indicator values are read as strings, and only numeric-looking ones are parsed
				// and formatted; any other text passes through unchanged.
				if (Microsoft.VisualBasic.Information.IsNumeric(sValue))
				{
					dblTemp = double.Parse(sValue);
					dblTemp = CVMath.Round(dblTemp, temp.Decimals);
					if (temp.Decimals < 0)
					{
						sValue = Microsoft.VisualBasic.Strings.FormatNumber(dblTemp, 0, Microsoft.VisualBasic.TriState.True, Microsoft.VisualBasic.TriState.False, Microsoft.VisualBasic.TriState.True);
					}
					else
					{
						sValue = Microsoft.VisualBasic.Strings.FormatNumber(dblTemp, temp.Decimals, Microsoft.VisualBasic.TriState.True, Microsoft.VisualBasic.TriState.False, Microsoft.VisualBasic.TriState.True);
					}
				}
			}
			else
			{
				sValue = "";
			}
			return sValue;
		}

		// Two overloaded functions:
		protected string GetDataTypeString(ICVAttribute attr)
		{
			// Boolean attributes are labelled yes/no before their storage field type is
			// considered.
			if (attr.IsBoolean)
			{
				return CIResourceLoader.LoadString("str_report_yesno");
			}
			return GetDataTypeString(attr.FieldProps.DataType);
		}
		//Returns a string based on the type passed in
		protected string GetDataTypeString(ecv_FieldType type)
		{
			// Field types not listed here fall through and return null.
			switch (type)
			{
				case ecv_FieldType.Blob:
					return CIResourceLoader.LoadString("str_report_blob");
				case ecv_FieldType.Date:
					return CIResourceLoader.LoadString("str_report_date");
				case ecv_FieldType.Double:
					return CIResourceLoader.LoadString("str_report_double");
				case ecv_FieldType.Geometry:
					return CIResourceLoader.LoadString("str_report_geometry");
				case ecv_FieldType.Integer:
					return CIResourceLoader.LoadString("str_report_integer");
				case ecv_FieldType.OID:
					return CIResourceLoader.LoadString("str_report_oid");
				case ecv_FieldType.Single:
					return CIResourceLoader.LoadString("str_report_single");
				case ecv_FieldType.SmallInteger:
					return CIResourceLoader.LoadString("str_report_smallinteger");
				case ecv_FieldType.String:
					return CIResourceLoader.LoadString("str_report_string");
			}
			return null;
		}

		#endregion
	}
}
