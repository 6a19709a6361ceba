using System;
using System.Collections;
using System.Drawing;
using System.IO;
using System.Collections.Generic;

using System.Windows.Forms;
using System.Xml.Schema;

using ActiproSoftware.Wizard;

using RenmeLix.Analysis;
using RenmeLix.AnalysisUI;
using RenmeLix.BasicUI;
using MessageBoxButtons = RenmeLix.BasicUI.MessageBoxButtons;
using MessageBoxIcon = RenmeLix.BasicUI.MessageBoxIcon;
using RenmeLix.Utility;

using ESRI.ArcGIS.Carto;
using ESRI.ArcGIS.Framework;
using ESRI.ArcGIS.ArcMapUI;

namespace RenmeLix.WebShots
{
#region WebShotsWizard
	/// <summary>
	/// Summary description for WebShotsWizard.
	/// </summary>
	public partial class WebShotsWizard : Form
	{
#region event handlers
		/// <summary>
		/// </summary>
		private void lstvwUseValues_MouseDown(object sender, MouseEventArgs e)
		{
		}

		/// <summary>
		/// </summary>
		private void lstvwUseValues_SelectedIndexChanged(object sender, EventArgs e)
		{
			SetListViewToolTip((ListView) sender);
			ResetUpDownButtons();
		}

    /// <summary>
    /// 
    /// </summary>
		private void txtbxNewValues_KeyDown(object sender, KeyEventArgs e)
		{
			// Tab moves focus straight to the shift button. Right arrow filters out-of-range
			// values first, so AddOption works on the filtered text. Handled keeps the textbox
			// from also acting on the key.
			switch (e.KeyCode)
			{
				case Keys.Tab:
					btnShiftRight.Focus();
					e.Handled = true;
					break;
				case Keys.Right:
					FilterNewValues();
					AddOption();
					e.Handled = true;
					break;
			}
		}

		/// <summary>
		/// </summary>
		private void txtbxNewValues_Leave(object sender, EventArgs e)
		{
      // Filter the new values
      FilterNewValues();
		}

    /// <summary>
    /// 
    /// </summary>
    private void txtbxNewValues_TextChanged(object sender, EventArgs e)
    {
      // Setting Text raises TextChanged again. The flag makes those nested calls return at once
      // while the verifiers run, so each edit is checked once.
      if (_bIgnoreTextChanged == true) { return; }

      // Declarations
      ICVAssumption theAssumption = null;
      
      // Get the selected assumption
      theAssumption = _WebShotsData.WSAssumptions.CurrentWSAssumption.Assumption;

      // Non-empty strings only
      if (txtbxNewValues.Text != "")
      {
        // Check data type
        if (theAssumption.Range.Type == ecv_RangeType.Continuous ||
            theAssumption.Range.Type == ecv_RangeType.ChoiceNumber)
        {
          _bIgnoreTextChanged = true;
          VerifyNumeric((TextBox) sender);
          _bIgnoreTextChanged = false;
        
        }
        else
        {
          _bIgnoreTextChanged = true;
          VerifyWebSafe((TextBox) sender);
          _bIgnoreTextChanged = false;
        }

        // Can't shift empty values
        if (txtbxNewValues.Text.Trim() != "")
        {
          // Shift is enabled only when non-blank text remains after verification.
          btnShiftRight.Enabled = true;
        }       
      }
      else
      {
        if (txtbxNewValues.Text.Trim() != "")
        {
          btnShiftRight.Enabled = true;
        }       
      }
    }

		/// <summary>
		/// </summary>
		private void dgChooseWebShots_Click(object sender, EventArgs e)
		{
      try
      {
        // Declarations
        // 3 for _chkbxAssumption_Write and 4 for _chkbxSetting_Write
        const int colAssumption = 3;
        const int colSetting = 4;

        Point clientPoint = dgChooseWebShots.PointToClient(Control.MousePosition);
        DataGrid.HitTestInfo hitInfo = dgChooseWebShots.HitTest(clientPoint);
        BindingManagerBase bindingManager = this.BindingContext[dgChooseWebShots.DataSource, dgChooseWebShots.DataMember];
        bool theValue = false;
        int colIDX = 0;
        int i = 0;
        int iSelected = -1;

        // Test validity of mouse click
        if (_bIgnoreCheck == false)
        {
          // Only cells in bound rows count. A hit at or past bindingManager.Count, such as the
          // grid's append row, is ignored.
          if (hitInfo.Row < bindingManager.Count && hitInfo.Type == DataGrid.HitTestType.Cell)
          {
            if (hitInfo.Column == colAssumption || hitInfo.Column == colSetting)
            {
              colIDX = hitInfo.Column;
              // The new value is the inverse of the clicked cell and is computed once. A
              // Ctrl-click therefore gives every row the same value instead of toggling each row.
              theValue = !Convert.ToBoolean(dgChooseWebShots[hitInfo.Row, colIDX]);
              // Blocks re-entry into this handler while grid cells are being rewritten.
              _bIgnoreCheck = true;
              // With Ctrl held, the value goes to every bound row except the first selected one,
              // and that row is reselected afterwards.
              if ((ModifierKeys & Keys.Control) == Keys.Control)
              {
                // Find currently selected row
                for (i = 0; i <= (bindingManager.Count - 1); i++)
                {
                  if (dgChooseWebShots.IsSelected(i))
                  {
                    iSelected = i;
                    break;
                  }
                }

                // Loop through rows, skipping the selected row
                for (i = 0; i <= bindingManager.Count - 1; i++)
                {
                  if (i != iSelected)
                  {
                    dgChooseWebShots.Select(i);
                    dgChooseWebShots[i, colIDX] = theValue;
                    dgChooseWebShots.UnSelect(i);
                  }
                }
                if (iSelected > -1)
                {
                  dgChooseWebShots.Select(iSelected);
                }
                dgChooseWebShots.Refresh();
              }
              else if (hitInfo.Column == colIDX)
              {
                // Keeps the row recorded by CurrentCellChanged when the hit test gives no row.
                if (hitInfo.Row > -1)
                {
                  _iClickRow = hitInfo.Row;
                }
                dgChooseWebShots.Select(_iClickRow);
                dgChooseWebShots[_iClickRow, colIDX] = theValue;
                dgChooseWebShots.UnSelect(_iClickRow);
              }
              else
              {
                _iClickRow = -1;
              }
              _bIgnoreCheck = false;
            }
          }
        }
      }
      catch (Exception exc)
      {
        CVError.ShowError(this, WSResourceLoader.LoadString("err_dgChooseWebShots_Click"), exc);
      }
		}

    /// <summary>
    /// 
    /// </summary>
    private void dgChooseWebShots_CurrentCellChanged(object sender, System.EventArgs e)
    {
      // Remembered so the Click handler can fall back to it.
      _iClickRow = dgChooseWebShots.CurrentRowIndex;
    }

		/// <summary>
		/// </summary>
		private void dgChooseWebShots_MouseMove(object sender, MouseEventArgs e)
		{
      try
      {
        /*****************************************************************************
        *
        * This sub-routine displays the values in a checkbox as a tooltip.
        *
        *****************************************************************************/
        
        // Declarations
        // 0 for _chkbxScenario_Write, 1 for _chkbxAssumption_Write, and 2 for _chkbxSetting_Write
        const int colScenario = 0;
        const int colAssumption = 1;
        const int colSetting = 2;

        Point clientPoint = dgChooseWebShots.PointToClient(Control.MousePosition);
        DataGrid.HitTestInfo hitInfo = dgChooseWebShots.HitTest(clientPoint);
        BindingManagerBase bindingManager = this.BindingContext[dgChooseWebShots.DataSource, dgChooseWebShots.DataMember];
        // A Hashtable lookup of a missing key gives null, and Convert.ToString turns that into an
        // empty string, so a value absent from LabelNames shows as a tooltip. Example: cell "Base"
        // not in the table gives tooltip "Base"; a table mapping "Base" to "Base" gives no
        // tooltip.
        Hashtable labels = null;
        string theLabel = null;
     
        // Test validity of mouse move
        if (hitInfo.Row < bindingManager.Count && hitInfo.Type == DataGrid.HitTestType.Cell)
        {
          // Scenario column checkbox
          if (hitInfo.Column == colScenario)
          {
            // Get the label dictionaries for the scenario column
            labels = _colWebShot_Scenario.LabelNames;

            // Convert dgChooseWebShots values
            theLabel = Convert.ToString(dgChooseWebShots[hitInfo.Row, hitInfo.Column]);

            // Compare Convert.ToString(dgChooseWebShots[hitInfo.Row, hitInfo.Column]) against dictionary of Programmatic Names

            // Differs from the dictionary entry, therefore, display the label
            if (theLabel != Convert.ToString(labels[theLabel]))
            {
              tooltipWebShots.SetToolTip(dgChooseWebShots, theLabel);
            }
            // No tool tip
            else
            {
              tooltipWebShots.SetToolTip(dgChooseWebShots, "");
            }
          }

          // Assumption column checkbox
          if (hitInfo.Column == colAssumption)
          {
            // Get the label dictionaries for the assumption column
            labels = _colWebShot_Assumption.LabelNames;

            // Convert dgChooseWebShots values
            theLabel = Convert.ToString(dgChooseWebShots[hitInfo.Row, hitInfo.Column]);

            // Compare Convert.ToString(dgChooseWebShots[hitInfo.Row, hitInfo.Column]) against dictionary of Programmatic Names

            // Differs from the dictionary entry, therefore, display the label
            if (theLabel != Convert.ToString(labels[theLabel]))
            {
              tooltipWebShots.SetToolTip(dgChooseWebShots, theLabel);
            }
            // No tool tip
            else
            {
              tooltipWebShots.SetToolTip(dgChooseWebShots, "");
            }
          }

          // Setting column checkbox
          if (hitInfo.Column == colSetting)
          {
            // Get the label dictionaries for the setting column
            labels = _colWebShot_Setting.LabelNames;

            // Convert dgChooseWebShots values
            theLabel = Convert.ToString(dgChooseWebShots[hitInfo.Row, hitInfo.Column]);

            // Compare Convert.ToString(dgChooseWebShots[hitInfo.Row, hitInfo.Column]) against dictionary of Programmatic Names

            // Differs from the dictionary entry, therefore, display the label
            if (theLabel != Convert.ToString(labels[theLabel]))
            {
              tooltipWebShots.SetToolTip(dgChooseWebShots, theLabel);
            }
            // No tool tip
            else
            {
              tooltipWebShots.SetToolTip(dgChooseWebShots, "");
            }
          }
        }

        else
        {
          // Moving outside a data cell clears the tooltip.
          tooltipWebShots.SetToolTip(dgChooseWebShots, "");
        }
      }
      catch (Exception exc)
      {
        CVError.ShowError(this, WSResourceLoader.LoadString("err_dgChooseWebShots_MouseMove"), exc);
      }
		}

		/// <summary>
		/// </summary>
		private void btnShowOrderDown_Click(object sender, EventArgs e)
		{
			ShiftItemOrderDown(lstvwSlideShow, btnShowOrderUp, btnShowOrderDown);
		}

		/// <summary>
		/// </summary>
		private void btnShowOrderUp_Click(object sender, EventArgs e)
		{
			ShiftItemOrderUp(lstvwSlideShow, btnShowOrderUp, btnShowOrderDown);
		}

		/// <summary>
		/// </summary>
		private void lstvwSlideShow_ColumnClick(object sender, ColumnClickEventArgs e)
		{
			// Call the SortListView procedure.
			SortListView(lstvwSlideShow, _ColumnSorter_SlideShow.GetComparer(e.Column));
		}

		/// <summary>
		/// </summary>
		private void lstvwSlideShow_SelectedIndexChanged(object sender, EventArgs e)
		{
			ResetShiftItemButtons(lstvwSlideShow, btnShowOrderUp, btnShowOrderDown);
			SetItemHighlight(lstvwSlideShow);

      if (lstvwSlideShow.SelectedItems.Count == 1)
      {
        ListViewItem theItem = null;
        theItem = lstvwSlideShow.SelectedItems[0];
        // Relies on each slide-show item having at least three subitems (scenario, assumption,
        // setting), as built in PopulateControls.
        tooltipWebShots.SetToolTip(lstvwSlideShow, WSResourceLoader.CreateString("tip_SlideShowItem", 
          theItem.SubItems[0].Text, theItem.SubItems[1].Text, theItem.SubItems[2].Text, Environment.NewLine));
      }
      else
      {
        tooltipWebShots.SetToolTip(lstvwSlideShow, "");
      }
 		}

		/// <summary>
		/// </summary>
		private void btnAssumptionDown_Click(object sender, EventArgs e)
		{
			ShiftItemOrderDown(lstvwAssumptionsOut, btnAssumptionUp,
				btnAssumptionDown);
		}

		/// <summary>
		/// </summary>
		private void btnAssumptionPromote_Click(object sender, EventArgs e)
		{
			PromoteChecked(lstvwAssumptionsOut);
		}

		/// <summary>
		/// </summary>
		private void btnAssumptionUp_Click(object sender, EventArgs e)
		{
			ShiftItemOrderUp(lstvwAssumptionsOut, btnAssumptionUp,
				btnAssumptionDown);
		}

		/// <summary>
		/// </summary>
		private void lstvwAssumptionsOut_ColumnClick(object sender, ColumnClickEventArgs e)
		{
			// Call the SortListView procedure.
			SortListView(lstvwAssumptionsOut, _ColumnSorter_Assumptions.GetComparer(e.Column));
		}

		/// <summary>
		/// </summary>
		private void lstvwAssumptionsOut_ItemCheck(object sender, ItemCheckEventArgs e)
		{
      // ListViewCheck runs first and sees the requested state. An assumption held in WSAssumptions
      // is then forced back to checked.
      ListViewCheck((ListView) sender, e);

      // Declarations
      ListView theListView = (ListView) sender;
      ListViewItem theItem = theListView.Items[e.Index];
      ICVAssumption theAssumption = (ICVAssumption) theItem.Tag;

      // Required assumption?
      if (_WebShotsData.WSAssumptions.Contains(theAssumption) == true && e.NewValue != CheckState.Checked)
      {
        // Changing NewValue inside ItemCheck replaces the requested state, so the box stays
        // checked.
        e.NewValue = CheckState.Checked;
      }
		}

		/// <summary>
		/// </summary>
		private void lstvwAssumptionsOut_Leave(object sender, EventArgs e)
		{
			tooltipWebShots.SetToolTip((ListView) sender, "");
		}

		/// <summary>
		/// </summary>
		private void lstvwAssumptionsOut_SelectedIndexChanged(object sender, EventArgs e)
		{
			ResetShiftItemButtons((ListView) sender, btnAssumptionUp, btnAssumptionDown);
			SetItemHighlight((ListView) sender);
			SetListViewToolTip((ListView) sender);
		}

		/// <summary>
		/// </summary>
		private void btnIndicatorDown_Click(object sender, EventArgs e)
		{
			ShiftItemOrderDown(lstvwIndicatorsOut, btnIndicatorUp,
				btnIndicatorDown);
		}

		/// <summary>
		/// </summary>
		private void btnIndicatorPromote_Click(object sender, EventArgs e)
		{
			PromoteChecked(lstvwIndicatorsOut);
		}

		/// <summary>
		/// </summary>
		private void btnIndicatorUp_Click(object sender, EventArgs e)
		{
			ShiftItemOrderUp(lstvwIndicatorsOut, btnIndicatorUp,
				btnIndicatorDown);
		}

		/// <summary>
		/// </summary>
		private void lstvwIndicatorsOut_ColumnClick(object sender, ColumnClickEventArgs e)
		{
			// Call the SortListView procedure.
			SortListView(lstvwIndicatorsOut, _ColumnSorter_Indicators.GetComparer(e.Column));
		}

		/// <summary>
		/// </summary>
		private void lstvwIndicatorsOut_ItemCheck(object sender, ItemCheckEventArgs e)
		{
      ListViewCheck((ListView) sender, e);

		}

		/// <summary>
		/// </summary>
		private void lstvwIndicatorsOut_Leave(object sender, EventArgs e)
		{
			tooltipWebShots.SetToolTip((ListView) sender, "");
		}

		/// <summary>
		/// </summary>
		private void lstvwIndicatorsOut_SelectedIndexChanged(object sender, EventArgs e)
		{
			ResetShiftItemButtons((ListView) sender, btnIndicatorUp,
				btnIndicatorDown);
			SetItemHighlight((ListView) sender);
			SetListViewToolTip((ListView) sender);
		}

		/// <summary>
		/// </summary>
		private void btnChartDown_Click(object sender, EventArgs e)
		{
			ShiftItemOrderDown(lstvwChartsOut, btnChartUp, btnChartDown);
		}

		/// <summary>
		/// </summary>
		private void btnChartPromote_Click(object sender, EventArgs e)
		{
			PromoteChecked(lstvwChartsOut);
		}

		/// <summary>
		/// </summary>
		private void btnChartUp_Click(object sender, EventArgs e)
		{
			ShiftItemOrderUp(lstvwChartsOut, btnChartUp, btnChartDown);
		}

		/// <summary>
		/// </summary>
		private void lstvwChartsOut_ColumnClick(object sender, ColumnClickEventArgs e)
		{
			// Call the SortListView procedure.
			SortListView(lstvwChartsOut, _ColumnSorter_Charts.GetComparer(e.Column));
		}

		/// <summary>
		/// </summary>
		private void lstvwChartsOut_ItemCheck(object sender, ItemCheckEventArgs e)
		{
      ListViewCheck((ListView) sender, e);
		}

		/// <summary>
		/// </summary>
		private void lstvwChartsOut_Leave(object sender, EventArgs e)
		{
			tooltipWebShots.SetToolTip((ListView) sender, "");
		}

		/// <summary>
		/// </summary>
		private void lstvwChartsOut_SelectedIndexChanged(object sender, EventArgs e)
		{
			ResetShiftItemButtons((ListView) sender, btnChartUp, btnChartDown);
			SetItemHighlight((ListView) sender);
			SetListViewToolTip((ListView) sender);
		}

    /// <summary>
    /// 
    /// </summary>
    private void btnBrowseReportsFolder_Click(object sender, EventArgs e)
    {
      // Declarations
      string theDirPath = null;
      // A folder the user has just picked shows the report warning. Restoring in PopulateControls
      // passes false.
      bool bShowReportWarning = true;
        
      // Show browser
      theDirPath = FolderBrowser.Browse(this, _WebShotsData.ReportsDirPath, ecv_FolderBrowserMode.ReportDirectories);

      // null means cancelled
      if (theDirPath != null)
      {
        // Save result
        _WebShotsData.ReportsDirPath = theDirPath;

        // Populate Reports
        PopulateReportsPage(bShowReportWarning);
      }
    }

		/// <summary>
		/// </summary>
		private void lstvwReports_ColumnClick(object sender, ColumnClickEventArgs e)
		{
			// Call the SortListView procedure.
			SortListView(lstvwReports, _ColumnSorter_Indicators.GetComparer(e.Column));
		}

    /// <summary>
    /// 
    /// </summary>
    private void lstvwReports_ItemCheck(object sender, ItemCheckEventArgs e)
    {
      ListViewCheck((ListView) sender, e);
    }

		/// <summary>
		/// </summary>
		private void lstvwReports_Leave(object sender, EventArgs e)
		{
			tooltipWebShots.SetToolTip((ListView) sender, "");
		}

    /// <summary>
    /// 
    /// </summary>
    private void lstvwReports_SelectedIndexChanged(object sender, EventArgs e)
    {
      // Declarations
      ListViewItem theItem = null;

      // Only show tooltips for single selection
      if (lstvwReports.SelectedItems.Count == 1)
      {
        // Get single selected item
        theItem = lstvwReports.SelectedItems[0];
        
        // Display tool tip.
        tooltipWebShots.SetToolTip(lstvwReports, WSResourceLoader.CreateString("tip_lstvwReports", 
          theItem.SubItems[0].Text, theItem.SubItems[1].Text, Environment.NewLine));
      }
      else
      {
        tooltipWebShots.SetToolTip(lstvwReports, "");
      }

    }

    /// <summary>
    /// 
    /// </summary>
    private void rdoReportsLink_CheckedChanged(object sender, EventArgs e)
    {
      // The report list is usable only when linking. The colours make the list look disabled
      // otherwise.
      pnlLinkToReports.Enabled = rdoReportsLink.Checked;

      // looks better
      if (rdoReportsLink.Checked == false)
      {
        lstvwReports.BackColor = Color.FromKnownColor(KnownColor.Control);
        lstvwReports.ForeColor = Color.FromKnownColor(KnownColor.ControlDark);
      }
      else
      {
        lstvwReports.BackColor = Color.FromKnownColor(KnownColor.Window);
        lstvwReports.ForeColor = Color.FromKnownColor(KnownColor.WindowText);
      }
    }

		/// <summary>
		/// </summary>
		private void btnSelectLogo_Click(object sender, EventArgs e)
		{
			// Declarations
			string pathToGraphic = BrowseForImage();
			// Only a non-empty path is loaded. Image.FromFile keeps the file open while the image
			// is in use. The path is kept in Tag and the tooltip because the Image does not carry
			// it.
			if (pathToGraphic.Length > 0)
			{
				picLogo.Image = Image.FromFile(pathToGraphic);
				picLogo.Tag = pathToGraphic;
				tooltipWebShots.SetToolTip(picLogo, pathToGraphic);
			}
		}

		/// <summary>
		/// </summary>
		private void txtbxWebShotsTitle_TextChanged(object sender, EventArgs e)
		{
      // Same guard as for the new-values box. A text change made during VerifyDirectory re-enters
      // here and returns without verifying again.
      if (_bIgnoreTextChanged == true) { return; }
      _bIgnoreTextChanged = true;
      VerifyDirectory((TextBox) sender);
      _bIgnoreTextChanged = false;
		}
#endregion

		// Move a human-readable string from Use Values to New Values, but not if it's already there.
		private void AddOption()
		{
			// Declarations
			ArrayList theOptions = new ArrayList();
			// A false return from AddValuesToListView below is treated as this limit being
			// exceeded and shows the too-many-options message.
			const int maxOptions = 5; // up to 5 options for range type: discrete
      Control theControl = null;

      // Continuous ranges take free-typed values from the textbox. Every other range type takes
      // the rows selected in lstvwNewValues.
      ecv_RangeType thisRange = _WebShotsData.WSAssumptions.CurrentWSAssumption.Assumption.Range.Type;

      // Selections from textbox
      if (thisRange == ecv_RangeType.Continuous)
      {
        theOptions = GUIHelper.SplitString(txtbxNewValues.Text);
        theControl = txtbxNewValues;
      }
      // Selections from list
      else
      {
        foreach (ListViewItem item in lstvwNewValues.SelectedItems)
        {
          theOptions.Add(item.Text);
        }
        theControl = lstvwNewValues;
      }

      // Valid selections?
      if (AddValuesToListView(theOptions, lstvwUseValues, maxOptions, theControl) == false)
      {
        // Show "too many options" message
        RenmeLix.BasicUI.MessageBox.Show(this, WSResourceLoader.CreateString("msg_msg_TooManyOptions", Environment.NewLine), 
          WSResourceLoader.LoadString("msg_title_TooManyOptions"), 
          MessageBoxButtons.OK, 
          MessageBoxIcon.Information, 
          MessageBoxDefaultButton.Button1, 
          null, 
          0, 
          true);
      }

			// Shift has executed, disable the button
			btnShiftRight.Enabled = false;
		}

    /// <summary>
    /// 
    /// </summary>
    private void FilterNewValues()
    {
      // Declarations
      ICVAssumption theAssumption = null;

      // retrieve assumption
      theAssumption = _WebShotsData.WSAssumptions.CurrentWSAssumption.Assumption;

      // Only continuous ranges are filtered. Other types pick from a list and are left as they
      // are.
      switch (theAssumption.Range.Type)
      {
        case ecv_RangeType.Continuous:
          ArrayList newValues;
          ArrayList filteredValues = new ArrayList();
          string filteredText = null;
            
      	  newValues = GUIHelper.SplitString(txtbxNewValues.Text);
      	  int i = 0;

          // Values the range rejects are dropped silently. The kept ones are rejoined with NewLine
          // and no trailing break: from a, b, c with b rejected, the text becomes a, NewLine, c.
          foreach (string theValue in newValues)
          {
            // Range check
            if (theAssumption.Range.InRange(theValue) == true)
            {
              filteredValues.Add(theValue);
            }
          }

          // Convert to string
          filteredText = "";
          for (i = 0; i <= (filteredValues.Count -1); i++)
          {
            filteredText += Convert.ToString(filteredValues[i]);
            if (i < (filteredValues.Count -1))
            {
              filteredText += System.Environment.NewLine;
            }
          }

          // This assignment raises TextChanged, so the numeric check also runs on the filtered
          // text unless the guard flag is set.
          txtbxNewValues.Text = filteredText;
          break;
        default:
          break;
      }
    }

		// Populate all controls: assumptions, indicators, and charts
		private void PopulateControls()
		{
			try
			{
				// Declarations
				ICVChart curChart = null;
				ArrayList columns = null;
        ICVAssumption curAssumption = null;
				bool wasFound = false;
        bool shouldShowWarning = true;
        ICVIndicator curIndicator = null;

        // Pass earlier by reference
        _WebShotsData.ReportAssumptions = _WebShotsTool.ReportAssumptions;
        _WebShotsData.ReportCharts = _WebShotsTool.ReportCharts;
        _WebShotsData.ReportIndicators = _WebShotsTool.ReportIndicators;
        _WebShotsData.Scenarios = _WebShotsTool.Scenarios;

				// Scenario setting from WebShotsRestorer
				foreach (ICVScenario curScenario in this.Analysis.Scenarios)
				{
					// Prepare the row
					columns = new ArrayList();
					columns.Add(curScenario.Name);

					// Comparison to ensure saved Scenarios still exist
					wasFound = _WebShotsTool.Scenarios.Contains(curScenario.Name);

					// Pass the values to dgScenarios
					AddListViewItem(lstvwChooseScenarios, columns, curScenario, wasFound);
				}

        // Fire the Page 2 event handlers
        ExtractData_Page2();

        // store assumption names
        ArrayList assumptionsHash = new ArrayList();

				// Browse through the Assumptions for the Indicator
				foreach (ICVAssumption curSourceAssumption in this.Analysis.Assumptions)
				{
          // fixed assumptions no longer included
          curAssumption = curSourceAssumption;
          // Fixed assumptions are left out of the choice list and of assumptionsHash.
          if (curSourceAssumption.IsFixed == false)
          {
            // Prepare the row
            columns = new ArrayList();
            columns.Add(curAssumption.Name);

            // Comparison to ensure saved assumptions still exist
            wasFound = _WebShotsTool.Assumptions.Contains(curAssumption.Name);

            // Pass the values to dgAssumptions
            AddListViewItem(lstvwChooseAssumptions, columns, curAssumption, wasFound);

            // Only names that are both saved and still present are rebuilt into WSAssumptions
            // below.
            if (wasFound == true)
            {
              assumptionsHash.Add(curAssumption.Name);
            }
          }
				}

        ExtractData_Page3(shouldShowWarning);

        // Setting from WebShotsRestorer
        chkbxIncludeAffected.Checked = _WebShotsTool.IncludeAffectedComponents;

        // Fire the Page 4 event handlers
        ExtractData_Page4();

				dgScenarioValues.Refresh();

        // store into hash for 'right' assumptions
        ICVAssumption tempAssumption = null;
        Hashtable wsDefaults = null;
        ArrayList wsNewValues = null;
        ArrayList wsUseValues = null;
        string assumptionName = null;
        
        int j = 0;
        
        for (j = 0; j < assumptionsHash.Count; j++)
        {
          // retrieve from list
          assumptionName = (string) assumptionsHash[j];

          // store into WebShotsData
          tempAssumption = Analysis.Assumptions[assumptionName];
          // Hashtable returns null for a name with no saved entry.
          wsDefaults = (Hashtable) _WebShotsTool.WSAssumptionDefaults[assumptionName];
          wsNewValues = HashToArray(((Hashtable) _WebShotsTool.WSAssumptionNewValues[assumptionName]));
          wsUseValues = HashToArray(((Hashtable) _WebShotsTool.WSAssumptionUseValues[assumptionName]));

          _WebShotsData.WSAssumptions.Add(tempAssumption, wsDefaults, wsNewValues, wsUseValues);
        }

        _WebShotsData.WebShotValuesArray = _WebShotsTool.WebShotValuesArray;
          
        string hashKey = null;
        WebShotItem theItem = null;

        // Setting from WebShotsRestorer
        // SlideShow contains Hashtable rows with keys
        // _sSCENARIO, _sASSUMPTION, _sSETTING
        foreach (Hashtable row in _WebShotsTool.SlideShow)
        {
          // Cached _WebShotsTool.SlideShow may contain values
          // that have been removed from the Analysis, e.g., the
          // user deletes an assumption after the last save.
          // Therefore, only add rows that are still in WebShotValues
          hashKey = Convert.ToString(row[_sSCENARIO]) + Convert.ToString(row[_sASSUMPTION]) + Convert.ToString(row[_sSETTING]);
          // The key is the three names joined with no separator, e.g. scenario "Base", assumption
          // "Growth", setting "High" give "BaseGrowthHigh". Rows whose key is not in WebShotValues
          // are skipped.
          if (_WebShotsData.WebShotValues.ContainsItem(hashKey) == true)
          {
            theItem = _WebShotsData.WebShotValues.GetItem(hashKey);

            // Prepare the row
            columns = new ArrayList();
            columns.Add(theItem.ScenarioName);
            columns.Add(theItem.AssumptionName);
            columns.Add(theItem.SettingString);

            // Pass the values to dgWebShots
            AddListViewItem(lstvwSlideShow, columns, theItem);
          }
        }

        // Fire the Page 7 event handlers
        ExtractData_Page7();

        // Assumptions from WebShotsRestorer
        foreach (WSDescriptionComponent curDescriptionComponent in _WebShotsTool.ReportAssumptions)
        {
          // Saved report assumptions that still exist go in first, in saved order. The next loop
          // appends the rest, fixed assumptions included.
          if (this._Analysis.Assumptions.Contains(curDescriptionComponent.ComponentName) == true)
          {
            curAssumption = curDescriptionComponent.GetComponent(_Analysis) as ICVAssumption;

            // Prepare the row
            columns = new ArrayList();
            columns.Add(curAssumption.Name);
            columns.Add(curAssumption.Category);

            AddListViewItem(lstvwAssumptionsOut, columns, curAssumption, true);

            _bAssumptionsPresent = true;
          }
        }

				// All other Assumptions
				foreach (ICVAssumption curAssumption2 in this.Analysis.Assumptions)
				{
          if (_WebShotsTool.ReportAssumptions.Contains(curAssumption2.Name) == false)
          {
            // Prepare the row
            columns = new ArrayList();
            columns.Add(curAssumption2.Name);
            columns.Add(curAssumption2.Category);

            // Pass the values to dgAssumptions
            AddListViewItem(lstvwAssumptionsOut, columns, curAssumption2);

            _bAssumptionsPresent = true;
          }
				}

        // Fire the Page 8 event handlers
        ExtractData_Page8();

        // for indicators that no longer exist
        ArrayList missingIndicators = new ArrayList();

        // Indicators from WebShotsRestorer
        foreach (WSDescriptionComponent curDescriptionComponent in _WebShotsTool.ReportIndicators)
        {
          // A null here is taken as a component no longer in the analysis. Such entries are only
          // collected here and removed after the loop, so no list is changed while it is being
          // enumerated.
          curIndicator = curDescriptionComponent.GetComponent(_Analysis) as ICVIndicator;

          if (curIndicator != null)
          {
            // Prepare the row
            columns = new ArrayList();
            columns.Add(curIndicator.Name);
            columns.Add(curIndicator.Category);

            AddListViewItem(lstvwIndicatorsOut, columns, curIndicator, true);

            _bIndicatorsPresent = true;
          }
          else
          {
            // no longer in analysis, delete
            missingIndicators.Add(curDescriptionComponent);
          }
        }

        // Indicators from WebShotsRestorer
        PopulateSavedReportIndicators();

        // Fire the Page 9 event handlers
        ExtractData_Page9();

        // remove indicators that no longer exist
        foreach (WSDescriptionComponent curComponent in missingIndicators)
        {
          ((List<WSDescriptionComponent>) _WebShotsData.ReportIndicators).Remove(curComponent);
        }
        // The same list is reused to collect missing charts.
        missingIndicators.Clear();

        // for charts that no longer exist

        // Charts from WebShotsRestorer
        foreach (WSDescriptionComponent curDescriptionComponent in _WebShotsTool.ReportCharts)
        {
          // Same rule as for indicators: a null is treated as missing and removed after the loop.
          curChart = curDescriptionComponent.GetComponent(_Analysis) as ICVChart;
          
          if (curChart != null)
          {
            // Prepare the row
            columns = new ArrayList();
            columns.Add(curChart.Name);

            AddListViewItem(lstvwChartsOut, columns, curChart, true);
          }
          else
          {
            // no longer in analysis, delete
            missingIndicators.Add(curDescriptionComponent);
          }
        }

        // Charts from WebShotsRestorer
        PopulateSavedReportCharts();

        // Fire the Page 10 event handlers
        ExtractData_Page10();
        
        // remove charts that no longer exist
        foreach (WSDescriptionComponent curComponent in missingIndicators)
        {
          ((List<WSDescriptionComponent>) _WebShotsData.ReportCharts).Remove(curComponent);
        }


        // Descriptions of Analysis from WebShotsRestorer
        if (_WebShotsTool.AnalysisDescription.Trim() != "")
        {
          // A blank saved description leaves the current one in place; a non-blank one is stored
          // trimmed.
          _WebShotsData.AnalysisInformation.WSDescription = _WebShotsTool.AnalysisDescription.Trim();
        }

        // Create single component description table
        WSDescriptionComponents analysisDescs = new WSDescriptionComponents();
        ((List<WSDescriptionComponent>) analysisDescs).Add(_WebShotsData.AnalysisInformation);

        // Add textbox 
        AddDescriptionsControls(tpgAnalysis, analysisDescs);

        // Clean-up
        analysisDescs.Clear();
        analysisDescs = null;


        // Report setting from WebShotsRestorer
        bool showReportWarning = false;
        // CheckedChanged only fires when the value actually changes, so the panel state and list
        // colours are set here as well, not left to rdoReportsLink_CheckedChanged.
        rdoReportsLink.Checked = _WebShotsTool.LinkToReports;
        pnlLinkToReports.Enabled = rdoReportsLink.Checked;

        // looks better
        if (rdoReportsLink.Checked == false)
        {
          lstvwReports.BackColor = Color.FromKnownColor(KnownColor.Control);
          lstvwReports.ForeColor = Color.FromKnownColor(KnownColor.ControlDark);
        }
        else
        {
          lstvwReports.BackColor = Color.FromKnownColor(KnownColor.Window);
          lstvwReports.ForeColor = Color.FromKnownColor(KnownColor.WindowText);
        }

        // A saved folder is reused only if it still exists. Otherwise ReportsDirPath keeps its
        // current value.
        if (_WebShotsTool.ReportsDirPath.Trim() != "" && Directory.Exists(_WebShotsTool.ReportsDirPath) == true)
        {
          _WebShotsData.ReportsDirPath = _WebShotsTool.ReportsDirPath;
        }

        // pass value by reference
        _WebShotsData.ReportsArray = _WebShotsTool.ReportsArray;

        // Populate ACV Reports from a folder
        PopulateReportsPage(showReportWarning);

        // Populate the final page
        ExtractData_Page13();

        // Author
        if (_WebShotsTool.WebShotsAuthor.Trim() != "")
        {
          txtbxWebShotsAuthor.Text = _WebShotsTool.WebShotsAuthor.Trim();
        }
        else
        {
          // A blank saved author falls back to the Windows user name.
          txtbxWebShotsAuthor.Text = System.Environment.UserName;
        }

        // Title
        if (_WebShotsTool.WebShotsTitle.Trim() != "")
        {
          txtbxWebShotsTitle.Text = _WebShotsTool.WebShotsTitle.Trim();
        }
        else
        {
          txtbxWebShotsTitle.Text = this.Analysis.Name + WSResourceLoader.LoadString("str_prefix_WebShots");
        }
        // Saved and default titles both go through GetValidTitle. Each Text assignment also raises
        // TextChanged and runs VerifyDirectory.
        txtbxWebShotsTitle.Text = GetValidTitle(txtbxWebShotsTitle.Text);

				chkbxIncludeDateTime.Checked = _WebShotsTool.IncludeDateTime;
        chkAddGraphic.Checked = _WebShotsTool.AddGraphic;
        // A logo whose file is gone is skipped, and picLogo keeps its current image.
        if (_WebShotsTool.PathToGraphic.Trim() != "" && File.Exists(_WebShotsTool.PathToGraphic) == true)
        {
          picLogo.Image = Image.FromFile(_WebShotsTool.PathToGraphic);
          picLogo.Tag = _WebShotsTool.PathToGraphic;
          tooltipWebShots.SetToolTip(picLogo, _WebShotsTool.PathToGraphic);
        }
        if (_WebShotsTool.WebShotsImageTitle.Trim() != "")
        {
          txtbxLogoTitle.Text = _WebShotsTool.WebShotsImageTitle.Trim();
        }
        // The URL is restored only when it is non-blank and ValidateURL accepts it.
        if (ValidateURL(_WebShotsTool.WebShotsImageURL) == true && _WebShotsTool.WebShotsImageURL.Trim() != "")
        {
          txtbxLogoURL.Text = _WebShotsTool.WebShotsImageURL.Trim();
        }
				chkbxOpenWebShots.Checked = _WebShotsTool.OpenWebShots;

        // Set-up 3-D dropdown box
        cmbMapQuality.Items.Add(new ComboItem(OutputMapQuality.Good, "Smaller image size"));
        cmbMapQuality.Items.Add(new ComboItem(OutputMapQuality.Better, "Moderate image size"));
        cmbMapQuality.Items.Add(new ComboItem(OutputMapQuality.Best, "Best image quality"));
        // The saved MapQuality is cast to int and used as the index, so the three items must stay
        // in the enum's numeric order. A value outside 0 to 2 makes SelectedIndex throw
        // ArgumentOutOfRangeException, which the catch below reports.
        cmbMapQuality.SelectedIndex = (int) _WebShotsTool.MapQuality;

        // Fire the final event handlers
        ExtractData_Page14();

      }
      catch (Exception exc)
      {
        // An exception ends population at the failing step, and later controls stay unfilled.
        CVError.ShowError(this, WSResourceLoader.LoadString("err_PopulateControls"), exc);
      }
    }
    
		// Remove a human-readable string from Use Values.
		private void RemoveOption()
		{
			// Declarations
			ArrayList itemsToRemove = new ArrayList();
			ICVAssumption selectedAssumption = null;
			int i = 0;
      string newText = "";

			// Get the selected assumption
			selectedAssumption = _WebShotsData.WSAssumptions.CurrentWSAssumption.Assumption;

      // Populate local container
      foreach (ListViewItem item in lstvwUseValues.SelectedItems)
      {
        itemsToRemove.Add(item.Text);
        lstvwUseValues.Items.Remove(item);
      }

      // Continuous ranges return removed values to the textbox, appended after the existing lines
      // and skipping duplicates. Example: text 1 and 2 (one per line) with use values 2 and 3
      // removed becomes 1, 2, 3, one per line. Other range types go back into lstvwNewValues.
      switch (selectedAssumption.Range.Type)
      {
        case ecv_RangeType.Continuous:
        {
          ArrayList newList = GUIHelper.SplitString(txtbxNewValues.Text);
          string tString = null;

          for (i = 0; i <= (itemsToRemove.Count -1); i++)
          {
            tString = Convert.ToString(itemsToRemove[i]);
            if (newList.Contains(tString) == false)
            {
              newList.Add(tString);
            }
          }

          i = 0;
          foreach (string s in newList)
          {
            i++;
            newText += s;
            if (i < (newList.Count))
            {
              newText += System.Environment.NewLine;
            }
          }

          txtbxNewValues.Text = newText;
          break;
        }
        default:
        {
          AddValuesToListView(itemsToRemove, lstvwNewValues);
          break;
        }
      }

			// Removal has executed, disable the button
			btnShiftLeft.Enabled = false;
		}

    /// <summary>
    /// 
    /// </summary>
    private void ResetShiftItemButtons(ListView theListView, Button btnUp, Button btnDown)
    {
      // Only applied with a selection
      if (theListView.SelectedIndices.Count > 0)
      {
        // Only the first selected index decides. With 5 items, index 0 disables Up and index 4
        // disables Down. No selection disables both.
        int selectedIndex = theListView.SelectedIndices[0];

        // Beginning of list?
        if (selectedIndex == 0)
        {
          btnUp.Enabled = false;
        }
        else
        {
          btnUp.Enabled = true;
        }
        // End of list?
        if (selectedIndex == (theListView.Items.Count - 1))
        {
          btnDown.Enabled = false;
        }
        else
        {
          btnDown.Enabled = true;
        }
      }
      else
      {
        btnUp.Enabled = false;
        btnDown.Enabled = false;
      }
    }

    /// <summary>
    /// 
    /// </summary>
    private void ResetUpDownButtons()
    {
      ResetUpDownButtons(null);
    }
	}
#endregion


}
