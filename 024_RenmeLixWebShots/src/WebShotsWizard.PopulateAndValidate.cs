/*
 * Fills the wizard's pages from the shared _WebShotsData and the analysis, checks each page before
 * the wizard moves on, and finally writes the output. The populate methods bring list views and
 * data grids in line with that data in two passes: stale rows or items are gathered and removed
 * first, then missing ones are added, matched by path or item name. The validate methods return
 * false and set Cancel on the wizard's event args when they reject a page, and show messages only
 * when _bShowAlerts is set. Some of them jump ahead to a later page while _bSuspendValidation is
 * raised, extracting and describing each skipped page on the way. ProcessWebShots hides the form
 * and hands the data to WebShotsReport, and UpdateComponentDescriptions copies custom descriptions
 * back onto the analysis components.
 */
using System;
using System.Drawing;
using Microsoft.VisualBasic;
using System.IO;
using System.Collections;
using System.ComponentModel;
using System.Windows.Forms;
using ActiproSoftware;
using ActiproSoftware.Wizard;
using ESRI.ArcGIS.Geometry;
using ESRI.ArcGIS.Framework;
using RenmeLix.Analysis;
using RenmeLix.AnalysisUI;
using RenmeLix.BasicUI;
using MessageBoxButtons = RenmeLix.BasicUI.MessageBoxButtons;
using MessageBoxIcon = RenmeLix.BasicUI.MessageBoxIcon;
using RenmeLix.Utility;
using MessageBox = RenmeLix.BasicUI.MessageBox;

namespace RenmeLix.WebShots
{
	/// <summary>
	/// WebShots Wizard
	/// </summary>
	public partial class WebShotsWizard : System.Windows.Forms.Form
	{
		/// <summary>
		/// Private members.
		/// </summary>
		#region Private members.
		private void PopulateReportsPage() {
			// Defaults to collecting reports, so GetReports is called with true.
			PopulateReportsPage(true);
		}

		/// <summary>
		/// This routine adds the reports from the report directories to the display.
		/// </summary>
		private void PopulateReportsPage(bool bCollectReports) {
			// Rows to drop are gathered here and removed in a second pass, so the Items collection
			// being enumerated is not changed mid-loop.
			ArrayList alReportMatches = new ArrayList();
			ArrayList subItems = null;
			bool Exists = false;

			//  First check to see if the reports exist.
			foreach (ListViewItem lstvwReport in lstvwReports.Items) {
				// A row is dropped when its Tag is not a WSReportInfo or its file no longer exists
				// on disk. After this pass every remaining row carries a WSReportInfo, which the
				// cast in the duplicate check below relies on.
				if(lstvwReport.Tag != null && lstvwReport.Tag is WSReportInfo) {
					if(!File.Exists(((WSReportInfo) lstvwReport.Tag).Path)) {
						alReportMatches.Add(lstvwReport);
					}
				} else {
					alReportMatches.Add(lstvwReport);
				}
			}
			//  Remove list items that are no longer in the report directory.
			foreach (ListViewItem lstvwReport in alReportMatches) {
				lstvwReports.Items.Remove(lstvwReport);
			}

			//  Now, check the list of Reports!
			ArrayList toBeRemoved = new ArrayList();
			// Each report whose file exists and is not already listed gets a new row. A report
			// whose file is missing is queued for removal from ReportsArray.
			foreach (WSReportInfo reports in _WebShotsData.GetReports(bCollectReports)) {
                if (File.Exists(reports.Path)) {
                    Exists = false;
                    foreach (ListViewItem lvi in lstvwReports.Items) {
                        // Paths are compared case-insensitively through ToUpper, so "C:\R\a.rpt"
                        // and "c:\r\A.RPT" count as the same report and produce no second row.
                        if (((WSReportInfo)lvi.Tag).Path.ToUpper() == reports.Path.ToUpper()) {
                            Exists = true;
                            break;
                        }
                    }
                    if (!Exists) {
                        subItems = new ArrayList();
                        subItems.Add(reports.Name);
                        subItems.Add(reports.ReportDirectory);
                        // The row shows the report name and its directory, carries the
                        // WSReportInfo as its tag, and passes the report's Checked flag along.
                        AddListViewItem(lstvwReports, subItems, reports, reports.Checked);
                    }
                } else {
                    toBeRemoved.Add(reports);
                } 
			}
			// Missing reports are taken out of ReportsArray only after the loop over GetReports
			// has finished.
			foreach (WSReportInfo remove in toBeRemoved) {
				_WebShotsData.ReportsArray.Remove(remove);
			}
		}


		//  Routines that populate the lists.
		private void PopulateSavedReportCharts() {
			ArrayList subItems = null;
			// Adds one row for each chart whose name is not in _WebShotsTool.ReportCharts.
			// _bChartsPresent is set when at least one row is added; this method never clears it.
			foreach (ICVChart item in Analysis.Charts) {
                if (!_WebShotsTool.ReportCharts.Contains(item.Name)) {
                    subItems = new ArrayList();
                    subItems.Add(item.Name);
                    AddListViewItem(lstvwChartsOut, subItems, item);
                    _bChartsPresent = true;
                }
			}
		}

		/// <summary>
		/// Works like the chart list but for indicators, with the indicator's category shown in a
		/// second column. _bIndicatorsPresent is only ever set here, never cleared.
		/// </summary>
		private void PopulateSavedReportIndicators() {
			ArrayList subItems = null;
            foreach (ICVIndicator item in Analysis.Indicators) {
                if (!_WebShotsTool.ReportIndicators.Contains(item.Name)) {
                    subItems = new ArrayList();
                    subItems.Add(item.Name);
                    subItems.Add(item.Category);
                    AddListViewItem(lstvwIndicatorsOut, subItems, item);
                    _bIndicatorsPresent = true;
                }
            }
		}


        /// <summary>
        /// Rebuilds targetPg with one WebShots_ElementDescription per resolvable component, stacked
        /// vertically with 4-pixel margins. For example, the first control sits at y = 4, and if it
        /// is 50 high the next one sits at 4 + 50 + 4 = 58.
        /// </summary>
        private void AddDescriptionsControls(TabPage targetPg, WSDescriptionComponents compColl) {
            int iTab = 4;
            int iLocationY = iTab;
            int iLocationX = 4;
            ICVAnalysisComponent currComponent;
            Point controlLocation;
            string sRevertToolTip;
            WebShots_ElementDescription elementDescription = null;
            sRevertToolTip = WSResourceLoader.LoadString("tip_RevertDesc");

            // Clearing first makes repeated calls replace the page's controls rather than append
            // to them.
            targetPg.Controls.Clear();

            //  Populate the components and their descriptions.
            int ii;
            WSDescriptionComponent wsDescrComp;
            for(ii = 0; ii <  compColl.Count; ii++) {
                wsDescrComp = compColl[ii];
                // A component that cannot be resolved against _Analysis gets no control and does
                // not advance the Y position.
                currComponent = wsDescrComp.GetComponent(_Analysis);
                if (!(currComponent is null)) {
                    elementDescription = new WebShots_ElementDescription(currComponent);
                    targetPg.Controls.Add(elementDescription);
                    controlLocation = new Point(iLocationX, iLocationY);
                    elementDescription.Location = controlLocation;
                    // The stored ReplaceComponentDescription flag and text are applied only when
                    // WSDescription is non-empty. Otherwise the control keeps whatever description
                    // its constructor gave it.
                    if (!(string.IsNullOrEmpty(wsDescrComp.WSDescription))) {
                        elementDescription.ReplaceDefaultDescription = wsDescrComp.ReplaceComponentDescription;
                        elementDescription.Description = wsDescrComp.WSDescription;
                    }
                    elementDescription.SetRevertToolTip(tooltipWebShots, sRevertToolTip);
                    iLocationY = iLocationY + elementDescription.Height + iTab;
                }
                //  For the last UserControl, tell it so it knows not to end with a tab.
                if (!(elementDescription is null)) {
                    // This runs on every pass, so each control is marked false while later entries
                    // follow. At the final index, whichever control the variable then holds is
                    // marked true, which is an earlier control if the trailing components resolved
                    // to null.
                    elementDescription.IsLastControl = ii == compColl.Count - 1;
                }
            }
        }

        /// <summary>
        /// Builds the scenarios tab from the scenarios chosen in _WebShotsData.
        /// </summary>
        private void PopulateScenarioDescriptions() {
            AddDescriptionsControls(tpgScenarios, _WebShotsData.Scenarios);
        }

		/// <summary>
		/// Sets the values range and displays and sets the settings for adding scenario value.
		/// </summary>
		/// <param name="bNavigateForward">Forwards through the Assumptions if true.
		/// Backwards if false.</param>
		private void PopulateSetValuesPage(bool bNavigateForward) {
			// Passes no event args, so this overload can never cancel a wizard page change.
			PopulateSetValuesPage(bNavigateForward, null);
		}

		/// <summary>
		/// Sets the values range and displays and sets the settings for adding scenario value.
		/// </summary>
		/// <param name="bNavigateForward">Forwards through the Assumptions if true.
		/// Backwards if false.</param>
		private void PopulateSetValuesPage(bool bNavigateForward, WizardPageCancelEventArgs e) {
			ArrayList subItems = null;
			WSAssumption wsAssumptionPage = null;

            // Moving forward past the last assumption page (cursor at or beyond AssumptionCount)
            // leaves the set-values sequence and builds the WebShots grid instead. When there are
            // no assumptions at all, the wizard's own move is cancelled and the code selects a
            // page directly, with _bSuspendValidation raised around the jump and lowered after it.
            if (bNavigateForward && _WebShotsData.WSAssumptions.CurrentAssumptionPage >= _WebShotsData.WSAssumptions.AssumptionCount) {
                if (_WebShotsData.WSAssumptions.AssumptionCount <= 0) {
                    _bSuspendValidation = true;
                    if (!(e is null)) { e.Cancel = true; }
                    // The target is the first report page with content, checked in the order
                    // assumptions, indicators, charts, descriptions. Each page skipped over is
                    // extracted and described first. For example, with no assumptions or
                    // indicators but some charts, pages 8 and 9 are processed and the charts page
                    // is shown. The last condition is the complement of the others, so exactly one
                    // branch runs.
                    if (_bAssumptionsPresent) {
                        wzdWebShots.SelectedPage = wzdReportAssumptions;
                    }
                    else if (_bAssumptionsPresent == false & _bIndicatorsPresent) {
                        ExtractData_Page8();
                        PopulateAssumptionDescriptions();
                        wzdWebShots.SelectedPage = wzdReportIndicators;
                    }
                    else if (_bAssumptionsPresent == false & _bIndicatorsPresent == false & _bChartsPresent) {
                        ExtractData_Page8();
                        PopulateAssumptionDescriptions();
                        ExtractData_Page9();
                        PopulateIndicatorDescriptions();
                        wzdWebShots.SelectedPage = wzdReportCharts;
                    }
                    else if (_bAssumptionsPresent == false & _bIndicatorsPresent == false & _bChartsPresent == false) {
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
                // Runs whether or not a jump was made, so the WebShots grid is always rebuilt when
                // leaving forward.
                PopulateWebShotsPage();
                return;
            }

			try {
				// Commits any cell still being edited, so a typed value reaches ScenarioValues
				// before the cursor moves. Any exception is ignored, for example when there is no
				// current cell or no table style.
				dgScenarioValues.EndEdit(dgScenarioValues.TableStyles[0].GridColumnStyles[dgScenarioValues.CurrentCell.ColumnNumber], dgScenarioValues.CurrentRowIndex, false);
            } catch (Exception) { }

			// NextPage and PreviousPage move the shared assumption cursor and return the
			// assumption page it now points at.
			if (bNavigateForward) {
				wsAssumptionPage = _WebShotsData.WSAssumptions.NextPage();
			} else {
				wsAssumptionPage = _WebShotsData.WSAssumptions.PreviousPage();
			}
			// With the cursor at page 0, the labels are left untouched and e is not cancelled, so
			// the wizard's own page change goes ahead.
			if (_WebShotsData.WSAssumptions.CurrentAssumptionPage == 0) { return; }

			if (wsAssumptionPage != null) {
				// The wizard's move is cancelled while paging within the assumptions: forward to
				// page 2 or later, or backward to page 1 or later. The same wizard page then
				// redisplays with another assumption. For example, the first forward move to page
				// 1 is not cancelled, so the wizard arrives on this page; moving forward from page
				// 1 to page 2 is cancelled. Note that && binds tighter than ||.
				if (bNavigateForward && _WebShotsData.WSAssumptions.CurrentAssumptionPage > 1 ||
					!bNavigateForward &&  _WebShotsData.WSAssumptions.CurrentAssumptionPage > 0 ) {
					if(!(e is null)) {
						e.Cancel = true;
					}
				}
			}
			lblAssumptionName.Text = wsAssumptionPage.Assumption.Name;
			// The format text is looked up in _htAssumptionFormat by range type and shown as an
			// empty string when no entry exists.
			lblFormatVal.Text = Convert.ToString(_htAssumptionFormat[wsAssumptionPage.Assumption.Range.Type]);
			lblDefaultVal.Text = wsAssumptionPage.Assumption.DefaultLabel;
			lblUnitsVal.Text = wsAssumptionPage.Assumption.Units;
			
			// Only continuous ranges have a minimum, maximum and decimals. Every other range type
			// blanks those labels.
			switch (wsAssumptionPage.Assumption.Range.Type) {
				case ecv_RangeType.Continuous:
					lblMinVal.Text = wsAssumptionPage.Assumption.MinLabel;
					lblMaxVal.Text = wsAssumptionPage.Assumption.MaxLabel;
                    lblDecimalsVal.Text = wsAssumptionPage.Assumption.Decimals.ToString();
					break;
				default:
					lblMinVal.Text = "";
					lblMaxVal.Text = "";
					lblDecimalsVal.Text = "";
					break;
			}
			
			// Rebinding to ScenarioValues shows the values for the assumption the cursor now
			// points at.
			dgScenarioValues.SetDataBinding(_WebShotsData.WSAssumptions.ScenarioValues, "");
			dgScenarioValues.Refresh();

			// All four shift buttons start disabled. The switch below re-enables left and right
			// only for choice-list ranges, and up and down stay off.
			btnShiftUp.Enabled = false;
			btnShiftDown.Enabled = false;
			btnShiftLeft.Enabled = false;
			btnShiftRight.Enabled = false;

			switch (wsAssumptionPage.Assumption.Range.Type) {
                    //  Continuous.
				case ecv_RangeType.Continuous:
					// A continuous range takes free text, one value per line, in place of the
					// list. For example, a NewValuesList of "1" and "2" becomes "1" NewLine "2"
					// NewLine.
					lstvwNewValues.Enabled = true;
					btnShiftRight.Enabled = false;
					btnShiftLeft.Enabled = false;
					lstvwNewValues.Visible = false;
					lstvwNewValues.Items.Clear();
					txtbxNewValues.Visible = true;
					string sText = "";
					foreach (string str in wsAssumptionPage.NewValuesList) {
						sText += str + Environment.NewLine;
					}
					txtbxNewValues.Text  = sText;
					break;
                //  Boolean.
				case ecv_RangeType.ChoiceBoolean:
					btnShiftRight.Enabled = false;
					btnShiftLeft.Enabled = false;
					lstvwNewValues.Enabled = false;
					txtbxNewValues.Text = "";
					txtbxNewValues.Visible = false;
					lstvwNewValues.Visible = true;
					lstvwNewValues.Items.Clear();
					subItems = new ArrayList();
					subItems.Add("True");
					AddListViewItem(lstvwNewValues, subItems);
					subItems = new ArrayList();
					subItems.Add("False");
					AddListViewItem(lstvwNewValues, subItems);
					break;
				// Any other range lists the options GetOptions returns for the range and enables
				// both shift buttons.
				default:
					lstvwNewValues.Enabled = true;
					btnShiftRight.Enabled = true;
					btnShiftLeft.Enabled = true;
					txtbxNewValues.Text = "";
					txtbxNewValues.Visible = false;
					lstvwNewValues.Visible = true;
					lstvwNewValues.Items.Clear();
					foreach (string str in GetOptions(wsAssumptionPage.Assumption.Range)) {
						subItems = new ArrayList();
						subItems.Add(str);
						AddListViewItem(lstvwNewValues, subItems);
					}
					if(lstvwNewValues.SelectedItems.Count > 0) {
						btnShiftRight.Enabled = true;
					}
					break;
			}
			// This is called last so that values already chosen are taken out of the new-values
			// list or text just filled above.
			PopulateLstVwUseValues(wsAssumptionPage);
		}

		/// <summary>
		/// Fills lstvwUseValues from UseValuesList and removes each value from the new-values side,
		/// so a value is shown in only one place. List-based ranges use RemoveListViewItem;
		/// continuous ranges use RemoveTextItem.
		/// </summary>
		private void PopulateLstVwUseValues(WSAssumption wsAssumptionPage) {
			lstvwUseValues.Items.Clear();
			ArrayList subItems;
			foreach (string str in wsAssumptionPage.UseValuesList) {
				subItems = new ArrayList();
				subItems.Add(str);
				AddListViewItem(lstvwUseValues, subItems);
				if (wsAssumptionPage.Assumption.Range.Type != ecv_RangeType.Continuous) {
					RemoveListViewItem(lstvwNewValues, str);
				} else {
					RemoveTextItem(txtbxNewValues, str);
				}
			}
		}


		/// <summary>
		/// Populates the slideshow list from the WebShot values that are flagged for the slideshow.
		/// </summary>
		private void PopulateSlideShowOrder() {
            ArrayList toRemove = new ArrayList();
            ArrayList subItems = new ArrayList();
            bool bExists = false;
            WebShotItem webShotItem = null;
            //  First check to see if the slideshow items should exist at all!
            foreach (ListViewItem lviSlideShowItem in lstvwSlideShow.Items) {
                // A row is removed when its Tag is not a WebShotItem, when WebShotValues no longer
                // holds an item with that name, or when that item's SlideShow flag is now false.
                if (!(lviSlideShowItem.Tag is null) && lviSlideShowItem.Tag is WebShotItem) {
                    webShotItem = (WebShotItem)lviSlideShowItem.Tag;
                    if (!_WebShotsData.WebShotValues.ContainsItem(webShotItem.ItemName) || !_WebShotsData.WebShotValues.GetItem(webShotItem.ItemName).SlideShow) {
                        toRemove.Add(lviSlideShowItem);
                    }
                } else { toRemove.Add(lviSlideShowItem); }
            }
            //  Remove list items that are no longer flagged as SlideShow.
            foreach (ListViewItem lvi in toRemove) { lstvwSlideShow.Items.Remove(lvi); }

            //  Now compose a list of items to be added to the list.
            foreach (WebShotItem wsItem in _WebShotsData.WebShotValues) {
                webShotItem = wsItem;
                bExists = false;
                // After the first pass every row's Tag is a WebShotItem, which this cast relies
                // on. Rows are matched by ItemName, so existing rows are left where they are and
                // only unlisted slideshow items are added.
                foreach (object lviSlideShowItem in lstvwSlideShow.Items) {
                    if ((((WebShotItem)((ListViewItem)lviSlideShowItem).Tag).ItemName == wsItem.ItemName)) {
                        bExists = true;
                        break;
                    }
                }
                // The non-short-circuit & is harmless here, since both operands are plain bools.
                if ((bExists == false & wsItem.SlideShow == true)) {
                    subItems = new ArrayList();
                    subItems.Add(wsItem.ScenarioName);
                    subItems.Add(wsItem.AssumptionName);
                    subItems.Add(wsItem.SettingString);
                    AddListViewItem(lstvwSlideShow, subItems, wsItem);
                }
            } 
		}


		/// <summary>
		/// Populates the DataGrid with all the possible state values.
		/// </summary>
		private void PopulateWebShotsPage() {
			ArrayList toRemove = new ArrayList();
			ICVScenario oScenario = null;
			ICVValue scenarioVal = null;
			WSAssumption oAssumptionPage = null;
			bool Exists = false;
			WebShotItem wsItem = null;
            try {
                // Commits any pending grid edit before the grid's data is pruned and rebuilt; any
                // exception is ignored.
                dgChooseWebShots.EndEdit(dgScenarioValues.TableStyles[0].GridColumnStyles[dgChooseWebShots.CurrentCell.ColumnNumber], dgChooseWebShots.CurrentRowIndex, false);
            } catch (Exception) { }

			//  First check to see if the item exists at all!
			foreach (WebShotItem currItem in _WebShotsData.WebShotValues) {
				wsItem = currItem;
				if (!Analysis.Scenarios.Contains(currItem.ScenarioName) || 
					!_WebShotsData.Scenarios.Names.Contains(currItem.ScenarioName)) {
					// Removal keys are the scenario name, assumption name and setting string
					// concatenated, for example "Base" + "Rate" + "5" gives "BaseRate5".
					toRemove.Add(currItem.ScenarioName + currItem.AssumptionName + currItem.SettingString);
				} else {
					Exists = false;
					oAssumptionPage = _WebShotsData.WSAssumptions.Item(currItem.Assumption);
					if (oAssumptionPage != null) {
						foreach (string strUseValue in oAssumptionPage.UseValuesList) {
							if (strUseValue.Trim() == currItem.SettingString.Trim()) {
								Exists = true;
								break;
							}
						}
					}
					if (Exists == false) {
						toRemove.Add(currItem.ScenarioName + currItem.AssumptionName + currItem.SettingString);
					}
				}
			}
			// Removal happens after the loop, so WebShotValues is not changed while it is being
			// enumerated.
			foreach (string removeItem in toRemove) {
				_WebShotsData.WebShotValues.RemoveItem(removeItem);
			}

			// Adds a WebShotItem for every combination of chosen scenario, assumption and use
			// value not already present. For example, 2 scenarios, 2 assumptions and 3 use values
			// each give at most 12 items.
			foreach (string scenarioName in _WebShotsData.Scenarios.Names) {
				oScenario = this.Analysis.Scenarios[scenarioName];
				foreach (WSAssumption thisObj in _WebShotsData.WSAssumptions) {
					oAssumptionPage = thisObj;
					foreach (string strUseValue in thisObj.UseValuesList) {
						// The value is built from the string using the assumption's value type in
						// that scenario. The lookup key uses scenarioVal.AsString() rather than
						// the raw string.
						scenarioVal = new CVValue(thisObj.Assumption.GetValue(oScenario).ValueType, strUseValue);
						if (_WebShotsData.WebShotValues.ContainsItem(oScenario.Name + oAssumptionPage.Assumption.Name + scenarioVal.AsString()) == false) {
							wsItem = new WebShotItem(oScenario, oAssumptionPage.Assumption, scenarioVal);
							_WebShotsData.WebShotValues.Add(wsItem);
						}
					}
				}
			}
			//  Put the list into the datagrid.
			dgChooseWebShots.SetDataBinding(_WebShotsData.WebShotValues, "");
			dgChooseWebShots.Refresh();
		}
		#endregion //  Populate the Wizard pages.


		/// <summary>
		/// Private members.
		/// </summary>
		#region Page Navigation Section
		private bool ValidatePage_2_ChooseScenarios() {
			// Validates without event args, so nothing is cancelled and only the result is
			// returned.
			return ValidatePage_2_ChooseScenarios(null);
		}

		/// <summary>
		/// Validates that the minimum number of scenario names were entered.
		/// </summary>
		private bool ValidatePage_2_ChooseScenarios(WizardPageCancelEventArgs e) {
			// Between 1 and 5 scenarios are accepted. For example, 6 fails with the too-many
			// message and 0 fails with the none message.
			bool Validate = true;
			int count = _WebShotsData.Scenarios.Count;
			if (count > 5) {
                if (_bShowAlerts) {
                    MessageBox.Show(this, WSResourceLoader.CreateString("msg_msg_TooManyScenarios", Environment.NewLine), WSResourceLoader.LoadString("msg_title_TooManyScenarios"), MessageBoxButtons.OK, MessageBoxIcon.Information, MessageBoxDefaultButton.Button1, null, 0, true);
                }
				Validate = false;
			} else if (count <= 0) {
                if (_bShowAlerts) {
					MessageBox.Show(this, WSResourceLoader.CreateString("msg_msg_NoScenarios", Environment.NewLine), WSResourceLoader.LoadString("msg_title_NoScenarios"), MessageBoxButtons.OK, MessageBoxIcon.Information, MessageBoxDefaultButton.Button1, null, 0, true);
				}
				Validate = false;
			}
			// e is cancelled only when it is supplied and the check failed.
			if (Validate == false && !(e == null)) { e.Cancel = true; }
			return Validate;
		}
		#endregion

		#region Wizard Validation Code
		private bool ValidatePage_3_ChooseAssumptions() {
			return ValidatePage_3_ChooseAssumptions(null);
		}

		/// <summary>
		/// Validation handler for the section that adds the Assumptions to the ArrayList for use with the reports.
		/// </summary>
		private bool ValidatePage_3_ChooseAssumptions(WizardPageCancelEventArgs e) {
			// Between 1 and 5 assumptions are accepted. _bNoWebShots is reset on every call.
			bool bValidate = true;
			int nCount = _WebShotsData.WSAssumptions.AssumptionCount;

			_bNoWebShots = false;
			if (nCount > 5) {
				if (_bShowAlerts) {
					MessageBox.Show(this, WSResourceLoader.CreateString("msg_msg_TooManyAssumptions", Environment.NewLine), WSResourceLoader.LoadString("msg_title_TooManyAssumptions"), MessageBoxButtons.OK, MessageBoxIcon.Information, MessageBoxDefaultButton.Button1, null, 0, true);
				}
				bValidate = false;
			} else if (nCount <= 0) {
				// With zero assumptions, _bNoWebShots is set only when alerts are on and the user
				// answers Yes; the page still fails validation. With alerts off, short-circuiting
				// skips the question and the flag stays false.
				if( _bShowAlerts && MessageBox.Show(this, WSResourceLoader.CreateString("msg_msg_NoAssumptions", Environment.NewLine), 
					WSResourceLoader.LoadString("msg_title_NoAssumptions"), 
					System.Windows.Forms.MessageBoxButtons.YesNo, System.Windows.Forms.MessageBoxIcon.Question, System.Windows.Forms.MessageBoxDefaultButton.Button1, null, 0, true) == System.Windows.Forms.DialogResult.Yes) {
					_bNoWebShots = true;
				}
				bValidate = false;
			}
			if (bValidate == false && !(e == null)){ e.Cancel = true; }
			return bValidate;
		}

		private bool ValidatePage_5_SetValues() {
			return ValidatePage_5_SetValues(null);
		}

		/// <summary>
		/// Validation handler for the section that adds the possible outcome values to the ArrayList for use with the reports.
		/// </summary>
		private bool ValidatePage_5_SetValues(WizardPageCancelEventArgs e) {
			bool bValidate = true;
			// The check applies only when moving forward with a current assumption. In every other
			// case the method returns true.
			if (_WebShotsData.WSAssumptions.CurrentWSAssumption != null && _bNavigateForward) {
				ArrayList Values = new ArrayList();
                WSAssumption currentAssumption = null;
				currentAssumption = _WebShotsData.WSAssumptions.CurrentWSAssumption;
				// The current assumption needs between 1 and 5 use values before the wizard may go
				// forward.
				if (currentAssumption.UseValuesList.Count <= 0) {
					bValidate = false;
                    //  Don't let them go forward until they select one!
                    if (!(e is null)) { e.Cancel = true; }
                    if (_bShowAlerts) {
						MessageBox.Show(this, WSResourceLoader.CreateString("msg_msg_NoUseValues", Environment.NewLine), WSResourceLoader.LoadString("msg_title_NoUseValues"), MessageBoxButtons.OK, MessageBoxIcon.Information, MessageBoxDefaultButton.Button1, null, 0, true);
					}
				} else if (currentAssumption.UseValuesList.Count > 5) {
					bValidate = false;
                    //  Don't let them go forward until they select no more than five!  (Otherwise, the slideshow is crowded).
                    if (!(e is null)) { e.Cancel = true; }
					if (_bShowAlerts) {
						MessageBox.Show(this, WSResourceLoader.CreateString("msg_msg_TooManyOptions", Environment.NewLine), WSResourceLoader.LoadString("msg_title_TooManyOptions"), MessageBoxButtons.OK, MessageBoxIcon.Information, MessageBoxDefaultButton.Button1, null, 0, true);
					}
				} else {
                    // Handle adding any default values.
                    // 1. Find any missing default values.
                    // 2. Add missing default values, or tell users which ones they are.
                    // 3. Repopulate the screen, so users can make appropriate changes.
                    bool bMissingDefaults = false;
                    // The auto-add path calls SetUseValue for every default and detects additions
                    // by a change in count. For example, going from 3 use values to 4 marks
                    // defaults as missing.
                    if (_autoAddDefaultUseValues) {
                        int nCountBeforeAddingDefaults = currentAssumption.UseValuesList.Count;
                        //  Now that the WebShots Defaults exist, check to make sure the
                        //  default possible values are selected!
                        //  There are two ways to do this.  We can either make sure all defaults have
                        //  a checkmark occur in the "use value" column (as users have a heightened awareness of actually
                        //  choosing a "use value", and may like knowing that the default values were selected), or we can
                        //  auto-add the defaults automatically.  The latter approach is used here.
                        foreach (string strDefaultValue in currentAssumption.WebShotDefaultsHash.Values) {
                            currentAssumption.SetUseValue(strDefaultValue);
                        }

                        //  If items were added, repopulate screen, so updates can be made on screen.
                        bMissingDefaults = !(nCountBeforeAddingDefaults == currentAssumption.UseValuesList.Count);
                    } else {
                        // Without auto-add, the loop only looks for the first default absent from
                        // UseValuesList and adds nothing.
                        foreach (string strDefaultValue in currentAssumption.WebShotDefaultsHash.Values) {
                            if (!currentAssumption.UseValuesList.Contains(strDefaultValue)) {
                                bMissingDefaults = true;
                                break;
                            }
                        }
                    }
                    // The page fails whenever defaults were missing, even when they have just been
                    // added, so the user sees the updated list before continuing.
                    bValidate = (bMissingDefaults == false);

                    if (bMissingDefaults) {
                        if (!(e is null)) { e.Cancel = true; }
                        // Redraws the use-values list so that any newly added defaults appear on
                        // screen.
                        PopulateLstVwUseValues(currentAssumption);
                        if (_bShowAlerts) {
                            string strMsg = WSResourceLoader.LoadString("msg_msg_AddedDefaults");
                            strMsg += Environment.NewLine;
                            // Adding defaults can push the count past 5. The message says so, and
                            // the next forward attempt then fails in the too-many branch above.
                            if (currentAssumption.UseValuesList.Count > 5) {
                                strMsg += "  Adding defaults has put you over the limit.  Please remove one or more WebShots values";
                            }
                            MessageBox.Show(this, strMsg, WSResourceLoader.LoadString("msg_title_AddedDefaults"), MessageBoxButtons.OK, MessageBoxIcon.Information, MessageBoxDefaultButton.Button1, null, 400, true);
                        }
                    }
                }
			}
			return bValidate;
		}

		private bool ValidatePage_6_ChooseWebShots() {
			return ValidatePage_6_ChooseWebShots(null);
		}

		/// <summary>
		/// Validation handler for choosing webshot values to include in the report.
		/// </summary>
		private bool ValidatePage_6_ChooseWebShots(WizardPageCancelEventArgs e) {
			bool bSlideShow = false;
			bool bValidate = true;
			DialogResult dlgResult = DialogResult.None;
			// The page is valid only if at least one WebShotValues item is flagged for the
			// slideshow.
			foreach (object item in _WebShotsData.WebShotValues) {
				if (((WebShotItem) item).SlideShow) {
					bSlideShow = true;
					break;
				}
			}
			if (!bSlideShow) {
				if (_bShowAlerts) {
					// dlgResult stays None when alerts are off, so the page fails without any
					// jump.
					dlgResult = MessageBox.Show(this, WSResourceLoader.CreateString("msg_msg_NoSlideShow", Environment.NewLine), WSResourceLoader.LoadString("msg_title_NoSlideShow"), MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button2, null, 0, true);
				}
				bValidate = false;;
                if(!(e is null)) { e.Cancel = true; }

				// Answering No skips ahead to the report pages, choosing the target and processing
				// skipped pages in the same way as leaving the set-values sequence with no
				// assumptions. Answering Yes keeps the user on this page, since e is already
				// cancelled.
				if (dlgResult == DialogResult.No) {
					_bSuspendValidation = true;
					if (_bAssumptionsPresent) {
						wzdWebShots.SelectedPage = wzdReportAssumptions;
					}
					else if (_bAssumptionsPresent == false & _bIndicatorsPresent) {
						ExtractData_Page8();
						PopulateAssumptionDescriptions();
						wzdWebShots.SelectedPage = wzdReportIndicators;
					}
					else if (_bAssumptionsPresent == false & _bIndicatorsPresent == false & _bChartsPresent) {
						ExtractData_Page8();
						PopulateAssumptionDescriptions();
						ExtractData_Page9();
						PopulateIndicatorDescriptions();
						wzdWebShots.SelectedPage = wzdReportCharts;
					}
					else if (_bAssumptionsPresent == false & _bIndicatorsPresent == false & _bChartsPresent == false) {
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
			return bValidate;
		}

		private bool ValidatePage_14_Finish() {
			bool bValidate = true;
			// An empty title fails the check and fills in a suggestion: the analysis name followed
			// by a suffix from resources.
			if (_WebShotsData.WebShotsTitle == "") {
				if (_bShowAlerts) {
					MessageBox.Show(this, WSResourceLoader.CreateString("msg_msg_NoTitle", Environment.NewLine), WSResourceLoader.LoadString("msg_title_NoTitle"), MessageBoxButtons.OK, MessageBoxIcon.Information, MessageBoxDefaultButton.Button1, null, 0, true);
				}
				txtbxWebShotsTitle.Text = Analysis.Name + WSResourceLoader.LoadString("str_prefix_WebShots");
				bValidate = false;
			} else if (Directory.Exists(Path.Combine(_WebShotsData.WebShotsFolder, _WebShotsData.WebShotsTitle))) {
				if( _bShowAlerts && MessageBox.Show(this, WSResourceLoader.CreateString("msg_msg_DirectoryExists", _WebShotsData.WebShotsTitle, Environment.NewLine), 
					WSResourceLoader.LoadString("msg_title_DirectoryExists"), 
					System.Windows.Forms.MessageBoxButtons.YesNo, System.Windows.Forms.MessageBoxIcon.Question, System.Windows.Forms.MessageBoxDefaultButton.Button1, null, 0, true) != System.Windows.Forms.DialogResult.Yes) {
					bValidate = false;
					txtbxWebShotsTitle.Text = GetValidTitle(txtbxWebShotsTitle.Text);
				}
			}
			// This check is independent of the title check, so one call can show several messages
			// and fill several fields.
			if(_WebShotsData.WebShotsAuthor == "") {
				if (_bShowAlerts) {
					MessageBox.Show(this, WSResourceLoader.CreateString("msg_msg_NoAuthor", Environment.NewLine), WSResourceLoader.LoadString("msg_title_NoAuthor"), MessageBoxButtons.OK, MessageBoxIcon.Information, MessageBoxDefaultButton.Button1, null, 0, true);
				}
				txtbxWebShotsAuthor.Text = Environment.UserName;
				bValidate = false;
			}
			if (chkAddGraphic.Checked) {
				// With a graphic requested, both a loaded image and an existing file at the path
				// stored in picLogo.Tag are required.
				if (picLogo.Image == null || !File.Exists(picLogo.Tag.ToString())) {
					if (_bShowAlerts) {
						MessageBox.Show(this, WSResourceLoader.LoadString("msg_msg_NoLogo"), WSResourceLoader.LoadString("msg_title_NoLogo"), MessageBoxButtons.OK, MessageBoxIcon.Information, MessageBoxDefaultButton.Button1, null, 0, true);
					}
					btnSelectLogo.Focus();
					bValidate = false;
				}
                // The logo URL is checked only when a graphic is requested, and its trimmed text
                // goes to ValidateURL.
                if (ValidateURL(txtbxLogoURL.Text.Trim())==false) {
					if (_bShowAlerts) {
						MessageBox.Show(this, WSResourceLoader.CreateString("msg_msg_BadURL", Environment.NewLine), WSResourceLoader.LoadString("msg_title_BadURL"), MessageBoxButtons.OK, MessageBoxIcon.Information, MessageBoxDefaultButton.Button1, null, 0, true);
					}
					txtbxLogoURL.Focus();
					bValidate = false;
				}
			}
			return bValidate;
		}
		#endregion //  Validate the Wizard pages.


		/// <summary>
		/// Processes the report spec and writes it out as an xml report spec file.  Writes any requested report files.
		/// Also composes and writes the charts as stand-alone images and writes out the html file that references them.
		/// </summary>
		private bool ProcessWebShots() {
			try {
				bool bCompleted = false;
				WebShotsReport report = new WebShotsReport(this.Analysis, this, _WebShotsData);
				try {
					// The form is hidden before the reports are written, and this method does not
					// show it again.
					this.Hide();
					//  This writes out all reports.  (Uses Charts and Maps).
					if(report.MakeWSReport() == "UNWRITABLE") {
						bCompleted = false;
					} else {
						bCompleted = true;
					}
				} catch (Exception) {}				
				return bCompleted;
			} catch (Exception ex) {
				// Only errors raised outside the inner try reach this handler; they are shown to
				// the user and the method returns false.
				CVError.ShowError(this, WSResourceLoader.LoadString("err_ProcessWebShots"), ex);
			}
			return false;
		}

		/// <summary>
		/// All of the webshot components are written out.  Those components
		/// that have been flagged as "ReplaceDefaultDescription" above and have a custom entry
		/// will be set here.
		/// </summary>
		private void UpdateComponentDescriptions(WSDescriptionComponents rptComponents) {
			// Only components flagged ReplaceComponentDescription are changed, and only when they
			// still resolve against _Analysis. WSDescription is copied as it is.
			foreach (WSDescriptionComponent wsComponent in rptComponents) {
				if (wsComponent.ReplaceComponentDescription) {
					ICVAnalysisComponent component = wsComponent.GetComponent(_Analysis);
					if (!(component is null)) {
						component.Description = wsComponent.WSDescription;
					}
				}
			}
		}
	}
}
