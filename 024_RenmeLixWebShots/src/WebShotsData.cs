using System;
using System.Collections;
using System.Collections.Generic;
using System.Windows.Forms;
using RenmeLix.Analysis;
using System.IO;
using RenmeLix.AnalysisUI;
using RenmeLix.BasicUI;
using System.Text.RegularExpressions;
using ESRI.ArcGIS.ArcMapUI;
using Microsoft.VisualBasic;
// WebShotsData contains the WebShots settings to be passed onto
// the WebShot PlugIn.

namespace RenmeLix.WebShots
{
	/// <summary>
	/// Holds the wizard's settings for one analysis. The constructor reads Analysis from the opener
	/// at once, so the wizard's Analysis must already be set.
	/// </summary>
	public class WebShotsData
	{
		// String Constants
		public const string Assumption_string = "Assumption";
		public const string Scenario_string = "Scenario";
		public const string Setting_string = "Setting";

		// Local Variables
		private ArrayList _alDependentScenarios;
		private ArrayList _alLastAffectedCharts;
		private ArrayList _alLastAffectedIndicators;
		private ArrayList _alLastValidAssumptions;
		private WSDescriptionComponents _alReportAssumptions;
		private WSDescriptionComponents _alReportCharts;
		private WSDescriptionComponents _alReportIndicators;
		private WSDescriptionComponents _alReportScenarios;
		private ArrayList _alReports;
		private ArrayList _alSlideShow;
		private WSDescriptionComponent _analysisInfo;
		private bool _bIncludeAffectedComponents;
		private bool _bIncludeDateTime;
		private bool _bIncludeGlossaryLinks;
		private bool _bLinkToReports;
		private bool _bOpenWebShots;
		private WebShotsCollection _colWebShotValues;
		private WSAssumptionsCollection _colWSAssumptions;
		private WebShotsWizard _Parent;
		private string _sAnalysisDescription;
		private string _sASSUMPTION;
		private string _sCHECKED;
		private string _sCREATED;
		private string _sDESCRIPTION;
		private string _sEXPLORE;
		private string _sNAME;
		private string _sPATH;
		private string _sPathToGraphic;
		private string _sReportsDir;
		private string _sSCENARIO;
		private string _sSETTING;
		private string _sSLIDESHOW;
		private string _sWebShotsAuthor;
		private string _sWebShotsImageTitle;
		private string _sWebShotsImageURL;
		private string _sWebShotsSummary;
		private string _sWebShotsTitle;

        ICVAnalysis _Analysis;
        OutputMapQuality _outMapQuality;

		/// <summary>
		/// Extra data needed in WebShot output.
		/// </summary>
		/// <param name="Opener"></param>
		public WebShotsData(WebShotsWizard Opener)
		{
			_Parent = Opener;
			_Analysis = _Parent.Analysis;

			_alDependentScenarios = new ArrayList();
			_alLastAffectedCharts = new ArrayList();
			_alLastAffectedIndicators = new ArrayList();
			_alLastValidAssumptions = new ArrayList();
			_alSlideShow = new ArrayList();

			_bIncludeAffectedComponents = true;
			_bIncludeDateTime = true;
			_bIncludeGlossaryLinks = true;
			_bLinkToReports = false;
			_bOpenWebShots = false;

			_alReportAssumptions = new WSDescriptionComponents();
			_alReportCharts = new WSDescriptionComponents();
			_alReportIndicators = new WSDescriptionComponents();
			_alReportScenarios = new WSDescriptionComponents();
			_analysisInfo = new WSDescriptionComponent(_Analysis.Name, ecv_ComponentType.Analysis);

			_colWSAssumptions = new WSAssumptionsCollection(this.Parent);
			_colWebShotValues = new WebShotsCollection();

			_alReports = new ArrayList();

			_sAnalysisDescription = "";
			_sASSUMPTION = Assumption_string;
			_sCHECKED = "Checked";
			_sCREATED = "Created";
			_sNAME = "Name";
			_sPATH = "Path";
			_sPathToGraphic = "";
			_sSCENARIO = Scenario_string;
			_sSETTING = Setting_string;
			_sSLIDESHOW = "Slide Show";
			_sEXPLORE = "Explore";
			_sDESCRIPTION = "Description";
			// Default reports folder. GetReports builds the same path again to tell whether the
			// user kept this default.
			_sReportsDir = Path.Combine(Analysis.Path, "Reports");
			_sWebShotsAuthor = "";
			_sWebShotsImageTitle = "";
			_sWebShotsImageURL = "";
			_sWebShotsSummary = "";
			_sWebShotsTitle = "";
		}

		/// <summary>
		/// The ICVAnalysis object from RenmeLix
		/// </summary>
		public ICVAnalysis Analysis
		{
			get { return _Analysis; }
		}

		/// <summary>
		/// WSDescriptionComponent of Analysis.
		/// </summary>
		public WSDescriptionComponent AnalysisInformation
		{
			get { return _analysisInfo; }
			set { _analysisInfo = value; }
		}

		public void InsertVariableAssumption(ICVAssumption assumption, int index)
		{
			WSAssumptions.Insert(assumption,index);
		}

		public void RemoveVariableAssumption(ICVAssumption assumption)
		{
			WSAssumptions.Remove(assumption);
		}

		/// <summary>
		/// Determines if the assumptions list has been changed.
		/// </summary>
		public bool AssumptionsChanged
		{
			get
			{
				// An empty LastValidAssumptions always counts as changed. Otherwise names are
				// compared both ways, so order does not matter, but adding or removing any
				// assumption does.
				bool bChanged = false;
				if (LastValidAssumptions.Count > 0)
				{
					string sName;
					foreach (WSAssumption wsAssumption in WSAssumptions)
					{
						sName = wsAssumption.ComponentName;
						if (!LastValidAssumptions.Contains(sName))
						{
							bChanged = true;
							break;
						}
					}
					if (!bChanged)
					{
						foreach (string sAssumName in LastValidAssumptions)
						{
							// Each remembered name is looked up in the analysis again before the
							// membership test.
							if (!WSAssumptions.Contains(_Analysis.Assumptions[sAssumName]))
							{
								bChanged = true;
								break;
							}
						}
					}
				}
				else
				{
					bChanged = true;
				}
				return bChanged;
			}
		}

		/// <summary>
		/// The scenarios that post a conflict with selected assumptions.
		/// </summary>
		public ArrayList DependentScenarios
		{
			get { return _alDependentScenarios; }
			set { _alDependentScenarios = value; }
		}

		/// <summary>
		/// Determines whether or not the selected scenarios and assumptions scripts should
		/// be included in the Scripter script
		/// </summary>
		public bool IncludeAffectedComponents
		{
			get { return _bIncludeAffectedComponents; }
			set { _bIncludeAffectedComponents = value; }
		}

		/// <summary>
		/// Indicates whether or not the page should include a date and time
		/// stamp on its pages.
		/// </summary>
		public bool IncludeDateTime
		{
			get { return _bIncludeDateTime; }
			set { _bIncludeDateTime = value; }
		}

		/// <summary>
		/// Indicates whether or not the page should include links to glossary entries for 
		/// scenarios, assumptions, indicators, and charts.
		/// </summary>
		public bool IncludeGlossaryLinks
		{
			get { return _bIncludeGlossaryLinks; }
			set { _bIncludeGlossaryLinks = value; }
		}

		/// <summary>
		/// The charts that were displayed before assumptions were changed.
		/// </summary>
		public ArrayList LastAffectedCharts
		{
			get 
			{
				return _alLastAffectedCharts;
			}
			set { _alLastAffectedCharts = value; }
		}

		/// <summary>
		/// The indicators that were displayed before assumptions values were changed.
		/// </summary>
		public ArrayList LastAffectedIndicators
		{
			get 
			{
				return _alLastAffectedIndicators; 
			}
			set { _alLastAffectedIndicators = value; }
		}

		/// <summary>
		/// The previously selected assumptions.
		/// </summary>
		public ArrayList LastValidAssumptions
		{
			get { return _alLastValidAssumptions; }
			set { _alLastValidAssumptions = value; }
		}

		/// <summary>
		/// If true then the WebShot page will contain links to the CVReports.
		/// </summary>
		public bool LinkToReports
		{
			get { return _bLinkToReports; }
			set { _bLinkToReports = value; }
		}

		/// <summary>
		/// If true then open web shot page after its generation
		/// </summary>
		public bool OpenWebShots
		{
			get { return _bOpenWebShots; }
			set { _bOpenWebShots = value; }
		}

		/// <summary>
		/// The Parent Form
		/// </summary>
		private WebShotsWizard Parent
		{
			get { return _Parent; }
		}

		/// <summary>
		/// Array of assumptions that we need to publish a description for.
		/// </summary>
		public WSDescriptionComponents ReportAssumptions
		{
			get { return _alReportAssumptions; }
			set { _alReportAssumptions = value; }
		}

		/// <summary>
		/// Array of charts that we need to publish a description for.
		/// </summary>
		public WSDescriptionComponents ReportCharts
		{
			get { return _alReportCharts; }
			set { _alReportCharts = value; }
		}

		/// <summary>
		/// Array of indicators that we need to publish a description for.
		/// </summary>
		public WSDescriptionComponents ReportIndicators
		{
			get { return _alReportIndicators; }
			set { _alReportIndicators = value; }
		}

		/// <summary>
		/// Returns the contents of the Reports directory as a DirectoryInfo object.
		/// </summary>
		internal DirectoryInfo ReportDirectory
		{
			get
			{
				DirectoryInfo info = null;
				info = null;
				// Returns null when the path is blank or the folder does not exist. A new
				// DirectoryInfo is built on every read.
				if (ReportsDirPath.Trim() != "" && Directory.Exists(ReportsDirPath))
				{
					info = new DirectoryInfo(ReportsDirPath);
				}
				return info;
			}
		}

		/// <summary>
		/// If bCollectReports is true will return the ArrayList of all the analysis
		/// reports created.  
		/// </summary>
		/// <param name="bCollectReports"></param>
		/// <returns></returns>
		public ArrayList GetReports(bool bCollectReports)
		{
			// With false, the cached list is returned without touching the disk. With true, newly
			// found reports are added to the list, nothing is ever removed, and paths already
			// present, compared ignoring case, are skipped.
			if (bCollectReports)
			{
				if (ReportDirectory != null)
				{
					// Create a List of the Reports that are currently 
					//  loaded in the ReportsAry
					ArrayList alCurReports = new ArrayList();

					// Get Reports from Reports Directory
					WSReportInfo CurReport = null;
					bool bIsAnalysisReportsDir = false;
					bool bIsDupeReportName = false;
					DateTime ReportDate = DateTime.MinValue;
					DirectoryInfo di = null;
					FileInfo fi = null;
					FileInfo[] Files = null;
					ICVReport rpt = null;
					string sReportDir = null;
					string sReportsDir = null;

					// If ReportsDir is the Analysis default, then report against
					//   Analysis.Reports as well instead of just the directory contents
					if (ReportsDirPath.ToUpper() == 
						Path.Combine(Analysis.Path, "Reports").ToUpper())
					{
						// Plain case-insensitive text compare, so another spelling of the same
						// folder, such as a trailing separator, is not treated as the default.
						bIsAnalysisReportsDir = true;
					}

					sReportsDir = ReportDirectory.FullName;
					foreach (DirectoryInfo tmpDir in ReportDirectory.GetDirectories())
					{
						di = tmpDir;
						// Any folder that throws while being read is skipped silently. Only the
						// first file matching the wildcard is used.
						try
						{
							Files = tmpDir.GetFiles("report.htm*");
							if (Files.Length > 0)
							{
								fi = Files[0];
								CurReport = new WSReportInfo(Analysis, tmpDir.Name, fi.FullName, fi.CreationTime);

								// Check to see if we already have a report with this path.
								bIsDupeReportName = false;
								foreach (WSReportInfo wsrpt in _alReports)
								{
									if (CurReport.Path.ToUpper() == wsrpt.Path.ToUpper())
									{
										bIsDupeReportName = true;
										break;
									}
								}
								if (!bIsDupeReportName)
								{
									_alReports.Add(CurReport);
									// Records the analysis reports already found on disk, so the
									// second pass below adds only the rest.
									if (Analysis.Reports.Contains(tmpDir.Name))
									{
										rpt = Analysis.Reports[tmpDir.Name];
										alCurReports.Add(rpt);
									}
								}
							}
						}
						catch (Exception) { }
					}

					// Now use the CV Reports collection to ensure that we haven't missed any
					if (bIsAnalysisReportsDir)
					{
						// Second pass runs only for the default folder. It adds reports the
						// analysis knows about but the scan did not find.
						foreach (ICVReport r in Analysis.Reports)
						{
							rpt = r;
							if (!alCurReports.Contains(r))
							{
								sReportDir = Path.Combine(sReportsDir, r.Name);
								// Used as the date when report.htm cannot be found or read. The
								// path below still points at report.htm even if the file is
								// missing.
								ReportDate = DateTime.Now;
								try
								{
									di = new DirectoryInfo(sReportDir);
									Files = di.GetFiles("report.htm");
									if (Files.Length > 0)
									{
										fi = Files[0];
										ReportDate = fi.CreationTime;
									}
								}
								catch (Exception) { }
								CurReport = new WSReportInfo(Analysis, r.Name, 
									Path.Combine(sReportDir, "report.htm"), ReportDate);

								// Check to see if we already have a report with this path.
								bIsDupeReportName = false;
								foreach (WSReportInfo wsrpt in _alReports)
								{
									if (CurReport.Path.ToUpper() == wsrpt.Path.ToUpper())
									{
										bIsDupeReportName = true;
										break;
									}
								}
								if (!bIsDupeReportName)
								{
									_alReports.Add(CurReport);
								}
							}
						}
					}
				}
			}
			return _alReports;
		}

		/// <summary>
		/// Formats the ArrayList in a way the Scripter - XMLScriptor.cs's
		/// XMLScriptType.wsReports will understand, which is all that is of
		/// importance here.
		/// </summary>
		public ArrayList ReportsArray
		{
			get
			{
				ArrayList value = new ArrayList();
				Hashtable reportHash = null;
				// Uses the cached list, so read this after GetReports(true). Only checked reports
				// are emitted, with keys Name, Path, Created and Checked.
				foreach (WSReportInfo r in GetReports(false))
				{
					if (r.Checked)
					{
						reportHash = new Hashtable();
						reportHash.Add(_sNAME, r.Name);
						reportHash.Add(_sPATH, r.Path);
						reportHash.Add(_sCREATED, r.CreateDate);
						reportHash.Add(_sCHECKED, r.Checked);
						value.Add(reportHash);
					}
				}
				return value;
			}
			set
			{
				// Empty the Report ArrayList;
				_alReports.Clear();

				// Reassign the Report values.
				if (value != null)
				{
					bool bChecked = false;
					DateTime CreationTime = DateTime.MinValue;
					string sName = null;
					string sPath = null;

					// The list was cleared first, so a null value leaves no reports. Missing keys
					// convert to "", DateTime.MinValue and false, which means an entry without
					// Checked is dropped. Entries whose file no longer exists are also dropped.
					foreach (Hashtable H in value)
					{
						sName = Convert.ToString(H[_sNAME]);	//Get the name
						sPath = Convert.ToString(H[_sPATH]);	//Get the path
						CreationTime = Convert.ToDateTime(H[_sCREATED]); //Get the date created
						bChecked = Convert.ToBoolean(H[_sCHECKED]); //Is it selected?
						// Check that the report exists.
						if ((bChecked) && (File.Exists(sPath)))
						{
							_alReports.Add(new WSReportInfo(Analysis, sName, sPath, CreationTime, bChecked));
						}
					}
				}
			}
		}

		/// <summary>
		/// The folder path containing the RenmeLix reports.
		/// Initialized to the analysis default.
		/// </summary>
		public string ReportsDirPath
		{
			get { return _sReportsDir; }
			set { _sReportsDir = value; }
		}

		/// <summary>
		/// Array of scenarios that we need to publish a description for.
		/// </summary>
		public WSDescriptionComponents Scenarios
		{
			get { return _alReportScenarios; }
			set 
			{
				_alReportScenarios = value;
				// Only assigning a new collection pushes the scenario names into WSAssumptions.
				// After changing the collection in place, call UpdateWSAssumptionsScenarios.
				UpdateWSAssumptionsScenarios();
			}
		}

		/// <summary>
		/// The scenarios should be the lowest level to changes will be reported against.
		/// </summary>
		public void UpdateWSAssumptionsScenarios()
		{
			ArrayList alScenarios = new ArrayList();
			foreach (WSDescriptionComponent scenario in Scenarios)
			{
				alScenarios.Add(scenario.ComponentName);
			}
			WSAssumptions.Scenarios = alScenarios;
		}

		/// <summary>
		/// ArrayList containing Selected scenarios to add to
		/// SlideShow
		/// </summary>
		public ArrayList SlideShow
		{
			get { return _alSlideShow; }
			set { _alSlideShow = value; }
		}

		/// <summary>
		/// The author of the web shot page.
		/// </summary>
		public string WebShotsAuthor
		{
			get { return _sWebShotsAuthor; }
			// Stored trimmed, so the value must not be null.
			set { _sWebShotsAuthor = value.Trim(); }
		}

		/// <summary>
		/// Indicates whether or not to copy the selected graphic to the WebShots dir
		/// </summary>
		private bool _addImage;
		public bool AddGraphic
		{
			get { return _addImage; }
			set { _addImage = value; }
		}

		/// <summary>
		/// Path of the graphic added to the WebShots Page
		/// </summary>
		public string PathToGraphic
		{
			get { return _sPathToGraphic; }
			set { _sPathToGraphic = value; }
		}

		public string WebShotsImageTitle
		{
			get { return _sWebShotsImageTitle; }
			set { _sWebShotsImageTitle = value; }
		}

		public string WebShotsImageURL
		{
			get { return _sWebShotsImageURL; }
			set { _sWebShotsImageURL = value; }
		}

		/// <summary>
		/// Read-only. Returns the file name of WebShots index file.
		/// </summary>
		public string WebShotsIndexFile
		{
			// Title plus ".htm", for example "Downtown" gives "Downtown.htm". An empty title gives
			// ".htm".
			get { return WebShotsTitle + ".htm"; }
		}

		/// <summary>
		/// The summary of the web shot page.
		/// </summary>
		public string WebShotsSummary
		{
			get { return _sWebShotsSummary; }
			set { _sWebShotsSummary = value; }
		}

		/// <summary>
		/// The main folder where the page is saved.
		/// </summary>
		public string WebShotsFolder
		{
			// Folder name comes from resources and is recomputed on each read.
			get { return Path.Combine(Analysis.Path, WSResourceLoader.LoadString("str_WebShots")); }
		}

		/// <summary>
		/// The title of the web shot page.
		/// </summary>
		public string WebShotsTitle
		{
			get { return _sWebShotsTitle; }
			// Stored trimmed, so the value must not be null.
			set { _sWebShotsTitle = value.Trim(); }
		}

		/// <summary>
		/// Returns WebShotItems, that is Assumption names
		/// and settings associated with a scenario.
		/// </summary>
		public WebShotsCollection WebShotValues
		{
			get { return _colWebShotValues; }
		}

		/// <summary>
		/// Returns WebShotValues formatted as an ArrayList for Scripter.
		/// </summary>
		public ArrayList WebShotValuesArray
		{
			get
			{
				ArrayList alReturn = new ArrayList();
				Hashtable hshCurHash = null;
				foreach (WebShotItem shot in WebShotValues)
				{
					hshCurHash = new Hashtable();
                    // One hashtable per item. These key names must match what the setter below
                    // reads.
                    hshCurHash[_sASSUMPTION] = shot.AssumptionName;
                    hshCurHash[_sSCENARIO] = shot.ScenarioName;
                    hshCurHash[_sSETTING] = shot.SettingString;
                    hshCurHash[_sSLIDESHOW] = shot.SlideShow;
                    hshCurHash[_sEXPLORE] = shot.Explore;
					hshCurHash[_sDESCRIPTION] = shot.Description;
					alReturn.Add(hshCurHash);
				}
				return alReturn;
			}
			set
			{
				try
				{
					WebShotItem NewItem = null;
					string sAssumpName = null;
					ICVScenario scen = null;
					ICVAssumption assump = null;
					ICVValue V = null;
					bool bSlideShow = false;
					bool bExplore = false;
					string sDescription = null;

					foreach (Hashtable H in value)
					{
						// Lookup key is the three strings joined with no separator, for example
						// "S1" + "Growth" + "5" gives "S1Growth5".
						sAssumpName = Convert.ToString(H[_sSCENARIO]) + Convert.ToString(H[_sASSUMPTION]) + Convert.ToString(H[_sSETTING]);
						// If the WebShotItem already exists then update it
						if (WebShotValues.ContainsItem(sAssumpName))
						{
							// An existing item only gets its flags updated. Its description is
							// kept when the entry has no Description key.
							NewItem = WebShotValues.GetItem(sAssumpName);
							NewItem.SlideShow = Convert.ToBoolean(H[_sSLIDESHOW]);
							NewItem.Explore = Convert.ToBoolean(H[_sEXPLORE]);
							// Not all versions of the software provide description support; safeguard against this
							if (H.ContainsKey(_sDESCRIPTION))
								NewItem.Description = Convert.ToString(H[_sDESCRIPTION]);
						}
						else
						{
							// Otherwise we create a WebShotItem
							if ((Analysis.Scenarios.Contains(Convert.ToString(H[_sSCENARIO]))) &&
								(Analysis.Assumptions.Contains(Convert.ToString(H[_sASSUMPTION]))))
							{
								// Reached only when both the scenario and the assumption still
								// exist in the analysis. Otherwise the entry is ignored.
								scen = Analysis.Scenarios[Convert.ToString(H[_sSCENARIO])];
								assump = Analysis.Assumptions[Convert.ToString(H[_sASSUMPTION])];
								// Value type follows the range type: a date range gives a date, a
								// list or range gives a number, anything else a string.
								switch (assump.Range.Type)
								{
									// 004's ranges hold no dates, so no date range case.
									case ecv_RangeType.ChoiceNumber:
									case ecv_RangeType.Continuous:
										V = new CVValue(ecv_ValueType.Number, Convert.ToString(H[_sSETTING]));
										break;
									default:
										V = new CVValue(ecv_ValueType.String, Convert.ToString(H[_sSETTING]));
										break;
								}
								// Check for validity
								if (assump.Range.InRange(V.AsString()))
								{
									// Reached only for settings inside the assumption's range.
									// Out-of-range entries are dropped without notice.
									bSlideShow = Convert.ToBoolean(H[_sSLIDESHOW]);
									bExplore = Convert.ToBoolean(H[_sEXPLORE]);
									// Not all versions of the software provide description support; safeguard against this
									if (H.ContainsKey(_sDESCRIPTION))
										sDescription = Convert.ToString(H[_sDESCRIPTION]);
									else
										sDescription = "";

									NewItem = new WebShotItem(scen, assump, V, bExplore, bSlideShow, sDescription);
									WebShotValues.Add(NewItem);
								}
							}
						}
					}
				}
				catch (Exception ex)
				{
					// The first failure stops the loop. Items added before it stay in
					// WebShotValues.
					CVError.ShowError(Parent, WSResourceLoader.LoadString("err_WebShotValuesArray"), ex);
				}
			}
		}

		/// <summary>
		/// Returns the collection containing assumptions and their final values added.
		/// </summary>
		public WSAssumptionsCollection WSAssumptions
		{
			get { return _colWSAssumptions; }
		}

        public OutputMapQuality MapQuality
        {
            get
            {
                return _outMapQuality;
            }

            set
            {
                _outMapQuality = value;
            }
        }

		/// <summary>
		/// Suffix's a number to the end of the string
		/// </summary>
		/// <param name="inString"></param>
		/// <returns></returns>
		private string AppendNumber(string inString)
		{
			return AppendNumber(inString, 0);
		}

		/// <summary>
		/// Suffix's a number to the end of the string with a total length
		/// that will not exceed MaxLength
		/// </summary>
		/// <param name="inString"></param>
		/// <param name="MaxLength"></param>
		/// <returns></returns>
		private string AppendNumber(string inString, int MaxLength)
		{
			// Increments a trailing run of digits, or appends 2 when there is none. "Plan9" gives
			// "Plan10", "Plan" gives "Plan2", "" gives "2". A MaxLength of 0 means no limit.
			int IndexOfLastNum = 0;
			int inStrPos = 0;
			string sChar = null;
			string sNumStr = "1";

			// Remove the space from the beginning and ending of the string
			inString = inString.Trim(' ');

			// First see if there is already a number at the end of this string.
			inStrPos = inString.Length;
			for (IndexOfLastNum = inStrPos; IndexOfLastNum >= 1; IndexOfLastNum += -1)
			{
				sChar = inString.Substring(IndexOfLastNum - 1, 1);
				if (!Information.IsNumeric(sChar))
				{
					break;
				}
				// Keeps the digits from the current position to the end. After the loop,
				// IndexOfLastNum is the length of the non-digit prefix.
				sNumStr = inString.Substring(inString.Length - (inStrPos - IndexOfLastNum + 1));
			}

			// Increment the number found at the end of the string
			sNumStr = (System.Numerics.BigInteger.Parse(sNumStr) + 1).ToString("D");

			// Add the number to the end of the string
			if (MaxLength == 0)
			{
				inString = inString.Substring(0, IndexOfLastNum) + sNumStr;
			}
			else
			{
				inString = inString.Substring(0, IndexOfLastNum);
				if (MaxLength > inString.Length + sNumStr.Length)
				{
					inString = inString + sNumStr;
				}
				else
				{
					// Truncates the prefix so the result is exactly MaxLength. For example
					// "Report" with MaxLength 6 gives "Repor2".
					inString = inString.Substring(0, MaxLength - sNumStr.Length) + sNumStr;
				}
			}
			return inString;
		}

		/// <summary>
		/// Checks that the path exists for the web shot page and appends 
		/// a number to the end until a path is found.
		/// </summary>
		private string GetValidPath(string Title)
		{
			return GetValidPath(Title, 0);
		}

		/// <summary>
		/// Checks that the path exists for the web shot page and appends 
		/// a number to the end until a path less than MaxLength is found.
		/// </summary>
		private string GetValidPath(string Title, int MaxLength)
		{
			// Check to see if title is a valid file path and increment the number at the end
			// until a path is found without a conflict.
			Title = GetCleanDirectoryName(Title);
			// Repeats until no folder of that name exists, incrementing the trailing number each
			// time.
			while (Directory.Exists(Path.Combine(WebShotsFolder, Title)))
			{
				Title = AppendNumber(Title, MaxLength);
			}
			return Path.Combine(WebShotsFolder, Title);
		}

		/// <summary>
		/// Strips title of illegal characters.
		/// </summary>
		private string GetCleanDirectoryName(string Name)
		{
			Name = Name.Trim();

			// Every invalid path character is escaped inside one regex character class and
			// replaced by "_".
			System.Collections.ArrayList aList = 
				new ArrayList(Path.InvalidPathChars);
			string s = "[";

			foreach (char ch in aList)
			{
				s = s + "\\" + ch;
			}
			s = s + "]";

			Name = Regex.Replace(Name,s,"_");

			return Name;
		}
	}

	// Report type contains a checked value. Useful when used in a WebShotsForm's
	// list view.
	internal class WSReportInfo : CVReportInfo
	{
		/// <summary>
		/// Report info plus a Checked flag for the list view. The four-argument constructor starts
		/// unchecked.
		/// </summary>
		private bool _bChecked;

		public WSReportInfo(ICVAnalysis analysis, string sName, string sPath, DateTime dCreated) : this(analysis, sName, sPath, dCreated, false) {}
		
		public WSReportInfo(ICVAnalysis analysis, string sName, string sPath, DateTime dCreated, bool bChecked) : base(analysis, sName, sPath, dCreated)
		{
			_bChecked = bChecked;
		}

		/// <summary>
		/// True if this report was selected by the user.
		/// </summary>
		public bool Checked
		{
			get { return _bChecked; }
			set { _bChecked = value; }
		}

		public string ReportDirectory
		{
			get
			{
				string sReturn = "";
				string sSep = null;
				int lSepPos = 0;
				sSep = System.IO.Path.DirectorySeparatorChar.ToString();
				// Text of Folder before its last separator, or "" when it has none. For example
				// "C:\A\Reports\R1" gives "C:\A\Reports".
				lSepPos = Folder.LastIndexOf(sSep);
				if (lSepPos >= 0)
				{
					sReturn = Folder.Substring(0, lSepPos);
				}
				return sReturn;
			}
		}
	}
}
