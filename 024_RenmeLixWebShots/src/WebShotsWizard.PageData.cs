/*
 * Moves data between the wizard's pages and the shared _WebShotsData object, and keeps the page
 * controls in step with it. On forward navigation, ProcessCurrentWizardPage hands the selected
 * page to ProcessWizardPage. That method matches the page by its resource-loaded name, copies
 * control state into _WebShotsData through an ExtractData method, validates it, and then fills
 * later pages through Populate methods. ProcessWizardPages replays this over a range of pages and
 * repeats the set-values page per assumption. ProcessNoVariableAssumptions jumps ahead when there
 * are no variable assumptions, and the _bSuspendValidation flag stops page processing while the
 * code itself changes the selected page.
 */
namespace RenmeLix.WebShots
{
	using System;
	using System.Collections;
	using System.Collections.Generic;
	using System.Drawing;
	using System.Drawing.Imaging;
	using System.Windows.Forms;

	using ActiproSoftware.Wizard;

	using ESRI.ArcGIS.ADF.CATIDs;
	using ESRI.ArcGIS.Carto;
	using ESRI.ArcGIS.Display;
	using ESRI.ArcGIS.esriSystem;
	using ESRI.ArcGIS.Framework;
	using ESRI.ArcGIS.Geometry;
	using ESRI.ArcGIS.ArcMapUI;

	using RenmeLix.Analysis;
	using CVCommands = RenmeLix.AnalysisUI.Commands;
	using RenmeLix.BasicUI;
	using ProgressBar = RenmeLix.BasicUI.ProgressBar;
	using RenmeLix.Utility;

    /// <summary>
    /// Summary description for WebShotsWizard.
    /// </summary>
    public partial class WebShotsWizard : Form
    {
       
		// Part of the workaround for an improved design of which the up-down
		// buttons are stateful and the label reflects that state.
		private void ResetUpDownButtons(MouseEventArgs e)
		{

			// The item that decides the button states: with no mouse event it is the first
			// selected item, otherwise it is the item under the mouse pointer.
			ListViewItem thisItem = null;

			if (e == null)
			{
				if (lstvwUseValues.SelectedItems.Count > 0)
				{
					thisItem = lstvwUseValues.SelectedItems[0];
				}
			}
			else
			{
				thisItem = lstvwUseValues.GetItemAt(e.X, e.Y);
			}

			// Reordering needs exactly one target item, so a multiple selection or an empty spot
			// under the pointer turns all three shift buttons off.
			if ( lstvwUseValues.SelectedItems.Count > 1 || thisItem == null )
			{
				btnShiftUp.Enabled = false;
				btnShiftDown.Enabled = false;
				btnShiftLeft.Enabled = false;
				return;
			}

			// Figure out the buttons....
			int intNum = thisItem.Index;
			
			// Up Button
			if ( intNum > 0 )
			{
				// Moving up needs a predecessor; index 0 is the first row and cannot move.
				btnShiftUp.Enabled = true;
			}
			else // first item
			{
				btnShiftUp.Enabled = false;
			}

			// Down Button
			if ( intNum < lstvwUseValues.Items.Count -1 ) // not the last item
			{
				// With 5 items the last index is 4, so only indices 0 to 3 can move down.
				btnShiftDown.Enabled = true;
			}
			else // last item
			{
				btnShiftDown.Enabled = false;
			}

			// the left button
			if ( _WebShotsData.WSAssumptions.CurrentWSAssumption.Assumption.Range != null )
			{
				// The left button is only switched on here, and only when the current assumption
				// has a non-null Range; in every other case on this path its state is left as it
				// was.
				btnShiftLeft.Enabled = true;
			}


		}

		private void SetItemHighlight(System.Windows.Forms.ListView theListView)
		{
			// Index of the row to highlight; it stays 0 until a selection is found.
			int intN = 0;
			
			// First paint every row with the window background, so at most one row carries the
			// highlight colour afterwards.
			foreach( System.Windows.Forms.ListViewItem theListViewItem in theListView.Items )
			{
			 	theListViewItem.BackColor = Color.FromKnownColor(KnownColor.Window);
			}

			if ( theListView.SelectedIndices.Count > 0 )
			{
			  	// Only the first selected index is highlighted, even when several rows are
			  	// selected.
			  	intN = theListView.SelectedIndices[0];
				theListView.Items[intN].BackColor = WSResourceLoader.GetColor("logogrey");
			}
		}

		private void ShiftItemOrderDown(System.Windows.Forms.ListView theListView, Button btnUp, Button btnDown)
		{

			int index = 0;
			System.Windows.Forms.ListViewItem itemMove = null;

			if (theListView.SelectedItems.Count > 0)
			{
				// Only the first selected row is moved; with 5 rows and index 2 selected, it is
				// removed and reinserted at index 3.
				index = theListView.SelectedIndices[0];
				if (index < theListView.Items.Count - 1)
				{
					// remove the selected item, add it
					// back to the collection one down
					itemMove = theListView.Items[index];
					theListView.Items.RemoveAt(index);
					theListView.Items.Insert(index + 1, itemMove);
					// Select the moved item again so that the same entry stays selected at its new
					// position.
					itemMove.Selected = true;

					// test the up/down buttons
					ResetShiftItemButtons(theListView, btnUp, btnDown);
				}	// index < last
			}	// selected count > 0
		}

		private void ShiftItemOrderUp(System.Windows.Forms.ListView theListView, Button btnUp, Button btnDown)
		{
			int index = 0;
			System.Windows.Forms.ListViewItem itemMove = null;

			if (theListView.SelectedItems.Count > 0)
			{
				// Mirrors ShiftItemOrderDown: with index 3 selected, the item is removed and
				// reinserted at index 2; index 0 is left alone.
				index = theListView.SelectedIndices[0];
				if (index > 0)
				{
					// remove the selected item, add it
					// back to the collection one up
					itemMove = theListView.Items[index];
					theListView.Items.RemoveAt(index);
					theListView.Items.Insert(index - 1, itemMove);
					itemMove.Selected = true;

					// check to reset the up/down buttons
					ResetShiftItemButtons(theListView, btnUp, btnDown);

				}	// index > 0
			}	// selected count > 0
		}

		/// <summary>
		/// Sorts the rows with the given comparer by copying them into an ArrayList, sorting that
		/// copy, emptying the list view and adding the rows back in sorted order.
		/// </summary>
		private void SortListView(System.Windows.Forms.ListView theListView, System.Collections.IComparer theComparer)
		{

			System.Collections.ArrayList alSorted = new System.Collections.ArrayList();

			// Add the ListView items to the ArrayList.
			foreach ( System.Windows.Forms.ListViewItem lvi in theListView.Items )
			{
				alSorted.Add(lvi);
			}

			// Sort the ArrayList.
			alSorted.Sort(theComparer);

			// clear the items
			while ( theListView.Items.Count > 0 )
			{
				// The rows must leave the list view before they are added again, because WinForms
				// refuses to add an item that already belongs to a list view.
				theListView.Items.RemoveAt(0);
			}

			// Re-add the sorted items into the ListView in the sorted order.
			foreach ( System.Windows.Forms.ListViewItem lvi in alSorted )
			{
				theListView.Items.Add(lvi);
			}
		}

		#region Data Extraction Methods
		private void ExtractData_Page2()
		{
			// Synchronises the chosen scenarios with the check boxes: checked rows are added and
			// unchecked rows are removed, using the scenario object kept in each row's Tag. Any
			// failure is reported in an error dialog rather than thrown.
			try
			{
				// get each scenario checked, remove those that are not checked

				foreach(ListViewItem li in lstvwChooseScenarios.Items )
				{
					if ( li.Checked )
					{
						// The collection is updated for every row on every pass, so a row that was
						// already checked is added again here.
						_WebShotsData.Scenarios.Add((ICVScenario)li.Tag);
					}
					else
					{
						_WebShotsData.Scenarios.Remove((ICVScenario)li.Tag);
					}
				}

				// update the scenarios for the assumptions
				_WebShotsData.UpdateWSAssumptionsScenarios();
			}
			catch ( Exception e )
			{
				CVError.ShowError(this, WSResourceLoader.LoadString("err_ExtractData_Page2"), e);
			}
		}

		private void ExtractData_Page3()
		{
			// The normal path; passing true instead skips reading the check boxes and only
			// refreshes the stored affected components.
			ExtractData_Page3(false);
		}

		private void ExtractData_Page3(bool bInitialize)
		{
			// Unchecked assumptions are removed first, and then each checked one is inserted at
			// its position among the checked rows. This makes the order in the data match the
			// order in the list.
			if ( !bInitialize )
			{
				// remove the unchecked assumptions
				foreach(ListViewItem li in lstvwChooseAssumptions.Items )
				{
					if ( !li.Checked )
					{
						_WebShotsData.RemoveVariableAssumption((ICVAssumption)li.Tag);
					}
				}

				// now iterate through the items, and add them
				// again now in the correct order
				for ( int iNdx = 0; iNdx < lstvwChooseAssumptions.CheckedItems.Count; iNdx++ )
				{
					ListViewItem li = lstvwChooseAssumptions.CheckedItems[iNdx];
					// With checked rows A and C in that order, A goes in at index 0 and C at index
					// 1, whatever their earlier positions in the data.
					_WebShotsData.InsertVariableAssumption((ICVAssumption)li.Tag, iNdx);
				}
			}
			
			// Reset the affected components list
			if ( _WebShotsData.IncludeAffectedComponents && lstvwAffectedComponents.Items.Count > 0 )
			{
				StoreLastAffectedComponents();
			}
		}

		private void ExtractData_LastValidAssumptions()
		{
			// Records the names of the current variable assumptions, in collection order, as a
			// plain ArrayList of strings.
			System.Collections.ArrayList alNames = new System.Collections.ArrayList();
			foreach ( WSAssumption theWSAssumption in _WebShotsData.WSAssumptions )
			{
				alNames.Add(theWSAssumption.Assumption.Name);
			}

			_WebShotsData.LastValidAssumptions = alNames;
		}

		private void ExtractData_Page4()
		{
			// simple, we just get the check state
			_WebShotsData.IncludeAffectedComponents = this.chkbxIncludeAffected.Checked;
		}

		private void ExtractData_Page5()
		{
			// get the current wsassumption set it to the wizard...
			if (_WebShotsData.WSAssumptions.CurrentWSAssumption != null)
			{
				WSAssumption theCurrentWSAssumption = null;
				theCurrentWSAssumption = _WebShotsData.WSAssumptions.CurrentWSAssumption;

				// Each scenario's default value text from the grid becomes that scenario's
				// web-shot default for the current assumption.
				foreach (ScenarioValueItem svi in _WebShotsData.WSAssumptions.ScenarioValues)
				{
					theCurrentWSAssumption.SetWebShotDefault(svi.Scenario, svi.DefaultValueString);
				}

				// get the list of values
				theCurrentWSAssumption.UseValuesList.Clear();
				foreach (ListViewItem lvi in lstvwUseValues.Items)
				{
					theCurrentWSAssumption.SetUseValue(lvi.Text);
				}
			}
		}

		/// <summary>
		/// Builds the slide show as a list of hashtables, one per row, each holding the scenario,
		/// assumption and setting texts under the three key constants.
		/// </summary>
		private void ExtractData_Page7()
		{
			// the web shots
			System.Collections.ArrayList aSlideShow = new System.Collections.ArrayList();

			Hashtable htWebShot = null;
			foreach ( ListViewItem li in lstvwSlideShow.Items )
			{
				htWebShot = new Hashtable();
				htWebShot[_sSCENARIO] = li.SubItems[0].Text;
				htWebShot[_sASSUMPTION] = li.SubItems[1].Text;
				htWebShot[_sSETTING] = li.SubItems[2].Text;
				
				// add to the arraylist
				aSlideShow.Add(htWebShot);

				// set the wsAssumption slide number to this item index.....
				// this preserves the slide show order....
				string sKey = li.SubItems[0].Text + li.SubItems[1].Text + li.SubItems[2].Text;
				// The lookup key is the three texts joined with no separator, so scenario "S1",
				// assumption "Rate" and setting "5" give the key "S1Rate5".
				WebShotItem wi = _WebShotsData.WebShotValues.GetItem(sKey);
				if ( wi != null )
				{
					// The row's index becomes its slide number; rows with no matching web-shot
					// item are still added to the slide show.
					wi.SlideNumber = li.Index;
				}
			}
			_WebShotsData.SlideShow = aSlideShow;
		}

		/// <summary>
		/// Makes the report collection follow the check boxes of a list whose Tags hold analysis
		/// components: checked rows are added and unchecked rows are removed.
		/// </summary>
		private void ExtractReportComponents(System.Windows.Forms.ListView lst, WSDescriptionComponents reportComponents)
		{
			foreach ( System.Windows.Forms.ListViewItem li in lst.Items )
			{
				if ( li.Checked )
				{
					reportComponents.Add((ICVAnalysisComponent)li.Tag);
				}
				else
				{
					reportComponents.Remove((ICVAnalysisComponent)li.Tag);
				}
			}
		}

		private void ExtractData_Page8()
		{
			ExtractReportComponents(lstvwAssumptionsOut, _WebShotsData.ReportAssumptions);
			PromoteChecked(lstvwAssumptionsOut);
		}

		private void ExtractData_Page9()
		{
			ExtractReportComponents(lstvwIndicatorsOut, _WebShotsData.ReportIndicators);
			PromoteChecked(lstvwIndicatorsOut);
		}

		private void ExtractData_Page10()
		{
			ExtractReportComponents(lstvwChartsOut, _WebShotsData.ReportCharts);
			PromoteChecked(lstvwChartsOut);
		}

		/// <summary>
		/// Copies edited descriptions from the page's description controls into the matching
		/// components, which are looked up by component name.
		/// </summary>
		private void ExtractDescriptions(System.Windows.Forms.TabPage targetPg, WSDescriptionComponents compColl)
		{
			//
			// Get the scenario stuff....
			//
			WebShots_ElementDescription wse = null;
			foreach(object o in targetPg.Controls)
			{
				wse = o as WebShots_ElementDescription;
				if ( wse != null )
				{

					WSDescriptionComponent wsComponent = compColl[wse.AnalysisComponent.Name];
					// A description is written back only when the user changed it and a component
					// with that name exists in the collection; any other control is skipped.
					if ( wsComponent != null && wse.DescriptionModified )
					{
						wsComponent.WSDescription = wse.Description;
						wsComponent.ReplaceComponentDescription = wse.ReplaceDefaultDescription;
					}
				}
			}
		}

		private void ExtractData_Page11()
		{
			// we handle the analysis descriptions directly, since it is a single item
			WSDescriptionComponents aList = new WSDescriptionComponents();
			// The analysis information is a single item, so it is wrapped in a temporary
			// collection to reuse ExtractDescriptions.
			aList.Add(_WebShotsData.AnalysisInformation);
			ExtractDescriptions(tpgAnalysis, aList);

			ExtractDescriptions(tpgScenarios, _WebShotsData.Scenarios);
			ExtractDescriptions(tpgAssumptions, _WebShotsData.ReportAssumptions);
			ExtractDescriptions(tpgCharts, _WebShotsData.ReportCharts);
			ExtractDescriptions(tpgIndicators, _WebShotsData.ReportIndicators);
		}

		private void ExtractData_Page13()
		{
			WSReportInfo wsri = null;
			// Always true, so the membership test below always asks GetReports for the list with
			// true.
			bool bFollowingChart = true;
			int ndx = 0;

			// get the final state of the check box
			_WebShotsData.LinkToReports = rdoReportsLink.Checked;

			// now set the ordering of the full report list
			foreach ( System.Windows.Forms.ListViewItem li in lstvwReports.Items )
			{
				// get the report
				if ( li.Tag != null && li.Tag is WSReportInfo )
				{
					wsri = (WSReportInfo)li.Tag;
					// The row's check state is copied onto the report info whatever happens to the
					// list.
					wsri.Checked = li.Checked;

					if ( _WebShotsData.GetReports(bFollowingChart).Contains(wsri) )
					{
						// get the index, don't worry about the list
						// since we are not re-ordering the lists, just... um "re-defining" their
						// elements...

						ndx = _WebShotsData.GetReports(false).IndexOf(wsri);
						// A report that is already listed keeps its position and is dropped only
						// if it is now unchecked.
						if ( !li.Checked )
						{
							_WebShotsData.GetReports(false).RemoveAt(ndx);
						}
					}
					else // not in the list previously...
					{
						if ( li.Checked )
						{
							// A newly checked report that is not yet listed is appended to the end
							// of the list.
							_WebShotsData.GetReports(false).Add(wsri);
						}
					}
				}
			}
		}

		private void ExtractData_Page14()
		{
			// Text inputs are trimmed before they are stored.
			_WebShotsData.WebShotsAuthor = txtbxWebShotsAuthor.Text.Trim();
			_WebShotsData.WebShotsImageTitle = txtbxLogoTitle.Text.Trim();
			_WebShotsData.WebShotsImageURL = txtbxLogoURL.Text.Trim();
			_WebShotsData.WebShotsTitle = txtbxWebShotsTitle.Text.Trim();
			_WebShotsData.IncludeDateTime = chkbxIncludeDateTime.Checked;
			// Convert.ToString turns a null Tag into an empty string, so a missing logo path is
			// stored as "" rather than null.
			_WebShotsData.PathToGraphic = Convert.ToString(picLogo.Tag);
			_WebShotsData.OpenWebShots = chkbxOpenWebShots.Checked;
			// Reads the quality from the selected combo item's Value, so an item must be selected
			// when the finish page is processed.
			_WebShotsData.MapQuality = (OutputMapQuality)((ComboItem)cmbMapQuality.SelectedItem).Value;
			_WebShotsData.AddGraphic = chkAddGraphic.Checked;
		}
	#endregion Data Extraction Methods

	#region Special Navigation Methods
	/// <summary>
	/// Runs page processing from fromIndex up to, but not including, toIndex. The set-values page
	/// is processed repeatedly while its assumption counter, which starts at the data's
	/// CurrentAssumptionPage, is below assumptionLimit and the data's CurrentAssumptionPage is not
	/// 0. Pages are processed with null event arguments.
	/// </summary>
	private void ProcessWizardPages(int fromIndex, int toIndex, int assumptionLimit)
	{
		// we have to account for the fact that the end point - 1 may also be set in the wizard data structure..

		int iCurPage = fromIndex;
		// A local counter for the set-values pages already replayed, kept apart from the data's
		// own counter.
		int iSetValuesPage = _WebShotsData.WSAssumptions.CurrentAssumptionPage; // the current page in regards to data structure

		while (iCurPage < toIndex)
		{
			ProcessWizardPage(wzdWebShots.Pages[iCurPage], null);

			if (wzdWebShots.Pages[iCurPage] == wzdSetValues)
			{
				// For example, with a starting counter of 1 and a limit of 3, the page is
				// processed with the counter at 1, 2 and 3, and the loop moves on after the third
				// pass.
				if (_WebShotsData.WSAssumptions.CurrentAssumptionPage == 0 || iSetValuesPage >= assumptionLimit)
				{
					iCurPage++;
				}
				else
				{
					iSetValuesPage++;
				}
			}
			else
			{
				if (wzdWebShots.Pages[iCurPage] == wzdAffectedComponents)
				{
					// Processing the affected-components page rebuilds the set-values pages, so
					// the local counter restarts from the data's value.
					iSetValuesPage = _WebShotsData.WSAssumptions.CurrentAssumptionPage;
				}

				// If processing moved the wizard further ahead, the loop jumps to that page
				// instead of going through the pages that were skipped.
				if (wzdWebShots.SelectedIndex <= iCurPage)
				{
					iCurPage++;
				}
				else
				{
					iCurPage = wzdWebShots.SelectedIndex;
				}
			}
		}
	}

	/// <summary>
	/// Finds the page by comparing its Name with resource-loaded page names and runs that page's
	/// extract, validate and populate steps. e may be null and is passed to the validators and
	/// PopulateSetValuesPage as given.
	/// </summary>
	private void ProcessWizardPage(ActiproSoftware.Wizard.WizardPage wzdPage, ActiproSoftware.Wizard.WizardPageCancelEventArgs e)
	{
		bool bValidated = false;

		if (wzdPage.Name == WSResourceLoader.LoadString(_sWIZARDPAGE_WelcomePage))
		{
			// no need to process this page...
		}
		else if (wzdPage.Name == WSResourceLoader.LoadString(_sWIZARDPAGE_ChooseScenarios))
		{
			ExtractData_Page2();
			// Scenario descriptions are built only after the scenario choice has been extracted
			// and passes validation.
			bValidated = ValidatePage_2_ChooseScenarios(e);

			if (bValidated)
			{
				PopulateScenarioDescriptions();
			}
		}
		else if (wzdPage.Name == WSResourceLoader.LoadString(_sWIZARDPAGE_ChooseAssumptions))
		{
			// Page 3 is extracted before validation, so the assumption data changes even when
			// validation then fails.
			ExtractData_Page3();
			bValidated = ValidatePage_3_ChooseAssumptions(e);

			if (bValidated)
			{
				PopulateAffectedComponents();
				PopulateReportAssumptions();
			}
			else if (!bValidated && _bNoWebShots)
			{
				// Skip our assumptions, since there are none.
				ProcessNoVariableAssumptions();
			}
		}
		else if (wzdPage.Name == WSResourceLoader.LoadString(_sWIZARDPAGE_AffectedComponents))
		{
			ExtractData_Page4();
			PopulateChartsIndicators();

			// store our assumptions so we know which ones changed
			ExtractData_LastValidAssumptions();

			// because we need to create the next page if there is one..
			PopulateSetValuesPage(_bNavigateForward, e);
		}
		else if (wzdPage.Name == WSResourceLoader.LoadString(_sWIZARDPAGE_SetValues))
		{
			// The current assumption's values are saved before validation; the next set-values
			// page is built only when they pass.
			ExtractData_Page5();
			bValidated = ValidatePage_5_SetValues(e);

			if (bValidated)
			{
				PopulateSetValuesPage(_bNavigateForward, e);
			}
		}
		else if (wzdPage.Name == WSResourceLoader.LoadString(_sWIZARDPAGE_ChooseWebShots))
		{
			// The slide-show order list is rebuilt whether or not validation passes; the slide
			// show is read back here only when validation returns false.
			bValidated = ValidatePage_6_ChooseWebShots(e);
			PopulateSlideShowOrder();

			if (!bValidated)
			{
				ExtractData_Page7();
			}
		}
		else if (wzdPage.Name == WSResourceLoader.LoadString(_sWIZARDPAGE_SlideShowOrder))
		{
			ExtractData_Page7();
		}
		else if (wzdPage.Name == WSResourceLoader.LoadString(_sWIZARDPAGE_ReportAssumptions))
		{
			ExtractData_Page8();
			PopulateAssumptionDescriptions();
		}
		else if (wzdPage.Name == WSResourceLoader.LoadString(_sWIZARDPAGE_ReportIndicators))
		{
			ExtractData_Page9();
			PopulateIndicatorDescriptions();
		}
		else if (wzdPage.Name == WSResourceLoader.LoadString(_sWIZARDPAGE_ReportCharts))
		{
			ExtractData_Page10();
			PopulateChartDescriptions();
		}
		else if (wzdPage.Name == WSResourceLoader.LoadString(_sWIZARDPAGE_Descriptions))
		{
			ExtractData_Page11();
			// The true argument is handed to PopulateReportsPage; its meaning lies in that method.
			PopulateReportsPage(true);
		}
		else if (wzdPage.Name == WSResourceLoader.LoadString(_sWIZARDPAGE_Link2Reports))
		{
			ExtractData_Page13();
		}
		else if (wzdPage.Name == WSResourceLoader.LoadString(_sWIZARDPAGE_FinishPage))
		{
			ExtractData_Page14();
		}
	}

	/// <summary>
	/// Handles the case with no variable assumptions. It fills the web-shot and slide-show pages,
	/// then jumps to the first report page that has content. Every report page it passes over is
	/// still extracted and its descriptions populated, so the later pages see consistent data.
	/// </summary>
	private void ProcessNoVariableAssumptions()
	{
		// Got to the appropriate routines to get the data extracted..
		PopulateWebShotsPage();
		PopulateSlideShowOrder();
		ExtractData_Page7();

		// to prevent processing (validating) this page.
		_bSuspendValidation = true;

		// Set the next page appropriately.
		if (_bAssumptionsPresent)
		{
			wzdWebShots.SelectedPage = wzdReportAssumptions;
		}
		else if (!_bAssumptionsPresent & _bIndicatorsPresent)
		{
			ExtractData_Page8();
			PopulateAssumptionDescriptions();
			wzdWebShots.SelectedPage = wzdReportIndicators;
		}
		else if (!_bAssumptionsPresent & !_bIndicatorsPresent & _bChartsPresent)
		{
			ExtractData_Page8();
			PopulateAssumptionDescriptions();
			ExtractData_Page9();
			PopulateIndicatorDescriptions();
			wzdWebShots.SelectedPage = wzdReportCharts;
		}
		else if (!_bAssumptionsPresent & !_bIndicatorsPresent & !_bChartsPresent)
		{
			ExtractData_Page8();
			PopulateAssumptionDescriptions();
			ExtractData_Page9();
			PopulateIndicatorDescriptions();
			ExtractData_Page10();
			PopulateChartDescriptions();
			wzdWebShots.SelectedPage = wzdDescriptions;
		}

		// back to processing this page
		_bSuspendValidation = false;
	}
	#endregion Special Navigation Methods

	#region Data Population Methods

	private void ProcessCurrentWizardPage()
	{
		ProcessCurrentWizardPage(null);
	}

	private void ProcessCurrentWizardPage(ActiproSoftware.Wizard.WizardPageCancelEventArgs e)
	{
		try
		{
			// Forward moves run the full processing of the selected page. Backward moves only
			// refresh certain pages, and nothing runs while processing is suspended.
			if (_bNavigateForward && !_bSuspendValidation)
			{
				ProcessWizardPage(wzdWebShots.SelectedPage, e);
			}
			else if (!_bNavigateForward && !_bSuspendValidation)
			{
				// back from each of the next pages
				if (wzdWebShots.SelectedPage == wzdChooseWebShots
					&& _WebShotsData.WSAssumptions.CurrentWSAssumption != null)
				{
					PopulateLstVwUseValues(_WebShotsData.WSAssumptions.CurrentWSAssumption);
				}

				if (wzdWebShots.SelectedPage.Name == WSResourceLoader.LoadString(_sWIZARDPAGE_SetValues))
				{
					ExtractData_Page5();

					if (ValidatePage_5_SetValues(e))
					{
						PopulateSetValuesPage(_bNavigateForward, e);
					}
				}
				else if (wzdWebShots.SelectedPage.Name == WSResourceLoader.LoadString(_sWIZARDPAGE_ReportAssumptions))
				{
					// Going back onto the report-assumptions page with no slides is cancelled and
					// redirected: to the web-shot choice when assumptions exist, otherwise to the
					// assumption choice. Processing is suspended around the redirect. The cancel
					// sets e.Cancel, so this path needs non-null event arguments.
					if (lstvwSlideShow.Items.Count <= 0)
					{
						_bSuspendValidation = true;
						e.Cancel = true;

						if (_WebShotsData.WSAssumptions.AssumptionCount > 0)
						{
							wzdWebShots.SelectedPage = wzdChooseWebShots;
						}
						else
						{
							wzdWebShots.SelectedPage = wzdChooseAssumptions;
						}

						_bSuspendValidation = false;
					}
					else if (_WebShotsData.WSAssumptions.AssumptionCount <= 0)
					{
						_bSuspendValidation = true;
						e.Cancel = true;
						wzdWebShots.SelectedPage = wzdChooseAssumptions;
						_bSuspendValidation = false;
					}
				}
				else if (wzdWebShots.SelectedPage.Name == WSResourceLoader.LoadString(_sWIZARDPAGE_ReportIndicators))
				{
					PromoteChecked(lstvwIndicatorsOut);
				}
				else if (wzdWebShots.SelectedPage.Name == WSResourceLoader.LoadString(_sWIZARDPAGE_ReportCharts))
				{
					PromoteChecked(lstvwChartsOut);
				}
			}
		}
		catch (Exception excepWebShotsWizard)
		{
			CVError.ShowError(this, WSResourceLoader.LoadString("err_ProcessWizardPage"), excepWebShotsWizard);
		}
	}

	private void PopulateAffectedComponents()
	{
		// Sets the maximum of the progress bar; the method advances it in three labelled steps
		// below.
		int iNumSteps = 4;

		// Initialize the progress bar for how many steps have to process.
		ProgressBar.HideProgressBar();
		ProgressBar.ShowProgressBar("Locating Affected Components...", "Processing...", 0, iNumSteps, true);

		// other shortcuts
		ProgressBar progressBar = ProgressBar.Instance;
		WaitCursor.Show();

		try
		{
			string strDescription = null;
			string strKind = null;
			string strLayer = null;
			ICVChart theChart = null;
			System.Collections.ArrayList arltheChartList = new System.Collections.ArrayList();
			System.Collections.ArrayList arldependentScenarios = new System.Collections.ArrayList();
			System.Collections.ArrayList arlTemp = null;
			System.Collections.ArrayList arlDependencyList = new System.Collections.ArrayList();
			System.Collections.ArrayList arlScenarios = new System.Collections.ArrayList();
			ICVAttribute theAttrib = null;
			ICVIndicator theIndicator = null;
			Boolean bItemAdded = false;

			// Start by finding the list of changed comps....
			foreach (WSAssumption wsAssumption in _WebShotsData.WSAssumptions)
			{
				// The chosen variable assumptions are the changed elements whose downstream
				// effects are looked up.
				arlDependencyList.Add(wsAssumption.Assumption);
			}

			// and the list of affected scenarios
			foreach (WSDescriptionComponent ws in _WebShotsData.Scenarios)
			{
				// Only selected scenarios that still exist in the analysis are passed to the
				// scheduler.
				if (Analysis.Scenarios.Contains(ws.ComponentName))
				{
					arlScenarios.Add(Analysis.Scenarios[ws.ComponentName]);
				}
			}

			// Second, get the list of affected components....
			progressBar.Increment("...getting the list of affected components");
			WaitCursor.Show();
			// The scheduler returns the components affected by the chosen assumptions under the
			// chosen scenarios.
			arlTemp = Analysis.Scheduler.ScheduleElements(arlDependencyList, arlScenarios).GetComponentList();

			foreach (ICVAnalysisComponent theComp in arlTemp)
			{
				if (theComp != null)
				{
					switch (theComp.ComponentType)
					{
						case ecv_ComponentType.Attribute:
							theAttrib = (ICVAttribute)theComp;
							// Attribute formulas are scanned with their layer name and indicator
							// formulas with an empty layer name. The scenarios found are collected
							// in arldependentScenarios.
							GetDependentScenarios(theAttrib.Formula, arldependentScenarios, theAttrib.Layer.Name);
							break;
						case ecv_ComponentType.Indicator:
							theIndicator = (ICVIndicator)theComp;
							GetDependentScenarios(theIndicator.Formula, arldependentScenarios, "");
							break;
					}
				}
			}

			// store the set of scenarios that are different from the base context
			_WebShotsData.DependentScenarios = arldependentScenarios;

			// Third, get the list of charts....
			progressBar.Increment("...getting the set of affected charts");
			Application.DoEvents();
			WaitCursor.Show();
			// The union of the affected components and the chosen assumptions, used to decide
			// whether a chart touches any change.
			System.Collections.ArrayList arlTotalDependencyList = new System.Collections.ArrayList(arlTemp);
			arlTotalDependencyList.AddRange(arlDependencyList);
			foreach (ICVChart tChart in Analysis.Charts)
			{
				bItemAdded = false;

				foreach (ICVChartItem CVChartItem in tChart.Items)
				{
					// the item itself is affected or is one of the chosen assumptions
					if (arlTemp.Contains(CVChartItem.Element)
						|| (CVChartItem.Element is ICVAssumption && arlDependencyList.Contains(CVChartItem.Element))
						|| arlTotalDependencyList.Contains(CVChartItem.Element))
					{
						bItemAdded = true;
						break;
					}

					// we have to check the target of the items too
					if (CVChartItem.HasTarget && CVChartItem.TargetElement != null
						&& (arlTemp.Contains(CVChartItem.TargetElement)
						|| (CVChartItem.TargetElement is ICVAssumption && arlDependencyList.Contains(CVChartItem.TargetElement))
						|| arlTotalDependencyList.Contains(CVChartItem.TargetElement)))
					{
						bItemAdded = true;
						break;
					}
				}

				// check the lines too....
				if (!bItemAdded)
				{
					// Chart lines are checked only if no item matched, and a line counts only for
					// an affected element or a chosen assumption.
					foreach (ICVChartLine CVChartLine in tChart.Lines)
					{
						if (CVChartLine.Element != null
							&& (arlTemp.Contains(CVChartLine.Element)
							|| (CVChartLine.Element is ICVAssumption && arlDependencyList.Contains(CVChartLine.Element))))
						{
							bItemAdded = true;
							break;
						}
					}
				}

				if (bItemAdded)
				{
					arltheChartList.Add(tChart);
				} // bItemAdded
			}

			// Finally...
			// Actually, all charts of assumptions belong in the output
			// e.g., a BackgroundColorPalette
			arlTemp.AddRange(arltheChartList);

			progressBar.Increment("...outputting to the wizard");
			Application.DoEvents();
			WaitCursor.Show();

			// Reset the list
			this.lstvwAffectedComponents.Items.Clear();

			// foreach captured the list before this loop began, so reassigning arlTemp inside it
			// to build each row's column texts does not change what is iterated.
			foreach (ICVAnalysisComponent theComp in arlTemp)
			{
				bItemAdded = false;
				arlTemp = new System.Collections.ArrayList();

				if (theComp != null)
				{
					switch (theComp.ComponentType)
					{
						case ecv_ComponentType.Attribute:
							theAttrib = (ICVAttribute)theComp;
							arlTemp.Add(theAttrib.Name);
							arlTemp.Add(WSResourceLoader.LoadString("str_Attribute"));
							arlTemp.Add(theAttrib.Category);
							strLayer = theAttrib.Layer.Name;
							strKind = theAttrib.Description;
							// The attribute tooltip is built from the layer name, the attribute
							// description and a newline inserted into the tip_AffectedAttribute
							// resource string.
							strDescription = WSResourceLoader.CreateString("tip_AffectedAttribute",
								new string[] { strLayer, strKind, System.Environment.NewLine });
							bItemAdded = true;
							break;
						case ecv_ComponentType.Indicator:
							theIndicator = (ICVIndicator)theComp;
							arlTemp.Add(theIndicator.Name);
							arlTemp.Add(WSResourceLoader.LoadString("str_Indicator"));
							arlTemp.Add(theIndicator.Category);
							strDescription = theIndicator.Description;
							bItemAdded = true;
							break;
						case ecv_ComponentType.Chart:
							theChart = (ICVChart)theComp;
							arlTemp.Add(theChart.Name);
							arlTemp.Add(WSResourceLoader.LoadString("str_Chart"));
							arlTemp.Add("");
							strDescription = theChart.Description;
							bItemAdded = true;
							break;
					}

					// now add the item to the list view
					// but not if its' a shape (field) attribute item....
					if (bItemAdded)
					{
						// Attribute rows named SHAPE are left out, whatever their letter case,
						// because ToUpper is applied before the comparison.
						if (!(Convert.ToString(arlTemp[1]) == WSResourceLoader.LoadString("str_Attribute") &&
							Convert.ToString(arlTemp[0]).ToUpper() == "SHAPE"))
						{
							AddListViewItem(lstvwAffectedComponents, arlTemp, strDescription);
						}
					}
				}
			}

			// Rows are ordered by the first column, using the slide-show column sorter's comparer.
			SortListView(this.lstvwAffectedComponents, _ColumnSorter_SlideShow.GetComparer(0));

			ProgressBar.HideProgressBar();
		}
		catch (Exception excepWebShotsWizard)
		{
			// The progress bar is hidden on the error path as well, so a failure does not leave it
			// on screen.
			ProgressBar.HideProgressBar();
			CVError.ShowError(this, WSResourceLoader.LoadString("err_PopulateAffectedComponents"), excepWebShotsWizard);
		}
	}

	private void PopulateAssumptionDescriptions()
	{
		AddDescriptionsControls(tpgAssumptions, _WebShotsData.ReportAssumptions);
	}

	private void PopulateChartDescriptions()
	{
		AddDescriptionsControls(tpgCharts, _WebShotsData.ReportCharts);
	}

	/// <summary>
	/// Marks the charts and indicators that appear in the affected-components list. Matching rows
	/// are set in italics and are checked only when affected components are included.
	/// </summary>
	private void PopulateChartsIndicators()
	{
		// and the font for checked items
		Font checkedFont = null;

		// barf, this is necessary to "clear" the "preference" from the last round....
		foreach ( System.Windows.Forms.ListViewItem li in lstvwChartsOut.Items )
		{
			// Fonts are reset to regular first, so italics from an earlier pass do not stay on
			// rows that are no longer affected.
			checkedFont = new System.Drawing.Font(li.Font, FontStyle.Regular);
			li.Font = checkedFont;
		}

		foreach ( System.Windows.Forms.ListViewItem li in lstvwIndicatorsOut.Items )
		{
			checkedFont = new System.Drawing.Font(li.Font, FontStyle.Regular);
			li.Font = checkedFont;
		}

		// removed outputs are not acceptable anymore....
		UncheckRemovedChartsIndicators();

		// now collect the affected indicators and charts
		System.Collections.ArrayList arlCharts = new System.Collections.ArrayList();
		System.Collections.ArrayList arlIndicators = new System.Collections.ArrayList();
		string sName = null;
		string sKind = null;
		foreach ( System.Windows.Forms.ListViewItem li in lstvwAffectedComponents.Items )
		{
			sName = li.SubItems[0].Text;
			sKind = li.SubItems[1].Text;
			// Rows are matched by their kind label and name, and only names still present in the
			// analysis are collected.
			if ( sKind == WSResourceLoader.LoadString("str_Indicator") 
				&& Analysis.Indicators.Contains(sName) )
			{
				arlIndicators.Add(Analysis.Indicators[sName]);
			}
			else if ( sKind == WSResourceLoader.LoadString("str_Chart")
				&& Analysis.Charts.Contains(sName) )
			{
				arlCharts.Add(Analysis.Charts[sName]);
			}
		}

		// check and color only after-the-fact outputs....
		if ( arlIndicators.Count > 0 )
		{
			System.Windows.Forms.ListViewItem li = null;

			foreach ( ICVIndicator theIndicator in arlIndicators )
			{
				foreach ( System.Windows.Forms.ListViewItem cur in lstvwIndicatorsOut.Items )
				{
					sName = cur.SubItems[0].Text;
					li = cur;
				
					// Names are compared exactly, and the search stops at the first row whose name
					// matches.
					if ( sName == theIndicator.Name )
					{
						if ( _WebShotsData.IncludeAffectedComponents )
						{
							li.Checked = true;
						}
						checkedFont = new System.Drawing.Font(li.Font, FontStyle.Italic);
						li.Font = checkedFont;
						break;
					}
				} // item loop
			} // indicator enumeration
		}

		PromoteChecked(lstvwIndicatorsOut);

		// do this for the charts too.....
		if ( arlCharts.Count > 0 )
		{
			System.Windows.Forms.ListViewItem li = null;

			foreach ( ICVChart theChart in arlCharts )
			{
				foreach ( System.Windows.Forms.ListViewItem cur in lstvwChartsOut.Items )
				{
					sName = cur.SubItems[0].Text;
					li = cur;
				
					if ( sName == theChart.Name )
					{
						if ( _WebShotsData.IncludeAffectedComponents )
						{
							li.Checked = true;
						}
						checkedFont = new System.Drawing.Font(li.Font, FontStyle.Italic);
						li.Font = checkedFont;
						break;
					}
				} // item loop
			} // Chart enumeration
		}

		PromoteChecked(lstvwChartsOut);
	}

	private void PopulateIndicatorDescriptions()
	{
		AddDescriptionsControls(tpgIndicators, _WebShotsData.ReportIndicators);
	}

	/// <summary>
	/// Sets the check state and font of each report-assumption row from the current variable
	/// assumptions and the stored report choices.
	/// </summary>
	private void PopulateReportAssumptions()
	{
		// useful...
		Font checkedFont = null;

		foreach ( System.Windows.Forms.ListViewItem li in lstvwAssumptionsOut.Items )
		{
			checkedFont = new System.Drawing.Font(li.Font, FontStyle.Regular);
			li.Font = checkedFont;

			ICVAssumption theAssumption = li.Tag as ICVAssumption;
			// A chosen variable assumption is always put in italics and checked, whatever it was
			// before.
			if ( _WebShotsData.WSAssumptions.Contains(theAssumption) )
			{
				// the main use case for stored outputs
				checkedFont = new System.Drawing.Font(li.Font, FontStyle.Italic);
				li.Font = checkedFont;
				li.Checked = true;
			}
			else
			{
				// Any other assumption keeps the choice recorded under its name in
				// ReportAssumptions.
				li.Checked = _WebShotsData.ReportAssumptions.Contains(theAssumption.Name);
			}
		}

		PromoteChecked(lstvwAssumptionsOut);
	}
	#endregion Data Population Methods

}
}
