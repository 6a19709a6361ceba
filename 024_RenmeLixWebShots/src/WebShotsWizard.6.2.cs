/*
 * Builds and checks the data behind a multi-page wizard that turns chosen scenarios and assumption
 * values into a web report, then writes the choices back to a settings object.
 * PopulateWebShotsPage rebuilds the grid's list of scenario/assumption/value items from the
 * current selections. Each ValidatePage method returns true on success and, when given wizard
 * event args, cancels navigation on failure. They share flags: _bShowAlerts decides whether
 * dialogs appear, and _bNavigateForward and _autoAddDefaultUseValues steer the value checks.
 * SaveAnalysisSettings turns alerts and default-adding off, runs ProcessCurrentWizardPage, then
 * copies _WebShotsData into _WebShotsTool; the utility routines below serve these pages.
 */
using System;
using System.ComponentModel;
using System.Collections;
using System.Drawing;
using System.Windows.Forms;
using System.Text.RegularExpressions;

using RenmeLix.Analysis;
using RenmeLix.BasicUI;

using ActiproSoftware.Wizard;

using ESRI.ArcGIS.Display;
using ESRI.ArcGIS.Carto;

using System.IO;


namespace RenmeLix.WebShots
{
	public partial class WebShotsWizard : System.Windows.Forms.Form
	{
		#region Page Specific Methods

		#region Page 2
		/// <summary>
		/// Rebuilds the grid list in two passes. First it drops items whose scenario is no longer
		/// in the analysis or the selection, or whose value is no longer a use value of its
		/// assumption. Then it adds an item for every selected scenario × assumption × use value
		/// that is not yet listed.
		/// </summary>
		private void PopulateWebShotsPage()
		{
			// remove any ws assumptions that are no longer associated with this analysis
			ArrayList al = new ArrayList();

			ICVScenario scCurrent = null;
			ICVValue vl = null;
			WSAssumption wsa = null;
			bool bfound = false;
			WebShotItem wsi = null;			

			try
			{
				// Commits any cell edit still open in the grid, so the user's last change is kept
				// before the list is rebuilt. Any failure, such as no current cell, is ignored.
				dgChooseWebShots.EndEdit(this.dgScenarioValues.TableStyles[0].GridColumnStyles[this.dgChooseWebShots.CurrentCell.ColumnNumber],this.dgChooseWebShots.CurrentRowIndex,false);
			}

			catch(Exception) {}


			foreach (WebShotItem theitem in _WebShotsData.WebShotValues)
			{
				wsi = theitem;

				// if the item is a scenario that we've removed, or if the item is in an assumption that is no
				// no longer associated with the analysis, remove it and any settings at the same time
				if(!(_Analysis.Scenarios.Contains(theitem.ScenarioName)) || !(_WebShotsData.Scenarios.Names.Contains(theitem.ScenarioName)))
				{
					// The item key is a plain concatenation of scenario, assumption and setting,
					// e.g. "Base" + "Rate" + "5" gives "BaseRate5"; RemoveItem looks items up by
					// this string.
					al.Add(theitem.ScenarioName + theitem.AssumptionName + theitem.SettingString);
				}

				else
				{
					bfound = false;

					wsa = _WebShotsData.WSAssumptions.Item(theitem.Assumption);

					if(wsa != null)
					{
						foreach(string setting in wsa.UseValuesList)
						{
							// Both sides are trimmed, so a stored setting of " 5 " still matches a
							// use value of "5".
							if(setting.Trim() == theitem.SettingString.Trim())
							{
								bfound = true;
								break;
							}
						}
					}

					if(!(bfound))
					{
						al.Add(theitem.ScenarioName + theitem.AssumptionName + theitem.SettingString);
					}
				}
			}	

			foreach (string wmin in al)
			{
				_WebShotsData.WebShotValues.RemoveItem(wmin);
			}

			// then populate with any new scenarios
			foreach(string scname in _WebShotsData.Scenarios.Names)
			{
				scCurrent = this._Analysis.Scenarios[scname];

				foreach(WSAssumption wsaitem in _WebShotsData.WSAssumptions)
				{
					wsa = wsaitem;

					foreach(string currentValue in wsaitem.UseValuesList)
					{
						// Builds the value with the type the assumption has in this scenario, so
						// that AsString below gives the same text that is used in existing item
						// keys.
						vl = new CVValue(wsaitem.Assumption.GetValue(scCurrent).ValueType, currentValue);

						if(!(_WebShotsData.WebShotValues.ContainsItem(scCurrent.Name + wsaitem.Assumption.Name + vl.AsString())))
						{
							// default isn't present

							wsi = new WebShotItem(scCurrent, wsaitem.Assumption, vl);

							_WebShotsData.WebShotValues.Add(wsi);
						}
					}
				}
			}
			// Rebinding with an empty data member shows the whole pruned and extended list.
			dgChooseWebShots.SetDataBinding(_WebShotsData.WebShotValues, "");

			dgChooseWebShots.Refresh();
		}
		#endregion



		#region Page 3
		private bool ValidatePage_2_ChooseScenarios()
		{
			return ValidatePage_2_ChooseScenarios(null);
		}
		/// <summary>
		/// Accepts only 1 to 5 selected scenarios. For example, 6 scenarios or 0 scenarios both
		/// fail. The overload without arguments passes null, so the check runs without cancelling
		/// any navigation.
		/// </summary>
		private bool ValidatePage_2_ChooseScenarios(ActiproSoftware.Wizard.WizardPageCancelEventArgs e)
		{			
			bool iReturn = true;
			int iScenarioCount = _WebShotsData.Scenarios.Count;
			
			if (iScenarioCount > 5)
			{
				if (_bShowAlerts)
				{
					RenmeLix.BasicUI.MessageBox.Show(this, WSResourceLoader.CreateString("msg_msg_TooManyScenarios", System.Environment.NewLine), WSResourceLoader.LoadString("msg_title_TooManyScenarios"), MessageBoxButtons.OK, MessageBoxIcon.Asterisk, MessageBoxDefaultButton.Button1, null,0,true);
				}
				iReturn = false;
		
			}

			else if (iScenarioCount <= 0)
			{
				if (_bShowAlerts)
				{
					RenmeLix.BasicUI.MessageBox.Show(this, WSResourceLoader.CreateString("msg_msg_NoScenarios", System.Environment.NewLine), WSResourceLoader.LoadString("msg_title_NoScenarios"), MessageBoxButtons.OK, MessageBoxIcon.Asterisk, MessageBoxDefaultButton.Button1, null,0,true);
				}
				
				iReturn = false;
			}

			// Navigation is cancelled only when the wizard supplied event args.
			if (!(iReturn) && !(e == null))
			{
				e.Cancel = true;
			}

			return iReturn;
		}
		#endregion



		#region Page 4
		private bool ValidatePage_3_ChooseAssumptions()
		{
			return ValidatePage_3_ChooseAssumptions(null);
		}
		/// <summary>
		/// Accepts only 1 to 5 chosen assumptions. With none, the user is asked a yes/no question,
		/// and Yes sets _bNoWebShots. The page still returns false in that case.
		/// </summary>
		private bool ValidatePage_3_ChooseAssumptions(ActiproSoftware.Wizard.WizardPageCancelEventArgs e)
		{		
			bool iReturn = true;
			
			int iAssumptionCount = _WebShotsData.WSAssumptions.AssumptionCount;

			// Reset on every call, so _bNoWebShots is only true right after the user answers Yes.
			// It stays false whenever alerts are off.
			_bNoWebShots = false;
			
			if (iAssumptionCount > 5)
			{
				if (_bShowAlerts)
				{
					RenmeLix.BasicUI.MessageBox.Show(this, WSResourceLoader.CreateString("msg_msg_TooManyAssumptions", System.Environment.NewLine), WSResourceLoader.LoadString("msg_title_TooManyAssumptions"), MessageBoxButtons.OK, MessageBoxIcon.Asterisk, MessageBoxDefaultButton.Button1, null,0,true);
				}

				iReturn = false;
			}

			else if (iAssumptionCount <= 0)
			{
				if (_bShowAlerts)
				{
					DialogResult dr = DialogResult.None;

					dr = RenmeLix.BasicUI.MessageBox.Show(this, WSResourceLoader.CreateString("msg_msg_NoAssumptions", System.Environment.NewLine),WSResourceLoader.LoadString("msg_title_NoAssumptions"), MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button1, null,0,true);

					if (dr == DialogResult.Yes)
					{
						_bNoWebShots = true;
					}
				}

				iReturn = false;
			}

		    if (!(iReturn) && !(e == null))
			{
				e.Cancel = true;
			}

			return iReturn;
		}
		#endregion


		#region Page 7
		
		private bool ValidatePage_5_SetValues()
		{
			return ValidatePage_5_SetValues(null);
		}
		/// <summary>
		/// Checks the assumption now being edited, and only when moving forward; otherwise it
		/// returns true. The use values must number 1 to 5, and every default value must already be
		/// among them. If a default is missing, the page fails so the user can see the updated
		/// list.
		/// </summary>
		private bool ValidatePage_5_SetValues(ActiproSoftware.Wizard.WizardPageCancelEventArgs e)
		{
			bool iReturn = true;

			ArrayList alValues = new ArrayList();
		
			WSAssumption wsa = null;

			if (_WebShotsData.WSAssumptions.CurrentWSAssumption != null && _bNavigateForward)
			{
					wsa = _WebShotsData.WSAssumptions.CurrentWSAssumption;

					if (wsa.UseValuesList.Count <= 0)
					{
						iReturn = false;

						if (!(e == null))
						{
							e.Cancel = true;
						}
						//alert the user
						if (_bShowAlerts)
						{
                            RenmeLix.BasicUI.MessageBox.Show(this, WSResourceLoader.CreateString("msg_msg_NoUseValues", System.Environment.NewLine), WSResourceLoader.LoadString("msg_title_NoUseValues"), MessageBoxButtons.OK, MessageBoxIcon.Asterisk, MessageBoxDefaultButton.Button1, null,0,true);
						}
					}

					else if (wsa.UseValuesList.Count > 5)
					{
						iReturn = false;

						if (!(e == null))
						{
							e.Cancel = true;
						}
						//alert the user
						if (_bShowAlerts)
						{
							RenmeLix.BasicUI.MessageBox.Show(this,WSResourceLoader.CreateString("msg_msg_TooManyOptions", System.Environment.NewLine), WSResourceLoader.LoadString("msg_title_TooManyOptions"), MessageBoxButtons.OK, MessageBoxIcon.Asterisk, MessageBoxDefaultButton.Button1, null,0,true);
						}
					}

					else
					{
						bool bDefaultsChanged;

						int iCount;

						iCount = wsa.UseValuesList.Count;

						bDefaultsChanged = false;

						// With auto-add on, every default is passed to SetUseValue, and any change
						// in the list's count is taken to mean a default was added. With auto-add
						// off, the list is only checked for a missing default.
						if (_autoAddDefaultUseValues)
						{
							iCount = wsa.UseValuesList.Count;

							foreach (string vl in wsa.WebShotDefaultsHash.Values)
							{
								wsa.SetUseValue(vl);
							}

							bDefaultsChanged = (iCount != wsa.UseValuesList.Count);
						}
						else
						{
							foreach (string wsValue in wsa.WebShotDefaultsHash.Values)
							{
								if (!(wsa.UseValuesList.Contains(wsValue)))
								{
									bDefaultsChanged = true;
									break;
								}
							}
						}

						iReturn = !(bDefaultsChanged);

						if (bDefaultsChanged)
						{
							if (!(e == null))
							{
								e.Cancel = true;
							}

							// Refreshes the list view so that defaults just added are visible
							// while the page stays open.
							PopulateLstVwUseValues(wsa);

							if (_bShowAlerts)
							{
								string sMessage = WSResourceLoader.LoadString("msg_msg_AddedDefaults");
								sMessage += System.Environment.NewLine;

								// Auto-adding can push the list past 5. For example, 4 use values
								// plus 2 new defaults gives 6. The message warns about this, and
								// the next validation rejects it as too many.
								if (wsa.UseValuesList.Count > 5)
								{
									sMessage += "  Adding defaults has put you over the limit.  Please remove one or more WebShots values";
								}
						
								RenmeLix.BasicUI.MessageBox.Show(this, sMessage, WSResourceLoader.LoadString("msg_title_AddedDefaults"), MessageBoxButtons.OK, MessageBoxIcon.Asterisk, MessageBoxDefaultButton.Button1, null,400,true);
							}
						}
					}
			}

			return iReturn;
		}
		#endregion
		
		#region Page 8
		private bool ValidatePage_6_ChooseWebShots()
		{
			return ValidatePage_6_ChooseWebShots(null);
		}
		/// <summary>
		/// Requires at least one item marked for the slide show. Otherwise it asks the user; the
		/// default button is No. Answering No skips ahead to the first report page that exists. The
		/// page returns false either way.
		/// </summary>
		private bool ValidatePage_6_ChooseWebShots(ActiproSoftware.Wizard.WizardPageCancelEventArgs e)
		{
			bool bSlideShow = false;

			bool iReturn = true;

			DialogResult dr = DialogResult.None;

			foreach(WebShotItem wsi in _WebShotsData.WebShotValues)
			{
				if(wsi.SlideShow == true)
				{
					bSlideShow = true;
					break;
				}
			}

			if(!(bSlideShow))
			{
				if (_bShowAlerts)
				{
					dr = RenmeLix.BasicUI.MessageBox.Show(this, WSResourceLoader.CreateString("msg_msg_NoSlideShow", System.Environment.NewLine), WSResourceLoader.LoadString("msg_title_NoSlideShow"), MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button2, null,0,true);
				}

				iReturn = false;
				
				if (!(e == null))
				{
					e.Cancel = true;
				}

				// When alerts are off, dr stays None, so no jump happens and the page simply
				// fails.
				if(dr == DialogResult.No)
				{
					// Suspends validation during the programmatic page change, so the pages passed
					// over are not validated along the way.
					_bSuspendValidation = true;

					if (_bAssumptionsPresent)
					{
						wzdWebShots.SelectedPage = wzdReportAssumptions;
					}

					else if (!(_bAssumptionsPresent) & _bIndicatorsPresent)
					{
						// Before jumping past a page, its data is extracted and the next page's
						// descriptions are filled in, in page order, just as normal navigation
						// would.
						ExtractData_Page8();

						PopulateAssumptionDescriptions();

						wzdWebShots.SelectedPage = wzdReportIndicators;
					}

					else if (!(_bAssumptionsPresent) & !(_bIndicatorsPresent) & _bChartsPresent)
					{
						ExtractData_Page8();

						PopulateAssumptionDescriptions();

						ExtractData_Page9();

						PopulateIndicatorDescriptions();

						wzdWebShots.SelectedPage = wzdReportCharts;
					}

					else if (!(_bAssumptionsPresent) & !(_bIndicatorsPresent) & !(_bChartsPresent))
					{
						ExtractData_Page8();

						PopulateAssumptionDescriptions();

						ExtractData_Page9();

						PopulateIndicatorDescriptions();

						ExtractData_Page10();

						PopulateChartDescriptions();

						wzdWebShots.SelectedPage = wzdDescriptions;
					}

					_bSuspendValidation = false;
				}

			}


			return iReturn;
			
		}
		#endregion


		#region Page 12
		/// <summary>
		/// Runs every check in turn instead of stopping at the first failure, so several messages
		/// can appear in one pass. Each failed field is given a suggested value or the input focus
		/// before the method returns false.
		/// </summary>
		private bool ValidatePage_14_Finish()
		{
			bool iReturn = true;

			string sTempDir = "";

			DialogResult dr = DialogResult.None;

			#region Title
			
			if(_WebShotsData.WebShotsTitle == "")
			{
				if (_bShowAlerts)
				{
					dr = RenmeLix.BasicUI.MessageBox.Show(this, WSResourceLoader.CreateString("msg_msg_NoTitle", System.Environment.NewLine), WSResourceLoader.LoadString("msg_title_NoTitle"), MessageBoxButtons.OK, MessageBoxIcon.Asterisk, MessageBoxDefaultButton.Button1, null,0,true);
				}

				// Proposes a title built from the analysis name and a resource suffix. The user
				// must confirm it with a second attempt.
				txtbxWebShotsTitle.Text = _Analysis.Name + WSResourceLoader.LoadString("str_prefix_WebShots");

				iReturn = false;
			}

			else
			{
				sTempDir = System.IO.Path.Combine(_WebShotsData.WebShotsFolder, _WebShotsData.WebShotsTitle);

				// Looks for an existing output folder named after the title. It asks about it only
				// when alerts are on, so with alerts off an existing folder passes.
				if(Directory.Exists(sTempDir) && _bShowAlerts)
				{
					dr = RenmeLix.BasicUI.MessageBox.Show(this,
						WSResourceLoader.CreateString("msg_msg_DirectoryExists", _WebShotsData.WebShotsTitle,
							System.Environment.NewLine), WSResourceLoader.LoadString("msg_title_DirectoryExists"),
						MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button1, null, 0, true);

					if (dr != DialogResult.Yes)
					{
						iReturn = false;

						// Any answer other than Yes rejects the title and replaces it with the
						// title returned by GetValidTitle.
						txtbxWebShotsTitle.Text = GetValidTitle(txtbxWebShotsTitle.Text);
					}
				}
			}
			#endregion Title

			#region Author
			if (_WebShotsData.WebShotsAuthor == "")
			{
				if (_bShowAlerts)
				{
					dr = RenmeLix.BasicUI.MessageBox.Show(this, WSResourceLoader.CreateString("msg_msg_NoAuthor", System.Environment.NewLine), WSResourceLoader.LoadString("msg_title_NoAuthor"), MessageBoxButtons.OK, MessageBoxIcon.Asterisk, MessageBoxDefaultButton.Button1, null,0,true);
				}

				// Fills the author with the current user's login name and still fails, so the user
				// sees the value before going on.
				txtbxWebShotsAuthor.Text = System.Environment.UserName;

				iReturn = false;
			}
			#endregion Author

			#region Logo
			if (chkAddGraphic.Checked)
			{
				// The logo path is kept in the picture box's Tag. The image must be loaded and the
				// file must still exist on disk.
				if ((picLogo.Image == null) || !File.Exists(picLogo.Tag.ToString()))
				{
					if (_bShowAlerts)
					{
						RenmeLix.BasicUI.MessageBox.Show(this, WSResourceLoader.LoadString("msg_msg_NoLogo"),
							WSResourceLoader.LoadString("msg_title_NoLogo"), MessageBoxButtons.OK,
							MessageBoxIcon.Asterisk, MessageBoxDefaultButton.Button1, null, 0, true);
					}
					btnSelectLogo.Focus();

					iReturn = false;
				}

				if (!ValidateURL(txtbxLogoURL.Text.Trim()))
				{
					if (_bShowAlerts)
					{
						dr = RenmeLix.BasicUI.MessageBox.Show(this,
							WSResourceLoader.CreateString("msg_msg_BadURL", System.Environment.NewLine),
							WSResourceLoader.LoadString("msg_title_BadURL"), MessageBoxButtons.OK,
							MessageBoxIcon.Asterisk, MessageBoxDefaultButton.Button1, null, 0, true);
					}

					txtbxLogoURL.Focus();

					iReturn = false;
				}
			}
			#endregion Logo

			return iReturn;
		}
		#endregion

		#endregion


		/// <summary>
		/// Hides the wizard while the report is built. It returns false if MakeWSReport returns
		/// "UNWRITABLE" or throws, and true otherwise. The outer handler reports errors raised
		/// while the report object is created.
		/// </summary>
		private bool ProcessWebShots()
		{
			try
			{

				bool iReturn = false;

				string oReturn = null;

				WebShotsReport WSReport = new WebShotsReport(this.Analysis, this, _WebShotsData);

				// Hide the WebShot setup wizard page so that the user won't be confused 
				// when the Generate WebShot form opens and the wizard is hidden behind it
				try
				{
					this.Hide();

					oReturn = WSReport.MakeWSReport();

					if(oReturn == "UNWRITABLE")
					{
						iReturn = false;
					}

					else
					{
						iReturn = true;
					}
				}

				catch(Exception)
				{
				}

				return iReturn;
			}

			catch (Exception theException)
			{
				CVError.ShowError(this, WSResourceLoader.LoadString("err_ProcessWebShots"), theException);
			}
			return false;
        }

        /// <summary>
        /// For each entry flagged to replace its component's description, finds the matching
        /// component in the analysis and copies the description onto it. Entries whose component is
        /// not found are skipped.
        /// </summary>
        private void UpdateComponentDescriptions(WSDescriptionComponents rptComponents) {
            foreach (WSDescriptionComponent dcs in rptComponents) {
                if (dcs.ReplaceComponentDescription) {
                    ICVAnalysisComponent component = dcs.GetComponent(_Analysis);
                    if (!(component is null)) {
                        component.Description = dcs.WSDescription;
                    }
                }
            }
        }
		#region Save/Load the Decision Tool

		/// <summary>
		/// Captures the wizard's current state into _WebShotsTool. Alerts and default-adding are
		/// turned off and forward navigation is set before the current page is processed, so its
		/// data is taken without dialogs and without changing use values. The flags are not
		/// restored here.
		/// </summary>
		private void SaveAnalysisSettings()
		{
			try
			{
				_bNavigateForward = true;
				_bShowAlerts = false;
				_autoAddDefaultUseValues = false;
				ProcessCurrentWizardPage();

				_WebShotsTool.AddGraphic = _WebShotsData.AddGraphic;
				_WebShotsTool.AnalysisDescription = _WebShotsData.AnalysisInformation.WSDescription;

				WSDescriptionComponents dcs = new WSDescriptionComponents();

				foreach(WSAssumption wsa in _WebShotsData.WSAssumptions)
				{
					dcs.Add(wsa);
				}

				_WebShotsTool.Assumptions = dcs;
				_WebShotsTool.IncludeAffectedComponents = _WebShotsData.IncludeAffectedComponents;
				_WebShotsTool.IncludeDateTime = _WebShotsData.IncludeDateTime;
				_WebShotsTool.LinkToReports = _WebShotsData.LinkToReports;
				_WebShotsTool.PathToGraphic = _WebShotsData.PathToGraphic;
				_WebShotsTool.ReportAssumptions = _WebShotsData.ReportAssumptions;
				_WebShotsTool.ReportCharts = _WebShotsData.ReportCharts;
				_WebShotsTool.ReportIndicators = _WebShotsData.ReportIndicators;
				_WebShotsTool.ReportsArray = _WebShotsData.ReportsArray;
				_WebShotsTool.ReportsDirPath = _WebShotsData.ReportsDirPath;

				_WebShotsTool.Scenarios = _WebShotsData.Scenarios;
				_WebShotsTool.SlideShow = _WebShotsData.SlideShow;
				_WebShotsTool.WebShotsAuthor = _WebShotsData.WebShotsAuthor;
				_WebShotsTool.WebShotsImageTitle = _WebShotsData.WebShotsImageTitle;
				_WebShotsTool.WebShotsImageURL = _WebShotsData.WebShotsImageURL;
				_WebShotsTool.WebShotsTitle = _WebShotsData.WebShotsTitle;
				_WebShotsTool.WebShotValuesArray = _WebShotsData.WebShotValuesArray;
				_WebShotsTool.WebShotsSummary = _WebShotsData.WebShotsSummary;
				_WebShotsTool.OpenWebShots = _WebShotsData.OpenWebShots;

				// The three assumption tables are cleared before refilling, so assumptions that
				// are no longer chosen leave no stale entries. The new-values table is left empty.
				_WebShotsTool.WSAssumptionDefaults.Clear();
				_WebShotsTool.WSAssumptionNewValues.Clear();
				_WebShotsTool.WSAssumptionUseValues.Clear();

				// SettingsInitialized is only ever set to true, and only once the finish page has
				// been shown.
				if (_finishDisplayed)
				{
					_WebShotsTool.SettingsInitialized = true;
				}


				_WebShotsTool.MapQuality = _WebShotsData.MapQuality;


				foreach(WSAssumption wsa in _WebShotsData.WSAssumptions)
				{
					_WebShotsTool.WSAssumptionDefaults[wsa.Assumption.Name] = wsa.WebShotDefaultsHash;
					// Use values are stored as a table keyed "0", "1" and so on, which keeps their
					// order.
					_WebShotsTool.WSAssumptionUseValues[wsa.Assumption.Name] = ArrayToHash(wsa.UseValuesList);
				}

                // if adding descriptions to analysis or scenarios occurs, we need to be sure the
                // analysis is saved once more with these descriptions - this ensures that the
                // setup tool contains the most recent information!
                if (_WebShotsData.AnalysisInformation.ReplaceComponentDescription) {
                    _Analysis.Description = _WebShotsData.AnalysisInformation.WSDescription;
                }

                UpdateComponentDescriptions(_WebShotsData.ReportAssumptions);
                UpdateComponentDescriptions(_WebShotsData.ReportCharts);
                UpdateComponentDescriptions(_WebShotsData.ReportIndicators);
                UpdateComponentDescriptions(_WebShotsData.Scenarios);
			}

			catch(Exception theException2)
			{
				CVError.ShowError(this, WSResourceLoader.LoadString("err_SaveAnalysisSettings"), theException2);
			}
		}
		#endregion

		#region Utility routines
		private ListViewItem AddListViewItem(ListView theListView, ArrayList alList, object aTag)
		{
			return AddListViewItem(theListView, alList, aTag, false);
		}

		private ListViewItem AddListViewItem(ListView theListView, ArrayList alList)
		{
			return AddListViewItem(theListView, alList, null, false);
		}

		/// <summary>
		/// Creates a row with one more subitem than there are values, because a new ListViewItem
		/// already holds subitem 0. For example, ["a","b"] yields "a", "b" and one trailing empty
		/// subitem. On failure it shows an error and returns null.
		/// </summary>
		private ListViewItem AddListViewItem(ListView theListView, ArrayList alList, object aTag, bool bChecked)
		{
			ListViewItem lviNewItem;
			int i;

			try
			{
				lviNewItem = new ListViewItem();
					
				foreach (string sColValue in alList)
				{
					lviNewItem.SubItems.Add("");
				}

				theListView.Items.AddRange(new ListViewItem[] {lviNewItem});

				for (i = 0; i <= alList.Count - 1; i++)
				{
					lviNewItem.SubItems[i].Text = Convert.ToString(alList[i]);
				}

				lviNewItem.Tag = aTag;

				// The checked state is applied only when the list view shows check boxes.
				if (theListView.CheckBoxes == true)
				{
					lviNewItem.Checked = bChecked;
				}

				return lviNewItem;
			}

			catch (Exception theException)
			{
				CVError.ShowError(this, WSResourceLoader.CreateString("err_AddListViewItem", theListView.Name), theException);
			}
			return null;
		}

		private bool AddValuesToListView(ArrayList alValues, ListView theListView, int iAddLimit)
		{
			return AddValuesToListView(alValues, theListView, iAddLimit, null);
		}

		private bool AddValuesToListView(ArrayList alValues, ListView theListView)
		{
			return AddValuesToListView(alValues, theListView, -1, null);
		}

		/// <summary>
		/// Adds each value that is not already in the first column of the list view (compared after
		/// trimming). An iAddLimit of -1 means no limit. Each added value is removed from the
		/// source text box or list view, and duplicates are left in the source.
		/// </summary>
		private bool AddValuesToListView(ArrayList alValues, ListView theListView, int iAddLimit, Control theSourceControl)
		{
			bool bExists = false;
			bool bCountOK = false;

			bool iReturn = true;

			ArrayList alTemp = null;

			if (iAddLimit > -1)
			{
				bCountOK = true;
			}

			foreach (string sValue in alValues)
			{
				// bExists stays true only when no row matches, which means the value is new and
				// should be added.
				bExists = true;

				foreach (ListViewItem lvi in theListView.Items)
				{
					if (lvi.SubItems[0].Text.Trim() == sValue.Trim())
					{
						bExists = false;
						break;
					}					
				}

				if (bCountOK)
				{
					// The limit only stops values that would actually be added. For example, with
					// a limit of 5 and 5 rows, the first new value ends the loop, returns false,
					// and leaves the remaining values unadded.
					if (bExists && theListView.Items.Count >= iAddLimit)
					{
						iReturn = false;
						break;
					}
				}

				if (bExists)
				{
					alTemp = new ArrayList();
						
					alTemp.Add(sValue);
					AddListViewItem(theListView, alTemp);
					if (!(theSourceControl == null))
					{
						if (theSourceControl.Name == txtbxNewValues.Name)
						{
							RemoveTextItem(this.txtbxNewValues, sValue);
						}
						else if (theSourceControl.Name == lstvwNewValues.Name)
						{
							RemoveListViewItem(lstvwNewValues, sValue);
						}
					}
				}

			}
			return iReturn;
		}

		private string AppendNumber(string inString)
		{
			return AppendNumber(inString, 0);
		}

		/// <summary>
		/// Increments the number at the end of a trimmed string, or appends 2 if there is none. For
		/// example, "Report9" becomes "Report10" and "Report" becomes "Report2". A MaxLength of 0
		/// means no limit.
		/// </summary>
		private string AppendNumber(string inString, int MaxLength)
		{
			int i = 0;

			int ilength = 0;

			string lastChar = null;

			string newInt = "1";

			inString = inString.Trim(' ');

			ilength = inString.Length;

			i = ilength;

			// Walks backwards through the numeric characters at the end. When the loop stops, i is
			// the length of the part before those digits, and newInt holds the digits, or "1" if
			// there were none.
			for(; i >= 1; i--)
			{
				lastChar = inString.Substring(i - 1, 1) ;

				if(!(Microsoft.VisualBasic.Information.IsNumeric(lastChar)))
				{
					break;
				}

				newInt = inString.Substring(inString.Length - (ilength - i + 1));
			}
			
			newInt = (Convert.ToInt32(newInt) + 1).ToString("D");

			if(MaxLength==0)
			{
				inString = inString.Substring(0, i) + newInt;
			}
			else
			{
				inString = inString.Substring(0, i);

				if (MaxLength > inString.Length + newInt.Length)
				{
					inString += newInt;
				}
				else
				{
					// When the result would not fit, the prefix is cut rather than the number. For
					// example, "Report9" with MaxLength 7 gives "Repor" + "10" = "Repor10".
					inString = inString.Substring(0, MaxLength - newInt.Length) + newInt;
				}
			}
			return inString;
		}

		/// <summary>
		/// Keys are the zero-based positions as strings. A null or empty list gives an empty table.
		/// </summary>
		private Hashtable ArrayToHash(ArrayList alValue)
		{
			Hashtable htResult = new Hashtable();

			int i = 0;

			if ((alValue != null) && (alValue.Count > 0))
			{

				foreach (object str in alValue)
				{
					htResult[i.ToString()] = str;
				
					i++;
				}
			}
			return htResult;
		}

		private string BrowseForImage()
		{
			string iReturn = null;
			

			OpenFileDialog oOpenFileDialog = new OpenFileDialog();
			oOpenFileDialog.Title = "Browse for Image";
			oOpenFileDialog.Filter = "Web Images (*.gif, *.jpg, *.png)|*.gif;*.jpg;*.png|All Files (*.*)|*.*";
			oOpenFileDialog.FilterIndex = 0;
			oOpenFileDialog.ShowReadOnly = false;
			oOpenFileDialog.ShowHelp = false;

			// The first browse starts in the analysis folder's "Compare Images" subfolder. After a
			// file has been picked, later browses keep the dialog's default starting folder.
			if (!(_bImageBrowsed))
			{
				string SetDir = null;

                SetDir = Path.Combine(_Analysis.Path, "Compare Images");

                oOpenFileDialog.InitialDirectory = SetDir;
			}

			if (oOpenFileDialog.ShowDialog(_FormsMgr.AppWindow) == System.Windows.Forms.DialogResult.OK)
			{
				_bImageBrowsed = true;

				iReturn = oOpenFileDialog.FileName;
			}
			else
			{
				// Cancelling returns an empty string, not null.
				iReturn= "";
			}

			return iReturn;
		}

		/// <summary>
		/// Removes every character in Path.InvalidPathChars plus / \ : * ? &lt; &gt; ". For
		/// example, "a:b?c" becomes "abc". An empty name is returned as is.
		/// </summary>
		private string GetCleanDirectoryName(string Name)
		{
			if (Name != "")
			{
				ArrayList al = new ArrayList(Path.InvalidPathChars);
		
				ArrayList al2 = new ArrayList();

				string hexValue = null;

				string pattern = "[";

				al2.Add("/"[0]);
				al2.Add(@"\"[0]);
				al2.Add(":"[0]);
				al2.Add("*"[0]);
				al2.Add("?"[0]);
				al2.Add("<"[0]);
				al2.Add(">"[0]);
				al2.Add("\""[0]);

				foreach (char ichar in al2)
				{
					if (!(al.Contains(ichar)))
					{
						al.Add(ichar);
					}
				}

				foreach (char invalidPathChar in al)
				{
					hexValue = Convert.ToInt32(invalidPathChar).ToString("x2");

					// Each character is written as a \x hex escape, so characters such as \ and "
					// cannot break the regex character class.
					pattern += @"\x" + hexValue;
				}

				pattern += "]";

				Name = Regex.Replace(Name, pattern, "");
			}
			return Name;
		}

		/// <summary>
		/// Removes commas, double quotes and single quotes. For example, a,b'c" becomes abc. An
		/// empty string is returned unchanged.
		/// </summary>
		private string GetCleanValue(string sValue)
		{
			if (sValue != "")
			{
				ArrayList al2 = new ArrayList();

				string hexValue = null;

				string pattern = null;

				pattern = "[";
				
				al2.Add(","[0]);
				al2.Add((char)34);
				al2.Add("'"[0]);

				foreach (char ichar in al2)
				{
						hexValue = Convert.ToInt32(ichar).ToString("x2");
						pattern += @"\x" + hexValue;
				}

				pattern += "]";

				sValue = Regex.Replace(sValue, pattern, "");
			}
			return sValue;
		}

		#endregion
	}
}
