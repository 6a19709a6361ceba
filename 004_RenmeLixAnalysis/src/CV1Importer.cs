/*
 * Imports an exported scenario XML into an existing analysis in two phases. Phase one loads the
 * XML into a DOM and rewrites it in place: names are cleaned, old formula references (#constant#,
 * &variable&, !indicator!, [theme:field], [~table:, dot-method calls) become bracketed references,
 * and data sources are re-resolved, copied where chosen, or dropped. Phase two walks the rewritten
 * DOM and creates layers, assumptions, attributes, indicators, charts and alerts on the analysis.
 * The DOM, the old and new scenario directories and the problem lists live in fields that both
 * phases share. Items that fail are collected in those lists and reported in a dialog and a text
 * file.
 */
using System;
using System.Collections;
using System.IO;
using System.Xml;
using System.Windows.Forms;
using System.Drawing;
using ESRI.ArcGIS.Geodatabase;

using RenmeLix.Utility;
using RenmeLix.BasicUI;

using ProgressBar = RenmeLix.BasicUI.ProgressBar;
using MessageBox = RenmeLix.BasicUI.MessageBox;

namespace RenmeLix.Analysis
{
	/// <summary>
	/// CV1Importer is used to read a RenmeLix XML (CV1) scenario export and
	///  create an analysis from the data source.
	///  </summary>
	public class CV1Importer
	{
		#region Private Member Variables

		/// <summary>
		/// Set by GetCV1DOM. Every rewrite and load method reads or edits this DOM, so all
		/// rewriting in ModifyDOM is done before ExpressDOM reads component definitions from it.
		/// </summary>
		private XmlDocument _Dom = null;
		/// <summary>
		/// Target analysis. It supplies name cleaning, units, layers, assumptions, indicators,
		/// charts, alerts, its folder path and the owner window for every dialog this class opens.
		/// </summary>
		private ICVAnalysis _anMgr = null;
		/// <summary>
		/// Assigned in LoadAnalysis. LoadAssumptions, LoadFixedAssumptions and LoadIndicators store
		/// initial values into it, so LoadAnalysis has to run before them.
		/// </summary>
		private ICVScenario _baseScenario = null;
		
		/// <summary>
		/// Assigned only after the XML has loaded. It is used for the machine prefix in
		/// FixDataPaths and for the report text.
		/// </summary>
		private string _XMLFilePath = "";
		/// <summary>
		/// Scenario path read from the export's root "path" element before that element is
		/// overwritten. FindValidPath and InScenarioDir use it to recognise data that lived inside
		/// the old scenario folder.
		/// </summary>
		private string _OldScenarioDir = "";
		/// <summary>
		/// Folder that holds the XML file, treated as the scenario's new home. For example
		/// "D:\A\B\s.xml" gives "D:\A\B".
		/// </summary>
		private string _NewScenarioDir = "";

		private bool _bSkipAllowed = true;
		private bool _bSkipAll = false;
		/// <summary>
		/// CV1Theme entries whose layer failed to load. IsNonloadedLayer also consults it, so
		/// LoadAttributes and LoadAlerts skip those themes.
		/// </summary>
		private ArrayList _NonloadedThemes = new ArrayList();
		/// <summary>
		/// CV1Table entries whose table layer failed to load. They are listed after the themes in
		/// the report.
		/// </summary>
		private ArrayList _NonloadedTables = new ArrayList();
		/// <summary>
		/// CV1Attribute entries whose field could not be found on the loaded layer.
		/// </summary>
		private ArrayList _NonloadedAttributes = new ArrayList();
		/// <summary>
		/// ICVAttribute objects whose formula was null or unlinked when set. RelinkAttributes later
		/// drops the ones that have since linked.
		/// </summary>
		private ArrayList _NonlinkedAttributes = new ArrayList();
		/// <summary>
		/// ICVIndicator objects whose formula was null or unlinked when set. RelinkIndicators
		/// prunes it in the same way.
		/// </summary>
		private ArrayList _NonlinkedIndicators = new ArrayList();
		/// <summary>
		/// CV1Constraint entries for which the attribute/alert pair could not be created.
		/// </summary>
		private ArrayList _NonLoadedConstraints = new ArrayList();
		
		#endregion

		#region Private Properties
        
		/// <summary>
		/// Same object as _anMgr, reached through a property.
		/// </summary>
		private ICVAnalysis Analysis
		{
			get {return _anMgr;}
		}

		#endregion

		#region Construction

		/// <summary>
		/// Only stores the analysis. Import does all the work.
		/// </summary>
		public CV1Importer(ICVAnalysis analysis)
		{
			_anMgr = analysis;
		}
		/// <summary>
		/// Nulls the analysis reference and several problem lists. It does not close any dialog,
		/// file or progress bar.
		/// </summary>
		public void Dispose()
		{
			_anMgr = null;
			_NonloadedThemes = null;
			_NonloadedTables = null;
			_NonlinkedAttributes = null;
			_NonlinkedIndicators = null;
		}
		#endregion

		#region Public Methods

		/// <summary>
		/// Runs three stages in order: load and rewrite the DOM, build the analysis from it, then
		/// report. The first two stages clear the wait cursor in finally, so an exception still
		/// restores it. Any exception from either stage, including the cancel thrown by
		/// FindValidPath, skips the later stages and the report. A cancel therefore leaves the
		/// analysis untouched, because ExpressDOM has not run yet.
		/// </summary>
		public void Import(string FileName)
		{
			WaitCursor.Show();

			try
			{
				// GetCV1DOM also sets _XMLFilePath and both scenario directories, which
				// FixDataPaths depends on inside ModifyDOM.
				_Dom = GetCV1DOM(FileName);
				ModifyDOM();
			}
			finally
			{
				WaitCursor.Clear();
			}

			WaitCursor.Show();
			try
			{
				// ExpressDOM reads the DOM exactly as ModifyDOM left it, with rewritten formulas
				// and unresolved data nodes already removed.
				ExpressDOM();
			}
			finally
			{
				WaitCursor.Clear();
			}

			// report any un-translated content & error/success codes
			WaitCursor.Show();
			// Reports whatever the two stages accumulated in the problem lists.
			ShowImportReport();
			WaitCursor.Clear();
		}
		#endregion

		#region Common methods

		/// <summary>
		/// Throws a warning-level exception before touching any field when the file is missing. On
		/// success it records the file path and folder, reads the recorded scenario path from the
		/// root element, then rewrites that root "path" to the new folder. Any SystemException
		/// during loading is rethrown wrapped as critical.
		/// </summary>
		private XmlDocument GetCV1DOM(string FileName)
		{
			if (!File.Exists(FileName))
			{
				throw new CVApplicationException("Could not find the xml document: " + 
					FileName, ecv_ErrorLevel.Warning);
			}

			try
			{
				XmlDocument doc = new XmlDocument();
				doc.Load(FileName);
				_XMLFilePath = FileName;
				// FileInfo.Directory is the containing folder, so only the file name is dropped
				// from the path.
				_NewScenarioDir = new FileInfo(_XMLFilePath).Directory.FullName;
				
				CV1Scenario sc = new CV1Scenario(doc.DocumentElement);
				// This must be read before the SetNdProperty call below. Afterwards the root
				// "path" holds the new folder and the old location would be lost.
				_OldScenarioDir = sc.Path;

				// modify & save scenario path to new location
				SetNdProperty(doc.DocumentElement, "path", _NewScenarioDir);

				return doc;
			}
			catch (System.SystemException innerExc)
			{
				throw new CVApplicationException("Could not load the xml document: " + 
					FileName, innerExc, ecv_ErrorLevel.Critical);
			}
		}

		private void ShowImportReport()
		{
			// Running item number used in each section of the report.
			int x = 0;
			bool bProblems = false;
			string strProblems = "";
		
			// Themes and tables share one section and one counter, so tables continue the
			// numbering. Two failed themes and one table print as 1), 2), 3). The single "|"
			// evaluates both counts and gives the same result as "||".
			if ((_NonloadedThemes.Count > 0) | (_NonloadedTables.Count > 0))
			{
				bProblems = true;
				strProblems += "-----------------------" + System.Environment.NewLine +
					"The following CV1 themes/tables could not be imported as layers: ";

				x = 1;
				foreach (CV1Theme Th in _NonloadedThemes)
				{
					strProblems += System.Environment.NewLine + System.Environment.NewLine + 
						x.ToString() + ") " + Th.ToString() + "  (" + Th.SrcPath + ")";
					x += 1;
				}

				foreach (CV1Table Tb in _NonloadedTables)
				{
					strProblems += System.Environment.NewLine + System.Environment.NewLine + 
						x.ToString() + ") " + Tb.ToString() + "  (" + Tb.FileName + ")";
					x += 1;
				}
	
				strProblems += System.Environment.NewLine + System.Environment.NewLine + 
					System.Environment.NewLine;
			}

			if (_NonloadedAttributes.Count > 0)
			{
				bProblems = true;
				strProblems += "-----------------------" + System.Environment.NewLine +
					"The following CV1 attributes could not be reconnected: " + 
					System.Environment.NewLine + 
					"(Possible reasons: " + System.Environment.NewLine +
					"    - joined fields in the data source cannot be imported" + 
					System.Environment.NewLine + 
					"    - duplicated field names in the data source cannot be imported)";

				// The counter restarts at 1 for every later section.
				x = 1;
				foreach (CV1Attribute At in _NonloadedAttributes)
				{
					strProblems += System.Environment.NewLine + System.Environment.NewLine + 
						x.ToString() + ")  (" + At.ThemeName + ") " + At.Name + " (fld: " + 
						At.FldName + ")";
					x += 1;
				}
	
				strProblems += System.Environment.NewLine + System.Environment.NewLine + 
					System.Environment.NewLine;
			}

			if (_NonlinkedAttributes.Count > 0)
			{
				bProblems = true;
				strProblems += "-----------------------" + System.Environment.NewLine +
					"The following attribute formulas could not be fully translated: ";

				x = 1;
				foreach (ICVAttribute At in _NonlinkedAttributes)
				{
					strProblems += System.Environment.NewLine + System.Environment.NewLine + 
						x.ToString() + ") " + At.ToString() + ": " + System.Environment.NewLine + 
						"     " + At.FormulaString;
					x += 1;
				}
	
				strProblems += System.Environment.NewLine + System.Environment.NewLine + 
					System.Environment.NewLine;
			}

			if (_NonLoadedConstraints.Count > 0)
			{
				bProblems = true;
				strProblems += "-----------------------" + System.Environment.NewLine +
					"The following CV1 constraints could not be converted" + 
					" to an attribute/alert pair: ";

				x = 1;
				foreach (CV1Constraint Ct in _NonLoadedConstraints)
				{
					strProblems += System.Environment.NewLine + System.Environment.NewLine + 
						x.ToString() + ") " + Ct.Name + ": " + System.Environment.NewLine + 
						"     " + Ct.Formula;
					x += 1;
				}
	
				strProblems += System.Environment.NewLine + System.Environment.NewLine + 
					System.Environment.NewLine;
			}

			if (_NonlinkedIndicators.Count > 0)
			{
				bProblems = true;
				strProblems += "-----------------------" + System.Environment.NewLine +
					"The following indicator formulas could not be fully translated: ";

				x = 1;
				foreach (ICVIndicator Ind in _NonlinkedIndicators)
				{
					strProblems += System.Environment.NewLine + System.Environment.NewLine + 
						x.ToString() + ") " + Ind.ToString() + ": " + 
						System.Environment.NewLine + "     " + Ind.FormulaString;
					x += 1;
				}

				strProblems += System.Environment.NewLine + System.Environment.NewLine + 
					System.Environment.NewLine;
			}
			
			// DateTime.Now is concatenated with its default string form, so the title carries the
			// local date and time.
			string Title = "CV1 Scenario Import Complete: " + DateTime.Now;
			string Msg = "Scenario export file: " + System.Environment.NewLine + 
				"  " + _XMLFilePath + System.Environment.NewLine + System.Environment.NewLine + 
				"Imported as analysis: " + _anMgr.Name + System.Environment.NewLine 
				+ "  " + _anMgr.Path + System.Environment.NewLine;
			string strTweak = null;
			string strInstruct = null;

			// bProblems is set by any non-empty section above and selects the status line and
			// instructions shown in both the file and the dialog.
			if (bProblems)
			{
				strTweak = "** Problems were encountered **";
				strInstruct = "The import problems reported below are not necessarily errors.  Some " +
					"complicated scenarios and formulas cannot be imported completely.  Most problems can be resolved manually, " +
					"by adding any missing layers or editing mis-translated formulas." + 
					System.Environment.NewLine;
			}
			else
			{
				strTweak = "No problems were encountered.";
				strInstruct = "";
			}

			string repath = null;
			string details = "";
			// A failed write does not stop the dialog. Only the details line changes to say the
			// report could not be written.
			try
			{
				string report = Title + System.Environment.NewLine + System.Environment.NewLine 
					+ Msg + System.Environment.NewLine + System.Environment.NewLine 
					+ strTweak + System.Environment.NewLine 
					+ strInstruct + System.Environment.NewLine + strProblems;

				// The file holds the whole report, with title, summary, status and every problem
				// section.
				repath = WriteImportReport(report);
				details = "(This report has also been saved to: " + repath + ")";
			}
			catch (System.Exception)
			{
				details = "(??The report could not be written to: " + repath + ")";
			}

			// The progress bar is hidden while the modal dialog is up and restored afterwards. The
			// wait cursor is shown again for the caller, and Import clears it right after this
			// returns.
			ProgressBar.HideIfOpen();
			MessageBox mBox = new MessageBox();
			mBox.AddButton("OK", RenmeLix.BasicUI.MessageBoxResult.OK, true, false);
			mBox.Text = Title;
			// The message holds only the summary and status line. The problem sections go into the
			// details pane.
			mBox.Message = Msg + System.Environment.NewLine + strTweak + System.Environment.NewLine +
				System.Environment.NewLine;
			mBox.Details = details + System.Environment.NewLine + System.Environment.NewLine
				+ strTweak + System.Environment.NewLine + strInstruct + System.Environment.NewLine
				+ strProblems;

			mBox.Display(Analysis.Application.FormsManager.AppWindow);
			ProgressBar.ShowIfOpen();
			WaitCursor.Show();
		}
		/// <summary>
		/// Writes to "&lt;analysis path&gt;\Reports\CV1 Import Report.txt". The
		/// StreamWriter(string) constructor overwrites an existing file and throws when the Reports
		/// folder does not exist, and ShowImportReport catches that.
		/// </summary>
		private string WriteImportReport(string Report)
		{
			string repath = System.IO.Path.Combine(this.Analysis.Path, "Reports", "CV1 Import Report.txt");
			StreamWriter Output = new StreamWriter(repath);
			Output.Write(Report);
			Output.Close();
			return repath;
		}

		#endregion

		#region Dom Modify Methods

		/// <summary>
		/// Runs the reference rewriters in a fixed order and then resolves data paths. FixRefThemes
		/// rewrites "[Old:" prefixes before FixRefAttributes, so the "[Theme:Attr]" patterns built
		/// from the already renamed theme names match the text in the formulas. Method syntax is
		/// converted last, when references are already bracketed. FixRefTables reads each table's
		/// filename before FixDataPaths can copy and rename the file. The bar is sized 0 to 9 and
		/// receives eight increments.
		/// </summary>
		private void ModifyDOM()
		{
			ProgressBar bar = ProgressBar.Instance;
			ProgressBar.ShowProgressBar("Import Analysis", "Fixing formula references...", 
				0, 9, true);
			WaitCursor.Show();

			try
			{
				// Each step shows the wait cursor again, because dialogs opened inside the steps
				// can reset it.
				bar.Increment("...constants");
				WaitCursor.Show();
				FixRefConstants();

				bar.Increment("...variables");
				WaitCursor.Show();
				FixRefVariables();

				bar.Increment("...indicators");
				WaitCursor.Show();
				FixRefIndicators();

				bar.Increment("...themes");
				WaitCursor.Show();
				FixRefThemes();

				bar.Increment("...tables");
				WaitCursor.Show();
				FixRefTables();

				bar.Increment("...attributes");
				WaitCursor.Show();
				FixRefAttributes();

				bar.Increment("...av methods");
				WaitCursor.Show();
				FixRefMethods();

				bar.Increment("...data paths");
				WaitCursor.Show();
				FixDataPaths();
			}
			finally
			{
				// Runs in finally, so a cancel thrown from the file-finder dialog still closes the
				// bar.
				ProgressBar.HideProgressBar();
			}
		}
		#region DataPaths

		/// <summary>
		/// Resolves the data source of every theme, then every table. A resolved item gets its
		/// directory, name and subname written back into its node and its data copied. An
		/// unresolved node is queued and removed at the end, so phase two never sees it.
		/// ValidSrcDirs and SkipAll are shared by both loops. A folder picked in the dialog for one
		/// item is therefore tried automatically for the items after it, and "skip all" also covers
		/// the tables.
		/// </summary>
		private void FixDataPaths()
		{
			// first determine prefix... UNC must be transferred to other machines
			string MachPrefix = GetMachinePrefix(_XMLFilePath);

			// valid src dirs so that we don't need to search for the same path twice
			ArrayList ValidSrcDirs = new ArrayList();
			bool SkipAll = false;
			ArrayList RemovedNds = new ArrayList();

			// other mutable vars for path search
			string Dir = "";
			string Name = "";
			string SubName = "";

			// process themes
			string sType = "Themes";
			XmlNodeList NdChs = GetCollection(sType);
			if (NdChs != null)
			{
				foreach (XmlElement td in NdChs)
				{
					CV1Theme cvTheme = new CV1Theme(td);
					// prep search vars
					Dir = cvTheme.SrcDataSource;
					Name = cvTheme.SrcName;
					SubName = cvTheme.Subname;

					if (FindValidPath(ref SkipAll, MachPrefix, ValidSrcDirs, ref Dir, ref Name, 
						ref SubName, cvTheme.Description))
					{
						SetNdProperty(td, "srcdatasource", Dir);
						SetNdProperty(td, "srcname", Name);
						SetNdProperty(td, "srcsubname", SubName);
						// CopyThemeDataSet re-reads the node and so sees the values written just
						// above. It throws when the resolved source no longer exists, and that
						// exception leaves ModifyDOM and Import.
						CopyThemeDataSet(td);
					}
					else
					{
						RemovedNds.Add(td);
					}
				}
			}

			// process tables
			sType = "Tables";
			NdChs = GetCollection(sType);
			if (NdChs != null)
			{
				foreach (XmlElement td in NdChs)
				{
					CV1Table cvTable = new CV1Table(td);
					// prep search vars
					Dir = cvTable.FileDir;
					Name = cvTable.FileBase;

					if (FindValidPath(ref SkipAll, MachPrefix, ValidSrcDirs, ref Dir, ref Name, 
						ref SubName, cvTable.Description))
					{
						SetNdProperty(td, "srcdatasource", Dir);
						SetNdProperty(td, "srcname", Name);
						// The filename is rebuilt from the resolved parts, because CV1Table
						// derives FileDir, FileBase and FileRoot from it, and CopyTableDataSet and
						// LoadLayer read those values.
						SetNdProperty(td, "filename", Path.Combine(Dir, Name));
						SetNdProperty(td, "srcsubname", SubName);
						CopyTableDataSet(td);
					}
					else
					{
						RemovedNds.Add(td);
					}
				}
			}

			// Removal waits until both loops are done, because ChildNodes is a live list and
			// removing while enumerating it would shift the enumeration.
			foreach (XmlElement td in RemovedNds)
			{
				td.ParentNode.RemoveChild(td);
			}
		}
		/// <summary>
		/// Tries four strategies in order and stops at the first that finds an existing file or
		/// directory. First it moves a path under the old scenario folder into the new one. Then it
		/// tries the recorded path, with the machine prefix added when the XML sits on a UNC share.
		/// Then it tries the name in each folder picked earlier in the dialog. Last it shows a
		/// modal dialog unless SkipAll is set. On success the ref parameters receive the found
		/// folder and name. Otherwise it returns false, or throws on cancel.
		/// </summary>
		private bool FindValidPath(ref bool SkipAll, string MachinePrefix, 
			ArrayList ValidSrcDirs,	ref string SrcDir, ref string SrcName, ref string SrcSubName,
			string SrcDescription)
		{
			string FullPath = null;
			string FindDir = null;
			string FindName = null;
			string FoundSubName = null;
			bool Found = false;

			// 1st, try to find data located within renamed scenario dir
			if (!Found)
			{
				// This is a case-insensitive substring test, and the replacement lowercases the
				// whole folder. With old "C:\Old\Scen", new "D:\New" and source
				// "C:\Old\Scen\Data", it gives "d:\new\data".
				if (SrcDir.ToLower().IndexOf(_OldScenarioDir.ToLower()) >= 0)
				{
					FindDir = SrcDir.ToLower().Replace(_OldScenarioDir.ToLower(), 
						_NewScenarioDir.ToLower());
					FindName = SrcName;
					FullPath = Path.Combine(FindDir, FindName);
					Found = ExistsSrcPath(FullPath);
				}
			}

			// 2nd try original path as recorded
			if (!Found)
			{
				FindDir = SrcDir;
				if (MachinePrefix != "")
				{
					// The drive colon is removed and the machine prefix added. "C:\data\x" with
					// prefix "\\srv\" becomes "\\srv\C\data\x".
					FindDir = FindDir.Replace(":\\", "\\");
					FindDir = MachinePrefix + FindDir;
				}
				FindName = SrcName;
				FullPath = Path.Combine(FindDir, FindName);
				Found = ExistsSrcPath(FullPath);
			}

			// check ValidSrcDirs ...then resort to finding it at a different location
			if (!Found)
			{
				// ValidSrcDirs holds only folders picked in the dialog earlier in this import, so
				// this step does nothing for the first missing item.
				FindName = SrcName;
				// ValidSrcDirs includes Scenario folder & all previous directories
				foreach (string dir in ValidSrcDirs)
				{
					FindDir = dir;
					FullPath = Path.Combine(dir, FindName);
					Found = ExistsSrcPath(FullPath);
					if (Found)
						break;
				}
			}

			// then search for it -- manual search with opportunity to skip
			if ((!Found) & (!SkipAll))
			{
				// The dialog is reached only when every automatic step failed and the user has not
				// chosen to skip all.
				ImportFindFile diag = new ImportFindFile();
				diag.AnalysisName = _anMgr.Name;

				FindDir = SrcDir;
				if (MachinePrefix != "")
				{
					FindDir = FindDir.Replace(":\\", "\\");
					FindDir = MachinePrefix + FindDir;
				}
				FindName = SrcName;
				FullPath = Path.Combine(FindDir, FindName);
				// A name without an extension is treated as a folder-based dataset.
				bool IsCoverage = !System.IO.Path.HasExtension(FindName);

				// does parent of the data source exist?
				if (Directory.Exists(FindDir))
				{
					diag.InitialDir = FindDir;
				}
				else
				{
					// in worst case, start look in the renamed scenario dir
					diag.InitialDir = _NewScenarioDir;
				}

				diag.MissingFileName = FindName;
				diag.FindData = true;
				
				// The progress bar is hidden so it cannot cover the modal dialog, and it is
				// restored right after.
				ProgressBar.HideIfOpen();
				WaitCursor.Show();

				diag.Display(_anMgr.Application.FormsManager.AppWindow);
				ProgressBar.ShowIfOpen();

				if (diag.Result == ecv_ImportFindFileResult.Found)
				{
					Found = true;
					if (IsCoverage)
					{
						FindDir = diag.FoundPath;
						FindName = diag.FoundName;
						FoundSubName = diag.FoundSubName;
					}
					else
					{
						FindDir = diag.FoundPath;
						FindName = diag.FoundName;
						FoundSubName = diag.FoundSubName;
					}
					// Only dialog picks are remembered, without exact duplicates.
					// ArrayList.Contains compares strings case-sensitively, so "C:\a" and "c:\a"
					// are both kept.
					if (!(ValidSrcDirs.Contains(FindDir)))
					{
						ValidSrcDirs.Add(FindDir);
					}
				}
				else
				{
					// From here on, every later call skips the dialog and returns false for
					// anything the automatic steps cannot find.
					if (diag.Result == ecv_ImportFindFileResult.SkipAll)
					{
						SkipAll = true;
					}
					else
					{
						if (diag.Result == ecv_ImportFindFileResult.Cancel)
						{
							// Cancel aborts the whole import. The exception passes through
							// FixDataPaths and ModifyDOM out of Import before any component is
							// created.
							throw new CVApplicationException(
								"User cancelled CV1 Scenario import session",
								ecv_ErrorLevel.Information);
						}
					}
				}
			}

			// Any other dialog result leaves Found false, and the caller drops the item.
			if (Found)
			{
				SrcDir = FindDir;
				SrcName = FindName;
				// FoundSubName stays null unless the dialog returned a choice, so a path found by an
				// automatic step keeps the recorded SrcSubName.
				if ((FoundSubName != null) && (FoundSubName != ""))
				{
					SrcSubName = FoundSubName;
				}
			}

			return Found;
		}

		#endregion

		#region Refs

		/// <summary>
		/// For each constant, the name is cleaned (GetCleanName, dots turned into spaces, trimmed)
		/// and written back. Then "#Old#" is replaced in all indicator, attribute and constraint
		/// formulas by the text MakeConversion returns. Constants that become unit conversions are
		/// removed from the DOM, so LoadFixedAssumptions never creates them.
		/// </summary>
		private void FixRefConstants()
		{
			string sType = "Constants";

			ArrayList deadConsts = new ArrayList();
			XmlNodeList NdChs = GetCollection(sType);
			if (NdChs != null)
			{
				foreach (XmlElement td in NdChs)
				{
					foreach (XmlElement te in td.ChildNodes)
					{
						if (te.Name.ToLower() == "name")
						{
							string OldName = te.InnerText;
							// OldRef uses the name before cleaning, because that is how existing
							// formulas spell it.
							string OldRef = "#" + OldName + "#";
							string NewName = _anMgr.GetCleanName(OldName);
							NewName = NewName.Replace(".", " ").Trim();
							te.InnerText = NewName;

							string NewRef = MakeConversion(NewName);

							ModAllFormulas(OldRef, NewRef);

							// remove dead ref constants
							if (NewRef.IndexOf("Conversion:") > 0)
								deadConsts.Add(td);
						}
					}
				}
				// remove any dead constants
				foreach (XmlElement te in deadConsts)
				{
					te.ParentNode.RemoveChild(te);
				}
			}
		}
		/// <summary>
		/// Splits the name on " to " (left side is the source unit), then " per ", then "/" (for
		/// both, the left side is the target unit). The first split that Units.IsValidConversion
		/// accepts is used. A separator at position 0 never counts, because x must be greater than
		/// 0. If none is accepted, it returns an assumption reference to the name. For example,
		/// "Meters per Second", if accepted, gives "[ Conversion:Seconds to Meters ]".
		/// </summary>
		private string MakeConversion(string Name)
		{
			//if Name is a good conversion, then convert it
			string strConv = null;
			string ConvFrom = null;
			string ConvTo = null;
			string s = null;

			int x = 0;
			ICVUnitCollection Units = this.Analysis.Units;

			// in the order listed...
			// "A to B"
			// "A per B"
			// "A / B"

			bool GoodConversion = false;

			if (!GoodConversion)
			{
				s = " to ";
				x = Name.ToLower().IndexOf(s);
				if (x > 0)
				{
					ConvFrom = Name.Substring(0, x).Trim();
					ConvTo = Name.Substring(x + s.Length).Trim();
					GoodConversion = Units.IsValidConversion(ConvFrom, ConvTo);
				}
			}

			if (!GoodConversion)
			{
				s = " per ";
				x = Name.ToLower().IndexOf(s);
				if (x > 0)
				{
					ConvTo = Name.Substring(0, x).Trim();
					ConvFrom = Name.Substring(x + s.Length).Trim();
					GoodConversion = Units.IsValidConversion(ConvFrom, ConvTo);
				}
			}

			if (!GoodConversion)
			{
				s = "/";
				x = Name.ToLower().IndexOf(s);
				if (x > 0)
				{
					ConvTo = Name.Substring(0, x).Trim();
					ConvFrom = Name.Substring(x + s.Length).Trim();
					GoodConversion = Units.IsValidConversion(ConvFrom, ConvTo);
				}
			}

			if (GoodConversion)
			{
				// The source unit is put into plural form before building the reference. Any
				// "foot" becomes "feet", a bare "inch" becomes "inches", and a word not ending in
				// "s" gets one. For example "Meters/Foot" gives source "Feet" and target "Meters".
				if (ConvFrom.ToLower().IndexOf("foot") >= 0)
				{
					ConvFrom = ConvFrom.Replace("oot", "eet");
				}
				else if ((ConvFrom.ToLower().IndexOf("inch") >= 0) && 
					(ConvFrom.ToLower().IndexOf("inches") < 0))
				{
					ConvFrom = ConvFrom.Replace("nch", "nches");
				}
				else if (!ConvFrom.ToLower().EndsWith("s"))
				{
					ConvFrom = ConvFrom + "s";
				}
				
				strConv = "[ Conversion:" + ConvFrom + " to " + ConvTo + " ]";
			}
			else
			{
				// A name with no accepted split stays a plain assumption, and its constant node is
				// kept.
				strConv = "[ Assumption:" + Name + " ]";
			}

			return strConv;
		}

		/// <summary>
		/// Cleans each variable name like the constants and rewrites "&amp;Old&amp;" in all
		/// formulas to "[ Assumption:New ]". Variables are never removed.
		/// </summary>
		private void FixRefVariables()
		{
			string sType = "Variables";

			XmlNodeList NdChs = GetCollection(sType);
			if (NdChs != null)
			{
				foreach (XmlElement td in NdChs)
				{
					foreach (XmlElement te in td.ChildNodes)
					{
						if (te.Name.ToLower() == "name")
						{
							string OldName = te.InnerText;
							string OldRef = "&" + OldName + "&";
							string NewName = _anMgr.GetCleanName(OldName);
							NewName = NewName.Replace(".", " ").Trim();
							te.InnerText = NewName;
							string NewRef = "[ Assumption:" + NewName + " ]";
							ModAllFormulas(OldRef, NewRef);
						}
					}
				}
			}
		}

		/// <summary>
		/// Cleans each indicator name, rewrites "!Old!" in all formulas to "[ Indicator:New ]", and
		/// renames matching chart items so LoadChartItems can later find the indicator by its new
		/// name.
		/// </summary>
		private void FixRefIndicators()
		{
			string sType = "Indicators";
			XmlNodeList NdChs = GetCollection(sType);
			if (NdChs != null)
			{
				foreach (XmlElement td in NdChs)
				{
					foreach (XmlElement te in td.ChildNodes)
					{
						if (te.Name.ToLower() == "name")
						{
							string OldName = te.InnerText;
							string OldRef = "!" + OldName + "!";
							string NewName = _anMgr.GetCleanName(OldName);
							NewName = NewName.Replace(".", " ").Trim();
							te.InnerText = NewName;
							string NewRef = "[ Indicator:" + NewName + " ]";
							ModAllFormulas(OldRef, NewRef);
							ModChartItemLinks(OldName, NewName);
						}
					}
				}
			}
		}

		/// <summary>
		/// Returns at once when the names differ only in case, because chart item matching here is
		/// case-insensitive. Otherwise it looks up each chart's ChartItems by the chart's name and,
		/// in every item, compares only the first "indicator" child with the old name, replacing it
		/// on a match.
		/// </summary>
		private void ModChartItemLinks(string OldName, string NewName)
		{
			if (OldName.ToLower() == NewName.ToLower())
			{
				return;
			}
			XmlNodeList NdChs = GetCollection("charts");
			if (NdChs != null)
			{
				foreach (XmlElement NdCh in NdChs)
				{
					string strChName = GetNdName(NdCh);
					XmlNodeList CtNds = GetSubCollectionChart("ChartItems", 
						strChName);
					if (CtNds != null)
					{
						foreach (XmlElement te in CtNds)
						{
							foreach (XmlElement CtNd in te.ChildNodes)
							{
								if (CtNd.Name.ToLower() == "indicator")
								{
									if (CtNd.InnerText.ToLower() == OldName.ToLower())
									{
										CtNd.InnerText = NewName;
									}
									break;
								}
							}
						}
					}
				}
			}
		}

		/// <summary>
		/// The table's name element is replaced by the root of its file name, and "[~Old:" prefixes
		/// in all formulas become "[ Attribute:Root:". For example, filename "C:\d\parcels.dbf"
		/// makes the name "parcels". Tb is built before the loop, so FileRoot comes from the
		/// recorded filename, before FixDataPaths can copy the file under a new name.
		/// </summary>
		private void FixRefTables()
		{
			string sType = "Tables";
			XmlNodeList NdChs = GetCollection(sType);
			if (NdChs != null)
			{
				foreach (XmlElement td in NdChs)
				{
					CV1Table Tb = new CV1Importer.CV1Table(td);

					foreach (XmlElement te in td.ChildNodes)
					{
						if (te.Name.ToLower() == "name")
						{
							string OldName = te.InnerText;
							string OldRef = "[~" + OldName + ":";
							string NewName = null;

							// use file name (not Table name) as new base name
							NewName = Tb.FileRoot;

							te.InnerText = NewName;
							string NewRef = "[ Attribute:" + NewName + ":";
							ModAllFormulas(OldRef, NewRef);
						}
					}
				}
			}
		}

		/// <summary>
		/// Removes "** " from each theme name and cleans it, without turning dots into spaces as
		/// the other rewriters do. Formulas are rewritten only when the "[Name:" prefix actually
		/// changed. Because the pattern ends at the colon, both "[Old:field]" and "[Old:]" are
		/// covered. For example "** Roads" becomes "[Roads:" if GetCleanName leaves "Roads"
		/// unchanged.
		/// </summary>
		private void FixRefThemes()
		{
			string sType = "Themes";
			XmlNodeList NdChs = GetCollection(sType);
			if (NdChs != null)
			{
				foreach (XmlElement td in NdChs)
				{
					foreach (XmlElement te in td.ChildNodes)
					{
						if (te.Name.ToLower() == "name")
						{
							string OldName = te.InnerText;

							string OldRef = "[" + OldName + ":";

							string NewName = OldName.Replace("** ", "");
							NewName = _anMgr.GetCleanName(NewName);
							te.InnerText = NewName;

							string NewRef = "[" + NewName + ":";
							
							if (OldRef != NewRef)
							{
								ModAllFormulas(OldRef, NewRef);
							}
						}
					}
				}
			}
		}

		/// <summary>
		/// Works in three passes. The first turns whole-layer references into "[ Layer:Th ]". The
		/// second turns bare "[Attr]" into "[ Attribute:Name ]" within that theme's own formulas
		/// and in all indicator formulas. The third turns "[Th:Attr]" everywhere into "[
		/// Attribute:Th:Name ]". Only the third pass writes the cleaned name back into the node, so
		/// the second pass still reads the old name from it.
		/// </summary>
		private void FixRefAttributes()
		{
			XmlNodeList NdChs = null;
			string OldRef = null;
			string NewRef = null;
			string OldName = null;
			string NewName = null;
			string ThName = null;

			// first find & modify any "Layer" key refs for feature themes
			foreach (XmlElement td in GetCollection("themes"))
			{
				CV1Theme cvTheme = new CV1Theme(td);
				ThName = cvTheme.Name;

				// This runs before the attribute passes, so an attribute named "shape" or "Value"
				// cannot claim these layer references in the third pass.
				if (cvTheme.IsFeatureTheme)
				{
					OldRef = "[" + ThName + ":]";
					NewRef = "[ Layer:" + ThName + " ]";
					ModAllFormulas(OldRef, NewRef);

					OldRef = "[" + ThName + ":shape]";
					NewRef = "[ Layer:" + ThName + " ]";
					ModAllFormulas(OldRef, NewRef);
				}
				else if (cvTheme.IsGridTheme)
				{
					OldRef = "[" + ThName + ":Value]";
					NewRef = "[ Layer:" + ThName + " ]";
					ModAllFormulas(OldRef, NewRef);
				}
			}

			// then modify formula refs to CV1 attributes
			string sType = "Attributes";
			// GetThemeNames reads names fresh from the DOM, so it already returns the names
			// FixRefThemes wrote.
			foreach (string Th in GetThemeNames())
			{
				ThName = Th;
				NdChs = GetSubCollectionTheme(sType, Th);
				if (NdChs != null)
				{
					foreach (XmlElement td in NdChs)
					{
						foreach (XmlElement te in td.ChildNodes)
						{
							if (te.Name.ToLower() == "name")
							{
								OldName = te.InnerText;
								OldRef = "[" + OldName + "]";

								NewName = _anMgr.GetCleanName(OldName);
								NewName = NewName.Replace(".", " ").Trim();

								NewRef = "[ Attribute:" + NewName + " ]";

								// need to preserve attrib:constraint associations
								ModAllFormulas(OldRef, NewRef, Th);
							}
						}
					}
				}
			}
			
			// then repeat for form [ThName:FldName]
			foreach (string Th in GetThemeNames())
			{
				ThName = Th;
				NdChs = GetSubCollectionTheme(sType, Th);
				if (NdChs != null)
				{
					foreach (XmlElement td in NdChs)
					{
						foreach (XmlElement te in td.ChildNodes)
						{
							if (te.Name.ToLower() == "name")
							{
								OldName = te.InnerText;

								OldRef = "[" + Th + ":" + OldName + "]";

								NewName = _anMgr.GetCleanName(OldName);
								NewName = NewName.Replace(".", " ").Trim();
								// The node gets the cleaned name only now. Both the second pass
								// and this pass's OldRef needed the original text.
								te.InnerText = NewName;

								NewRef = "[ Attribute:" + Th + ":" + NewName + " ]";
								
								ModAllFormulas(OldRef, NewRef);
							}
						}
					}
				}
			}
		}
		/// <summary>
		/// Converts method syntax in every indicator formula, then, theme by theme, in attribute
		/// and constraint formulas. Each formula is transformed on its own and written back only
		/// when it changed, unlike ModAllFormulas, which pushes one substitution across many
		/// formulas.
		/// </summary>
		private void FixRefMethods()
		{
			string OldRef = null;
			string NewRef = null;
			string sType = null;
			
			// modify indicator formulas first...
			sType = "Indicators";
			XmlNodeList NdChs = GetCollection(sType);
			if (NdChs != null)
			{
				foreach (XmlElement td in NdChs)
				{
					foreach (XmlElement te in td.ChildNodes)
					{
						if (te.Name.ToLower() == "formula")
						{
							OldRef = te.InnerText;

							NewRef = FixRefMethodFormula(OldRef);
							if (NewRef != OldRef)
							{
								te.InnerText = NewRef;
							}
						}
					}
				}
			}

			// then modify attribute & constraint formulas...
			//   must not break how they are associated...
			string ThName = null;
			foreach (string Th in GetThemeNames())
			{
				ThName = Th;
				// attributes...
				sType = "Attributes";
				NdChs = GetSubCollectionTheme(sType, Th);
				if (NdChs != null)
				{
					foreach (XmlElement cvAttr in NdChs)
					{
						foreach (XmlElement te in cvAttr.ChildNodes)
						{
							if (te.Name.ToLower() == "formula")
							{
								OldRef = te.InnerText;
								NewRef = FixRefMethodFormula(OldRef);
								if (NewRef != OldRef)
								{
									te.InnerText = NewRef;
								}
							}
						}
					}
				}
				sType = "Constraints";
				NdChs = GetSubCollectionTheme(sType, Th);
				if (NdChs != null)
				{
					foreach (XmlElement td in NdChs)
					{
						foreach (XmlElement te in td.ChildNodes)
						{
							if (te.Name.ToLower() == "formula")
							{
								OldRef = te.InnerText;

								NewRef = FixRefMethodFormula(OldRef);
								if (NewRef != OldRef)
								{
									te.InnerText = NewRef;
								}
							}
						}
					}
				}
			}
		}

		/// <summary>
		/// Given a CV1 theme formula, in which methods are syntactically structured as:
		///  [objName].[MethodName], convert the existing formula into the CVTk syntax,
		///  and return the converted formula. 
		///  
		///  Hence [ThemeName].[IfThenElse] becomes IfThenElse ( ThemeName ).
		///  Old formulae which involve any Method syntax are destructive.
		/// </summary>
		/// <param name="Formula">The old CV1 formula.</param>
		/// <returns></returns>
		private string FixRefMethodFormula(string Formula)
		{
			// Each loop pass takes the first target/method pair HasDotMethod finds, builds its
			// replacement, and substitutes it, until no pair remains. For example "[ Layer:Roads
			// ].ReturnLength" becomes "Length ([ Layer:Roads ])". A chain "[t].A.B" first becomes
			// "(A ([t])).B" and then "B (A ([t]))".
			string FullRef = null;
			string Ref = null;

			string Target = "";
			string Method = "";
			bool MultipleDot = false;

			while (HasDotMethod(Formula, ref Target, ref Method, ref MultipleDot))
			{
				FullRef = Target + "."  + Method;

				// The comparison is case-insensitive, so "X.IIf" maps the same way as "x.iif".
				if (Target.ToLower() == "x")
				{
					//XBasic object
					Ref = Method;
					if (Method.ToLower() == "iif")
					{
						Ref = "IfThenElse";
					}
					else if (Method.ToLower() == "userchoiceget")
					{
						Ref = "UserChoiceGet";
						// The opening parenthesis is folded into FullRef so the prompt becomes the
						// first argument. "x.UserChoiceGet(a)" becomes "UserChoiceGet ( "Please
						// select one", a)".
						if (Formula.IndexOf(FullRef + " (") >= 0)
						{
							FullRef = FullRef + " (";
							Ref = Ref + " ( \"Please select one\", ";
						}
						else if (Formula.IndexOf(FullRef + "(") >= 0) 
						{
							FullRef = FullRef + "(";
							Ref = Ref + " ( \"Please select one\", ";
						}
					}
				}
				else if (Target.ToLower() == "number")
				{
					// handle standard number functions ...
					Ref = Method;
					// The call is replaced by the numeric literal written here. Its dot is
					// followed by a digit, so HasDotMethod does not match it again.
					if (Method.ToLower() == "getpi")
					{
						Ref = "3.1415926";
					}
					else if (Method.ToLower() == "geteuler")
					{
						Ref = "2.7182818";
					}
				}
				else 
				{
					// sundry methods

					// despite capitalization, got to convert these to expected parameters
					if (Method.ToLower() == "returnarea")
						Method = "Area";
					else if (Method.ToLower() == "returnlength")
						Method = "Length";
	
					// A parenthesised target is only prefixed by the method name. "(a+b).Sqrt"
					// becomes "Sqrt (a+b)".
					if (Target.StartsWith("("))
					{
						Ref = Method + " " + Target;
					}
					else
					{
						Ref = Method + " (" + Target + ")";
					}

					// Wrapping keeps the converted call whole as the target of the next method in
					// the chain. The next pass finds ")" before the dot and treats the group as a
					// parenthesised target.
					if (MultipleDot)
					{
						Ref = "(" + Ref + ")";
					}
				}

				// ModFormula replaces every case-insensitive occurrence of FullRef, so identical
				// calls elsewhere in the formula are converted in the same pass.
				Formula = ModFormula(Formula, FullRef, Ref);
			}
			return Formula;
		}

		/// <summary>
		/// Scans left to right for a dot that has letters after it (the method) and a recognised
		/// target before it. A target is a run of letters, a bracketed reference ending in "]", or
		/// a balanced parenthesised group ending in ")". On success it fills Target and Method,
		/// flags a following dot as chained, and returns true. Every failing exit happens after the
		/// reset at the top of the loop, so false always comes with empty Target and Method.
		/// </summary>
		private bool HasDotMethod(string Formula, ref string Target, 
			ref string Method, ref bool ChainedMethod)
		{
			// Can't take advantage of .NET string analysis because we won't know the type of the 
			// Target -- instead must find the last element in the target

			// initialize loop
			int i = 0;
			int FormulaLoc = 0;
			char cLook = '\0';

			bool MethodFound = false;
			bool TargetFound = false;

			while (true)
			{
				ChainedMethod = false;
				MethodFound = false;
				TargetFound = false;
				Method = "";
				Target = "";

				// A dot in the last position can have no method after it, so the scan ends once
				// the position reaches the final character.
				if (FormulaLoc >= Formula.Length - 1)
				{
					break;
				}
		
				// find next dot...
				FormulaLoc = Formula.IndexOf('.', FormulaLoc);

				// IndexOf returns -1 when no dot remains. 0 means the dot is the first character,
				// with nothing before it to be a target.
				if (FormulaLoc <= 0)
				{
					//no chance if nothing is before the dot
					break;
				}

				// All method chars must be letters
				// cannot be punctuation -- prevents "." found in fly-number functions  
				//     eg. "1..5".RandomShort <-- threw off the method finder
				i = FormulaLoc + 1;
				// A trailing dot has no method after it, so the scan ends there.
				if (i > Formula.Length - 1)
				{
					break;
				}
				cLook = Formula[i];
				// Number text such as "1.5" or "1..5" has a digit or dot after the dot, so the
				// scan moves one past it and looks again.
				if (!(char.IsLetter(cLook)))
				{
					FormulaLoc++;
					// try looking for method in next iteration
					continue;
				}

				// we assume that we've found a method
				MethodFound = true;
				bool AtEnd = false;
				// The method name is the run of letters only. "a.Sqrt2" yields method "Sqrt", and
				// the "2" ends the run.
				while (char.IsLetter(cLook))
				{
					Method += cLook.ToString();
					i++;
					if (i > Formula.Length - 1)
					{
						AtEnd = true;
						break;
					}
					cLook = Formula[i];
				}

				if (!AtEnd)
				{
					// chained methods are not fully supported -- just flag them, 
					//  but we'll still report non-translatable anyway
					if (cLook == '.')
					{
						ChainedMethod = true;
					}
					else
					{
						// check for definitive invalidating chars (not valid CV1 method 
						//  structures)
						switch (cLook)
						{
							case '#':
							case '&':
							case '!':
							case ']':
								// restore
								MethodFound = false;

								// advance by Length=1 to ensure we don't find ourselves
								FormulaLoc += 1;
								break;
							default:
								break;
						}
					}
				}

				if (!MethodFound)
				{
					continue;
				}

				// FormulaLoc is at least 1 here, so the character before the dot always exists.
				i = FormulaLoc - 1;
				cLook = Formula[i];

				// TARGET MUST PRECEDE THE METHOD CALL

				// ..for now we support only tables & layers ... which must be named at 
				//   least one character long
				bool IsTableOrLayer = char.IsLetter(cLook);
				bool IsAttribute = (cLook == ']');
				bool IsParam = (cLook == ')');
				int nBraceLevel = 1;

				if (!(IsTableOrLayer | IsAttribute | IsParam))
				{
					FormulaLoc += 1;
					continue;
				}

				// table layers 
				TargetFound = true;
				// The target is built right to left by prepending each character scanned.
				while (true)
				{
					Target = cLook + Target;

					i -= 1;
					// Running off the start is fine for a name ("Roads.Area" gives "Roads"). A "]"
					// or ")" without its opener rejects the candidate.
					if (i < 0)
					{
						// validation: empty name layer???
						if (!IsTableOrLayer)
						{
							TargetFound = false;
						}
						break;
					}
					cLook = Formula[i];

					bool bInvalid = char.IsLetter(cLook);

					// A name target stops at the first non-letter, so "My Roads.Area" gives
					// "Roads". If that character is ":", the letters were the field part of a
					// "[Th:fld" reference, and the candidate is rejected.
					if (IsTableOrLayer & !(bInvalid))
					{
						// possible target... but invalidate attribute
						if (cLook == ':')
						{
							// attributes (or tables)
							TargetFound = false;
						}
						break;
					}
					else if (IsAttribute & (cLook == '['))
					{
						// attributes (or tables)
						Target = cLook + Target;
						break;
					}
					else if (IsParam)
					{
						// successfully nested parameters ( .. ( .. ))
						if (cLook == '(')
						{
							nBraceLevel--;
							if (nBraceLevel == 0)
							{
								Target = cLook + Target;
								break;
							}
						}
						else if (cLook == ')')
						{
							nBraceLevel++;
						}
					}
				}

				if (TargetFound)
				{
					break;
				}
				// The next search starts just past this dot.
				FormulaLoc += 1;
			}
			return (MethodFound & TargetFound);
		}

		/// <summary>
		/// An empty theme name means the attribute and constraint formulas of every theme.
		/// </summary>
		private void ModAllFormulas(string FindString, string ReplaceString)
		{
			ModAllFormulas(FindString, ReplaceString, "");
		}
		/// <summary>
		/// Indicator formulas are always included. ThemeName only limits which attribute and
		/// constraint formulas are touched.
		/// </summary>
		private void ModAllFormulas(string FindString, string ReplaceString, string ThemeName)
		{
			ModIndicatorFormulas(FindString, ReplaceString);
			if (ThemeName == "")
			{
				ModThemeFormulas(FindString, ReplaceString);
			}
			else
			{
				ModThemeFormulas(FindString, ReplaceString, ThemeName);
			}
		}
		/// <summary>
		/// Replaces occurrences one at a time, comparing case-insensitively and inserting
		/// ReplaceString exactly as given. "[ROADS:len]+[roads:w]" with find "[roads:" and replace
		/// "[Streets:" gives "[Streets:len]+[Streets:w]". Each pass searches again from the start,
		/// and the loop ends only when the lowercased formula no longer contains the lowercased
		/// find text.
		/// </summary>
		private string ModFormula(string Formula, string FindString, string ReplaceString)
		{
			if (Formula == "" )
			{
				return Formula;
			}

			string TestString = FindString.ToLower();
			int FoundIndex = 0;
			int FindLen = FindString.Length;

			// since the strings [A&B] means that A might equal B, can't use replace command
			//  under certain circumstances, since replace would replace in reverse order
			while (true)
			{
				FoundIndex = Formula.ToLower().IndexOf(TestString);
				if (FoundIndex < 0)
				{
					break;
				}
				
				Formula = Formula.Remove(FoundIndex, FindLen).Insert(FoundIndex, 
					ReplaceString);
			}
			return Formula;
		}
		/// <summary>
		/// Applies one substitution to every indicator's "formula" child and writes it back only
		/// when the text changed.
		/// </summary>
		private void ModIndicatorFormulas(string FindString, string ReplaceString)
		{
			string sType = "Indicators";
			string Formula = null;

			XmlNodeList NdChs = GetCollection(sType);
			if (NdChs != null)
			{
				foreach (XmlElement td in NdChs)
				{
					foreach (XmlElement te in td.ChildNodes)
					{
						if (te.Name.ToLower() == "formula")
						{
							Formula = ModFormula(te.InnerText, FindString, ReplaceString);
							if (Formula != te.InnerText)
							{
								te.InnerText = Formula;
							}
						}
					}
				}
			}
		}
		/// <summary>
		/// Applies the substitution theme by theme, using the names currently in the DOM.
		/// </summary>
		private void ModThemeFormulas(string FindString, string ReplaceString)
		{
			foreach (string Theme in GetThemeNames())
			{
				ModThemeFormulas(FindString, ReplaceString, Theme);
			}
		}
		private void ModThemeFormulas(string FindString, string ReplaceString, string ThemeName)
		{
			// attrib must come first... attrib names are prepended with constraint names
			ModAttributeFormulas(FindString, ReplaceString, ThemeName);
			ModConstraintFormulas(FindString, ReplaceString, ThemeName);
		}

		/// <summary>
		/// Rewrites the "formula" child of each attribute under the named theme. A missing
		/// sub-collection returns null and is skipped.
		/// </summary>
		private void ModAttributeFormulas(string FindString, 
			string ReplaceString, string ThemeName)
		{
			string sType = "Attributes";
			string Formula = null;

			XmlNodeList NdChs = GetSubCollectionTheme(sType, ThemeName);
			if (NdChs != null)
			{
				foreach (XmlElement td in NdChs)
				{
					foreach (XmlElement te in td.ChildNodes)
					{
						if (te.Name.ToLower() == "formula")
						{
							Formula = ModFormula(te.InnerText, FindString, ReplaceString);
							if (Formula != te.InnerText)
							{
								te.InnerText = Formula;
							}
						}
					}
				}
			}
		}
		/// <summary>
		/// Same as ModAttributeFormulas, for the theme's constraint formulas.
		/// </summary>
		private void ModConstraintFormulas(string FindString, 
			string ReplaceString, string ThemeName)
		{
			string sType = "Constraints";
			string Formula = null;

			XmlNodeList NdChs = GetSubCollectionTheme(sType, ThemeName);
			if (NdChs != null)
			{
				foreach (XmlElement td in NdChs)
				{
					foreach (XmlElement te in td.ChildNodes)
					{
						if (te.Name.ToLower() == "formula")
						{
							Formula = ModFormula(te.InnerText, FindString, ReplaceString);
							if (Formula != te.InnerText)
							{
								te.InnerText = Formula;
							}
						}
					}
				}
			}
		}

		/// <summary>
		/// Finds the first child of the root whose name matches case-insensitively. If none
		/// matches, it shows a format error dialog and returns null, so callers skip that section
		/// instead of throwing.
		/// </summary>
		private XmlNode GetCollectionNode(string sType)
		{
			foreach (XmlElement td in _Dom.DocumentElement.ChildNodes)
			{
				if (td.Name.ToLower() == sType.ToLower())
				{
					return td;
				}
			}
			string ErrMsg = "??Cannot find CV1 collection node: " + sType;
			
			CVError.ShowError(this.Analysis.Application.FormsManager.AppWindow, ErrMsg, 
				"Faulty CV1 export xml format");
			return null;
		}

		/// <summary>
		/// Returns the items of a top-level section, or null after GetCollectionNode has reported
		/// the missing section.
		/// </summary>
		private XmlNodeList GetCollection(string sType)
		{
			XmlNode Nd = GetCollectionNode(sType);
			if (Nd != null)
			{
				return Nd.ChildNodes;
			}
			else
			{
				return null;
			}
		}

		/// <summary>
		/// Picks the first theme whose first "name" child matches case-insensitively and has a
		/// child named sType, and returns that child's items. When a themes section exists but no
		/// theme qualifies, it shows a format error and returns null. When the themes section
		/// itself is missing, it returns null after the error GetCollectionNode already showed.
		/// </summary>
		private XmlNodeList GetSubCollectionTheme(string sType, string ThemeName)
		{
			XmlNodeList NdChs = GetCollection("themes");
			if (NdChs != null)
			{
				foreach (XmlElement td in NdChs)
				{
					// find the Node for this theme & look for other stuffs
					bool FoundTheme = false;

					foreach (XmlElement te in td.ChildNodes)
					{
						if (te.Name.ToLower() == "name")
						{
							FoundTheme = (te.InnerText.ToLower() ==
								ThemeName.ToLower());
							break;
						}
					}

					if (FoundTheme)
					{
						foreach (XmlElement te in td.ChildNodes)
						{
							if (te.Name.ToLower() == sType.ToLower())
							{
								return te.ChildNodes;
							}
						}
					}
				}
				string ErrMsg = "??Cannot find CV1 sub-collection: " + "(" + 
					ThemeName + ") " + sType;
				
				CVError.ShowError(this.Analysis.Application.FormsManager.AppWindow, 
					ErrMsg, "Faulty CV1 export xml format");
			}
			return null;
		}

		/// <summary>
		/// Same lookup as GetSubCollectionTheme, but over the charts section, matching by chart
		/// name.
		/// </summary>
		private XmlNodeList GetSubCollectionChart(string sType, string ChartName)
		{
			XmlNodeList NdChs = GetCollection("charts");
			if (NdChs != null)
			{
				foreach (XmlElement td in NdChs)
				{
					// find the Node for this Chart & look for other stuffs
					bool FoundChart = false;

					foreach (XmlElement te in td.ChildNodes)
					{
						if (te.Name.ToLower() == "name")
						{
							FoundChart = (te.InnerText.ToLower() ==
								ChartName.ToLower());
							break;
						}
					}

					if (FoundChart)
					{
						foreach (XmlElement te in td.ChildNodes)
						{
							if (te.Name.ToLower() == sType.ToLower())
							{
								return te.ChildNodes;
							}
						}
					}
				}
				string ErrMsg = "??Cannot find CV1 subcollection: " + "(" + 
					ChartName + ") " + sType;
				
				CVError.ShowError(this.Analysis.Application.FormsManager.AppWindow, 
					ErrMsg, "Faulty CV1 export xml format");
			}
			return null;
		}

		/// <summary>
		/// Returns theme names in document order, skipping themes without a name or with an empty
		/// one. It re-reads the DOM on every call, so it reflects earlier renames.
		/// </summary>
		private ArrayList GetThemeNames()
		{
			ArrayList ThNames = new ArrayList();
			string ThemeName = null;

			string sType = "Themes";
			XmlNodeList NdChs = GetCollection(sType);
			if (NdChs != null)
			{
				foreach (XmlElement te in NdChs)
				{
					ThemeName = GetNdName(te);
					if (ThemeName != "")
					{
						ThNames.Add(ThemeName);
					}
				}
			}
			return ThNames;
		}

		/// <summary>
		/// Returns the first "name" child's text, or "" when the node is null or has no name child.
		/// </summary>
		private string GetNdName(XmlElement Nd)
		{
			if (Nd != null)
			{
				foreach (XmlElement td in Nd.ChildNodes)
				{
					if (td.Name.ToLower() == "name")
					{
						return td.InnerText;
					}
				}
			}
			return "";
		}

		/// <summary>
		/// Replaces the first "name" child's text. It does nothing when there is none.
		/// </summary>
		private void SetNdName(XmlElement Nd, string Name)
		{
			if (Nd != null)
			{
				foreach (XmlElement td in Nd.ChildNodes)
				{
					if (td.Name.ToLower() == "name")
					{
						td.InnerText = Name;
						return;
					}
				}
			}
		}

		/// <summary>
		/// Updates the first child whose name matches case-insensitively. Otherwise it appends a
		/// new element named exactly PropertyName. The new element is created by _Dom, so Nd has to
		/// belong to that document.
		/// </summary>
		private void SetNdProperty(XmlElement Nd, string PropertyName, string PropertyVal)
		{
			if (Nd != null)
			{
				// if the node exists, simply update it
				foreach (XmlElement td in Nd.ChildNodes)
				{
					if (td.Name.ToLower() == PropertyName.ToLower())
					{
						td.InnerText = PropertyVal;
						return;
					}
				}

				// if the node does't exist, create it
				XmlElement NewNd = null;
				NewNd = _Dom.CreateElement(PropertyName);
				NewNd.InnerText = PropertyVal;
				Nd.AppendChild(NewNd);
			}
		}

		#endregion

		#endregion

		#region Expression and Run

		/// <summary>
		/// Builds components in dependency order: analysis properties (which also set
		/// _baseScenario), layers and map units, assumptions, fixed assumptions, attributes,
		/// indicators, two relink passes, charts and alerts. Formulas are set only after the layers
		/// and assumptions they may name already exist. Charts come after the indicators they look
		/// up by name. Exceptions not caught below leave through Import, and the progress bar is
		/// still hidden in finally.
		/// </summary>
		private void ExpressDOM()
		{
			ProgressBar bar = ProgressBar.Instance;
			ProgressBar.ShowProgressBar("Import Analysis", "Creating Analysis components...",
				0, 10, true);
			WaitCursor.Show();

			try
			{
				// create analyis properties
				LoadAnalysis();

				bar.Increment("...layers");
				WaitCursor.Show();
				// create the layers
				LoadLayers();
				LoadMapUnits();

				// Two increments are made here, one unlabelled, so the 0 to 10 bar stays in step.
				bar.Increment();
				bar.Increment("...assumptions");
				WaitCursor.Show();
				// create the variables
				LoadAssumptions();

				bar.Increment("...fixed assumptions");
				WaitCursor.Show();
				// create the constants
				LoadFixedAssumptions();

				bar.Increment("...attributes");
				WaitCursor.Show();
				// set attribute properties & link
				LoadAttributes();

				bar.Increment("...indicators");
				WaitCursor.Show();
				// create indicators & link
				LoadIndicators();

				bar.Increment("...relink formulas");
				WaitCursor.Show();
				// re-link the indicators
				RelinkIndicators();

				WaitCursor.Show();
				// re-link the attributes
				RelinkAttributes();

				bar.Increment("...charts");
				WaitCursor.Show();
				// create the charts
				LoadCharts();

				bar.Increment("...alerts");
				WaitCursor.Show();
				// create the alerts (constraints)
				LoadAlerts();

				WaitCursor.Show();
			}
			finally
			{
				ProgressBar.HideProgressBar();
			}
		}

		/// <summary>
		/// Copies the scenario name and description. The stamp shows the root "path", which
		/// GetCV1DOM already replaced with the new folder, not the path originally recorded.
		/// </summary>
		private void LoadAnalysis()
		{
			CV1Scenario Scen = new CV1Scenario(_Dom.DocumentElement);
			_anMgr.Name = Scen.Name;
			string strCV1Stamp = "(Analysis created by importing CV1 Scenario: " + 
				Scen.Path + ")";
			_anMgr.Description = strCV1Stamp + System.Environment.NewLine 
				+ Scen.Description;
			_baseScenario = _anMgr.Scenarios.BaseScenario;
			_baseScenario.Description = Scen.Description;
		}

		/// <summary>
		/// Units are lowercased before being applied. When the export has no unit elements,
		/// CV1Scenario's defaults of "meters" are used.
		/// </summary>
		private void LoadMapUnits()
		{
			CV1Scenario Scen = new CV1Scenario(_Dom.DocumentElement);
			ArcHelper.SetMapsUnits(_anMgr.Scenarios.BaseScenario.Map, Scen.MapUnits.ToLower(), false);
			ArcHelper.SetDisplayUnits(_anMgr.Scenarios.BaseScenario.Map, 
				Scen.DistanceUnits.ToLower());
		}
		
		/// <summary>
		/// Loads themes first and then tables. Each load failure is recorded and the loop
		/// continues. Only after every layer exists are the automated ones made dynamic, one by
		/// one.
		/// </summary>
		private void LoadLayers()
		{
			// arrays used to set layers autolink after other layers are loaded fully
			ArrayList Automated = new ArrayList();
			ICVLayer cvLayer = null;

			string sType = "Themes";
			XmlNodeList NdChs = GetCollection(sType);
			if (NdChs != null)
			{
				// add the themes in reverse order... shape & image layers are inserted at top
				for (int x = NdChs.Count - 1; x >= 0; x--)
				{
					CV1Theme ThData = new CV1Theme((XmlElement)NdChs[x]);						
					try
					{
						//determine what to do here based on type 
						cvLayer = LoadLayer(ThData);

						// When LoadLayer throws, this is skipped, so failed themes are never made
						// dynamic.
						if (ThData.IsAutomated)
						{
							Automated.Add(cvLayer);
						}
					}
					catch (System.Exception)
					{
						_NonloadedThemes.Add(ThData);
						WaitCursor.Show();
					}
				}
			}

			// NOTE:  tables assumed to be dbfs
			sType = "Tables";
			NdChs = GetCollection(sType);
			if (NdChs != null)
			{
				foreach (XmlElement td in NdChs)
				{
					CV1Table cvTab = new CV1Table(td);
					try
					{
						cvLayer = LoadLayer(cvTab);
					}
					catch (System.Exception)
					{
						_NonloadedTables.Add(cvTab);
						WaitCursor.Show();
					}
				}
			}

			// set these layers autolink now that everybody is here
			if (Automated.Count > 0)
			{
				// Errors from MakeLayerDynamic are shown in a dialog per layer, but they are not
				// added to any report list.
				ProgressBar.HideIfOpen();

				foreach (ICVLayer LyrRef in Automated)
				{
					cvLayer = LyrRef;
					try
					{
						_anMgr.MakeLayerDynamic(LyrRef, true);
					}
					catch (System.Exception innerExc)
					{
						string ErrMsg = "??Could not set layer dynamic: " + cvLayer.Name;
						CVError.ShowError(this.Analysis.Application.FormsManager.AppWindow,
							ErrMsg, innerExc.Message);
					}
				}

				ProgressBar.ShowIfOpen();
				WaitCursor.Show();
			}
		}

		/// <summary>
		/// Chooses the workspace type and dataset properties from the theme type and source
		/// extension. Feature themes take ".shp", ".dxf", ".mdb" or folder coverages. Grid, image
		/// and analyst themes open as rasters, and "stheme" opens as a TIN. An unrecognised case
		/// throws. Every failure is rethrown with the type and source path, which LoadLayers turns
		/// into a report entry. The new layer is then fetched back by theme name.
		/// </summary>
		private ICVLayer LoadLayer(CV1Theme Theme)
		{
			string sThemeType = null;

			CVWorkspaceProps cvWrksp = null;
			CVDatasetProps cvDSet = null;

			try
			{
				if (Theme.IsFeatureTheme)
				{
					if (Theme.SrcExt.ToLower() == ".shp")
					{
						sThemeType = "Shape feature";

						cvWrksp = new CVWorkspaceProps(ecv_WorkspaceType.Shapefile,
							Theme.SrcDataSource);
						cvDSet = new CVDatasetProps(ecv_DatasetType.FeatureClass,
							"", Theme.SrcName, cvWrksp);
					}
					else if (Theme.SrcExt.ToLower() == ".dxf")
					{
						sThemeType = "CAD feature";
						// Only this CV1Theme object is changed. The DOM keeps "line".
						if (Theme.Subname.ToLower() == "line")
						{
							Theme.Subname = "polyline";
						}

						cvWrksp = new CVWorkspaceProps(ecv_WorkspaceType.CAD, 
							Theme.SrcDataSource);
						cvDSet = new CVDatasetProps(ecv_DatasetType.FeatureClass,
							Theme.SrcName, Theme.Subname, cvWrksp);
					}
					else if (Theme.SrcExt.ToLower() == ".mdb")
					{
						sThemeType = "PGDB feature";

						cvWrksp = new CVWorkspaceProps(ecv_WorkspaceType.PGDB, Theme.SrcDataSource);
						// With a subname, the source name becomes the container and the subname
						// the dataset. Without one, the source name itself is the dataset.
						if (Theme.Subname != "")
						{
							cvDSet = new CVDatasetProps(ecv_DatasetType.FeatureClass,
								Theme.SrcName, Theme.Subname, cvWrksp);
						}
						else
						{
							cvDSet = new CVDatasetProps(ecv_DatasetType.FeatureClass, 
								"", Theme.SrcName, cvWrksp);
						}
					}
					else if (Theme.IsCoverage)
					{
						// IsPCCoverage was set in CV1Theme from whether the coverage folder holds
						// any ".dbf" file.
						if (Theme.IsPCCoverage)
						{
							sThemeType = "PC ArcINFO Coverage feature";

							cvWrksp = new CVWorkspaceProps(ecv_WorkspaceType.PCCoverage,
								Theme.SrcDataSource);

							cvDSet = new CVDatasetProps(ecv_DatasetType.FeatureClass,
								Theme.SrcName, Theme.Subname, cvWrksp);
						}
						else 
						{
							sThemeType = "ArcINFO Coverage feature";

							cvWrksp = new CVWorkspaceProps(ecv_WorkspaceType.Coverage,
								Theme.SrcDataSource);
							cvDSet = new CVDatasetProps(ecv_DatasetType.FeatureClass,
								Theme.SrcName, Theme.Subname, cvWrksp);
						}
					}
					else
					{
						sThemeType = "??Non-captured case";
						throw new CVApplicationException(sThemeType, 
							ecv_ErrorLevel.Critical);
					}
				}
				else if (Theme.IsGridTheme)
				{
					sThemeType = "Grid";
					
					cvWrksp = new CVWorkspaceProps(ecv_WorkspaceType.Raster,
						Theme.SrcDataSource);
					cvDSet = new CVDatasetProps(ecv_DatasetType.Raster, 
						"", Theme.SrcName, cvWrksp);
				}
				else if (Theme.IsSpatialTheme)
				{
					sThemeType = "TIN";
					
					cvWrksp = new CVWorkspaceProps(ecv_WorkspaceType.TIN,
						Theme.SrcDataSource);
					cvDSet = new CVDatasetProps(ecv_DatasetType.TIN, 
						"", Theme.SrcName, cvWrksp);
				}
				else if (Theme.IsImageTheme | Theme.IsAnalystTheme)
				{
					sThemeType = "Image";
					
					cvWrksp = new CVWorkspaceProps(ecv_WorkspaceType.Raster,
						Theme.SrcDataSource);
					cvDSet = new CVDatasetProps(ecv_DatasetType.Raster, 
						"", Theme.SrcName, cvWrksp);
				}
				else
				{
					sThemeType = Theme.Type;
					throw new CVApplicationException(sThemeType, 
						ecv_ErrorLevel.Critical);
				}

				ArcHelper.AddLayer(_anMgr, Theme.Name, cvDSet, Theme.AVLPath, 
					Theme.IsVisible);
			}
			catch (System.Exception innerExc)
			{
				throw new CVApplicationException("Could not load (" + 
					sThemeType + ") layer from: " + Theme.SrcPath, innerExc, 
					ecv_ErrorLevel.Critical);
			}

			try
			{
				// The lookup uses the theme name, which AddLayer received above.
				return this.Analysis.Layers[Theme.Name];
			}
			catch (System.Exception innerExc)
			{
				throw new CVApplicationException("??Could not locate loaded cvlayer: " + 
					Theme.Name, innerExc, ecv_ErrorLevel.Critical);
			}
		}

		/// <summary>
		/// A source ending in ".mdb" opens as a table in a PGDB workspace. Any other source opens
		/// from the file's folder with the Shapefile workspace type and the file name as dataset.
		/// After loading, the layer is found by file root and renamed to the table's name when they
		/// differ.
		/// </summary>
		private ICVLayer LoadLayer(CV1Table Table)
		{
			string sTableType = "";
			string DataSource = null;
			string DataName = null;
			CVWorkspaceProps cvWrksp = null;
			CVDatasetProps cvDSet = null;

			try
			{
				if (Table.SrcDataSource.ToLower().EndsWith(".mdb"))
				{
					sTableType = "PGDB Table";

					DataSource = Table.SrcDataSource;
					DataName = Table.SrcName; 
					cvWrksp = new CVWorkspaceProps(ecv_WorkspaceType.PGDB, DataSource);
					cvDSet = new CVDatasetProps(ecv_DatasetType.TableClass, "", DataName, cvWrksp);
				}
				else
				{
					sTableType = "Table";

					DataSource = Table.FileDir;
					DataName = Table.FileBase; 
					cvWrksp = new CVWorkspaceProps(ecv_WorkspaceType.Shapefile, DataSource);
					cvDSet = new CVDatasetProps(ecv_DatasetType.TableClass, "", 
						DataName, cvWrksp);
				}
				ArcHelper.AddLayer(_anMgr, Table.Name, cvDSet, "");
			}
			catch (System.Exception innerExc)
			{
				throw new CVApplicationException("Could not load (" + sTableType + 
					") layer from: " + Table.FileName, innerExc,
					ecv_ErrorLevel.Critical);
			}

			// find recently loaded layer
			try
			{
				// MUST use FileRoot here cuz that's how it was loaded
				ICVLayer cvLayer = _anMgr.Layers[Table.FileRoot];
				// rename table layer to use orig Table name
				if (cvLayer.Name != Table.Name)
				{
					// FixRefTables set Table.Name to the recorded file root. If CopyTableDataSet
					// copied the file under a numbered name, the layer loads under that root and
					// is renamed here back to the name the "[ Attribute:Root:" references use.
					_anMgr.Layers.RenameLayer(cvLayer.Name, Table.Name);
				}
				return cvLayer;
			}
			catch (System.Exception innerExc)
			{
				throw new CVApplicationException(
					"??Could not find loaded (table) cvlayer: " + Table.Name,
					innerExc, ecv_ErrorLevel.Critical);
			}
		}

		/// <summary>
		/// True when FileDir contains the old scenario folder either as recorded or with its colon
		/// removed. Old "C:\S" also matches "\\m\C\S\d", the form produced by the machine-prefix
		/// step.
		/// </summary>
		private bool InScenarioDir(CV1Table aTable)
		{
			return ((aTable.FileDir.ToLower().IndexOf(_OldScenarioDir.ToLower()) >= 0) ||
				(aTable.FileDir.ToLower().IndexOf(_OldScenarioDir.Replace(":", "").ToLower()) >= 0));
		}

		/// <summary>
		/// Same test for a theme's source folder.
		/// </summary>
		private bool InScenarioDir(CV1Theme aTheme)
		{
			return ((aTheme.SrcDataSource.ToLower().IndexOf(_OldScenarioDir.ToLower()) >= 0) ||
				(aTheme.SrcDataSource.ToLower().IndexOf(_OldScenarioDir.Replace(":", "").ToLower()) >= 0));
		}

		/// <summary>
		/// For each feature theme that loaded, it matches every attribute definition to a layer
		/// attribute by field name. It then renames the attribute to the definition's name, copies
		/// category, description and units, and sets the formula. Missing fields go to
		/// _NonloadedAttributes, and null or unlinked formulas go to _NonlinkedAttributes.
		/// </summary>
		private void LoadAttributes()
		{
			ICVAttribute cvAttrib = null;
			string Th = null;
			string sType = "Themes";

			XmlNodeList NdChs = GetCollection(sType);
			if (NdChs == null)
			{
				return;
			}

			foreach (XmlElement td in NdChs)
			{
				CV1Theme ThData = new CV1Theme(td);
				Th = ThData.Name;
				if (ThData.IsFeatureTheme && !IsNonloadedLayer(Th))
				{
					if (this.Analysis.Layers.Contains(Th))
					{
						ICVLayer cvLayer = this.Analysis.Layers[Th];
						string sw = "Attributes";
						
						XmlNodeList NdChsA = GetSubCollectionTheme(sw, Th);
						if (NdChsA != null)
						{
							foreach (XmlElement te in NdChsA)
							{
								CV1Attribute AtData = new CV1Attribute(te);
								try
								{
									// The lookup uses the field name, not the attribute name. Any
									// exception here counts as a missing field.
									cvAttrib = cvLayer.Attributes[AtData.FldName];
								}
								catch (Exception)
								{
									cvAttrib = null;
									// CV1 forms which are corrupt / missing fields cannot be cleaned up...
									_NonloadedAttributes.Add(AtData);
								}

								if (cvAttrib != null)
								{
									// The rename gives the attribute the cleaned name that the
									// rewritten formulas refer to.
									if (AtData.Name != cvAttrib.Name)
									{
										cvLayer.Attributes.RenameAttributeWrapper(cvAttrib.Name, 
											AtData.Name);
									}
									cvAttrib.Category = AtData.Category;
									cvAttrib.Description = AtData.Description;
									cvAttrib.Units = AtData.Units;
									cvAttrib.SetFormulaString(AtData.Formula);
									// Only a field type of "field_logical" marks the attribute as
									// boolean. Other types leave the flag as it was.
									if (AtData.FldType.ToLower() == "field_logical")
									{
										cvAttrib.IsBoolean = true;
									}

									if ((cvAttrib.Formula == null) || (!(cvAttrib.IsLinked)))
									{
										_NonlinkedAttributes.Add(cvAttrib);
									}
								}
							}
						}
					}
				}
			}
		}

		/// <summary>
		/// Case-insensitive match against failed themes only. Failed tables are not checked.
		/// </summary>
		private bool IsNonloadedLayer(string LayerName)
		{
			foreach (CV1Theme aTheme in _NonloadedThemes)
			{
				if (aTheme.Name.ToLower() == LayerName.ToLower())
				{
					return true;
				}
			}
			return false;
		}

		/// <summary>
		/// Handles each loaded feature theme in two passes over its constraints. The first pass
		/// creates, per constraint, a small-integer boolean attribute and a ChoiceBoolean alert on
		/// it that fires on true. The second pass sets the formulas. All constraint attributes
		/// therefore exist before any constraint formula is set, whatever their order.
		/// </summary>
		private void LoadAlerts()
		{
			ICVAttribute cvAttrib = null;

			string Th = null;
			string sType = "Themes";

			XmlNodeList NdChs = GetCollection(sType);
			if (NdChs == null)
			{
				return;
			}

			foreach (XmlElement td in NdChs)
			{
				CV1Theme ThData = new CV1Theme(td);
				Th = ThData.Name;
				if (ThData.IsFeatureTheme && !IsNonloadedLayer(Th))
				{
					if (this.Analysis.Layers.Contains(Th))
					{
						string sw = "Constraints";

						XmlNodeList NdChsA = GetSubCollectionTheme(sw, Th);
						if (NdChsA != null)
						{
							foreach (XmlElement te in NdChsA)
							{
								CV1Constraint ConData = new CV1Constraint(te);
								try
								{
									cvAttrib = this.Analysis.Layers[Th].Attributes.
										NewAttribute(ConData.Name, ecv_FieldType.SmallInteger, 0, 50, false);
									if (cvAttrib.Name != ConData.Name)
									{
										// The node gets the name the layer actually assigned, so
										// the second pass, which re-reads the node, finds the
										// attribute under that name.
										SetNdName(te, cvAttrib.Name);
									}
									cvAttrib.IsBoolean = true;
									cvAttrib.Category = ConData.Category;
									cvAttrib.Description = ConData.Description;
									ICVAlert alert = this.Analysis.Alerts.NewAlert(
										ConData.Name, 
										ecv_RangeType.ChoiceBoolean, 
										cvAttrib, ConData.Description);
									alert.Description = "(This boolean alert was created" +
										" from a CV1 constraint)";
									((ICVDiscreteRange)alert.Range).
										Choices.Add(true);
								}
								catch (CVException innerExc)
								{
									_NonLoadedConstraints.Add(ConData);

									string ErrMsg = "Cannot create new attribute from constraint: " +
										"(" + Th + ") " + ConData.Name;
									
									ProgressBar.HideIfOpen();
									CVError.ShowError(this.Analysis.Application.FormsManager.AppWindow, 
										ErrMsg, innerExc.Message);
									ProgressBar.ShowIfOpen();
									WaitCursor.Show();
								}
								catch (SystemException innerExc)
								{
									_NonLoadedConstraints.Add(ConData);

									string ErrMsg = "Cannot create new attribute from constraint: " +
										"(" + Th + ") " + ConData.Name;

									ProgressBar.HideIfOpen();
									CVError.ShowError(this.Analysis.Application.FormsManager.AppWindow,
										ErrMsg, innerExc.Message);
									ProgressBar.ShowIfOpen();
									WaitCursor.Show();
								}
							}
							foreach (XmlElement te in NdChsA)
							{
								CV1Constraint ConData = new CV1Constraint(te);
								// Constraints whose attribute was never created are skipped here.
								if (this.Analysis.Layers[Th].Attributes.Contains(ConData.Name))
								{
									try
									{
										WaitCursor.Show();
										cvAttrib = this.Analysis.Layers[Th].Attributes[ConData.Name];
										
										WaitCursor.Show();
										cvAttrib.FormulaString = ConData.Formula;

										WaitCursor.Show();
										// Only a null formula is recorded here. IsLinked is not
										// checked, unlike in LoadAttributes.
										if (cvAttrib.Formula == null)
										{
											_NonlinkedAttributes.Add(cvAttrib);
										}
									}
									catch (CVException innerExc)
									{
										string ErrMsg = "Cannot update new (constraint) attribute: " + 
											cvAttrib.ToString();

										ProgressBar.HideIfOpen();
										CVError.ShowError(this.Analysis.Application.FormsManager.AppWindow, 
											ErrMsg, innerExc.Message);
										ProgressBar.ShowIfOpen();
										WaitCursor.Show();
									}
									catch (SystemException innerExc)
									{
										string ErrMsg = "Cannot update new (constraint) attribute: " + 
											cvAttrib.ToString();

										ProgressBar.HideIfOpen();
										CVError.ShowError(this.Analysis.Application.FormsManager.AppWindow, 
											ErrMsg, innerExc.Message);
										ProgressBar.ShowIfOpen();
										WaitCursor.Show();
									}
								}
							}
						}
					}
				}
			}
		}

		/// <summary>
		/// Creates an adjustable continuous assumption for each variable, with the default,
		/// minimum, maximum and increment from the export, and stores the exported value in the
		/// base scenario. _baseScenario must already be set by LoadAnalysis.
		/// </summary>
		private void LoadAssumptions()
		{
			string sType = "Variables";

			XmlNodeList NdChs = GetCollection(sType);
			if (NdChs != null)
			{
				foreach (XmlElement td in NdChs)
				{
					CV1Variable VarData = new CV1Variable(td);

					ICVAssumption assum = _anMgr.Assumptions.NewAssumption(VarData.Name, 
						ecv_RangeType.Continuous, false, VarData.Category, 
						VarData.Description, VarData.Units);

					ICVContinuousRange range = (ICVContinuousRange)assum.Range;
					range.Default = VarData.Default;
					range.Minimum = VarData.Minimum;
					range.Maximum = VarData.Maximum;
					range.Increment = VarData.Increment;

					assum.SetValue(_baseScenario, new CVValue(VarData.Value));
				}				
			}
		}

		/// <summary>
		/// Creates a fixed continuous assumption for each constant still in the DOM, with default,
		/// minimum and maximum all equal to the value. Constants that FixRefConstants turned into
		/// conversions were removed and are not created.
		/// </summary>
		private void LoadFixedAssumptions()
		{
			string sType = "Constants";
			XmlNodeList NdChs = GetCollection(sType);
			if (NdChs != null)
			{
				foreach (XmlElement td in NdChs)
				{
					CV1Constant ConstData = new CV1Constant(td);

					ICVAssumption assum = _anMgr.Assumptions.NewAssumption(ConstData.Name, 
						ecv_RangeType.Continuous, true, ConstData.Category, 
						ConstData.Description, ConstData.Units);

					ICVContinuousRange range = (ICVContinuousRange)assum.Range;
					range.Default = ConstData.Value;
					range.Minimum = ConstData.Value;
					range.Maximum = ConstData.Value;

					assum.SetValue(_baseScenario, new CVValue(ConstData.Value));
				}
			}		
		}

		/// <summary>
		/// Creates each indicator with its decimals, base-scenario value and formula, and records
		/// null or unlinked formulas. A nonzero target value also creates an alert on the
		/// indicator.
		/// </summary>
		private void LoadIndicators()
		{
			ICVIndicator Ind = null;
			string sType = "Indicators";
			XmlNodeList NdChs = GetCollection(sType);
			if (NdChs != null)
			{
				foreach (XmlElement td in NdChs)
				{
					CV1Indicator IndData = new CV1Indicator(td);
					Ind = _anMgr.Indicators.NewIndicator(IndData.Name, IndData.Category, 
						IndData.Description, IndData.Units);
					Ind.Decimals = IndData.Precision;
					Ind.SetValue(_baseScenario, new CVValue(IndData.Value));
					Ind.SetFormulaString(IndData.Formula, false);
					if ((Ind.Formula == null) || (!(Ind.IsLinked)))
					{
						_NonlinkedIndicators.Add(Ind);
					}
					
					// A target of 0 creates no alert. A missing "targetval1" element also leaves
					// 0.
					if (IndData.TargetVal != 0)
					{
						ICVAlert al = null;

						al = this.Analysis.Alerts.NewAlert(IndData.Name, 
							ecv_RangeType.Continuous, Ind, IndData.Description);

						// With name "Cost", target 500, an empty label and units "USD", the
						// description reads "Alert if Cost > 500 USD". With a label it reads
						// "greater than" followed by the quoted label.
						string s = " greater than \"" + IndData.TargetLabel + "\"";
						if (IndData.TargetLabel.Trim() == "") 
						{
							s = " > " + IndData.TargetVal.ToString();
						}
						al.Description = "Alert if " + IndData.Name + s + " " + IndData.Units;
						// The range is open below TargetVal and unbounded above, and the alert
						// fires inside it, so values greater than the target raise it.
						al.AlertInRange = true;
								
						ICVContinuousRange rg = (ICVContinuousRange)al.Range;
						rg.Minimum = IndData.TargetVal;
						rg.Units = IndData.Units;
						
						// The minimum is excluded from the range, so a value of exactly 500 does
						// not alert while 500.01 does.
						rg.MinInRange = false;
						rg.MinActive = true;
						rg.MaxInRange = true;
						rg.MaxActive = false;
					}
				}
			}
		}

		/// <summary>
		/// Repeatedly drops indicators whose formula now exists and reports linked, and stops when
		/// the list is empty or a pass drops none. It only reads Formula and IsLinked. Whatever
		/// remains is listed in the report. Removal happens after the foreach, because changing an
		/// ArrayList while enumerating it throws.
		/// </summary>
		private void RelinkIndicators()
		{
			// several iterations of linking is performed until all
			//  indicators have successfully been created and linked as best
			//  as possible.  Compensates for missing links and other problems
			//  when attribs & indics are built. 

			ArrayList linkedNds = new ArrayList();
			while (_NonlinkedIndicators.Count > 0)
			{
				foreach (ICVIndicator Nd in _NonlinkedIndicators)
				{
					if (Nd.Formula != null && Nd.IsLinked)
					{
						linkedNds.Add(Nd);
					}
				}

				if (linkedNds.Count == 0)
					break;

				// remove linked nds
				foreach (ICVIndicator lNd in linkedNds)
				{
					_NonlinkedIndicators.Remove(lNd);
				}
				linkedNds.Clear();
			}
		}

		/// <summary>
		/// Same pruning as RelinkIndicators, applied to attributes recorded by LoadAttributes and
		/// LoadAlerts.
		/// </summary>
		private void RelinkAttributes()
		{
			// several iterations of linking is performed until all
			//  attributes have successfully been created and linked as best
			//  as possible.  Compensates for missing links and other problems
			//  when attribs & indics are built. 

			ArrayList linkedNds = new ArrayList();
			while (_NonlinkedAttributes.Count > 0)
			{
				foreach (ICVAttribute Nd in _NonlinkedAttributes)
				{
					if (Nd.Formula != null && Nd.IsLinked)
					{
						linkedNds.Add(Nd);
					}
				}

				if (linkedNds.Count == 0)
					break;

				// remove linked nds
				foreach (ICVAttribute lNd in linkedNds)
				{
					_NonlinkedAttributes.Remove(lNd);
				}
				linkedNds.Clear();
			}
		}

		/// <summary>
		/// Creates one bar chart per exported chart and copies the Y label and range. The subtitle
		/// is dropped when it already contains the analysis name. Items and lines are added next,
		/// and a change event is raised at the end.
		/// </summary>
		private void LoadCharts()
		{
			ICVChart Cht = null;

			string sType = "Charts";
			XmlNodeList NdChs = GetCollection(sType);
			if (NdChs != null)
			{
				foreach (XmlElement td in NdChs)
				{
					CV1Chart ChData = new CV1Chart(td);

					Cht = _anMgr.Charts.NewChart(ChData.Name, ecv_ChartType.Bar);

					// don't write both in situation where analysis name is appended
					//  automatically unless it's already there!!
					if (ChData.Subtitle.ToLower().IndexOf(_anMgr.Name.ToLower()) >= 0)
					{
						Cht.Subtitle = "";
					}
					else
					{
						Cht.Subtitle = ChData.Subtitle;
					}

					Cht.ShowLegend = true;
					Cht.ShowValues = true;
					Cht.XShowGrid = false;
					Cht.YLabel = ChData.YAxisLabel;
					Cht.YShowGrid = false;
					// YStep below splits the span into ten. Min 0 and Max 250 give 25, and Max
					// equal to Min gives 0.
					Cht.YMax = ChData.Max;
					Cht.YMin = ChData.Min;

					// NOTE: all CV1 charts have 10 intervals in Y direction 
					Cht.YStep = (ChData.Max - ChData.Min)/10;

					LoadChartItems(Cht, ChData);
					LoadChartLines(Cht, ChData);
                    
					// tell everyone that we just added [setting .sublabel above doesn't automatically notify]
					_anMgr.RaiseComponentChanged(new ComponentEventArgs(
						(ICVAnalysisComponent)Cht));
				}
			}
		}

		/// <summary>
		/// Only items whose scenario name equals the analysis name exactly (case-sensitive) are
		/// added. LoadAnalysis set that name from the scenario. Each indicator is looked up by the
		/// name that ModChartItemLinks kept current. Failures are shown one by one and are not
		/// added to the report.
		/// </summary>
		private void LoadChartItems(ICVChart Chart, CV1Chart Cht)
		{
			string sType = "ChartItems";
			XmlNodeList NdChs = GetSubCollectionChart(sType, Cht.Name);
			if (NdChs != null)
			{
				foreach (XmlElement td in NdChs)
				{
					CV1ChartItem CiData = new CV1ChartItem(td);
					if (CiData.ScenarioName == _anMgr.Name)
					{
						try
						{
							ICVElement IndRef = null;
							IndRef = _anMgr.Indicators[CiData.IndicatorName];
							if (IndRef == null)
							{
								throw new System.Exception("Indicator not found: " +
									CiData.IndicatorName);
							}
						
							// Color.FromArgb throws for a channel outside 0 to 255, and that lands
							// in the same catch as a missing indicator.
							Color TheColor = Color.FromArgb(CiData.Red, CiData.Green,
								CiData.Blue);

							Chart.NewItem(IndRef, TheColor,
								CiData.Label);
						}
						catch (System.Exception innerExc)
						{
							string ErrMsg = "??Chart item linked indicator not found: " +
								CiData.IndicatorName;
								
							ProgressBar.HideIfOpen();
							CVError.ShowError(this.Analysis.Application.FormsManager.AppWindow, 
								ErrMsg, innerExc.Message);
							ProgressBar.ShowIfOpen();
							WaitCursor.Show();
						}
					}
				}
			}
		}

		/// <summary>
		/// Adds one horizontal line per exported line at its value, always black and with no linked
		/// element.
		/// </summary>
		private void LoadChartLines(ICVChart Chart, CV1Chart Cht)
		{
			string sType = "ChartLines";
			XmlNodeList NdChs = GetSubCollectionChart(sType, Cht.Name);
			if (NdChs != null)
			{
				foreach (XmlElement td in NdChs)
				{
					CV1ChartLine ClData = new CV1ChartLine(td);

					// CV1 Chart lines are black only
					Color TheColor = Color.FromArgb(0, 0, 0);

					Chart.NewLine(null, ClData.Label, TheColor, ClData.Value);
				}
			}
		}

		/// <summary>
		/// Returns false without asking when the source does not exist. Otherwise it asks a Yes/No
		/// question naming the source, with its size when requested, and returns true only for Yes.
		/// </summary>
		private bool UserCopy(string sRef, string fromPath, string toDir, bool bShowSize)
		{

			if (!(ExistsSrcPath(fromPath)))
			{
				return false;
			}

			string SrcSize = "";
			if (bShowSize)
			{
				// The "N" format uses the current culture's grouping and two decimals, for example
				// 1536.5 becomes "1,536.50" in an English culture.
				SrcSize = "  (Size: " + GetSrcSize(fromPath).ToString("N") + " KB)";
			}

			string Msg = "Data for " + sRef + " is stored outside the CV1 Scenario in:  " + 
				System.Environment.NewLine + "     " + fromPath + 
				SrcSize + System.Environment.NewLine + System.Environment.NewLine + 
				"Do you want to copy it into the Analysis data folder?" + 
				System.Environment.NewLine + System.Environment.NewLine + 
				"     Yes - Copy the data into the Analysis data folder" + System.Environment.NewLine + 
				"      No - Don't make a copy; just reference the existing data";

			ProgressBar.HideIfOpen();
			DialogResult rv = System.Windows.Forms.MessageBox.Show(Msg, "Copy Source Data?", 
				System.Windows.Forms.MessageBoxButtons.YesNo, System.Windows.Forms.MessageBoxIcon.Question);
			ProgressBar.ShowIfOpen();

			return (rv == DialogResult.Yes);
		}

		/// <summary>
		/// True when the path names an existing file or an existing directory.
		/// </summary>
		private bool ExistsSrcPath(string srcPath)
		{
			if (IsFilePath(srcPath))
			{
				return true;
			}
			if (IsDirPath(srcPath))
			{
				return true;
			}
			return false;
		}

		private bool IsFilePath(string srcPath)
		{
			return File.Exists(srcPath);
		}
		private bool IsDirPath(string srcPath)
		{
			return Directory.Exists(srcPath);
		}

		/// <summary>
		/// Gives the source's folder relative to the new scenario folder or, failing that, to its
		/// parent, and drops a leading "data" folder. With new folder "d:\p\scen",
		/// "d:\p\scen\data\roads\r.shp" gives "roads", and "d:\p\other\x.shp" gives "other". The
		/// result is lowercased, and a path under neither folder gives "".
		/// </summary>
		private string GetSrcSubDir(string srcPath)
		{
			string newDir = "";
			string original = _NewScenarioDir.ToLower();
			string scenarioDir = Path.GetDirectoryName(_NewScenarioDir).ToLower();
			if (srcPath.ToLower().IndexOf(original + "\\") >= 0)
			{
				srcPath = srcPath.ToLower().Replace(original + "\\", "");
				newDir = Path.GetDirectoryName(srcPath);
			}
			else if (srcPath.ToLower().IndexOf(scenarioDir + "\\") >= 0)
			{
				// if the data src is another layer outside the scenario, then we're inconsistent
				//  and should put it in a similar folder within the analysis.
				srcPath = srcPath.ToLower().Replace(scenarioDir + "\\", "");
				newDir = Path.GetDirectoryName(srcPath);
			}

			// if subdir is "Data", then copy directly into source dir...
			if (newDir.ToLower() == "data")
			{
				newDir = "";
			}
			else if (newDir.ToLower().IndexOf("data\\") == 0)
			{
				// "data\" is five characters long, so this keeps only what follows it.
				newDir = newDir.Substring(5);
			}

			// return subdir from scenario or parent of scenario up...
			return newDir;
		}

		/// <summary>
		/// A directory counts only its top-level files. The byte total is divided by 1000, so
		/// 2,500,000 bytes reports 2500.
		/// </summary>
		private double GetSrcSize(string srcPath)
		{
			// returns number of KB that src path occupies...
			long dataSize = 0;

			if (IsFilePath(srcPath))
			{
				FileInfo tInfo = new FileInfo(srcPath);
				dataSize = tInfo.Length;
			}
			else if (IsDirPath(srcPath))
			{
				DirectoryInfo dirInfo = new DirectoryInfo(srcPath);
				foreach (FileInfo file in dirInfo.GetFiles())
				{
					dataSize += file.Length;
				}
			}
			return Convert.ToDouble(dataSize)/1000.0;
		}

		/// <summary>
		/// Decides whether a theme's data is copied into the analysis "Data" folder, mirroring the
		/// subfolder from GetSrcSubDir, and on success points the node at the copy. It never copies
		/// ".mdb" sources or non-PC coverages. Data inside the old scenario folder is copied unless
		/// the theme is automated. Other feature themes are copied without asking, and the user is
		/// asked about everything else. It throws when the source is missing.
		/// </summary>
		private void CopyThemeDataSet(XmlNode ThemeNd)
		{
			CV1Theme cvTheme = new CV1Theme((XmlElement)ThemeNd);
			string Src = cvTheme.SrcPath;
			// copy any dataset referred to here....into Data folder
			string CV2Dir = Path.Combine(_anMgr.Path, "Data");
			if (!(ExistsSrcPath(Src)))
			{
				// nothing to copy, just throw
				throw new CVApplicationException("??Source path not found: " + Src,
					ecv_ErrorLevel.Critical);
			}

			// put in same subdir as cv1 scenario...
			string SubDir = GetSrcSubDir(Src);
			if (SubDir != "")
			{
				CV2Dir = Path.Combine(CV2Dir, SubDir);
			}
			string CV2RootDir = CV2Dir;
			// SrcRoot starts as the full source name and ends as the name written back to the
			// node.
			string SrcRoot = cvTheme.SrcName;
			if (cvTheme.HasSrcDirectory)
			{
				CV2Dir = Path.Combine(CV2Dir, SrcRoot);
			}

			bool IsToBeCopied = false;
			if (cvTheme.SrcExt.ToLower() == ".mdb")
			{
				IsToBeCopied = false;
			}
			else if ((cvTheme.IsCoverage) && !(cvTheme.IsPCCoverage))
			{
				// copy of a coverage is not yet supported...
				IsToBeCopied = false;
			}
			else if (InScenarioDir(cvTheme))
			{
				if (cvTheme.IsAutomated)
				{
					IsToBeCopied = false;
				}
				else
				{
					IsToBeCopied = true;
				}
			}
			else if (cvTheme.IsFeatureTheme)
			{
				// copy without choice!
				IsToBeCopied = true;
			}
			else
			{
				IsToBeCopied = UserCopy(cvTheme.ToString(), Src, CV2Dir, true);
			}

			if (IsToBeCopied)
			{
				bool AllDataOK = false;
				string CopyFromPath = null;
				string CopyToPath = null;

				// A folder dataset is copied whole. A target folder that already exists is reused
				// as is.
				if (cvTheme.HasSrcDirectory)
				{
					CV2Dir = Path.Combine(CV2RootDir, SrcRoot);
					if (IsDirPath(CV2Dir))
					{
						AllDataOK = true;
					}
					else
					{
						AllDataOK = CopyDir(Src, CV2Dir);
					}
				}
				else if (cvTheme.SrcExt.ToLower() == ".dxf")
				{
					// src path of dxfs not stored completely in the theme props
					CopyFromPath = Path.Combine(cvTheme.SrcDataSource, cvTheme.SrcName);
					CopyToPath = Path.Combine(CV2RootDir, cvTheme.SrcName);
					SrcRoot = cvTheme.SrcName;
					// do not rename file
					if (IsFilePath(CopyToPath))
					{
						AllDataOK = true;
					}
					else
					{
						AllDataOK = CopyData(CopyFromPath, CopyToPath);
					}
				}
				else
				{
					// is shape or image
					string NewSrcRoot = cvTheme.SrcRoot;

					//rename as necessary...
					while (IsFilePath(Path.Combine(CV2RootDir, SrcRoot)))
					{
						NewSrcRoot = StringMod.AppendNumber(NewSrcRoot);
						SrcRoot = NewSrcRoot + cvTheme.SrcExt;
					}

					// copy any other familiar files...
					foreach (string TestPath in Directory.GetFiles(
						cvTheme.SrcDataSource, cvTheme.SrcRoot + ".*"))
					{
						CopyFromPath = TestPath;
						CopyToPath = Path.Combine(CV2Dir, NewSrcRoot + 
							Path.GetExtension(TestPath));

						AllDataOK = CopyData(CopyFromPath, CopyToPath);
						if (!(AllDataOK))
						{
							break;
						}
					}
				}

				if (AllDataOK)
				{
					// The node now names the copy's folder and name, which LoadLayer reads in
					// phase two.
					SetNdProperty((XmlElement)ThemeNd, "srcdatasource", CV2RootDir);
					SetNdProperty((XmlElement)ThemeNd, "srcname", SrcRoot);
				}
			}
		}

		/// <summary>
		/// Leaves ".mdb" sources in place and throws when the file is missing. A table inside the
		/// old scenario folder is copied automatically, and otherwise the user is asked. The copy
		/// gets the first free name built with StringMod.AppendNumber. On success only "filename"
		/// is updated, which is the value LoadLayer derives the folder and file from.
		/// </summary>
		private void CopyTableDataSet(XmlNode TableNd)
		{
			CV1Table cvTable = new CV1Table((XmlElement)TableNd);

			if (cvTable.SrcDataSource.ToLower().EndsWith(".mdb"))
			{
				// is not nec'y legit path in MDB style, so...
				return;
			}
	
			string CopyFromPath = cvTable.FileName;
			string CopyToRootPath = Path.Combine(_anMgr.Path, "Data");
			if (!(ExistsSrcPath(CopyFromPath)))
			{
				// nothing to copy, just throw
				throw new CVApplicationException("File not found: " + CopyFromPath,
					ecv_ErrorLevel.Critical);
			}

			// put in same subdir as cv1 scenario...
			string SubDir = GetSrcSubDir(CopyFromPath);
			if (SubDir != "")
			{
				CopyToRootPath = Path.Combine(CopyToRootPath, SubDir);
			}
			string CopyToRoot = CopyToRootPath;
			string CopyToFile = Path.GetFileName(CopyFromPath);

			bool IsToBeCopied = false;
			if (InScenarioDir(cvTable))
			{
				IsToBeCopied = true;
			}
			else
			{
				IsToBeCopied = UserCopy(cvTable.ToString(), CopyFromPath, CopyToRootPath, true);
			}

			if (IsToBeCopied)
			{
				string CopyToPath = null;

				string FileRoot = Path.GetFileNameWithoutExtension(CopyFromPath);
				string FileExt = Path.GetExtension(CopyFromPath).ToLower();
				// Keeps renaming until no file of that name exists in the target folder.
				while (true)
				{
					CopyToPath = Path.Combine(CopyToRoot, CopyToFile);

					if (!(IsFilePath(CopyToPath)))
					{
						break;
					}

					FileRoot = StringMod.AppendNumber(FileRoot);
					CopyToFile = FileRoot + FileExt;
				}

				if (CopyData(CopyFromPath, CopyToPath))
				{
					SetNdProperty((XmlElement)TableNd, "filename", CopyToPath);
				}
			}
		}
		/// <summary>
		/// Creates the target folder when needed and overwrites an existing file. Any failure is
		/// shown in a dialog and returns false, leaving the caller's node unchanged.
		/// </summary>
		private bool CopyData(string fromPath, string toPath)
		{
			string toDir = Path.GetDirectoryName(toPath);

			// assume source exists and might be a file...
			try
			{
				if (!Directory.Exists(toDir))
				{
					Directory.CreateDirectory(toDir);
				}
				File.Copy(fromPath, toPath, true);
				return true;
			}
			catch (System.Exception innerExc)
			{
				string ErrMsg = "Copy problems";
				ProgressBar.HideIfOpen();
				CVError.ShowError(this.Analysis.Application.FormsManager.AppWindow, 
					ErrMsg, innerExc.Message);
				ProgressBar.ShowIfOpen();
				WaitCursor.Show();
				return false;
			}
		}

		/// <summary>
		/// Any exception from the folder copy is swallowed and returns false without a message.
		/// </summary>
		private bool CopyDir(string fromPath, string toPath)
		{
			try
			{
				BackupAnalysis.CopyDir(fromPath, toPath);
				return true;
			}
			catch (System.Exception)
			{
				return false;
			}
		}

		/// <summary>
		/// For a UNC path it returns "\\" plus the server name, lowercased, up to and including the
		/// next backslash. "\\Srv\share\a.xml" gives "\\srv\". A path not starting with "\\" gives
		/// "".
		/// </summary>
		private string GetMachinePrefix(string Path)
		{
			string MachPrefix = "";
			if (Path.StartsWith("\\\\"))
			{
				MachPrefix = "\\\\";
				char SlashLook = '\0';
				int i = 1;
				i = 2;
				for (; i < Path.Length; i++)
				{
					SlashLook = Path[i];
					MachPrefix += SlashLook.ToString().ToLower();
					if (SlashLook == '\\')
					{
						break;
					}
				}
			}
			return MachPrefix;
		}

		#endregion

		#region Private XML Coverage Subclasses

		#region CV1 Scenario

		/// <summary>
		/// Reads the scenario properties from the root element's children, matched
		/// case-insensitively. Absent elements leave null, except the two unit fields, which
		/// default to "meters".
		/// </summary>
		private class CV1Scenario
		{
			public string Name;
			public string Description;
			public string Path;
			public string MapUnits = "meters";
			public string DistanceUnits = "meters";
			public CV1Scenario(XmlElement Nd)
			{
				if (Nd.HasChildNodes)
				{
					foreach (XmlElement Child in Nd.ChildNodes)
					{
						switch (Child.Name.ToLower())
						{
							case "name":
								Name = Child.InnerText;
								break;
							case "description":
								Description = Child.InnerText;
								break;
							case "path":
								Path = Child.InnerText;
								break;
							case "mapunits":
								MapUnits = Child.InnerText;
								break;
							case "distanceunits":
								DistanceUnits = Child.InnerText;
								break;
						}
					}				
				}
			}				
		}

		#endregion

		#region CV1 Theme

		/// <summary>
		/// Parses a theme element, then derives type flags, path parts, coverage flags and the AVL
		/// path. It checks the disk (coverage folder contents and AVL files), so each construction
		/// reflects the current file system. FixDataPaths and CopyThemeDataSet rely on that after
		/// paths change.
		/// </summary>
		private class CV1Theme
		{
			public string Name;
			public string Type;
			public string Description;
			public string Subname;
			public string SrcName;
			public string SrcRoot;
			public string SrcExt;
			public string SrcDataSource;
			public string SrcPath;
			public string AVLPath;
			public bool IsAutomated;
			public bool IsVisible;
			public bool IsGridTheme;
			public bool IsFeatureTheme;
			public bool IsImageTheme;
			public bool IsSpatialTheme;
			public bool IsAnalystTheme;
			public bool IsCoverage;
			public bool IsPCCoverage;
			public bool HasSrcDirectory;
			public CV1Theme(XmlElement Nd)
			{
				foreach (XmlElement Child in Nd.ChildNodes)
				{
					switch (Child.Name.ToLower())
					{
						case "name":
							Name = Child.InnerText;
							break;
						case "type":
							Type = Child.InnerText;
							break;
						case "srcsubname":
							Subname = Child.InnerText;
							break;
						case "description":
							Description = Child.InnerText;
							break;
						case "automated":
							IsAutomated = (Child.InnerText.ToLower() == "true");
							break;
						case "srcname":
							SrcName = Child.InnerText;
							break;
						case "srcdatasource":
							SrcDataSource = Child.InnerText;
							break;
						case "avlpath":
							AVLPath = Child.InnerText.Trim();
							break;
						case "visible":
							IsVisible = (Child.InnerText.ToLower() == "true");
							break;
					}
				}				

				// Exactly one of these flags is true for the five known type codes. Any other type
				// leaves all of them false, which LoadLayer rejects.
				IsFeatureTheme = Type.ToLower() == "ftheme";
				IsGridTheme = Type.ToLower() == "gtheme";
				IsImageTheme = Type.ToLower() == "itheme";
				IsSpatialTheme = Type.ToLower() == "stheme";
				IsAnalystTheme = Type.ToLower() == "iatheme";

				// SrcDataSource "C:\d" with SrcName "roads.shp" gives SrcPath "C:\d\roads.shp",
				// SrcRoot "roads" and SrcExt ".shp". SrcName "streets" has no extension, so
				// HasSrcDirectory is true.
				SrcPath = Path.Combine(SrcDataSource, SrcName);
				SrcRoot = Path.GetFileNameWithoutExtension(SrcName);
				SrcExt = Path.GetExtension(SrcName);

				HasSrcDirectory = (SrcExt == ""); 
				IsCoverage = (IsFeatureTheme && HasSrcDirectory);
				IsPCCoverage = false;
				// A coverage counts as a PC coverage when its folder holds at least one ".dbf"
				// file.
				if (IsCoverage)
				{
					if (Directory.Exists(SrcPath))
					{
						foreach (string F in Directory.GetFiles(SrcPath))
						{
							if (Path.GetExtension(F).ToLower() == ".dbf")
							{
								IsPCCoverage = true;
								break;
							}
						}
					}
				}

				// check for adjacent AVL file, or if it's a valid avl path, use it...
				if (AVLPath != "")
				{
					string eAVLPath = Path.Combine(SrcDataSource, SrcRoot + ".avl");
					if (File.Exists(eAVLPath))
					{
						// first select one in the data folder... might as well not use scenario's
						AVLPath = eAVLPath;
					}
					else if (!File.Exists(AVLPath))
					{
						AVLPath = "";
					}
				}
			}

			/// <summary>
			/// Gives, for example, "(Automated Feature Theme) Roads". Unknown types show the raw
			/// type text.
			/// </summary>
			public override string ToString()
			{
				string ThemeType = null;
				switch (Type.ToLower())
				{
					case "ftheme":
						ThemeType = "Feature Theme";
						if (IsAutomated)
						{
							ThemeType = "Automated " + ThemeType;
						}
						break;
					case "gtheme":
						ThemeType = "Grid Theme";
						break;
					case "itheme":
						ThemeType = "Image Theme";
						break;
					case "stheme":
						ThemeType = "Spatial Theme";
						break;
					case "iatheme":
						ThemeType = "Image Analyst Theme";
						break;
					default:
						ThemeType = Type;
						break;
				}

				return "(" + ThemeType + ") " + Name;
			}
		}

		#endregion

		#region CV1 Table

		/// <summary>
		/// Parses a table element. FileDir, FileBase and FileRoot are derived from "filename":
		/// "C:\d\parcels.dbf" gives "C:\d", "parcels.dbf" and "parcels".
		/// </summary>
		private class CV1Table
		{
			public string Name;
			public string Category;
			public string Description;
			public string FileName;
			public string SourceType;
			public string DSN;
			public string QueryString;
			public string DBName;
			public string UserName;
			public string ConnectString;
			public string SrcDataSource;
			public string SrcName;
			public string FileDir;
			public string FileBase;
			public string FileRoot;
			public CV1Table(XmlElement Nd)
			{
				foreach (XmlElement Child in Nd.ChildNodes)
				{
					switch (Child.Name.ToLower())
					{
						case "name":
							Name = Child.InnerText;
							break;
						case "category":
							Category = Child.InnerText;
							break;
						case "description":
							Description = Child.InnerText;
							break;
						case "filename":
							FileName = Child.InnerText;
							break;
						case "sourcetype":
							SourceType = Child.InnerText;
							break;
						case "dsn":
							DSN = Child.InnerText;
							break;
						case "querystring":
							QueryString = Child.InnerText;
							break;
						case "dbname":
							DBName = Child.InnerText;
							break;
						case "username":
							UserName = Child.InnerText;
							break;
						case "connectstring":
							ConnectString = Child.InnerText;
							break;
						case "srcdatasource":
							SrcDataSource = Child.InnerText;
							break;
						case "srcname":
							SrcName = Child.InnerText;
							break;
					}
				}				

				// supported table types: dbf

				FileDir = Path.GetDirectoryName(FileName);
				FileBase = Path.GetFileName(FileName);
				FileRoot = Path.GetFileNameWithoutExtension(FileName);
			}

			/// <summary>
			/// Always "(Table) " followed by the name.
			/// </summary>
			public override string ToString()
			{
				string strForm = "Table";
				return "(" + strForm + ") " + Name;
			}
		}

		#endregion

		#region CV1 Attribute

		/// <summary>
		/// Parses an attribute element. ThemeName comes from the first "name" child two levels up,
		/// that is, the theme that holds the Attributes collection. Width and precision go through
		/// Convert.ToInt32, which throws on non-numeric text, and stay 0 when absent.
		/// </summary>
		private class CV1Attribute
		{
			public string Name;
			public string Category;
			public string Description;
			public string Units;
			public string Formula;
			public string FldName;
			public string FldType;
			public int FldWidth;
			public int FldPrecision;
			public string ThemeName;
			public CV1Attribute(XmlElement Nd)
			{
				foreach (XmlElement Child in Nd.ParentNode.ParentNode.ChildNodes)
				{
					if (Child.Name.ToLower() == "name")
					{
						ThemeName = Child.InnerText;
						break;
					}
				}

				foreach (XmlElement Child in Nd.ChildNodes)
				{
					switch (Child.Name.ToLower())
					{
						case "name":
							Name = Child.InnerText;
							break;
						case "category":
							Category = Child.InnerText;
							break;
						case "description":
							Description = Child.InnerText;
							break;
						case "units":
							Units = Child.InnerText;
							break;
						case "formula":
							Formula = Child.InnerText;
							break;
						case "fldname":
							FldName = Child.InnerText;
							break;
						case "fldtype":
							FldType = Child.InnerText;
							break;
						case "fldwidth":
							FldWidth = Convert.ToInt32(Child.InnerText);
							break;
						case "fldprecision":
							FldPrecision = Convert.ToInt32(Child.InnerText);
							break;
					}
				}				
			}
		}

		#endregion

		#region CV1 Constraint

		/// <summary>
		/// Parses a constraint element. Fields with no matching child stay null.
		/// </summary>
		private class CV1Constraint
		{
			public string Name;
			public string Category;
			public string Description;
			public string Formula;
			public string SingleMsg;
			public CV1Constraint(XmlElement Nd)
			{
				foreach (XmlElement Child in Nd.ChildNodes)
				{
					switch (Child.Name.ToLower())
					{
						case "name":
							Name = Child.InnerText;
							break;
						case "category":
							Category = Child.InnerText;
							break;
						case "description":
							Description = Child.InnerText;
							break;
						case "formula":
							Formula = Child.InnerText;
							break;
						case "singlemsg":
							SingleMsg = Child.InnerText;
							break;
					}
				}				
			}
		}

		#endregion

		#region CV1 Constant

		private class CV1Constant
		{
			public string Name;
			public string Category;
			public string Description;
			public string Units;
			public double Value;
			public CV1Constant(XmlElement Nd)
			{
				foreach (XmlElement Child in Nd.ChildNodes)
				{
					switch (Child.Name.ToLower())
					{
						case "name":
							Name = Child.InnerText;
							break;
						case "category":
							Category = Child.InnerText;
							break;
						case "description":
							Description = Child.InnerText;
							break;
						case "units":
							Units = Child.InnerText;
							break;
						case "value":
							Value = Convert.ToDouble(Child.InnerText);
							break;
					}
				}				
			}
		}

		#endregion

		#region CV1 Variable

		private class CV1Variable
		{
			public string Name;
			public string Category;
			public string Description;
			public string Units;
			public double Value;
			public double Default;
			public double Minimum;
			public double Maximum;
			public double Increment;
			public CV1Variable(XmlElement Nd)
			{
				foreach (XmlElement Child in Nd.ChildNodes)
				{
					switch (Child.Name.ToLower())
					{
						case "name":
							Name = Child.InnerText;
							break;
						case "category":
							Category = Child.InnerText;
							break;
						case "description":
							Description = Child.InnerText;
							break;
						case "units":
							Units = Child.InnerText;
							break;
						case "value":
							Value = Convert.ToDouble(Child.InnerText);
							break;
						case "default":
							Default = Convert.ToDouble(Child.InnerText);
							break;
						case "minimum":
							Minimum = Convert.ToDouble(Child.InnerText);
							break;
						case "maximum":
							Maximum = Convert.ToDouble(Child.InnerText);
							break;
						case "increment":
							Increment = Convert.ToDouble(Child.InnerText);
							break;
					}
				}				
			}
		}

		#endregion

		#region CV1 Indicator

		/// <summary>
		/// Parses an indicator element. An absent "targetval1" leaves 0, which LoadIndicators
		/// treats as no alert.
		/// </summary>
		private class CV1Indicator
		{
			public string Name;
			public string Category;
			public string Description;
			public string Units;
			public string Formula;
			public double Value;
			public int Precision;
			public double TargetVal;
			public string TargetLabel;
			public CV1Indicator(XmlElement Nd)
			{
				foreach (XmlElement Child in Nd.ChildNodes)
				{
					switch (Child.Name.ToLower())
					{
						case "name":
							Name = Child.InnerText;
							break;
						case "category":
							Category = Child.InnerText;
							break;
						case "description":
							Description = Child.InnerText;
							break;
						case "units":
							Units = Child.InnerText;
							break;
						case "formula":
							Formula = Child.InnerText;
							break;
						case "value":
							Value = Convert.ToDouble(Child.InnerText);
							break;
						case "precision":
							Precision = Convert.ToInt32(Child.InnerText);
							break;
						case "targetval1":
							TargetVal = Convert.ToDouble(Child.InnerText);
							break;
						case "targetlbl1":
							TargetLabel = Child.InnerText;
							break;
					}
				}				
			}
		}

		#endregion

		#region CV1 Chart

		/// <summary>
		/// Parses a chart element. Min and Max stay 0 when absent, which gives LoadCharts a step of
		/// 0.
		/// </summary>
		private class CV1Chart
		{
			public string Type;
			public string Name;
			public string Subtitle;
			public double Min;
			public double Max;
			public string YAxisLabel;
			public CV1Chart(XmlElement Nd)
			{
				foreach (XmlElement Child in Nd.ChildNodes)
				{
					switch (Child.Name.ToLower())
					{
						case "type":
							Type = Child.InnerText;
							break;
						case "name":
							Name = Child.InnerText;
							break;
						case "subtitle":
							Subtitle = Child.InnerText;
							break;
						case "min":
							Min = Convert.ToDouble(Child.InnerText);
							break;
						case "max":
							Max = Convert.ToDouble(Child.InnerText);
							break;
						case "yaxislabel":
							YAxisLabel = Child.InnerText;
							break;
					}
				}				
			}
		}

		#endregion

		#region CV1 ChartLine

		/// <summary>
		/// Parses a chart line's label and value.
		/// </summary>
		private class CV1ChartLine
		{
			public string Label;
			public double Value;
			public CV1ChartLine(XmlElement Nd)
			{
				foreach (XmlElement Child in Nd.ChildNodes)
				{
					switch (Child.Name.ToLower())
					{
						case "label":
							Label = Child.InnerText;
							break;
						case "value":
							Value = Convert.ToDouble(Child.InnerText);
							break;
					}
				}				
			}
		}

		#endregion

		#region CV1 ChartItem

		/// <summary>
		/// Parses a chart item. The scenario name decides whether LoadChartItems uses the item, and
		/// the three channels are read as integers for Color.FromArgb.
		/// </summary>
		private class CV1ChartItem
		{
			public string ScenarioName;
			public string IndicatorName;
			public string Label;
			public double Value;
			public string Units;
			public int Red;
			public int Green;
			public int Blue;
			public CV1ChartItem(XmlElement Nd)
			{
				foreach (XmlElement Child in Nd.ChildNodes)
				{
					switch (Child.Name.ToLower())
					{
						case "scenario":
							ScenarioName = Child.InnerText;
							break;
						case "indicator":
							IndicatorName = Child.InnerText;
							break;
						case "label":
							Label = Child.InnerText;
							break;
						case "value":
							Value = Convert.ToDouble(Child.InnerText);
							break;
						case "units":
							Units = Child.InnerText;
							break;
						case "rgb_red":
							Red = Convert.ToInt32(Child.InnerText);
							break;
						case "rgb_green":
							Green = Convert.ToInt32(Child.InnerText);
							break;
						case "rgb_blue":
							Blue = Convert.ToInt32(Child.InnerText);
							break;
					}
				}				
			}
		}

		#endregion

		#endregion
	}
}
