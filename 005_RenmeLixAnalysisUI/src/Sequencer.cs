/*
 * Routes the user through the analysis start-up and Save As dialogs. ShowUser picks a flow from
 * the entry point: a welcome screen that opens a recent or browsed analysis or starts a new one,
 * or the new-analysis wizard, which also serves Save As. Cancelling a folder browse, or cancelling
 * the wizard when it was reached from the welcome screen, shows the welcome screen again through a
 * recursive ShowUser call. The wizard's choices go to the extension's NewAnalysis, and creation
 * failures are reported in a message box rather than passed to the caller.
 */
using System;
using System.Windows.Forms;
using System.ComponentModel;
using System.IO;
using RenmeLix.Utility;
using RenmeLix.Analysis;
using RenmeLix.BasicUI;
using ESRI.ArcGIS.Framework;
using ESRI.ArcGIS.Geometry;
using MessageBoxButtons = System.Windows.Forms.MessageBoxButtons;
using MessageBoxIcon = System.Windows.Forms.MessageBoxIcon;

namespace RenmeLix.AnalysisUI
{
	public class Sequencer 
	{

		/// <summary>
		/// Fetched once per Sequencer; its IsAnalysis flag is copied into the wizard.
		/// </summary>
		CVState m_CVState = CVState.Instance();

		private CVUserEntryPoint m_entryPt = CVUserEntryPoint.WelcomeScreen;

		public Sequencer()
		{
		}
		public CVUserEntryPoint EntryPoint 
		{
			set
			{
				m_entryPt = value;
			}
			get
			{
				return m_entryPt;
			}
		}
		/// <summary>
		/// Passes a null path, so the wizard starts in the default analysis folder.
		/// </summary>
		public DialogResult ShowUser(
			ICVApplication extension,
			ICVAnalysis analysis,
			CVUserEntryPoint entryPt, 
			string sName)
		{
			return ShowUser(
				extension,
				analysis,
				entryPt,
				sName,
				null);
		}
		/// <summary>
		/// With both name and path null, the wizard uses the resource default name and the default
		/// folder.
		/// </summary>
		public DialogResult ShowUser(
			ICVApplication extension,
			ICVAnalysis analysis,
			CVUserEntryPoint entryPt)
		{
			return ShowUser(
				extension,
				analysis,
				entryPt,
				null,
				null);
		}

		/// <summary>
		/// Returns Cancel when unresolved changes or the wizard are cancelled, and OK once the
		/// wizard is confirmed, even if creation then fails. It returns None for the welcome screen
		/// and for unknown entry points.
		/// </summary>
		public DialogResult ShowUser(
			ICVApplication extension,
			ICVAnalysis analysis,
			CVUserEntryPoint entryPt, 
			string sName, 
			string sPath)
		{
			switch (entryPt) 
			{
				case CVUserEntryPoint.WelcomeScreen:
				{
					WelcomeToCV dlg = new WelcomeToCV(extension);
					dlg.ShowDialog(extension.FormsManager.AppWindow);
				
					if (dlg.DialogResult == DialogResult.OK) 
					{
						switch (dlg.Choice) 
						{
							case ecv_WelcomeChoice.UseHistoryLink:
								sPath = dlg.Link;
								// Appends a trailing backslash so the path has the same form as
								// the folders built for new analyses, e.g. "C:\Data\Roads" becomes
								// "C:\Data\Roads\".
								if (!sPath.EndsWith(@"\")) 
								{
									sPath += @"\";
								}
								Cursor.Current = Cursors.WaitCursor;
								extension.OpenAnalysis(sPath);
								Cursor.Current = Cursors.Default;
								break;
							case ecv_WelcomeChoice.BrowseToOpen:
							{
								sPath = GetDefaultAnalysisFolder();
								sPath = FolderBrowser.Browse(
									extension.FormsManager.AppWindow,
									sPath,
									ecv_FolderBrowserMode.Analyses);
								// A null result means the browse was cancelled. The result of the
								// recursive welcome call below is discarded.
								if (sPath != null) 
								{
									Cursor.Current = Cursors.WaitCursor;
									extension.OpenAnalysis(sPath);
									Cursor.Current = Cursors.Default;
								} 
								else 
								{
									// User hit cancel, re-display welcome screen
									ShowUser(
										extension,
										analysis,
										CVUserEntryPoint.WelcomeScreen);
								}
								break;
							}
							case ecv_WelcomeChoice.Createnew:
							{
								// Cancel comes back both when ResolveChanges is cancelled and when
								// the wizard itself is cancelled; either case reopens the welcome
								// screen.
								DialogResult dr = ShowUser(
									extension,
									analysis,
									CVUserEntryPoint.NewAnalysisWizard);
							
								// If the user canceled from the new wizard, redisplay welcome
								if (dr == DialogResult.Cancel) 
								{
									ShowUser(
										extension,
										analysis,
										CVUserEntryPoint.WelcomeScreen);
								}
								break;
							}
							default:
								// This should never happen
								break;
						}
					} 
					else 
					{
						// The user hit cancel or close, so do nothing.
					}
					break;
				}
				case CVUserEntryPoint.NewAnalysisWizard:
				case CVUserEntryPoint.SaveAnalysisAs:
				{
					// Tells NewAnalysis how the current work was dealt with before the new
					// analysis is created.
					ecv_SaveAnalysis eSaveMode = ecv_SaveAnalysis.NoState;
					if (entryPt == CVUserEntryPoint.NewAnalysisWizard) 
					{
						eSaveMode = extension.ResolveChanges();
						if (eSaveMode == ecv_SaveAnalysis.Cancel) 
						{
							// The user hit cancel -- cancel the whole New
							// Analysis process.
							return DialogResult.Cancel;
						}
					}
					else if (entryPt == CVUserEntryPoint.SaveAnalysisAs) 
					{
						// An active edit session on the CV workspace is stopped. Otherwise
						// ResolveEdits is asked, and cancelling there aborts the Save As. In every
						// path that continues, the mode is Saved.
						if (extension.EditorEvents != null)
						{
							eSaveMode = ecv_SaveAnalysis.Saved;

							// if someone was editing cv features, stop
							if (extension.EditorEvents.IsEditingCVWksp)
							{
								analysis.Document.StopEditing();
							} 
							else if (extension.ResolveEdits() == ecv_SaveAnalysis.Cancel)
							{
								return DialogResult.Cancel;
							}
						} 
						else
						{
							eSaveMode = ecv_SaveAnalysis.Saved;
						}
					}

					NewAnalysisWizard dlg = new NewAnalysisWizard();

					dlg.IsAnalysis = m_CVState.IsAnalysis;
					dlg.BaseName = CVResourceLoader.LoadString("str_DefaultBaseName");
				
					if (sName == null) 
					{
						dlg.AnalysisName = CVResourceLoader.LoadString("str_DefaultAnalysisName");
					} 
					else 
					{
						dlg.AnalysisName = sName;
					}

					if (sPath == null) 
					{
						dlg.Folder = GetDefaultAnalysisFolder();
					} 
					else 
					{
						dlg.Folder = sPath;
					}

					// Save As starts the wizard on the current map, and New starts it blank; the
					// user may change the method in the dialog.
					if (entryPt == CVUserEntryPoint.SaveAnalysisAs) 
					{
						dlg.Method = ecv_NewAnalysisMethod.UseCurrentMap;
					} 
					else 
					{
						dlg.Method = ecv_NewAnalysisMethod.NewBlank;
					}

					DialogResult result = dlg.ShowDialog(extension.FormsManager.AppWindow);
					if (result == DialogResult.OK) 
					{
						String sFolder = null;
						// For example, Folder "C:\Data" and name "Roads" give "C:\Data\Roads\".
						sFolder = Path.Combine(dlg.Folder, dlg.AnalysisName) + @"\";
						bool bFileGDB = dlg.FileGeodatabase;


						ecv_NewAnalysisMethod eMethod = dlg.Method;
						String sAnalysisName = dlg.AnalysisName;
						String sAnalDescript = dlg.Description;
						
						String sBaseName = dlg.BaseName;
						String sBaseDescript = dlg.BaseDescript;

						ISpatialReference pBaseSR = dlg.BaseScenarioCoordinateSystem;

						// The copy source is empty for the current-map and blank methods and a
						// path for the two copy methods. It stays null for any other method.
						string sCopyfromAnalysis = null;
						if (dlg.Method == ecv_NewAnalysisMethod.UseCurrentMap) 
						{
							sCopyfromAnalysis = "";
						} 
						else if (dlg.Method == ecv_NewAnalysisMethod.NewBlank) 
						{
							sCopyfromAnalysis = "";
						} 
						else if (dlg.Method == ecv_NewAnalysisMethod.CopyFromAnalysis) 
						{
							sCopyfromAnalysis = dlg.AnalysisPath;
						} 
						else if (dlg.Method == ecv_NewAnalysisMethod.CopyFromMapDoc) 
						{
							sCopyfromAnalysis = dlg.MapPath;
						}

						ICVAnalysis newAnalysis = null;
						try
						{
							newAnalysis = extension.NewAnalysis(
								eMethod,
								sFolder,
								sAnalysisName,
								sAnalDescript,
								sBaseName,
								sBaseDescript,
								bFileGDB,
								pBaseSR,
								sCopyfromAnalysis,
								eSaveMode);
							// A null result and a thrown exception are both shown as errors; the
							// catch also shows the message and stack trace as details.
							if (newAnalysis == null)
							{
								RenmeLix.BasicUI.MessageBox.Show(
									extension.FormsManager.AppWindow,
									"Error creating new analysis.",
									"Error",
									MessageBoxButtons.OK,
                                    MessageBoxIcon.Error);
							}
							else if (entryPt == CVUserEntryPoint.SaveAnalysisAs)
							{
								// If we are saving an existing analysis to a new directory, we 
								// need to save it again (since it is still the original).

								newAnalysis.Document.Save();
							}
						}
						catch(Exception ex)
						{
							RenmeLix.BasicUI.MessageBox.Show(
								extension.FormsManager.AppWindow,
								"Error creating new analysis.",
								"Error",
								MessageBoxButtons.OK,
                                MessageBoxIcon.Error,
                                MessageBoxDefaultButton.Button1,
                                ex.Message + Environment.NewLine + ex.StackTrace,
                                400);
						}

						// OK is returned here whether or not creation succeeded.
						return DialogResult.OK;
					} 
					else 
					{
						return DialogResult.Cancel;
					}
				}
				default:
					return DialogResult.None;
			}
			// Reached after the welcome-screen flow finishes, whatever the user chose.
			return DialogResult.None;
		}
		/// <summary>
		/// Used both as the wizard's starting folder and as the folder browser's starting point.
		/// </summary>
		public static string GetDefaultAnalysisFolder() 
		{
			return CVInfo.DefaultFolder;
		}
	} // end of Sequencer
} // End of namespace
