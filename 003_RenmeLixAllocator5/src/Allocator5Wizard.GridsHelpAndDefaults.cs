/*
 * Handles the grid, help-link and help-button events of the allocator wizard form, and sets up the
 * form's starting defaults. Combo box choices in the capacity, desirability, growth amount and
 * growth sub-region grids are recorded in string dictionaries that these handlers share. Each
 * dictionary is keyed by the land use text of the row being edited. Dirty-state handlers commit
 * each edit at once. The editing-control handlers attach the capacity and desirability selection
 * handlers, and the leave and validating handlers settle the final growth amount text. Changing
 * which land uses are included clears all those grids and dictionaries. Initialize must run before
 * any of these handlers, because it creates the dictionaries and the placeholder combo items that
 * the handlers compare against.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Windows.Forms;
using ESRI.ArcGIS.ArcMapUI;
using ESRI.ArcGIS.Framework;
using ESRI.ArcGIS.SystemUI;
using ESRI.ArcGIS.ADF.CATIDs;
using ESRI.ArcGIS.Geodatabase;
using RenmeLix.Utility;
using ActiproSoftware.Wizard;
using RenmeLix.ProgressMonitor;

using RenmeLix.AnalysisUI;
using RenmeLix.BasicUI;
using RenmeLix.Allocator5;
using RenmeLix.Analysis;
using ESRI.ArcGIS.Geometry;
using ESRI.ArcGIS.Carto;
using System.Diagnostics;
using System.Runtime.InteropServices;
using MessageBoxButtons = System.Windows.Forms.MessageBoxButtons;
using MessageBoxIcon = System.Windows.Forms.MessageBoxIcon;

namespace RenmeLix.Allocator5
{
    public partial class Allocator5Wizard : System.Windows.Forms.Form
    {
        /// <summary>
        /// Settles the growth amount for a row when focus leaves its growth amount cell, and
        /// records it in growthAmountsByLandUse keyed by the row's land use. Typed text is stored
        /// as is. Text naming an Assumption or Indicator is turned into a component value, once per
        /// distinct display text, and that value is cached. The placeholder text removes any stored
        /// amount. Any exception, such as a null land use cell or a cell that is not a combo cell,
        /// ends in the error dialog instead of leaving the event.
        /// </summary>
        private void dgGrowthLandUses_CellLeave(object sender, DataGridViewCellEventArgs e)
        {
            try
            {
                // CurrentCellAddress.X is a column index, and it is compared with the growth
                // amount column's DisplayIndex. Leaving any other column of this grid does
                // nothing.
                if (this.dgGrowthLandUses.CurrentCellAddress.X == this.dgGrowthLandUses.Columns["GrowthAmountColumn"].DisplayIndex)
                {
                    // The double 'as' gives null if the cell is not a combo box cell. The later
                    // EditedFormattedValue call then throws, and the catch below reports it.
                    System.Windows.Forms.DataGridViewComboBoxCell growthAmountCell = this.dgGrowthLandUses.Rows[e.RowIndex].Cells["GrowthAmountColumn"] as System.Windows.Forms.DataGridViewComboBoxCell as System.Windows.Forms.DataGridViewComboBoxCell;
                    // Value.ToString() throws when the land use cell is empty, so every row is
                    // expected to carry its land use name.
                    string landUse = this.dgGrowthLandUses.Rows[e.RowIndex].Cells["LandUsesColumn"].Value.ToString();
                    // EditedFormattedValue is read rather than Value so that text typed but not
                    // yet committed is also seen.
                    if (growthAmountCell.EditedFormattedValue.ToString() != "Type a number, or...")
                    {
                        // Need to determine if we are working with an absolute value or RenmeLix Assumption/Indictor. If it
                        // is an absolute value, there won't be any information to record, however if there is an Assumption/Indictor
                        // being used, we have to deal with the incidental variables that need to be created and 
                        // managed, so that we can maintain run-to-run persistence
                        string growthAmountSelection = string.Empty;
                        // Stays false for component selections. Only the absolute-value path later
                        // clears the component records for this land use.
                        bool isAbsoluteValue = false;
                        // The match is a plain substring test, so any text that contains either
                        // word anywhere is treated as a component selection.
                        if (growthAmountCell.EditedFormattedValue.ToString().IndexOf("Assumption") > -1 || growthAmountCell.EditedFormattedValue.ToString().IndexOf("Indicator") > -1)
                        {
                            // A cache hit means a component was already created for this exact
                            // display text. Its stored string is reused, so no second component is
                            // made when the user leaves the cell again.
                            if (this.growthCVComponentValues.ContainsKey(growthAmountCell.EditedFormattedValue.ToString()))
                            {
                                growthAmountSelection = this.growthCVComponentValues[growthAmountCell.EditedFormattedValue.ToString()];
                            }
                            else
                            {
                                // This is the first time this display text is seen, so the
                                // component name is cut out of it and a new component is created
                                // below.
                                string selectedGrowthString = growthAmountCell.EditedFormattedValue.ToString();
                                // Keeps everything after the first colon. With no colon, IndexOf
                                // gives -1, so the start index is 0 and the whole string is kept.
                                // For example, 'Assumption: Jobs )' becomes ' Jobs )'.
                                string selectedComponentName = selectedGrowthString.Substring(selectedGrowthString.IndexOf(":") + 1);
                                // Drops the last two characters, so ' Jobs )' becomes ' Jobs',
                                // keeping the leading space. Text shorter than two characters
                                // makes Substring throw, and that ends in the error dialog.
                                selectedComponentName = selectedComponentName.Substring(0, selectedComponentName.Length - 2);
                                // SetComponentGrowthValue creates the component. Only its string
                                // value is kept as the growth amount, null when it is not a number.
                                growthAmountSelection = SetComponentGrowthValue(selectedGrowthString, selectedComponentName)?.AsString();

                                //setting this so that we know what the new CV component is that was created, that way if we need to delete it
                                //due to changing the land use selected, we know which had been used and so which to delete
                                this.growthCVComponentValues[selectedGrowthString] = growthAmountSelection;
                                // Links the land use to the display text it used. A later switch
                                // to a typed number can then find and remove that component's
                                // records.
                                this.growthCVComponentsByLandUse[landUse] = selectedGrowthString;
                            }
                        }
                        else
                        {
                            growthAmountSelection = growthAmountCell.EditedFormattedValue.ToString();
                            isAbsoluteValue = true;
                        }
                        // The dictionary holds one amount per land use. A first selection is
                        // added, and a later one replaces it.
                        if (!this.growthAmountsByLandUse.ContainsKey(landUse))
                        {
                            this.growthAmountsByLandUse.Add(landUse, growthAmountSelection);

                        }
                        else
                        {
                            //if the selection has been changed after initial selection we need to make sure that if it is an 
                            //assumption or indicator that we delete the correct one and set the other for the case that if the user
                            //changes the selection and then switches back, we maintain the previous selections
                            this.growthAmountsByLandUse.Remove(landUse);
                            // Remove followed by Add gives the same result as assigning through
                            // the indexer: the land use keeps one entry, now holding the new text.
                            this.growthAmountsByLandUse.Add(landUse, growthAmountSelection);
                            // The user replaced a component choice with a typed number. The
                            // component records tied to this land use are dropped so they do not
                            // persist into the saved settings.
                            if (isAbsoluteValue)
                            {
                                // Stays empty when this land use never had a component. In that
                                // case the cache lookup below finds nothing to remove.
                                string cvComponentNameInUse = string.Empty;
                                if (this.growthCVComponentsByLandUse.ContainsKey(landUse))
                                {
                                    cvComponentNameInUse = this.growthCVComponentsByLandUse[landUse];
                                    this.growthCVComponentsByLandUse.Remove(landUse);
                                    // The settings object keeps its own copy of the land use to
                                    // component link, and it is removed together with the local
                                    // one.
                                    if (this._allocator5Settings.GrowthComponentsByLandUse.ContainsKey(landUse))
                                    {
                                        this._allocator5Settings.GrowthComponentsByLandUse.Remove(landUse);
                                    }
                                }
                                // Removes the cached value keyed by the display text, so picking
                                // the same component again later creates it afresh through
                                // SetComponentGrowthValue.
                                if (this.growthCVComponentValues.ContainsKey(cvComponentNameInUse))
                                {
                                    this.growthCVComponentValues.Remove(cvComponentNameInUse);
                                }

                                // Matching keys are gathered first and removed afterwards, because
                                // a dictionary enumerated with foreach must not be changed while
                                // the loop runs.
                                System.Collections.Generic.List<string> compsToRemove = new System.Collections.Generic.List<string>();
                                foreach (System.Collections.DictionaryEntry dEntry in _allocator5Settings.GrowthComponentValues)
                                {
                                    string thisComponent = dEntry.Key.ToString();
                                    // Matches any settings key that contains the land use name
                                    // anywhere in it, not only keys that equal it.
                                    if (thisComponent.IndexOf(landUse) > -1)
                                    {
                                        compsToRemove.Add(thisComponent);
                                    }
                                }
                                foreach (string comp in compsToRemove)
                                {
                                    _allocator5Settings.GrowthComponentValues.Remove(comp);
                                }
                            }
                        }
                    }
                    else // if case that the value is the default, then will need to remove it from the settings, in the case that a user has selected a previous value
                    {
                        // Selecting the placeholder again clears a previously stored amount, so
                        // the run treats this land use as having no growth amount set.
                        if (this.growthAmountsByLandUse.ContainsKey(landUse))
                        {
                            this.growthAmountsByLandUse.Remove(landUse);
                        }
                    }
                }
            }
            catch (Exception ex)
            {
                CVError.ShowError(this, "Error in cell leave event: " + ex.Message, ex.StackTrace);
            }
        }

        /// <summary>
        /// Commits the combo box choice as soon as the cell becomes dirty. The new value is then in
        /// the cell at once instead of only after the user leaves it.
        /// </summary>
        private void dgGrowthLandUses_CurrentCellDirtyStateChanged(object sender, EventArgs e)
        {
            dgGrowthLandUses.CommitEdit(DataGridViewDataErrorContexts.Commit);
        }
        /// <summary>
        /// Lets the growth amount combo cell accept a typed number. A combo box cell only holds
        /// values that are present in its Items list, so a value that is not listed is added before
        /// the cell keeps it.
        /// </summary>
        private void dgGrowthLandUses_CellValidating(object sender, DataGridViewCellValidatingEventArgs e)
        {
            try
            {
                // Same column test as in the leave handler: only the growth amount column is
                // handled.
                if (this.dgGrowthLandUses.CurrentCellAddress.X == this.dgGrowthLandUses.Columns["GrowthAmountColumn"].DisplayIndex)
                {

                    System.Windows.Forms.DataGridViewComboBoxCell growthAmountCell = this.dgGrowthLandUses.Rows[e.RowIndex].Cells["GrowthAmountColumn"] as System.Windows.Forms.DataGridViewComboBoxCell as System.Windows.Forms.DataGridViewComboBoxCell;
                    string landUse = this.dgGrowthLandUses.Rows[e.RowIndex].Cells["LandUsesColumn"].Value.ToString();

                    // Skips inserting when the text is already an item, so retyping the same
                    // number does not create duplicate entries.
                    if (!growthAmountCell.Items.Contains(e.FormattedValue))
                    {
                        // Inserting at index 0 puts the newest typed value first, above the
                        // placeholder and the Assumption and Indicator items.
                        growthAmountCell.Items.Insert(0, e.FormattedValue); // Add the edited value to the combo box;
                        // Points the cell at the inserted item, so the typed number becomes the
                        // committed value.
                        growthAmountCell.Value = growthAmountCell.Items[0];
                    }
                }
            }
            catch (Exception ex)
            {
                CVError.ShowError(this, "Error in validating Growth Amount cell: " + ex.Message, ex.StackTrace);
            }
        }

        private void dgLandUses_CurrentCellDirtyStateChanged(object sender, EventArgs e)
        {
            this.dgLandUses.CommitEdit(DataGridViewDataErrorContexts.Commit);  // here to commit the changes right away so that we can prompt the user
            // that they cannot have the same land use in both the capacity and desirability settings
        }
        /// <summary>
        /// When the include check box column is clicked, every choice that depends on the set of
        /// included land uses is thrown away: the capacity, desirability and growth grids, both
        /// sub-region combos, the aggregate check box, and the five per-land-use dictionaries. A
        /// Ctrl+click then copies the clicked row's check state to every other row.
        /// </summary>
        private void dgLandUses_CellContentClick(object sender, DataGridViewCellEventArgs e)
        {
            // This will handle clicking the check boxes on the dgLandUses Datagrid to handle situation where the user
            // has ctrl- clicked the check box to select all land uses
            try
            {
                // Clicks in other columns of the land use grid leave all downstream choices
                // untouched.
                if (this.dgLandUses.CurrentCellAddress.X == this.dgLandUses.Columns["IncludeLuColumn"].DisplayIndex)
                {
                    // This will mean that the user has selected/deselected a land use to be included in the allocator run. So will have to 
                    // make sure that any other sub-regions/capacity attributes/desirability/growth amounts have been redetermined
                    this.dgCapacityAttributes.Rows.Clear();
                    this.dgDesirabilityAttributes.Rows.Clear();
                    this.dgGrowthLandUses.Rows.Clear();
                    this.dgGrowthLuSubregions.Rows.Clear();
                    // Each combo is reset to its first item only when it has items, because
                    // setting SelectedIndex to 0 on an empty combo throws.
                    if (this.cmbGrowthTableLuSubs.Items.Count > 0)
                    {
                        this.cmbGrowthTableLuSubs.SelectedIndex = 0;
                    }
                    if (this.cmbSubregionAttributeLuSubs.Items.Count > 0)
                    {
                        this.cmbSubregionAttributeLuSubs.SelectedIndex = 0;
                    }
                    this.chkAggregateLuSubs.Checked = false;
                    // growthAttributesByLandUse and targetTypesByLandUse are not cleared here, so
                    // sub-region attribute and target type choices outlast a change of included
                    // land uses.
                    this.capacityAttributesByLandUse.Clear();
                    this.desirabilityAttributesByLandUse.Clear();
                    this.growthAmountsByLandUse.Clear();
                    this.growthCVComponentsByLandUse.Clear();
                    this.growthCVComponentValues.Clear();

                    // This checks for the case that the user has used the CTRL key in the selection process.
                    DataGridView senderGrid = (DataGridView)sender;
                    // ModifierKeys reports the keys held down at the moment the event is handled.
                    // _ignoreCheck keeps the copy loop from starting again while it is already
                    // running.
                    if ((senderGrid.Columns[e.ColumnIndex] is DataGridViewCheckBoxColumn) &&
                     !_ignoreCheck && ((ModifierKeys & Keys.Control) == Keys.Control))
                    {
                        // The flag stays set while other rows are changed. Code that reads
                        // _ignoreCheck can therefore tell these programmatic changes apart from
                        // user clicks.
                        _ignoreCheck = true;
                        bool setState = false;
                        // Unboxing to bool throws if the clicked cell's value is null, and that is
                        // reported by the catch.
                        setState = (bool)senderGrid.Rows[e.RowIndex].Cells[e.ColumnIndex].Value;
                        int index = senderGrid.FirstDisplayedScrollingRowIndex;
                        senderGrid.SuspendLayout();
                        // Every row except the clicked one receives the state, so the clicked row
                        // keeps the value the click gave it.
                        foreach (DataGridViewRow row in senderGrid.Rows)
                        {
                            if (row.Index != e.RowIndex)
                            {
                                row.Cells[e.ColumnIndex].Value = setState;
                            }
                        }
                        // Layout was suspended while many cells changed. Resuming with true
                        // applies any pending layout once, after the loop has finished.
                        senderGrid.ResumeLayout(true);
                        _ignoreCheck = false;
                    }
                }
            }
            catch (Exception ex)
            {
                CVError.ShowError(this, "Error in dgLandUses cell click: " + ex.Message, ex.StackTrace);
            }
        }
        /// <summary>
        /// Each time a capacity cell starts editing with a combo box, the combo's
        /// SelectedIndexChanged is routed to dgCapacityAttributes_SelectedIndexChanged. Other
        /// editing controls, such as text boxes, give null from the 'as' cast and are left alone.
        /// </summary>
        private void dgCapacityAttributes_EditingControlShowing(object sender, DataGridViewEditingControlShowingEventArgs e)
        {
            try
            {
                ComboBox curBox = e.Control as ComboBox;
                if (curBox != null)
                {
                    // just to make sure that we don't have more than one instance of the handler
                    curBox.SelectedIndexChanged -= new System.EventHandler(dgCapacityAttributes_SelectedIndexChanged);
                    // The grid can hand out the same editing control for later cells. Removing the
                    // handler before adding it keeps exactly one subscription, so each selection
                    // is recorded once.
                    curBox.SelectedIndexChanged += new System.EventHandler(dgCapacityAttributes_SelectedIndexChanged);
                }
            }
            catch (Exception ex)
            {
                CVError.ShowError(this, "Error in adding capacity attributes: " + ex.Message, ex.StackTrace);
            }

        }
        /// <summary>
        /// Mirrors the capacity version for the desirability grid, routing the combo's selection
        /// changes to dgDesirabilityAttributes_SelectedIndexChanged.
        /// </summary>
        private void dgDesirabilityAttributes_EditingControlShowing(object sender, DataGridViewEditingControlShowingEventArgs e)
        {
            try
            {
                ComboBox curBox = e.Control as ComboBox;
                if (curBox != null)
                {
                    // just to make sure that we don't have more than one instance of the handler
                    curBox.SelectedIndexChanged -= new System.EventHandler(dgDesirabilityAttributes_SelectedIndexChanged);
                    curBox.SelectedIndexChanged += new System.EventHandler(dgDesirabilityAttributes_SelectedIndexChanged);
                }
            }
            catch (Exception ex)
            {
                CVError.ShowError(this, "Error adding desirability attributes: " + ex.Message, ex.StackTrace);
            }

        }
        /// <summary>
        /// Handling DataError, even with an empty body, keeps the grid from showing its default
        /// error dialog when a cell value does not fit its column.
        /// </summary>
        private void dgGrowthLuSubregions_DataError(object sender, DataGridViewDataErrorEventArgs e)
        {
        }
        /// <summary>
        /// Commits the sub-region combo choice at once, as the other dirty-state handlers do.
        /// </summary>
        private void dgGrowthLuSubregions_CurrentCellDirtyStateChanged(object sender, EventArgs e)
        {
            dgGrowthLuSubregions.CommitEdit(DataGridViewDataErrorContexts.Commit);
        }
        /// <summary>
        /// Records which growth attribute each land use uses on the land use sub-region page. The
        /// data goes to growthAttributesByLandUse and, when aggregation is checked, also to
        /// targetTypesByLandUse. With aggregation, only two distinct attribute names may be in use
        /// across all land uses: the first becomes the residential one and the second the
        /// commercial one.
        /// </summary>
        private void dgGrowthLuSubregions_SelectedIndexChanged(object sender, EventArgs e)
        {
            try
            {
                // This is for when the land use sub-regions pages are used
                DataGridViewComboBoxEditingControl cBoxEdit = sender as DataGridViewComboBoxEditingControl;
                // Only a focused control counts as a user choice. Selection changes raised while
                // the control is being filled or set by code are ignored.
                if (cBoxEdit.Focused)
                {
                    // EditingControlRowIndex names the row being edited, which gives the land use
                    // that the choice belongs to.
                    string landUse = dgGrowthLuSubregions.Rows[cBoxEdit.EditingControlRowIndex].Cells["GrowthTableLandUsesColumn"].Value.ToString();
                    if (cBoxEdit.Text != "Not Selected")
                    {
                        // Handling for cases where the aggregation box is checked, need to make sure that only two fields can be selected, so that
                        // there is no mixing of attributes together.
                        if (growthAttributesByLandUse.Count > 0)
                        {
                            if (!this.chkAggregateLuSubs.Checked)
                            {
                                // Without aggregation, each land use may pick any attribute, and a
                                // later pick replaces the earlier one.
                                if (!this.growthAttributesByLandUse.ContainsKey(landUse))
                                {
                                    this.growthAttributesByLandUse.Add(landUse, cBoxEdit.Text);
                                }
                                else
                                {
                                    this.growthAttributesByLandUse.Remove(landUse);
                                    this.growthAttributesByLandUse.Add(landUse, cBoxEdit.Text);
                                }
                            }
                            else // in the case that aggregation is selected
                            {
                                bool showMessage = false;

                                // The check only starts once two land uses have entries. For
                                // example, with {A: F1, B: F2} recorded, choosing F1 or F2 for C
                                // is allowed, but choosing F3 shows the message.
                                if (this.growthAttributesByLandUse.Count >= 2)
                                {
                                    if (!this.growthAttributesByLandUse.ContainsValue(cBoxEdit.Text))
                                    {
                                        showMessage = true;
                                    }
                                }

                                if (showMessage)
                                {
                                    string message = "Because you are using aggregation, only one attribute can be used for the " +
                                        "Commerical type and only one can be used for the Residential type.";
                                    // The dialog offers OK and Cancel, but its result is not read.
                                    // Either button leads to the selection being reset.
                                    RenmeLix.BasicUI.MessageBox.Show(this, message,
                                        "Growth Data", MessageBoxButtons.OKCancel, MessageBoxIcon.Asterisk);
                                    (sender as System.Windows.Forms.ComboBox).SelectedItem = "Not Selected";
                                }
                                else if (!this.growthAttributesByLandUse.ContainsKey(landUse))
                                {
                                    // With aggregation, the chosen attribute is also stored as the
                                    // land use's target type. Add throws if the land use is
                                    // already in targetTypesByLandUse, and that ends in the error
                                    // dialog.
                                    this.growthAttributesByLandUse.Add(landUse, cBoxEdit.Text);
                                    this.targetTypesByLandUse.Add(landUse, cBoxEdit.Text);
                                }
                                else
                                {
                                    this.growthAttributesByLandUse.Remove(landUse);
                                    this.growthAttributesByLandUse.Add(landUse, cBoxEdit.Text);
                                    this.targetTypesByLandUse.Remove(landUse);
                                    this.targetTypesByLandUse.Add(landUse, cBoxEdit.Text);
                                }
                            }
                        }
                        else // in the case that none has been selected yet
                        {
                            // The first choice on the page is always accepted. Only with
                            // aggregation checked does it also become a target type entry.
                            this.growthAttributesByLandUse.Add(landUse, cBoxEdit.Text);

                            // In the case of using the land use sub-regions, all of the selections are for residential until one of them decides to use
                            // aggregation, in which case,the first selection is the residential, so it is added into the dictionary. However,
                            // in the case that they start with un-checking the aggregation, then we need to set the flag for all that for the remaining
                            // adding the target type into the dictionary

                            if (this.chkAggregateLuSubs.Checked)
                            {
                                this.targetTypesByLandUse.Add(landUse, cBoxEdit.Text);
                            }
                        }
                    }
                    else // setting this so that let's us know if they have removed the selection or not
                    {
                        // should normally be the case that these have not been set due to above logic, but just be safe, check if they exist
                        // before removing them from the dictionary
                        if (this.growthAttributesByLandUse.ContainsKey(landUse))
                        {
                            this.growthAttributesByLandUse.Remove(landUse);
                        }
                        if (this.targetTypesByLandUse.ContainsKey(landUse))
                        {
                            this.targetTypesByLandUse.Remove(landUse);
                        }
                    }

                }
            }
            catch (Exception ex)
            {
                CVError.ShowError(this, "Error in dgGrowthLandUses_SelectedIndexChanged event handler: " + ex.Message, ex.StackTrace);
            }
        }

        /// <summary>
        /// Handles selections in the growth land use grid. In the growth amount column, the
        /// "Assumption..." and "Indicator..." items hand the combo and land use to SelectAssumption
        /// or SelectIndicator. In the target type column, the land use's target type is recorded,
        /// and its growth amount is taken from the Commercial or Residential combo on the growth
        /// page. An Assumption or Indicator is read for the active scenario, and typed text is
        /// copied as is.
        /// </summary>
        private void dgGrowthLandUses_SelectedIndexChanged(object sender, EventArgs e)
        {
            try
            {
                // The .NET Framework does not offer combo box handling for formatted data grid views so this is to circumvent that
                // issue by using a generic handler for the combo boxes and then determining which one it is, as oppossed to
                // having a combo box handler for each. This is here to manage setting the values selected for each land use for growth amounts
                DataGridViewComboBoxEditingControl cBoxEdit = sender as DataGridViewComboBoxEditingControl;
                // Only a focused editing control is acted on, which ignores selection changes made
                // by code.
                if (cBoxEdit.Focused)
                {
                    string lu = string.Empty;

                    lu = dgGrowthLandUses.Rows[cBoxEdit.EditingControlRowIndex].Cells["LandUsesColumn"].Value.ToString();

                    // The two columns share this one handler. The current cell's column position
                    // decides which branch runs.
                    if (this.dgGrowthLandUses.CurrentCellAddress.X == this.dgGrowthLandUses.Columns["GrowthAmountColumn"].DisplayIndex)
                    {
                        // this is for the normal use of selecting attributes for each land use type
                        if (cBoxEdit.Text == "Assumption...")
                        {
                            SelectAssumption(sender as ComboBox, lu);
                        }
                        else if (cBoxEdit.Text == "Indicator...")
                        {
                            SelectIndicator(sender as ComboBox, lu);
                        }
                    }
                    else if (this.dgGrowthLandUses.CurrentCellAddress.X == this.dgGrowthLandUses.Columns["TargetTypeColumn"].DisplayIndex)
                    {
                        string tType = string.Empty;
                        ICVValue val;
                        string fieldName = string.Empty;
                        // "Not Selected" is the first entry of staticTargetTypeComboboxValues, and
                        // it means the target type was cleared.
                        if (cBoxEdit.Text != "Not Selected")
                        {
                            tType = cBoxEdit.Text;

                            if (!this.targetTypesByLandUse.ContainsKey(lu))
                            {
                                this.targetTypesByLandUse.Add(lu, cBoxEdit.Text);
                            }
                            else
                            {
                                this.targetTypesByLandUse.Remove(lu);
                                this.targetTypesByLandUse.Add(lu, cBoxEdit.Text);
                            }
                            // Without a stored amount, the amount comes from the matching growth
                            // page combo. When that combo still shows the placeholder, nothing is
                            // stored and the land use has a target type but no amount.
                            if (!this.growthAmountsByLandUse.ContainsKey(lu))
                            {
                                if (cBoxEdit.Text == "Commercial")
                                {
                                    if (this.cmbCommercial.Text.IndexOf("Type a number") == -1)
                                    {
                                        // in this case that the value is not one that has been typed, need to determine if it is an Assumption or Indicator so that we know where to get the
                                        // data value
                                        fieldName = this.cmbCommercial.Text.Substring(this.cmbCommercial.Text.IndexOf(":") + 1);
                                        fieldName = fieldName.Substring(0, fieldName.Length - 2);
                                        if (this.cmbCommercial.Text.IndexOf("Assumption") > -1)
                                        {
                                            // The amount is stored only when the collection
                                            // reports it contains the item returned for this name.
                                            // Otherwise this land use keeps no growth amount.
                                            if (_analysis.Assumptions.Contains(this._analysis.Assumptions[fieldName]))
                                            {
                                                // The value is read for the scenario named by
                                                // ActiveMapName and stored as a string. It is a
                                                // snapshot taken at selection time and does not
                                                // follow later changes to the assumption.
                                                val = this._analysis.Assumptions[fieldName].GetValue(this._analysis.Scenarios[this._analysis.ActiveMapName]);
                                                this.growthAmountsByLandUse.Add(lu, val.AsString());
                                            }
                                        }
                                        else if (this.cmbCommercial.Text.IndexOf("Indicator") > -1)
                                        {
                                            if (_analysis.Indicators.Contains(this._analysis.Indicators[fieldName]))
                                            {
                                                val = this._analysis.Indicators[fieldName].GetValue(this._analysis.Scenarios[this._analysis.ActiveMapName]);
                                                this.growthAmountsByLandUse.Add(lu, val.AsString());
                                            }
                                        }
                                        else
                                        {
                                            // Reached only for text that is neither the
                                            // placeholder nor a component, such as a typed number,
                                            // which is then stored as the amount text.
                                            this.growthAmountsByLandUse.Add(lu, this.cmbCommercial.Text);
                                        }
                                    }
                                }
                                else if (cBoxEdit.Text == "Residential")
                                {
                                    // The residential branch repeats the commercial steps, reading
                                    // cmbResidential instead.
                                    if (this.cmbResidential.Text.IndexOf("Type a number") == -1)
                                    {
                                        fieldName = this.cmbResidential.Text.Substring(this.cmbResidential.Text.IndexOf(":") + 1);
                                        fieldName = fieldName.Substring(0, fieldName.Length - 2);
                                        if (this.cmbResidential.Text.IndexOf("Assumption") > -1)
                                        {
                                            if (_analysis.Assumptions.Contains(this._analysis.Assumptions[fieldName]))
                                            {
                                                val = this._analysis.Assumptions[fieldName].GetValue(this._analysis.Scenarios[this._analysis.ActiveMapName]);
                                                this.growthAmountsByLandUse.Add(lu, val.AsString());
                                            }
                                        }
                                        else if (this.cmbResidential.Text.IndexOf("Indicator") > -1)
                                        {
                                            if (_analysis.Indicators.Contains(this._analysis.Indicators[fieldName]))
                                            {
                                                val = this._analysis.Indicators[fieldName].GetValue(this._analysis.Scenarios[this._analysis.ActiveMapName]);
                                                this.growthAmountsByLandUse.Add(lu, val.AsString());
                                            }
                                        }
                                        else
                                        {
                                            this.growthAmountsByLandUse.Add(lu, this.cmbResidential.Text);
                                        }

                                    }
                                }

                            }
                            else
                            {
                                // in this case the user has selected a selection for the value that has been pre-set to zero
                                this.growthAmountsByLandUse.Remove(lu);
                                // Here an amount existed and was removed just above. The tests run
                                // in a different order from the branch above: component kinds are
                                // checked first and the placeholder last, so the name is only
                                // parsed for Assumption or Indicator text.
                                if (cBoxEdit.Text == "Commercial")
                                {
                                    // As in the branch above, the "Type a number" placeholder is
                                    // not stored as the amount text.
                                    if (this.cmbCommercial.Text.IndexOf("Assumption") > -1)
                                    {
                                        // in this case that the value is not one that has been typed, need to determine if it is an Assumption or Indicator so that we know where to get the
                                        // data value
                                        fieldName = this.cmbCommercial.Text.Substring(this.cmbCommercial.Text.IndexOf(":") + 1);
                                        fieldName = fieldName.Substring(0, fieldName.Length - 2);
                                        if (this._analysis.Assumptions.Contains(this._analysis.Assumptions[fieldName]))
                                        {
                                            val = this._analysis.Assumptions[fieldName].GetValue(this._analysis.Scenarios[this._analysis.ActiveMapName]);
                                            this.growthAmountsByLandUse.Add(lu, val.AsString());
                                        }
                                    }
                                    else if (this.cmbCommercial.Text.IndexOf("Indicator") > -1)
                                    {
                                        fieldName = this.cmbCommercial.Text.Substring(this.cmbCommercial.Text.IndexOf(":") + 1);
                                        fieldName = fieldName.Substring(0, fieldName.Length - 2);
                                        if (this._analysis.Indicators.Contains(this._analysis.Indicators[fieldName]))
                                        {
                                            val = this._analysis.Indicators[fieldName].GetValue(this._analysis.Scenarios[this._analysis.ActiveMapName]);
                                            this.growthAmountsByLandUse.Add(lu, val.AsString());
                                        }
                                    }
                                    else if (this.cmbCommercial.Text.IndexOf("Type a number") == -1)
                                    {
                                        this.growthAmountsByLandUse.Add(lu, this.cmbCommercial.Text);
                                    }

                                }
                                else if (cBoxEdit.Text == "Residential")
                                {
                                    if (this.cmbResidential.Text.IndexOf("Assumption") > -1)
                                    {
                                        fieldName = this.cmbResidential.Text.Substring(this.cmbResidential.Text.IndexOf(":") + 1);
                                        fieldName = fieldName.Substring(0, fieldName.Length - 2);
                                        if (this._analysis.Assumptions.Contains(this._analysis.Assumptions[fieldName]))
                                        {
                                            val = this._analysis.Assumptions[fieldName].GetValue(this._analysis.Scenarios[this._analysis.ActiveMapName]);
                                            this.growthAmountsByLandUse.Add(lu, val.AsString());
                                        }
                                    }
                                    else if (this.cmbResidential.Text.IndexOf("Indicator") > -1)
                                    {
                                        fieldName = this.cmbResidential.Text.Substring(this.cmbResidential.Text.IndexOf(":") + 1);
                                        fieldName = fieldName.Substring(0, fieldName.Length - 2);
                                        if (this._analysis.Indicators.Contains(this._analysis.Indicators[fieldName]))
                                        {
                                            val = this._analysis.Indicators[fieldName].GetValue(this._analysis.Scenarios[this._analysis.ActiveMapName]);
                                            this.growthAmountsByLandUse.Add(lu, val.AsString());
                                        }
                                    }
                                    else if (this.cmbResidential.Text.IndexOf("Type a number") == -1)
                                    {
                                        this.growthAmountsByLandUse.Add(lu, this.cmbResidential.Text);
                                    }
                                }
                            }

                        }
                        else // user has chosen to 'un-select' a selection for target type. Will need to remove these from the dictionaries
                        {
                            // Clearing the target type also drops the land use's growth amount,
                            // because that amount was derived from the target type's combo.
                            if (this.targetTypesByLandUse.ContainsKey(lu))
                            {
                                this.targetTypesByLandUse.Remove(lu);
                            }
                            if (this.growthAmountsByLandUse.ContainsKey(lu))
                            {
                                this.growthAmountsByLandUse.Remove(lu);
                            }
                        }
                    }
                }
            }
            catch (Exception ex)
            {
                CVError.ShowError(this, "Error in dgGrowthLandUses_SelectedIndexChanged event handler: " + ex.Message, ex.StackTrace);
            }
        }
        /// <summary>
        /// Keeps capacityAttributesByLandUse in step with the capacity grid: a chosen attribute is
        /// added or replaces the earlier one, and "Not Selected" removes the land use.
        /// </summary>
        private void dgCapacityAttributes_SelectedIndexChanged(object sender, EventArgs e)
        {
            try
            {
                // See comments for dgGrowthLandUses_SelectedIndexChanged
                DataGridViewComboBoxEditingControl cBoxEdit = sender as DataGridViewComboBoxEditingControl;
                if (cBoxEdit.Focused)
                {
                    string lu = string.Empty;
                    string attribute = string.Empty;
                    if (cBoxEdit.Text != "Not Selected")
                    {
                        // The row's land use cell must hold a value. A null here throws, and the
                        // catch reports it.
                        lu = dgCapacityAttributes.Rows[cBoxEdit.EditingControlRowIndex].Cells["CapTableLandUsesColumn"].Value.ToString();
                        if (!this.capacityAttributesByLandUse.ContainsKey(lu))
                        {
                            this.capacityAttributesByLandUse.Add(lu, cBoxEdit.Text);
                        }
                        else
                        {
                            this.capacityAttributesByLandUse.Remove(lu);
                            this.capacityAttributesByLandUse.Add(lu, cBoxEdit.Text);
                        }

                    }
                    else
                    {
                        lu = dgCapacityAttributes.Rows[cBoxEdit.EditingControlRowIndex].Cells["CapTableLandUsesColumn"].Value.ToString();
                        if (this.capacityAttributesByLandUse.ContainsKey(lu))
                        {
                            this.capacityAttributesByLandUse.Remove(lu);
                        }
                    }
                }
            }
            catch (Exception ex)
            {
                CVError.ShowError(this, "Error in dgCapacityAttributes_SelectedIndexChanged event handler: " + ex.Message, ex.StackTrace);
            }
        }
        /// <summary>
        /// Does the same for the desirability grid and desirabilityAttributesByLandUse, using the
        /// land use column of that grid.
        /// </summary>
        private void dgDesirabilityAttributes_SelectedIndexChanged(object sender, EventArgs e)
        {
            try
            {
                // See comments for dgGrowthLandUses_SelectedIndexChanged
                DataGridViewComboBoxEditingControl cBoxEdit = sender as DataGridViewComboBoxEditingControl;
                if (cBoxEdit.Focused)
                {
                    string lu = string.Empty;
                    if (cBoxEdit.Text != "Not Selected")
                    {
                        lu = dgDesirabilityAttributes.Rows[cBoxEdit.EditingControlRowIndex].Cells["DesTableLandUsesColumn"].Value.ToString();
                        if (!this.desirabilityAttributesByLandUse.ContainsKey(lu))
                        {
                            this.desirabilityAttributesByLandUse.Add(lu, cBoxEdit.Text);
                        }
                        else
                        {
                            this.desirabilityAttributesByLandUse.Remove(lu);
                            this.desirabilityAttributesByLandUse.Add(lu, cBoxEdit.Text);
                        }

                    }
                    else
                    {
                        lu = dgDesirabilityAttributes.Rows[cBoxEdit.EditingControlRowIndex].Cells["DesTableLandUsesColumn"].Value.ToString();
                        if (this.desirabilityAttributesByLandUse.ContainsKey(lu))
                        {
                            this.desirabilityAttributesByLandUse.Remove(lu);
                        }
                    }
                }
            }
            catch (Exception ex)
            {
                CVError.ShowError(this, "Error in dgDesirabilityAttributes_SelectedIndexChanged event handler: " + ex.Message, ex.StackTrace);
            }
        }
        /// <summary>
        /// Maps the wizard page that is showing to a help topic. Several pages share a topic, for
        /// example both capacity pages and all four growth pages. A page that matches none of them
        /// keeps the allocator options topic.
        /// </summary>
        private void btnHelp_Click(object sender, System.EventArgs e)
        {
            // Shows the help topic that belongs to the currently selected wizard page.
            int helpTopic = Allocator5Help.AllocatorOptions;
            if (wzdAllocator5.SelectedPage == this.wzdWelcomePage)
            {
                helpTopic = Allocator5Help.Welcome;
            }
            else if (wzdAllocator5.SelectedPage == this.wzdCapacityPage)
            {
                helpTopic = Allocator5Help.Capacity;
            }
            else if (wzdAllocator5.SelectedPage == this.wzdCapacityLuSubregionsPage)
            {
                helpTopic = Allocator5Help.Capacity;
            }
            else if (wzdAllocator5.SelectedPage == this.wzdTableSetupPage)
            {
                helpTopic = Allocator5Help.TableSetup;
            }
            else if (wzdAllocator5.SelectedPage == this.wzdDesirabilityPage)
            {
                helpTopic = Allocator5Help.Desirability;
            }
            else if (wzdAllocator5.SelectedPage == this.wzdDesirabilityLuSubregionsPage)
            {
                helpTopic = Allocator5Help.Desirability;
            }
            else if (wzdAllocator5.SelectedPage == this.wzdLandUsePage)
            {
                helpTopic = Allocator5Help.LandUses;
            }
            else if (wzdAllocator5.SelectedPage == this.wzdGrowthAmountPage)
            {
                helpTopic = Allocator5Help.Growth;
            }
            else if (wzdAllocator5.SelectedPage == this.wzdGrowthSubregionsPage)
            {
                helpTopic = Allocator5Help.Growth;
            }
            else if (wzdAllocator5.SelectedPage == this.wzdGrowthLandUsesPage)
            {
                helpTopic = Allocator5Help.Growth;
            }
            else if (wzdAllocator5.SelectedPage == this.wzdGrowthLuSubregionsPage)
            {
                helpTopic = Allocator5Help.Growth;
            }
            else if (wzdAllocator5.SelectedPage == this.wzdCyclesPage)
            {
                helpTopic = Allocator5Help.Cycles;
            }
            else if (wzdAllocator5.SelectedPage == this.wzdResultsPage)
            {
                helpTopic = Allocator5Help.Results;
            }
            else if (wzdAllocator5.SelectedPage == this.wzdSetUpOnlyFinish)
            {
                helpTopic = Allocator5Help.SetupOnly;
            }
            else if (wzdAllocator5.SelectedPage == this.wzdFinishPage)
            {
                helpTopic = Allocator5Help.Finish;
            }
            OnHelp(helpTopic);
        }
        /// <summary>
        /// Every help button and link goes through this one call, which passes the topic number to
        /// CVHtmlHelper.DisplayTopic.
        /// </summary>
        private void OnHelp(int topic)
        {
            CVHtmlHelper.DisplayTopic(topic);
        }

        /// <summary>
        /// Each link handler below opens one fixed topic. Links that appear on more than one page,
        /// such as the two capacity attribute links, open the same topic.
        /// </summary>
        private void lnkAllocatorOptions_LinkClicked(object sender, LinkLabelLinkClickedEventArgs e)
        {
            OnHelp(Allocator5Help.AllocatorOptions);
        }

        private void lnkSubregions_LinkClicked(object sender, LinkLabelLinkClickedEventArgs e)
        {
            OnHelp(Allocator5Help.Subregions);
        }

        private void lnkCapacityAttributes1_LinkClicked(object sender, LinkLabelLinkClickedEventArgs e)
        {
            OnHelp(Allocator5Help.CapacityAttributes);
        }

        private void lnkCapacityAttributes2_LinkClicked(object sender, LinkLabelLinkClickedEventArgs e)
        {
            OnHelp(Allocator5Help.CapacityAttributes);
        }

        private void lnkLargeFeatsCompete_LinkClicked(object sender, LinkLabelLinkClickedEventArgs e)
        {
            OnHelp(Allocator5Help.LargeFeaturesCompete);
        }

        private void lnkTableFormats1_LinkClicked(object sender, LinkLabelLinkClickedEventArgs e)
        {
            OnHelp(Allocator5Help.TableFormats);
        }

        private void lnkDesirabilityAttributes_LinkClicked(object sender, LinkLabelLinkClickedEventArgs e)
        {
            OnHelp(Allocator5Help.DesirabilityAttributes);
        }

        private void lnkStrictDes_LinkClicked(object sender, LinkLabelLinkClickedEventArgs e)
        {
            OnHelp(Allocator5Help.StrictVsRandom);
        }

        private void lnkRandomness_LinkClicked(object sender, LinkLabelLinkClickedEventArgs e)
        {
            OnHelp(Allocator5Help.RandomnessInScenario);
        }

        private void lnkDesAttrLuSubs_LinkClicked(object sender, LinkLabelLinkClickedEventArgs e)
        {
            OnHelp(Allocator5Help.DesirabilityAttributes);
        }

        private void lnkRandLuSubs_LinkClicked(object sender, LinkLabelLinkClickedEventArgs e)
        {
            OnHelp(Allocator5Help.StrictVsRandom);
        }

        private void lnkRandScenariosLuSubs_LinkClicked(object sender, LinkLabelLinkClickedEventArgs e)
        {
            OnHelp(Allocator5Help.RandomnessInScenario);
        }

        private void lnkAssignLandUses_LinkClicked(object sender, LinkLabelLinkClickedEventArgs e)
        {
            OnHelp(Allocator5Help.AssignLandUses);
        }

        private void lnkDivideGrowth_LinkClicked(object sender, LinkLabelLinkClickedEventArgs e)
        {
            OnHelp(Allocator5Help.DivideGrowth);
        }

        /// <summary>
        /// The growth table format has two topics, one for tables without land uses and one for
        /// tables with them, and each is opened by its own link.
        /// </summary>
        private void lnkRequiredTableFormat_LinkClicked(object sender, LinkLabelLinkClickedEventArgs e)
        {
            OnHelp(Allocator5Help.GrowthTableFormat_noLU);
        }

        private void lnkTableFormats_LinkClicked(object sender, LinkLabelLinkClickedEventArgs e)
        {
            OnHelp(Allocator5Help.GrowthTableFormat_LU);
        }

        private void lnkResultsAttributes_LinkClicked(object sender, LinkLabelLinkClickedEventArgs e)
        {
            OnHelp(Allocator5Help.ResultsAttributes);
        }

        private void lnkResultsUpdates_LinkClicked(object sender, LinkLabelLinkClickedEventArgs e)
        {
            OnHelp(Allocator5Help.ResultsUpdates);
        }

        private void lnkSetupComponents_LinkClicked(object sender, LinkLabelLinkClickedEventArgs e)
        {
            OnHelp(Allocator5Help.SetupOnly);
        }

        private void lnkRunType_LinkClicked(object sender, LinkLabelLinkClickedEventArgs e)
        {
            OnHelp(Allocator5Help.RunType);
        }

        #region helper functions
        /// <summary>
        /// Sets every default the wizard starts from: the radio buttons, the empty per-land-use
        /// dictionaries, the target type choices, the growth amount combos, and the randomness
        /// factor. It then places the logo, gives focus to Cancel and fixes the button tab order.
        /// The grid handlers dereference these dictionaries, so this must run before any grid event
        /// can fire.
        /// </summary>
        private void Initialize()
        {
            // One radio button in each option group is checked, giving the default run setup: not
            // land use specific, no sub-regions, no tables, one cycle, overwrite results, the
            // active scenario and different amounts.
            rdNotLuSpecific.Checked = true;
            rdNoSubregions.Checked = true;
            rdNoTables.Checked = true;
            rdLandUsesAssigned.Checked = true;
            rdOneCycle.Checked = true;
            rdNoUpdateDesirability.Checked = true;
            rdRunOverwrite.Checked = true;
            rdActiveScenario.Checked = true;
            rdDifferentAmounts.Checked = true;

            // All per-land-use maps start empty. The cell-leave, selection and include-click
            // handlers add to them and clear them from then on.
            this.capacityAttributesByLandUse = new Dictionary<string, string>();
            this.desirabilityAttributesByLandUse = new Dictionary<string, string>();
            this.growthAmountsByLandUse = new Dictionary<string, string>();
            this.growthAttributesByLandUse = new Dictionary<string, string>();
            this.targetTypesByLandUse = new Dictionary<string, string>();
            this.growthCVComponentValues = new Dictionary<string, string>();
            this.landUseShortCodes = new Dictionary<string, string>();
            // aggregateGrowthAmounts is the only non-generic table among these and is created
            // empty, like the rest.
            this.aggregateGrowthAmounts = new Hashtable();
            this.growthCVComponentsByLandUse = new Dictionary<string, string>();
            _attributeNames = new List<string>();
            staticTargetTypeComboboxValues = new List<string>();
            // "Not Selected" comes first, and it is the exact text the selection handlers test to
            // mean that nothing is chosen.
            staticTargetTypeComboboxValues.Add("Not Selected");
            staticTargetTypeComboboxValues.Add("Commercial");
            staticTargetTypeComboboxValues.Add("Residential");
            // Need to set up the combo boxes for the growth amounts, adding an option of choosing an assumption or indicator so that the
            // user will be able to pick these instead of typing a specific growth amount

            cmbGrowthAmount.Items.Add("Type a number, or...");
            // The item texts must stay as they are. The handlers compare against "Type a number,
            // or...", "Assumption..." and "Indicator..." and also search for the words Assumption,
            // Indicator and "Type a number".
            cmbGrowthAmount.Items.Add("Assumption...");
            cmbGrowthAmount.Items.Add("Indicator...");
            // Index 0 is the placeholder, so each growth combo starts with no amount chosen.
            cmbGrowthAmount.SelectedIndex = 0;
            cmbCommercial.Items.Add("Type a number, or...");
            cmbCommercial.Items.Add("Assumption...");
            cmbCommercial.Items.Add("Indicator...");
            cmbCommercial.SelectedIndex = 0;
            cmbResidential.Items.Add("Type a number, or...");
            cmbResidential.Items.Add("Assumption...");
            cmbResidential.Items.Add("Indicator...");
            cmbResidential.SelectedIndex = 0;
            System.Windows.Forms.ComboBox.ObjectCollection randomValues = this.cmbRandomnessFactor.Items;
            Control c;
            // need to set up the options for the randomness factor dropdown
            string[] vals = { "0", "1", "2", "3", "4", "5", "6", "7", "8", "9", "10" };
            // Eleven choices from "0" to "10" are added as strings, and index 0 makes "0" the
            // starting factor.
            randomValues.AddRange(vals);
            cmbRandomnessFactor.SelectedIndex = 0;

            try
            {
                // The caption and description offsets are fixed pixel positions inside the wizard
                // header. The logo is brought to the front so the header does not cover it.
                wzdAllocator5.PageCaptionOffset = 85;
                wzdAllocator5.PageDescriptionOffset = 101;
                pctAllocator5Logo.Visible = true;
                pctAllocator5Logo.BringToFront();
                
            }
            catch (Exception ex)
            {
                // A failure while laying out the header is reported but does not stop the setup,
                // so focus and tab order are still set afterwards.
                CVError.ShowError(this, "Error in intializing Allocator 5 Wizard: " + ex.Message, ex.StackTrace);
            }
            c = GetWizardButton(WizardButtonType.Cancel);
            // Cancel is made the wizard's active control, so it has focus when the form opens.
            wzdAllocator5.ActiveControl = c;

            SetButtonTabOrder();
        }
        /// <summary>
        /// Tab order runs help, save, run or delete, setup only, then the wizard's Back, Cancel,
        /// Next and Finish buttons, numbered 0 to 7.
        /// </summary>
        private void SetButtonTabOrder()
        {
            this.btnHelp.TabIndex = 0;
            this.btnSave.TabIndex = 1;
            this.btnRunDelete.TabIndex = 2;
            this.btnSetupOnly.TabIndex = 3;
            GetWizardButton(ActiproSoftware.Wizard.WizardButtonType.Back).TabIndex = 4;
            GetWizardButton(ActiproSoftware.Wizard.WizardButtonType.Cancel).TabIndex = 5;
            GetWizardButton(ActiproSoftware.Wizard.WizardButtonType.Next).TabIndex = 6;
            GetWizardButton(ActiproSoftware.Wizard.WizardButtonType.Finish).TabIndex = 7;
        }

        #endregion

    }
}
