using System;
using System.ComponentModel;
using System.Collections;
using System.Resources;
using System.Windows.Forms;
using System.IO;
using System.Text.RegularExpressions;
using RenmeLix.Utility;
using RenmeLix.BasicUI;
using RenmeLix.Analysis;
using RenmeLix.AnalysisUI;
using WizardNavEvent = ActiproSoftware.Wizard.WizardNavigationEventArgs;
using PageCancelEvent = ActiproSoftware.Wizard.WizardPageCancelEventArgs;
using ESRI.ArcGIS.ArcMapUI;
using ESRI.ArcGIS.Carto;
using RenmeLix.Utility;

namespace RenmeLix.WebShots {
	#region <class defn>

    public partial class WebShotsWizard : System.Windows.Forms.Form {

		/// private void GetDependentScenarios(...)
		/// Description: 	Recursively walks a formula; for a Lookup operand whose scenario is one of the chosen
		///					WebShots scenarios, adds that scenario name to the list
		private void GetDependentScenarios(ICVFormula f, ArrayList alScenarios, string sHostLayer) {
			try {
				ICVLookup aLookup = null;

				if (f is CVOpIf) {
					GetDependentScenarios(f.GetOperand(0), alScenarios, sHostLayer);
					GetDependentScenarios(f.GetOperand(2), alScenarios, sHostLayer);
				} else if (f is CVOpElse) {
					GetDependentScenarios(f.GetOperand(0), alScenarios, sHostLayer);
				} else if (f is CVOpEqual) {
					GetDependentScenarios(f.GetOperand(0), alScenarios, sHostLayer);
					GetDependentScenarios(f.GetOperand(1), alScenarios, sHostLayer);
				} else if (f is CVOpSubtract) {
					GetDependentScenarios(f.GetOperand(0), alScenarios, sHostLayer);
					GetDependentScenarios(f.GetOperand(1), alScenarios, sHostLayer);
				} else if (f is CVOpMultiply) {
					GetDependentScenarios(f.GetOperand(0), alScenarios, sHostLayer);
					GetDependentScenarios(f.GetOperand(1), alScenarios, sHostLayer);
				} else if (f is CVOpDivide) {
					GetDependentScenarios(f.GetOperand(0), alScenarios, sHostLayer);
					GetDependentScenarios(f.GetOperand(1), alScenarios, sHostLayer);
				} else if (f is CVOpParen) {
					GetDependentScenarios(f.GetOperand(0), alScenarios, sHostLayer);
				} else if (f is CVOpLookup) {
					// The lookup text is read relative to the host layer, so the same formula can
					// point at different layers on different hosts.
					aLookup = CVFormulaHelper.ParseLookup(Analysis, f.GetOperand(0).FormulaString, sHostLayer);

					// Only scenarios chosen for WebShots are added. A scenario reached more than
					// once is added each time it is found.
					if (aLookup.ScenarioSpecified && _WebShotsData.Scenarios.Contains(aLookup.ScenarioName)) {
						alScenarios.Add(aLookup.ScenarioName);
					}
				}
				return;
			} catch (System.Exception ex) {
				CVError.ShowError(this, WSResourceLoader.CreateString("err_GetDependentScenarios", f.FormulaString), ex);
				return;
			}
		}
		/// End

		/// private GetOptions(...)
		/// Description: Adds Range Choices (DiscreteRange only) to an ArrayList which is returned by the function
		private ArrayList GetOptions(ICVRange aRange) {
			ArrayList alReturn = new ArrayList();
			ICVDiscreteRange aDiscreteRange = null;

			// The cast throws InvalidCastException when the range is not discrete, so callers must
			// pass only discrete ranges.
			aDiscreteRange = ((ICVDiscreteRange)(aRange));

			foreach (object o in aDiscreteRange.Choices) {
				alReturn.Add(o.ToString());
			}
			return alReturn;
		}
		/// End

		/// private string GetValidTitle(...)
		/// Description:	Makes a title valid as a directory name and unique, appending a number while a folder
		///					of that name already exists in the WebShots folder
		/// Note: 			Overloaded 1) GetValidTitle("")
		///						  		2) GetValidTitle("", iMaxLength)
		///					Overloaded functions call the more complete version, getting a valid title which is less than specified length.
		private string GetValidTitle(string Title) {
			return GetValidTitle(Title, 0);
		}

		/// <summary>
		/// A MaxLength of 0 is passed through to AppendNumber unchanged. The loop ends only when
		/// the combined path is free, so the returned title never names an existing folder at the
		/// time of the check.
		/// </summary>
		private string GetValidTitle(string Title, int MaxLength) {
			Title = GetCleanDirectoryName(Title);
			while (System.IO.Directory.Exists(System.IO.Path.Combine(_WebShotsData.WebShotsFolder, Title))) {
				Title = AppendNumber(Title, MaxLength);
			}
			return Title;
		}
		/// End

		/// private HashToArray(...)
		/// Description: Creates an ArayList for a given HashTable
		private ArrayList HashToArray(Hashtable htValue) {

			ArrayList alList = new ArrayList();
			int i = 0;

			if (htValue != null && htValue.Count > 0)
			{
				// The table is read by the string keys "0", "1", ... up to Count-1. A key missing
				// from that run yields a null entry in the list and does not stop the loop.
				for (i = 0; i <= htValue.Count - 1; i++)
				{
					alList.Add(htValue[System.Convert.ToString(i)]);
				}
			}
			return alList;
		}
		/// End

		/// private void ListComponents(...)
		/// Description: 	Adds analysis components to a combo box
		///					Layers are only added if they are valid and have SourceType = VECTOR
		private void ListComponents(ICollection items, System.Windows.Forms.ComboBox cbo, bool bClear) {

			ICVLayer aLayer = null;

			if (bClear) {
				cbo.Items.Clear();
			}
			foreach (ICVAnalysisComponent aComponent in items) {
				if (aComponent.ComponentType == ecv_AnalysisComponentType.CV_AC_LAYER) {
					aLayer = ((ICVLayer)(aComponent));
					// Only valid vector layers are offered. Components that are not layers are
					// always added.
					if (aLayer.IsValid & aLayer.SourceType == ecv_DatasetType.CV_DSTYPE_VECTOR) {
						cbo.Items.Add(new ComboItem(aComponent, aComponent.Name));
					}
				} else {
					cbo.Items.Add(new ComboItem(aComponent, aComponent.Name));
				}
			}

			// The first entry is selected so the combo never shows a blank choice while it has
			// items.
			if (cbo.Items.Count > 0) {
				cbo.SelectedIndex = 0;
			}
			return;
		}
		/// End

		/// private void ListViewCheck(...)
		/// Description: 	Checks ListView Item for CTRL-Click activity, specifically for checking.  If found, all other items
		///					get the same checked state as the target item
		/// Note:			Uses _bIgnoreCheck to avoid re-entering while the other items are being checked
		private void ListViewCheck(System.Windows.Forms.ListView theListView, System.Windows.Forms.ItemCheckEventArgs e) {

			// Setting item.Checked below raises ItemCheck again for every other item; this flag
			// makes those nested events return at once, so one Ctrl-click is applied only once.
			if (_bIgnoreCheck) {
				return;
			}
			if ((Control.ModifierKeys & Keys.Control) == Keys.Control) {
				bool bCheck = false;
				bCheck = e.NewValue == System.Windows.Forms.CheckState.Checked;
				this._bIgnoreCheck = true;
				foreach (ListViewItem item in theListView.Items) {
					// The clicked item is skipped because its new state comes from e.NewValue,
					// which the ListView applies after this handler returns.
					if (item.Index != e.Index) {
						item.Checked = bCheck;
					}
				}
				this._bIgnoreCheck = false;
			}
			return;
		}
		/// End

		/// private void LoadControlText(...)
		/// Description:	Loads text into the given controls from resource strings named with the given prefix plus the
		///					control name
		///	Note:			Works for checkboxes, labels, group boxes, radio buttons, buttons and column headers.
		private void LoadControlText(string sPrefix, object[] ControlArray) {
			int i = 0;

			for (i = 0; i <= ControlArray.GetUpperBound(0); i++) {
				if (ControlArray[i] is CheckBox) {
					((CheckBox)(ControlArray[i])).Text = WSResourceLoader.LoadString(sPrefix + ((CheckBox)(ControlArray[i])).Name);
				} else if (ControlArray[i] is Label) {
					((Label)(ControlArray[i])).Text = WSResourceLoader.LoadString(sPrefix + ((Label)(ControlArray[i])).Name);
				} else if (ControlArray[i] is GroupBox) {
					((GroupBox)(ControlArray[i])).Text = WSResourceLoader.LoadString(sPrefix + ((GroupBox)(ControlArray[i])).Name);
				} else if (ControlArray[i] is RadioButton) {
					((RadioButton)(ControlArray[i])).Text = WSResourceLoader.LoadString(sPrefix + ((RadioButton)(ControlArray[i])).Name);
				} else if (ControlArray[i] is Button) {
					((Button)(ControlArray[i])).Text = WSResourceLoader.LoadString(sPrefix + ((Button)(ControlArray[i])).Name);
				} else if (ControlArray[i] is ColumnHeader) {
					((ColumnHeader)(ControlArray[i])).Text = WSResourceLoader.LoadString(sPrefix + ((ColumnHeader)(ControlArray[i])).Name);
				}
			}
			return;
		}
		/// End

		/// private void OnHelp(...)
		/// Description:	Displays the given help topic
		private void OnHelp(int iTopic) {
			CVHtmlHelper.DisplayTopic(iTopic);
		}

		private void OnHelp(string sPage) {
			CVHtmlHelper.DisplayTopic(sPage);
		}
		/// End

		/// private void PromoteChecked, ListView(...)
		/// Description: 	Moves CHECKED items in a listview up or to the top of the list.
		///					These items are store in new ArrayList, then removed and re-added as items to
		///					the target list box.
		private void PromoteChecked(System.Windows.Forms.ListView theListView) {

			ArrayList alHolder = new ArrayList();
			int i = 0;

			foreach (ListViewItem item in theListView.Items) {
				if (item.Checked) {
					alHolder.Add(item);
				}
			}

			// Each checked item is removed and reinserted at the next top position, so checked
			// items keep their relative order and unchecked items keep theirs below them.
			foreach (ListViewItem item2 in alHolder) {
				theListView.Items.Remove(item2);
				theListView.Items.Insert(i, item2);
				i++;
			}
			return;
		}
		/// End

		/// private void RemoveItem, LisView(...)
		/// Description:	Removes the first item in listview whose text equals the given input string
		private void RemoveListViewItem(System.Windows.Forms.ListView theListView, string sValue) {

			bool bFound = false;
			ListViewItem anItem = null;

			try
			{
				foreach (ListViewItem aLVItem in theListView.Items) {
					if (aLVItem.SubItems[0].Text == sValue) {
						bFound = true;
						anItem = aLVItem;
						break;
					}
				}
				if (bFound) {
					theListView.Items.Remove(anItem);
				}
			} catch (System.Exception ex)
			{
				CVError.ShowError(this, WSResourceLoader.LoadString("err_RemoveListViewItem"), ex);
			}
			return;
		}
		/// End

		/// private void RemoveItem, TextBox
		/// Description: 	Removes item from text box by creating a new list of lines, dropping any line that 
		///					matches the sValue passed into the function
		private void RemoveTextItem(System.Windows.Forms.TextBox theTextBox, string sValue) {
			ArrayList alNew = new ArrayList();
			ArrayList alOrig = new ArrayList();

			int i = 0;
			string sNewName = "";

			alOrig = RenmeLix.AnalysisUI.GUIHelper.SplitString(theTextBox.Text);

			foreach (string s in alOrig) {
				// Lines are compared trimmed, so leading or trailing spaces on either side do not
				// stop a match. Every matching line is dropped, not only the first.
				if (s.Trim() != sValue.Trim()) {
					alNew.Add(s);
				}
			}
			foreach (string sName in alNew) {
				i++;
				sNewName += sName;
				// Lines are joined without a trailing newline; for example "a", "b" becomes "a" +
				// NewLine + "b".
				if (i < alNew.Count) {
					sNewName += System.Environment.NewLine;
				}
			}
			theTextBox.Text = sNewName;
			return;
		}
		/// End

		/// private void SetHelp() 
		/// Description:	Sets _HelpTopic to the help page for the currently selected wizard page
		private void SetHelp() {
			if (wzdWebShots.SelectedPage == wzdWelcomePage) {
				_HelpTopic = "WebShots_Wizard\\Welcome_to_the_WebShots_Wizard.htm";
			} else if (wzdWebShots.SelectedPage == wzdChooseScenarios) {
				_HelpTopic = "WebShots_Wizard\\Welcome_to_the_WebShots_Wizard.htm#Choose_Scenario";
			} else if (wzdWebShots.SelectedPage == wzdChooseAssumptions) {
				_HelpTopic = "WebShots_Wizard\\Welcome_to_the_WebShots_Wizard.htm#Choose_Assumptions";
			} else if (wzdWebShots.SelectedPage == wzdAffectedComponents) {
				_HelpTopic = "WebShots_Wizard\\Welcome_to_the_WebShots_Wizard.htm#Affected_components";
			} else if (wzdWebShots.SelectedPage == wzdSetValues) {
				_HelpTopic = "WebShots_Wizard\\Welcome_to_the_WebShots_Wizard.htm#Choose_discrete_settings";
			} else if (wzdWebShots.SelectedPage == wzdChooseWebShots) {
				_HelpTopic = "WebShots_Wizard\\Welcome_to_the_WebShots_Wizard.htm#Choose_and_Label_WebShots";
			} else if (wzdWebShots.SelectedPage == wzdSlideShowOrder) {
				_HelpTopic = "WebShots_Wizard\\Welcome_to_the_WebShots_Wizard.htm#Slide_show_order";
			} else if (wzdWebShots.SelectedPage == wzdReportAssumptions) {
				_HelpTopic = "WebShots_Wizard\\Welcome_to_the_WebShots_Wizard.htm#Assumptions_to_display";
			} else if (wzdWebShots.SelectedPage == wzdReportIndicators) {
				_HelpTopic = "WebShots_Wizard\\Welcome_to_the_WebShots_Wizard.htm#Indicators to display";
			} else if (wzdWebShots.SelectedPage == wzdReportCharts) {
				_HelpTopic = "WebShots_Wizard\\Welcome_to_the_WebShots_Wizard.htm#Charts_to_display";
			} else if (wzdWebShots.SelectedPage == wzdDescriptions) {
				_HelpTopic = "WebShots_Wizard\\Welcome_to_the_WebShots_Wizard.htm#Descriptions";
			} else if (wzdWebShots.SelectedPage == wzdLink2Reports) {
				_HelpTopic = "WebShots_Wizard\\Welcome_to_the_WebShots_Wizard.htm#Link_to_Reports";
			} else if (wzdWebShots.SelectedPage == wzdFinishPage) {
				_HelpTopic = "WebShots_Wizard\\Welcome_to_the_WebShots_Wizard.htm#Finish";
			}
			return;

		}
		/// End

		/// private void SetListViewToolTip(...)
		/// Description: 	Shows the selected item's text as the listview's tooltip when exactly one item is
		///					selected, otherwise clears the tooltip
		private void SetListViewToolTip(System.Windows.Forms.ListView theListView) {
			ListViewItem item = null;
			// Only a single selection shows a tooltip; none or several clear it, so no stale text
			// is left over.
			if (theListView.SelectedItems.Count == 1) {
				item = theListView.SelectedItems[0];
				this.tooltipWebShots.SetToolTip(theListView, item.SubItems[0].Text);
			} else {
				this.tooltipWebShots.SetToolTip(theListView, "");
			}
			return;
		}
		/// End

		/// private void StoreLastAffectedComponents()
		/// Description: 	Identifies charts and indicators currently listed in the affected components ListView
		///					and stores them
		private void StoreLastAffectedComponents() {
			ArrayList alAffectedCharts = new ArrayList();
			ArrayList alAffectedIndicators = new ArrayList();

			foreach (ListViewItem item in lstvwAffectedComponents.Items) {
				// Rows are sorted by the localized type text in the second column, so the resource
				// strings must match the text used when the rows were added.
				if (item.SubItems[1].Text == WSResourceLoader.LoadString("str_Chart")) {
					alAffectedCharts.Add(item.SubItems[0].Text);
				} else if (item.SubItems[1].Text == WSResourceLoader.LoadString("str_Indicator")) {
					alAffectedIndicators.Add(item.SubItems[0].Text);
				}
			}
			_WebShotsData.LastAffectedCharts = alAffectedCharts;
			_WebShotsData.LastAffectedIndicators = alAffectedIndicators;
			return;
		}
		/// End

		/// private boolean TestMapUnits()
		/// Description: 	Checks whether the ESRI MapUnits name of the focus map is recognized by CVUnits 
		///					If it fails, cannot use this WebShots file
		private bool TestMapUnits() {
			try {
				bool bValid = true;
				IBasicMap theBasicMap = null;
				IMap theMap = null;
				ICVUnit theCVUnit = null;

				new ESRI.ArcGIS.Geometry.EnvelopeClass();
				
				theBasicMap = ArcHelper.GetFocusMap(Analysis);
				theMap = ((IMap)(theBasicMap));
				ArcHelper.GetDataFrameExtent(theMap, true);

				// MapUnits is an esriUnits value whose name starts with "esri", so dropping the
				// first four characters gives the bare unit name used as the CVUnits key; for
				// example esriMeters becomes Meters.
				theCVUnit = CVUnits.Instance[theMap.MapUnits.ToString().Substring(4)];

				if (theCVUnit == null)
				{
					bValid = false;
				}
				return bValid;
			} catch (System.Exception ex)
			{
				// Any failure while reading the focus map or its units counts as unrecognized
				// units, so this method never throws.
				return false;
			}
		}
		/// End


		/// private void UncheckRemovedChartsIndicators()
		/// Description:	Unchecks charts and indicators in the output lists depending on the affected components listview
		private void UncheckRemovedChartsIndicators() {

			ArrayList alAffectedCharts = new ArrayList();
			ArrayList alAffectedIndicators = new ArrayList();
			string sChartOrIndicator = null;

			foreach (ListViewItem ChartOrIndItem in lstvwAffectedComponents.Items) {
				if (ChartOrIndItem.SubItems[1].Text == WSResourceLoader.LoadString("str_Chart")) {
					alAffectedCharts.Add(ChartOrIndItem.SubItems[0].Text);
				} else if (ChartOrIndItem.SubItems[1].Text == WSResourceLoader.LoadString("str_Indicator")) {
					alAffectedIndicators.Add(ChartOrIndItem.SubItems[0].Text);
				}
			}

			// Without affected components in the output, every chart and indicator currently
			// listed is unchecked. With them, only those stored by StoreLastAffectedComponents
			// that are no longer listed are unchecked.
			if (!_WebShotsData.IncludeAffectedComponents) {
				foreach (string sChart in alAffectedCharts) {
					sChartOrIndicator = sChart;
					foreach (ListViewItem chart in lstvwChartsOut.Items) {
						// Output names are trimmed before comparing, but affected names are not,
						// so both lists must hold the same text apart from padding.
						if (chart.SubItems[0].Text.Trim() == sChart) {
							chart.Checked = false;
							break;
						}
					}
				}
				foreach (string sIndicator in alAffectedIndicators) {
					sChartOrIndicator = sIndicator;
					foreach (ListViewItem indicator in lstvwIndicatorsOut.Items) {
						if (indicator.SubItems[0].Text.Trim() == sIndicator) {
							indicator.Checked = false;
							break;
						}
					}
				}
			} else {
				foreach (string sChart in _WebShotsData.LastAffectedCharts) {
					sChartOrIndicator = sChart;
					if (!alAffectedCharts.Contains(sChart)) {
						foreach (ListViewItem chart in lstvwChartsOut.Items) {
							if (chart.SubItems[0].Text.Trim() == sChart) {
								chart.Checked = false;
								break;
							}
						}
					}
				}
				foreach (string sIndicator in _WebShotsData.LastAffectedIndicators) {
					if (!alAffectedIndicators.Contains(sIndicator)) {
						foreach (ListViewItem indicator in lstvwIndicatorsOut.Items) {
							if (indicator.SubItems[0].Text.Trim() == sIndicator) {
								indicator.Checked = false;
								break;
							}
						}
					}
				}
			}
			// The stored lists are cleared so the same removals are not applied again on a later
			// pass.
			_WebShotsData.LastAffectedCharts = new ArrayList();
			_WebShotsData.LastAffectedIndicators = new ArrayList();
			return;
		}
		/// End

		/// private boolean ValidateURL(...)
		/// Description: Uses regex expressions to look for invalid URL character string(s), either "invalid" by themselves or in
		///					groupings.
		private bool ValidateURL(string sURL) {

			bool bReturn = false;
			Regex myReg = null;
			Match aMatch = null;

			// An empty or blank URL is accepted, which lets the link be left out. A non-empty one
			// must be http, https or ftp with host characters, an optional port of up to five
			// digits, and then only the listed characters or percent escapes.
			if (sURL.Trim() != "") {
				string strRegex = "^(?:http|https|ftp)://[a-zA-Z0-9\\.\\-]+(?:\\:\\d{1,5})?(?:[A-Za-z0-9\\.\\;\\:\\@\\&\\=\\+\\$\\,\\?/]|%u[0-9A-Fa-f]{4}|%[0-9A-Fa-f]{2})*$";
				myReg = new Regex(strRegex, System.Text.RegularExpressions.RegexOptions.Singleline);
				aMatch = myReg.Match(sURL);
				bReturn = aMatch.Success;
			} else {
				bReturn = true;
			}
			return bReturn;		
		}
		/// End

		/// Verify Functions, includes but is not limited to the following:
		///		1) private void VerifyDirectory(...)
		///		2) private void VerifyNumeric(...)
		///		3) private void VerifyWebSafe(...)
		///			Textbox verification functions--clean the text and restore the cursor position where possible
		private void VerifyDirectory(TextBox ctl) {
			new ArrayList();
			int iLastCursorPos = 0;
			iLastCursorPos = ctl.SelectionStart;

			ctl.Text = GetCleanDirectoryName(ctl.Text);

			// Cleaning can shorten the text, so the cursor is clamped to the new end rather than
			// set past it.
			if (ctl.Text.Length < iLastCursorPos) {
				ctl.SelectionStart = ctl.Text.Length;
				return;
			}
			if (iLastCursorPos >= 0) {
				ctl.SelectionStart = iLastCursorPos;
			}
			return;
		}

		private void VerifyNumeric(TextBox ctl) {
			VerifyNumeric(ctl, true);
		}
		private void VerifyNumeric(TextBox ctl, bool bIgnoreEmpty) {
			ArrayList theStringList = null;
			ArrayList alVerifiedList = new ArrayList();
			string sStringVerified = null;
			int iLastCursorPos = 0;

			iLastCursorPos = ctl.SelectionStart;
			if (ctl.Multiline) {
				theStringList = RenmeLix.AnalysisUI.GUIHelper.SplitString(ctl.Text, true);
				foreach (string s in theStringList) {
					sStringVerified = StringMod.ForceNumeric(s, bIgnoreEmpty);
					alVerifiedList.Add(sStringVerified);
				}
				ctl.Text = "";
				foreach (string s2 in alVerifiedList) {
					// Each verified line gets a newline after it, so a multiline box always ends
					// with one; for example "1" and "2" become "1\r\n2\r\n".
					ctl.Text = ctl.Text + s2 + System.Environment.NewLine;
				}
			} else {
				ctl.Text = StringMod.ForceNumeric(ctl.Text, bIgnoreEmpty);
			}

			if (ctl.Text.Length < iLastCursorPos) {
				ctl.SelectionStart = ctl.Text.Length;
				return;
			}
			if (iLastCursorPos >= 0) {
				ctl.SelectionStart = iLastCursorPos;
			}
			return;
		}

		private void VerifyWebSafe(TextBox ctl) {
			new ArrayList();
			int iLastCursorPos = 0;

			iLastCursorPos = ctl.SelectionStart;
			ctl.Text = GetCleanValue(ctl.Text);

			if (ctl.Text.Length < iLastCursorPos) {
				ctl.SelectionStart = ctl.Text.Length;
				return;
			}
			if (iLastCursorPos >= 0) {
				ctl.SelectionStart = iLastCursorPos;
			}
			return;
		}
		/// End

		/// private void RunNow_Click()
		/// Description: 	Validates the remaining wizard pages and finishes the wizard directly; if a page needs
		///					attention, the wizard moves to that page instead
		private void btnRunNow_Click(object sender, System.EventArgs e) {
			try
			{

				// Alerts stay off while the current page is processed and the Set Values pages are
				// checked, so a run that passes raises no messages. They are turned back on before
				// each check whose failure should tell the user something, and again in finally.
				_bNavigateForward = true;
				_bShowAlerts = false;

				DialogResult aResult;
				string sComponentName = null;

				WSAssumptionsCollection Assumptions = _WebShotsData.WSAssumptions;

				// The assumption page cursor is reset unless the wizard is on Set Values, where
				// the cursor marks the assumption being edited.
				if (wzdWebShots.SelectedPage != wzdSetValues) {
					Assumptions.ResetPages();
				}

				// Default use values are not added while the current page is processed; they are
				// switched on only for the pass over the Set Values pages.
				_autoAddDefaultUseValues = false;
				ProcessCurrentWizardPage();
				_bShowAlerts = true;

				//ATTEMPT FINISH

				//Check validation of Choose Scenario Page
			
				if ((wzdWebShots.SelectedIndex <= wzdWebShots.Pages.IndexOf(wzdChooseScenarios)))
				{
					if (!(ValidatePage_2_ChooseScenarios(null)))
					{
						wzdWebShots.SelectedPage = wzdChooseScenarios;
						return;
					}
				}
				//Check validation of Choose Assumptions Page
				
				if ((wzdWebShots.SelectedIndex <= wzdWebShots.Pages.IndexOf(wzdChooseAssumptions)))
				{
					if (!ValidatePage_3_ChooseAssumptions(null)) {
						// When there are variable assumptions, the wizard moves to the assumptions
						// page. With none, the run continues after the no-variable handling.
						if (!_bNoWebShots) {
							ProcessWizardPages((wzdWebShots.SelectedIndex + 1), wzdWebShots.Pages.IndexOf(wzdChooseAssumptions), _WebShotsData.WSAssumptions.AssumptionCount);
							wzdWebShots.SelectedPage = wzdChooseAssumptions;
							return;
						} else {
							ProcessNoVariableAssumptions();
						}
					}
				}

				//Run through Set Values pages
				_bShowAlerts = false;
				_autoAddDefaultUseValues = true;
				bool bWasSetValue = wzdWebShots.SelectedPage == wzdSetValues;
				int iStore = 0;
				if (wzdWebShots.SelectedIndex <= wzdWebShots.Pages.IndexOf(wzdSetValues)) {
					if (!bWasSetValue) {
						Assumptions.ResetPages();
						Assumptions.NextPage();
					}
					// Assumption pages are numbered from 1 to AssumptionCount; zero means the page
					// cursor sits before the first page, so the loop runs only while the cursor is
					// on a real assumption page.
					while (Assumptions.CurrentAssumptionPage > 0 && Assumptions.CurrentAssumptionPage <= Assumptions.AssumptionCount) {
						if (!ValidatePage_5_SetValues(null)) {

							sComponentName = Assumptions.CurrentWSAssumption.ComponentName;

							// The failing page is stored as a zero-based count of pages already
							// passed, so ProcessWizardPages replays the Set Values pages up to,
							// but not including, the one that failed.
							iStore = Assumptions.CurrentAssumptionPage - 1;

							int iStartPage = 0;
							int iFinishPage = 0;
							// When the run starts on Set Values, only the pages next to it are
							// replayed. Otherwise the cursor steps back one page so that replaying
							// from the current page forward lands on the failing assumption.
							if (bWasSetValue) {
								Assumptions.ResetPages();
								iStartPage = wzdWebShots.SelectedIndex - 1;
								iFinishPage = wzdWebShots.SelectedIndex + 1;
							} else {
								Assumptions.PreviousPage();
								// Affected Components is itself processed again, because leaving
								// it changes the charts and indicators lists that later pages
								// read.
								if (wzdWebShots.SelectedPage == wzdAffectedComponents) {
									iStartPage = wzdWebShots.SelectedIndex;
								} else {
									iStartPage = wzdWebShots.SelectedIndex + 1;
								}
								iFinishPage = wzdWebShots.Pages.IndexOf(wzdSetValues);
							}

							ProcessWizardPages(iStartPage, iFinishPage, iStore);

							wzdWebShots.SelectedPage = wzdSetValues;
							RenmeLix.BasicUI.MessageBox.Show(this, WSResourceLoader.CreateString("msg_msg_UseValues", sComponentName, System.Convert.ToString(5)),							WSResourceLoader.LoadString("msg_title_TooManyOptions"), MessageBoxButtons.OK, MessageBoxIcon.Asterisk, MessageBoxDefaultButton.Button1, null, 400, true);
							return;
						}

						// Stop on the last assumption rather than calling NextPage, so the cursor
						// stays on a valid page for the replay after the loop.
						if (Assumptions.CurrentAssumptionPage == Assumptions.AssumptionCount) {
							break;
						}
						Assumptions.NextPage();
					}
				}

				// Finishing from Set Values reprocesses the pages around it so the wizard's state
				// matches the assumption page the cursor ended on.
				if (wzdWebShots.SelectedPage == wzdSetValues) {
					iStore = Assumptions.CurrentAssumptionPage;
					Assumptions.ResetPages();
					ProcessWizardPages(wzdWebShots.SelectedIndex - 1, wzdWebShots.SelectedIndex + 1, iStore);
				}

				//Check validation of Choose Web-Shots Page
				
				if ((wzdWebShots.SelectedIndex <= wzdWebShots.Pages.IndexOf(wzdChooseWebShots)))
				{
					if (!(ValidatePage_6_ChooseWebShots(null)))
					{
						// No selected slides is not an error; answering No publishes without a
						// slide show, and Yes sends the user back to choose slides.
						aResult =  RenmeLix.BasicUI.MessageBox.Show(this, WSResourceLoader.CreateString("msg_msg_NoSlidesSelected", System.Environment.NewLine),                                         WSResourceLoader.LoadString("msg_title_NoSlideShow"), MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button2, null, 400, true);
						
						if (aResult == DialogResult.Yes)
						{
							// The cursor is reset only when the Set Values pages still lie ahead
							// of the current page, so the replay starts from the first assumption.
							if((wzdWebShots.SelectedIndex < wzdWebShots.Pages.IndexOf(wzdSetValues))) {
								Assumptions.ResetPages();
							}

							ProcessWizardPages((wzdWebShots.SelectedIndex + 1),  wzdWebShots.Pages.IndexOf(wzdChooseWebShots), Assumptions.AssumptionCount);
							wzdWebShots.SelectedPage = wzdChooseWebShots;
							return;
						}
					}
				}
				
				_bShowAlerts = true;

				//Check validation of Finish Page
				
				if (!(ValidatePage_14_Finish()))
				{
					ProcessWizardPages((wzdWebShots.SelectedIndex + 1), wzdWebShots.Pages.IndexOf(wzdFinishPage), _WebShotsData.WSAssumptions.AssumptionCount);
					wzdWebShots.SelectedPage = wzdFinishPage;
					return;
				}
				// Both arguments are null because finishing does not depend on which control
				// started it.
				wzdWebShots_FinishButtonClick(null, null);
			} catch (System.Exception ex) {
				CVError.ShowError(this, WSResourceLoader.LoadString("err_Validating"), ex);
			} finally {
				_bShowAlerts = true;
			}
		}

		private void chkAddGraphic_CheckedChanged(object sender, EventArgs e) {
			bool bEnabled = this.chkAddGraphic.Checked;
			foreach (Control c in this.grpbxLogo.Controls) {
				if (c != this.chkAddGraphic) {
					c.Enabled = bEnabled;
				}
			}
		}

    }

	#endregion
	
	#region <class defn: ScenarioValueItem>
	/// class public ScenarioValueItem defn
	/// Description:	Holds one ICVAssumption and one scenario together with the default value
	///					of the assumption for that scenario
	public class ScenarioValueItem
	{
		#region <Member Variables/Properties>

		private ICVAssumption _Assumption;

		private ICVValue		_DefaultValue;

		private ICVScenario		_Scenario;

		private string			_sDefaultString;

		private string			_sScenarioName;

		#endregion

		
		#region <Method Deffinitions>	
		/// Constructors
		public ScenarioValueItem(ICVScenario aScenario, ICVAssumption anAssumption) : this(aScenario, anAssumption, "")
		{
		}
		
		public ScenarioValueItem(ICVScenario aScenario, ICVAssumption anAssumption, string sValue)
		{
			this._Scenario = aScenario;
			// The scenario name is copied once here, so ScenarioName keeps this value even if the
			// scenario is renamed later.
			this._sScenarioName = this._Scenario.Name;
			this._Assumption = anAssumption;
			// The string is set before the value, so _sDefaultString gets a value when the type
			// check in the DefaultValue setter rejects the scenario's value.
			this.DefaultValueString = "";
			if (sValue == "") {
				this.DefaultValue = this.Assumption.GetValue(this.Scenario);
			} else {
				this.DefaultValueString = sValue;
			}
		}
		/// End

		#endregion

		/// Various gets and sets
		#region Property Accessors

		public ICVAssumption Assumption
		{
			get
			{
				return this._Assumption;
			}
		}
		
		public ICVScenario Scenario
		{
			get
			{
				return this._Scenario;
			}
		}
		
		public string ScenarioName
		{
			get
			{
				return this._sScenarioName;
			}
		}
		
		public ICVValue DefaultValue
		{
			set
			{
				// A value is kept only when its type equals the assumption's type for this
				// scenario; any other type is ignored, leaving the old value and string unchanged.
				if (value.ValueType == this.Assumption.GetValue(this.Scenario).ValueType) {
					this._DefaultValue = value;
					this._sDefaultString = this._DefaultValue.AsString();
				}
			}
			get
			{
				return this._DefaultValue;
			}
		}
		
		public string DefaultValueString
		{
			set
			{
				try {
					ICVValue aValue = null;
					
					//Check for empty data for particular data type

					if (value.Trim() == "") {
						switch(this.Assumption.GetValue(this.Scenario).ValueType) {
							case  ecv_ValueType.CV_VT_BOOLEAN :
								value = "False";
								break;
							case ecv_ValueType.CV_VT_DOUBLE :
							case ecv_ValueType.CV_VT_LONG :
								value = "0";
								break;
						}
					}
					
					aValue = new CVValue(this.Assumption.GetValue(this.Scenario).ValueType, value);
					this._DefaultValue = aValue;
					this._sDefaultString = aValue.AsString();
				} catch (System.Exception ex) {
					//Leave Defaults
				}
			}
			get
			{
				return this._sDefaultString;
			}
		}
		
		public string ItemName
		{
			get
			{
				// The names are joined with no separator, so different scenario and assumption
				// pairs can produce the same ItemName.
				return Scenario.Name + Assumption.Name;
			}
		}

		#endregion
	}
	#endregion

	
	
}
