/*
 * Event handlers and helpers for the suitability wizard's factor pages. They enable the proximity
 * controls to match the chosen type, steer Back and Next between the start, new-factor, weighting
 * and summary pages, and let the user add, duplicate, edit, delete and sort factors in the summary
 * and delete lists. Next on the new-factor page runs ValidatePageTwo and then ValidateGeometry,
 * and either one can cancel the move. To show a stored factor, GetFactorData reads the factor
 * attribute's formula tree with the recursive GetFactorType and GetWhereClause and fills a
 * FactorSummaryTag, while GetElements separately collects attribute and weight pairs from a
 * formula. Form-wide flags tie the handlers together: _bNewFactor decides how names are checked,
 * _bAllowRemoveWhere is off while a selection is re-rendered, _bIgnoreCheck stops check events
 * from cascading, and chkbxRunAfterInputChange is set by GetFactorData and may be cleared while
 * formulas are read.
 */
namespace RenmeLix.Suitability
{
    using System;
    using System.Collections;
    using System.Drawing;
    using System.Windows.Forms;

	using RenmeLix.Analysis;
	using RenmeLix.BasicUI;
	using MessageBoxButtons = RenmeLix.BasicUI.MessageBoxButtons;
	using MessageBoxIcon = RenmeLix.BasicUI.MessageBoxIcon;

    using ESRI.ArcGIS.Framework;

	/// <summary>
	/// An interface for the RenmeLix extension allowing users to create and apply suitability
	/// analyses using a series of dialog boxes in a wizard.
	/// </summary>
	public partial class SuitabilityWizard : System.Windows.Forms.Form
	{
		// Form Design //////////////////////////////////////////////////////////////////////
		private void cboFactor_ProxLayer_SelectedIndexChanged(object sender, System.EventArgs e)
		{
            // The target attribute list is emptied before it is refilled, so attributes of the
            // previously chosen layer do not stay in the list; the refill is keyed on the trimmed
            // layer name.
            this.cboFactor_ProxTargetAtt.Items.Clear();
			this.PopulateAttributeCombo(this.cboFactor_ProxLayer.Text.Trim());
		}
        private void ToggleFactorTargetField(object sender, System.EventArgs e)
        {
            // Every change of the target field goes through RemoveWhereCondition; EditFactor and
            // DuplicateFactor lower _bAllowRemoveWhere while they re-render a factor.
            this.RemoveWhereCondition();
        }
		private void ToggleMode_FactorProxType(object sender, System.EventArgs e)
        {
			// Changing the proximity type only recomputes which controls are enabled and what the
			// rule and exclusion labels say; no factor data changes here.
			this.SetProximityPanels();

		}
		private void SetProximityPanels()
		{
            // The target attribute combo is re-enabled first so each pass starts from the same
            // state; the "Proximity" and "Proximity Count" branches below switch it off again.
            this.cboFactor_ProxTargetAtt.Enabled = true;
			// Disable the proximity settings if we are designing requirements
			foreach (Control c in this.pnlFactor_Proximity.Controls)
			{
				// In requirement mode every control placed directly in the proximity panel is
				// disabled, and in consideration mode it is enabled; the branches below then
				// adjust individual controls.
				c.Enabled = !this.rdoFactor_Requirement.Checked;
			}
			//
			// Panel specific settings
			string sProxType = (string)ComboItem.GetSelectedValue(this.cboFactor_ProxType);
			// Plain "Proximity" uses neither a target attribute nor a maximum distance, so both
			// controls and their labels are turned off, and the labels speak of distance. A
			// selected value that matches none of the five names leaves the controls enabled and
			// the label texts unchanged.
			if(sProxType == "Proximity")
			{
				this.cboFactor_ProxTargetAtt.Enabled = false;
				this.lblFactor_ProxTargetAtt.Enabled = false;
				this.cboFactor_ProxMaxDist.Enabled = false;
				this.lblFactor_ProxMaxDist.Enabled = false;
				this.lblFactor_ProxMaxDistUnits.Enabled = false;
				this.lblFactor_ProximityRule1.Text = "(5) Closer proximity produces ";
				this.lblFactor_ProxDistance.Text = "(5) Exclude features with distance:";
			}
			else 
			{
				//
				// All others, enable specific controls
        		//
                this.cboFactor_ProxTargetAtt.Enabled = true;
				this.lblFactor_ProxTargetAtt.Enabled = true;
				this.cboFactor_ProxMaxDist.Enabled = true;
				this.lblFactor_ProxMaxDist.Enabled = true;
				this.lblFactor_ProxMaxDistUnits.Enabled = true;

				// Sum and weighted sum share their label texts, and so do average and weighted
				// average; the weighting choice changes no label here.
				if(sProxType == "Proximity Sum")
				{
					this.lblFactor_ProximityRule1.Text = "(5) Higher sum produces ";
					this.lblFactor_ProxDistance.Text = "(5) Exclude features with total value:";
				}
				else if(sProxType == "Weighted Proximity Sum")
				{
					this.lblFactor_ProximityRule1.Text = "(5) Higher sum produces ";
					this.lblFactor_ProxDistance.Text = "(5) Exclude features with total value:";
				}
				else if(sProxType == "Proximity Average")
				{
					this.lblFactor_ProximityRule1.Text = "(5) Higher average produces ";
					this.lblFactor_ProxDistance.Text = "(5) Exclude features with average value:";
				}
				else if(sProxType == "Weighted Proximity Average")
				{
					this.lblFactor_ProximityRule1.Text = "(5) Higher average produces ";
					this.lblFactor_ProxDistance.Text = "(5) Exclude features with average value:";
				}
				else if(sProxType == "Proximity Count")
				{
					// Count needs no target attribute, so that combo is turned off again after the
					// general enable above, while the maximum distance stays enabled.
					this.lblFactor_ProxTargetAtt.Enabled = false;
					this.cboFactor_ProxTargetAtt.Enabled = false;
					this.lblFactor_ProximityRule1.Text = "(5) Higher count produces ";
					this.lblFactor_ProxDistance.Text = "(5) Exclude features with count:";
				}
			}
		}

		private void wzdFactors_New_BackButtonClick(object sender, ActiproSoftware.Wizard.WizardPageCancelEventArgs e)
		{
			// Cancelling stops the wizard's own Back step, and the page is then set by hand to the
			// refreshed factor summary. Back from the new-factor page therefore always lands on
			// the summary, whatever the page order is.
			e.Cancel = true;
			//
			//Switch back to factor summary
			this.InitializeFactorSummary();
			this.wzdSuitability.SelectedPage = wzdFactorSummary;
		}

		private void wzdFactors_New_NextButtonClick(object sender, ActiproSoftware.Wizard.WizardPageCancelEventArgs e)
		{
			ArrayList arrLayer = new ArrayList();
			string sLayerName = null;
			int iBottom;

			// The next page is laid out before validation runs. For a consideration the weighting
			// group is shown and the yes/no group sits 5 pixels below it. Example: with the group
			// at Y=100 and a height of 80, the yes/no group moves to Y=185. For a requirement the
			// weighting group is hidden and the yes/no group takes its top position.
			if(this.rdoFactor_Consideration.Checked)
			{
				this.grpVariableWeighting.Visible = true;
				iBottom = this.grpVariableWeighting.Location.Y + this.grpVariableWeighting.Size.Height + 5;
				this.grpYesNoOption.Location = new Point(this.grpYesNoOption.Location.X,iBottom);
			}
			else
			{
				this.grpVariableWeighting.Visible = false;
				iBottom = this.grpVariableWeighting.Location.Y;
				this.grpYesNoOption.Location = new Point(this.grpYesNoOption.Location.X,iBottom);
			}

			//
			// Validate all criteria
			if(this.ValidatePageTwo() == false)
            {
				// A failure only sets Cancel and does not return, so the geometry check below
				// still runs.
				e.Cancel = true;
            }
			// The layer to check is the one the chosen factor type reads from: the proximity,
			// overlap or grid-value combo. Any other type, such as a factor taken from an
			// attribute, falls back to the measure's own layer.
			if(this.rdoFactor_Proximity.Checked)
			{
				sLayerName = this.cboFactor_ProxLayer.Text.Trim();
			}
			else if(this.rdoFactor_Overlap.Checked)
			{
				sLayerName = this.cboFactor_OverlapLayer.Text.Trim();
			}
			else if (this.rdoFactor_GridValue.Checked)
			{
				sLayerName = this.cboFactor_GridValueLayer.Text.Trim();
			}
			else
			{
				sLayerName = this.SuitabilityLayer.Trim();
			}
			// If this lookup yields null, ValidateGeometry skips the entry rather than refusing
			// it.
			arrLayer.Add(this.Analysis.Layers[sLayerName]);
			if(this.ValidateGeometry(this.Analysis.Layers[this.SuitabilityLayer],arrLayer) == false)
			{
				e.Cancel = true;
			}
		}

		private void wzdFactors_VariableWeighting_Paint(object sender, System.Windows.Forms.PaintEventArgs e)
        {
			// Finish is enabled whenever this page paints, so from here on the wizard can be
			// finished.
			this.wzdSuitability.FinishButtonEnabled = true;
		}

		private void wzdFactors_VariableWeighting_NextButtonClick(object sender, ActiproSoftware.Wizard.WizardPageCancelEventArgs e)
		{
			// The factor is saved before _bSetSummaryPage is raised; if the save throws, the flag
			// is not set.
			this.SaveSuitabilityFactor();
			this._bSetSummaryPage = true;
		}

		private void wzdFactorSummary_BackButtonClick(object sender, ActiproSoftware.Wizard.WizardPageCancelEventArgs e)
		{
			// Going back to the start resets the edit targets to the measure's layer and name and
			// restores the default title before the page is switched by hand.
			this.CurrentEditLayer = this.SuitabilityLayer;
			this.CurrentEditName = this.SuitabilityName;
            this.Text = SResourceLoader.LoadString("title_Suitability");
			this.wzdSuitability.SelectedPage = wzdStart;
        }

		private void chkbxRunAfterInputChange_CheckedChanged(object sender, System.EventArgs e)
		{
			// Clearing the selection raises SelectedIndexChanged, which calls SetSummaryControls,
			// so toggling either run option refreshes the summary buttons.
			this.lstvwFactorSummary.SelectedItems.Clear();
		}

		private void chkbxRunNow_CheckedChanged(object sender, System.EventArgs e)
		{
			this.lstvwFactorSummary.SelectedItems.Clear();
		}

		private void DeleteFactor(object sender, System.EventArgs e)
		{
			try
			{
				// Rows are removed from the list at once, but an attribute is only queued in
				// _alDeleteList when the tag has one and its name exists on the measure layer. A
				// row without such an attribute just leaves the list. The tag is read from the
				// item after removal, because the removed item still carries its Tag.
				ICVAttribute oAttribute = null;

				//
				// Loop through all selected items and delete items
				foreach (ListViewItem item in this.lstvwFactorSummary.SelectedItems)
				{
                    this.lstvwFactorSummary.Items.Remove(item);
					oAttribute = ((FactorSummaryTag)item.Tag).Attribute;
					if ((oAttribute != null) && (this.Analysis.Layers[this.SuitabilityLayer].Attributes.Contains(oAttribute.Name)))
					{
						this._alDeleteList.Add(oAttribute);
					}
				}
				// Reset the control state
				this.SetSummaryControls();
			}
            catch (Exception ex)
            {
                // Any exception is reported through CVError. Rows already removed and attributes
                // already queued stay as they are.
                CVError.ShowError(this, SResourceLoader.LoadString("err_DeleteFactor"), ex);
            }
		}

		/// <summary>
		/// Duplicating follows the edit path but sets _bNewFactor to true, so ValidatePageTwo
		/// always checks the name as a new one. Unlike EditFactor it does not require a selected
		/// row and does not call SetPageTwoPanels.
		/// </summary>
		private void DuplicateFactor(object sender, System.EventArgs e)
		{
			// Initialize the new factor
			this._bNewFactor = true;

			// Set page two choices
			this.SetPageTwoSelections();
			//
			// Don't call remove where condition when re-rendering the current selection.
			this._bAllowRemoveWhere = false;
			//
			this.RenderCurrentSelection();
			//
			this._bAllowRemoveWhere = true;
			//
		}

		private void EditFactor(object sender, System.EventArgs e)
		{
			// With no row selected, Edit does nothing at all, and the page and flags stay
			// unchanged.
			if(this.lstvwFactorSummary.SelectedItems.Count == 0)
			{
				return;
			}
			//
			// Initialize the unedited factor
			this._bNewFactor = false;
			//
			// Set page two choices
			this.SetPageTwoSelections();
			//
			// Don't call remove where condition when re-rendering the current selection.
			this._bAllowRemoveWhere = false;
			//
			this.RenderCurrentSelection();
            // The panels are set after rendering while the flag is still off, so panel changes
            // cannot trigger RemoveWhereCondition either.
            this.SetPageTwoPanels();
			this._bAllowRemoveWhere = true;
		}

		private void lnkTimeScopeAttribute_LinkClicked(object sender, LinkLabelLinkClickedEventArgs e)
		{
			// Each link opens a help topic by its path; the proximity-type link below uses the
			// numeric topic overload instead.
			OnHelp("Suitability_Wizard\\Setting_up_suitability_factors.htm");
		}

		private void lstvwFactorSummary_ColumnClick(object sender, ColumnClickEventArgs e)
		{
            
			try
			{
				// Each column keeps its own direction flag in _bSortAscending. A click sorts by
				// the current flag and then flips it, so clicks alternate. Example: a column whose
				// flag starts true sorts ascending, then descending, then ascending. A column
				// index outside the array throws and is reported through CVError.
				if(this._bSortAscending[e.Column])
				{
					this.lstvwFactorSummary.ListViewItemSorter = new ListViewItemSortA(e.Column);
				}
				else
				{
					this.lstvwFactorSummary.ListViewItemSorter = new ListViewItemSortD(e.Column);
				}
				this._bSortAscending[e.Column] = !this._bSortAscending[e.Column];
			}
            catch (Exception ex)
            {
                CVError.ShowError(this, SResourceLoader.LoadString("err_lstvwFactorSummary_ColumnClick"), ex);				
            }
        }

        private void lstvwFactorSummary_SelectedIndexChanged(object sender, EventArgs e)
        {
            this.SetSummaryControls();
        }


		private void lnkFactor_Consideration_LinkClicked(object sender, LinkLabelLinkClickedEventArgs e)
		{
			OnHelp("Suitability_Wizard\\Creating_a_new_suitability_factor.htm");
		}

		private void lnkFactor_Requirement_LinkClicked(object sender, LinkLabelLinkClickedEventArgs e)
		{
			OnHelp("Suitability_Wizard\\Creating_a_new_suitability_factor.htm");
		}

		private void lblFactor_ProxType_LinkClicked(object sender, LinkLabelLinkClickedEventArgs e)
		{
			OnHelp(170);
		}
		private void NewFactor(object sender, System.EventArgs e)
		{
			//
			// Initialize the new factor
			InitializeNewFactor(SResourceLoader.LoadString("str_DefaultFactorName"));
			//
			// Set to Factors new page
			wzdSuitability.SelectedPage = wzdFactors_New;
		}
        private void lstvwDeleteElements_ItemCheck(object sender, ItemCheckEventArgs e)
        {
            // Setting Checked on the other rows below raises ItemCheck for each of them; this
            // guard keeps those nested events from fanning out again.
            if (this._bIgnoreCheck)
            {
                return;
            }
            // Ctrl+click applies the new state to every other row, and the clicked row gets its
            // state from the pending event. Example: Ctrl-checking row 3 of 5 checks rows 0, 1, 2
            // and 4, and then row 3 itself.
            if ((Control.ModifierKeys & Keys.Control) == Keys.Control)
            {
                bool bCheck = false;
                //
                //
                bCheck = (e.NewValue == CheckState.Checked);
                this._bIgnoreCheck = true;
                //
                foreach (ListViewItem lvi in this.lstvwDeleteElements.Items)
                {
                    if (lvi.Index != e.Index)
                    {
                        lvi.Checked = bCheck;
                    }
                }
                // The guard must be lowered again, or every later ItemCheck would return early and
                // single clicks would stop propagating.
                this._bIgnoreCheck = false;
            }
        }
		private void lstvwDeleteElements_ColumnClick(object sender, ColumnClickEventArgs e)
		{
			try
			{
				// This uses the same alternating sort as the summary list, but with its own flag
				// array, _bSortAscending2, so the two lists keep separate directions.
				if(this._bSortAscending2[e.Column])
				{
					this.lstvwDeleteElements.ListViewItemSorter = new ListViewItemSortA(e.Column);
				}
				else
				{
					this.lstvwDeleteElements.ListViewItemSorter = new ListViewItemSortD(e.Column);
				}
				this._bSortAscending2[e.Column] = !this._bSortAscending2[e.Column];
			}
            catch (Exception ex)
            {
                CVError.ShowError(this, SResourceLoader.LoadString("err_lstvwDeleteElements_ColumnClick"), ex);				
            }
		}

		private void lstvwDeleteElements_SelectedIndexChanged(object sender, EventArgs e)
		{
			ListViewItem oSelectedItem = null;
			//	
			//
			if (this.lstvwDeleteElements.SelectedItems.Count == 1)
			{
				//
				//
				oSelectedItem = this.lstvwDeleteElements.SelectedItems[0];
		        this.tooltipSuitabilityWizard.SetToolTip(this.lstvwDeleteElements,Convert.ToString(oSelectedItem.Tag));
			}
			else
			{
				this.tooltipSuitabilityWizard.SetToolTip(this.lstvwDeleteElements,"");
			}
		}

		private void wzdDeleteSuitability_BackButtonClick(object sender, ActiproSoftware.Wizard.WizardPageCancelEventArgs e)
		{
			// Clear the delete list control and go back to the start
			this.lstvwDeleteElements.Items.Clear();
			//
			this.SetSummaryControls();
			this.Text = SResourceLoader.LoadString("title_Suitability");
			this.wzdSuitability.SelectedPage = this.wzdStart;
		}

		private bool ValidateFactorName()
		{
			// GetValidFactorName yields a name that is acceptable for the measure's layer. When it
			// differs from the typed text, the box is overwritten with the corrected name, the
			// message quotes the rejected one, and false stops this Next, so the corrected name is
			// checked on the following Next.
			string sValidFactorName = this.GetValidFactorName(this.txtbxFactorName.Text, this.SuitabilityLayer);
			if (sValidFactorName != this.txtbxFactorName.Text)
			{
				string sNewName = this.txtbxFactorName.Text;
				this.txtbxFactorName.Text = sValidFactorName;
				RenmeLix.BasicUI.MessageBox.Show(
					this,
					SResourceLoader.CreateString("msg_factornameinvalid", new string[] {sNewName}),
					SResourceLoader.LoadString("title_invalidname"),
					MessageBoxButtons.OK,
					MessageBoxIcon.Information);
				return false;
			}
			return true;
		}
		//
		// Validation Methods ///////////////////////////////////////////////////////////////
		////////////////////////////////////////////////////////////////////////////////////
		private bool ValidatePageOne()
		{
			//
			// New suitability selected
            string sInvalidName = null;
            // A new measure name is trimmed in place and corrected like a factor name. When
            // editing, the check fails only if the field combo has no entries at all. When neither
            // option is chosen, the page passes.
            if (this.rdoNewSuitability.Checked)
			{
				this.txtbxNewSuitabilityField.Text = this.txtbxNewSuitabilityField.Text.Trim();
				//
				// Validate the current name
				string sValidMeasureName = this.GetValidSuitabilityName(this.txtbxNewSuitabilityField.Text);
				if (sValidMeasureName != this.txtbxNewSuitabilityField.Text)
				{
					sInvalidName = this.txtbxNewSuitabilityField.Text;
					this.txtbxNewSuitabilityField.Text = sValidMeasureName;
					RenmeLix.BasicUI.MessageBox.Show(
						this,
						SResourceLoader.CreateString("msg_attributenameinvalid", new string[] {sInvalidName}),
						SResourceLoader.LoadString("title_invalidmeasure"),
						MessageBoxButtons.OK, MessageBoxIcon.Information,
						MessageBoxDefaultButton.Button1, null, 0, true);
					return false;
				}
			}
			else if (this.rdoEditSuitability.Checked)
			{
                if (this.cboEditSuitabilityField.Items.Count < 1)
                {
                    sInvalidName = SResourceLoader.LoadString("str_EmptyFieldName");
                    RenmeLix.BasicUI.MessageBox.Show(
                        this,
                        SResourceLoader.CreateString("msg_attributenameinvalid", new string[] { sInvalidName }),
                        SResourceLoader.LoadString("title_invalidname"),
                        MessageBoxButtons.OK, MessageBoxIcon.Information,
                        MessageBoxDefaultButton.Button1, null, 0, true);
                    return false;
                }
			}
			return true;
		}
		/// <summary>
		/// The factor's layers must hold shapes (points, lines or polygons) to be worked against the
		/// measure's layer; a table or a layer that is not there is refused with a message.
		/// </summary>
		private bool ValidateGeometry(ICVLayer suitabilityLayer, ArrayList layers)
		{
			// A null layer, or a null measure layer, is skipped and passes. The first layer that
			// is not valid or has Null geometry stops the loop with a message naming it. An empty
			// list returns true.
			foreach (ICVLayer layer in layers)
			{
				if (layer == null || suitabilityLayer == null)
					continue;
				if (!layer.IsValid || layer.GeometryType == ecv_GeometryType.Null)
				{
					RenmeLix.BasicUI.MessageBox.Show(this, SResourceLoader.CreateString("msg_msg_InvalidGeometry", new string[] { layer.Name, Environment.NewLine }), SResourceLoader.LoadString("msg_title_InvalidGeometry"), MessageBoxButtons.OK, MessageBoxIcon.Warning);
					return false;
				}
			}
			return true;
		}

		private bool ValidatePageTwo()
		{
			// The checks run in order: name, then maximum distance, then exclusion value. Each
			// later block runs only while bValid is still true, so the user sees at most one
			// message per Next, and the offending combo gets focus.
			bool bValid=false;
            string sValue = null;
			//
			// Validate the factor name
			////////////////////////////////////////////////////////////////////////////////
            this.txtbxFactorName.Text = this.txtbxFactorName.Text.Trim();
			bValid = true;
			// A new factor always has its name checked; an edited one only when the name was
			// changed from _sEditName.
			if (this._bNewFactor)
			{
				bValid = this.ValidateFactorName();
			}
			else if (this.txtbxFactorName.Text != this._sEditName)
			{
				bValid = this.ValidateFactorName();
			}
			if (bValid)
			{
				//
				// Validate the proximity parameters
                string sProxType = (string)ComboItem.GetSelectedValue(this.cboFactor_ProxType);
				// The maximum distance is required for every proximity type except plain
				// "Proximity", which disables it. Empty text fails; text starting with "[" is
				// accepted as it is; anything else must pass IsANumber with no sign limit.
				// Example: "500" and "[x]" pass, "abc" fails.
				if ((this.rdoFactor_Proximity.Checked) && (sProxType != "Proximity"))
				{
				////////////////////////////////////////////////////////////////////////////////
					sValue = this.cboFactor_ProxMaxDist.Text;
                    if (string.IsNullOrEmpty(sValue) || ((sValue.Substring(0,1) != "[") && (!this.IsANumber(sValue, false))))
                    {
                        bValid = false;
                        RenmeLix.BasicUI.MessageBox.Show(
                            this,
                            SResourceLoader.CreateString("msg_InvalidInput", new string[] { "Max Distance", "numeric" }),
                            SResourceLoader.LoadString("title_InvalidInput"),
                            MessageBoxButtons.OK, MessageBoxIcon.Information,
                            MessageBoxDefaultButton.Button1, null, 0, true);
                        this.cboFactor_ProxMaxDist.Focus();
                    }
				}
				//
				// Validate requirement controls
				////////////////////////////////////////////////////////////////////////////////
				if ((bValid) && (this.rdoFactor_Requirement.Checked))
				{
                    // For proximity factors the exclusion value comes from the proximity panel's
                    // own combo; every other type uses the shared required-input combo, which is
                    // also the one that gets focus on failure.
                    ComboBox oCombo;
					if (this.rdoFactor_Proximity.Checked)
					{
						sValue = this.cboFactor_ProxRequiredInput.Text;
                        oCombo = this.cboFactor_ProxRequiredInput;
					}
                    else 
                    {
                        sValue = this.cboFactor_RequiredInput.Text;
                        oCombo = this.cboFactor_RequiredInput;
                    }

                    if (string.IsNullOrEmpty(sValue))
                    {
                        bValid = false;
                        RenmeLix.BasicUI.MessageBox.Show(
                            this,
                            SResourceLoader.CreateString("msg_InvalidInput", new string[] { "Exclusion value", "positive numeric" }),
                            SResourceLoader.LoadString("title_InvalidInput"),
                            MessageBoxButtons.OK, MessageBoxIcon.Information,
                            MessageBoxDefaultButton.Button1, null, 0, true);
                        oCombo.Focus();
                    }
                    else
                    {
                        // A positive number is demanded only for overlap and plain proximity; the
                        // other types accept any number that IsANumber accepts. Both cases show
                        // the same "positive numeric" message, and text starting with "[" again
                        // skips the numeric test.
                        bool bPositive = (this.rdoFactor_Overlap.Checked) || ((this.rdoFactor_Proximity.Checked) && (sProxType == "Proximity"));
                        //
                        if ((sValue.Substring(0, 1) != "[") && (!this.IsANumber(sValue, bPositive)))
                        {
                            bValid = false;
                            RenmeLix.BasicUI.MessageBox.Show(
                                this,
                                SResourceLoader.CreateString("msg_InvalidInput", new string[] { "Exclusion value", "positive numeric" }),
                                SResourceLoader.LoadString("title_InvalidInput"),
                                MessageBoxButtons.OK, MessageBoxIcon.Information,
                                MessageBoxDefaultButton.Button1, null, 0, true);
                            oCombo.Focus();
                        }
				    }
				}
            }
            return bValid;
        }

        #region Factor Summary Methods
        /// <summary>
        /// Walks a formula tree and appends to two parallel lists, always one attribute and one
        /// weight per step, so index i in both lists belongs to the same term. A weight may be
        /// null. Node types not handled below add nothing.
        /// </summary>
        private void GetElements(ICVFormula f, ArrayList attributes, ArrayList weightElements)
        {
            try
            {
                ICVAttribute oAttr = null;
                int j = 0;
                ICVElement oWeight = null;
                ICVLookup oLookup = null;
                // Add and Or nodes contribute the elements of both sides, in left-then-right
                // order.
                if (f is CVOpAdd || f is CVOpOr)
                {
                    this.GetElements(f.GetOperand(0), attributes, weightElements);
                    this.GetElements(f.GetOperand(1), attributes, weightElements);
                }
                else if (f is CVOpMultiply)
                {
                    // A product pairs the attribute lookup with an indicator or assumption lookup,
                    // whichever operand each is in. Example: A * W gives (A, W), and W * A gives
                    // the same pair. A product without an attribute adds nothing; one without a
                    // weight adds (A, null).
                    oAttr = null;
                    oWeight = null;
                    //Loop through both operands to find attribute/weight
                    for (j = 0; j <= 1; j++)
                    {
                        if (f.GetOperand(j) is CVOpLookup)
                        {
                            oLookup = CVFormulaHelper.ParseLookup(this.Analysis, f.GetOperand(j).GetOperand(0).FormulaString, this.SuitabilityLayer);
                            switch (oLookup.Type)
                            {
                                case ecv_LookupType.Attribute:
                                    oAttr = (ICVAttribute)oLookup.GetElement();
                                    break;
                                case ecv_LookupType.Indicator:
                                case ecv_LookupType.Assumption:
                                    oWeight = oLookup.GetElement();
                                    break;
                            }
                        }
                    }
                    if (oAttr != null)
                    {
                        attributes.Add(oAttr);
                        weightElements.Add(oWeight);
                    }
                }
                else if (f is CVOpEqual)
                {
                    oAttr = null;
                    oWeight = null;
                    //Loop through both operands to find attribute/weight
                    for (j = 0; j <= 1; j++)
                    {
                        // Here both values are reset for each operand, so each side is judged
                        // alone: every attribute lookup in an equality adds its own pair with a
                        // null weight, and one with attributes on both sides adds two pairs.
                        oAttr = null;
                        oWeight = null;
                        if (f.GetOperand(j) is CVOpLookup)
                        {
                            oLookup = CVFormulaHelper.ParseLookup(this.Analysis, f.GetOperand(j).GetOperand(0).FormulaString, this.SuitabilityLayer);
                            switch (oLookup.Type)
                            {
                                case ecv_LookupType.Attribute:
                                    oAttr = (ICVAttribute)oLookup.GetElement();
                                    break;
                            }
                        }
                        if (oAttr != null)
                        {
                            attributes.Add(oAttr);
                            weightElements.Add(oWeight);
                        }
                    }
                }
                else if ((f is CVOpParen) || (f is CVOpElse))
                {
                    // Paren and Else nodes contribute only their first operand.
                    this.GetElements(f.GetOperand(0), attributes, weightElements);
                }
                else if (f is CVOpLookup)
                {
                    // A bare lookup is taken as an attribute with no weight, and its element is
                    // cast without a type check.
                    oLookup = CVFormulaHelper.ParseLookup(this.Analysis, f.GetOperand(0).FormulaString, this.SuitabilityLayer);
                    oAttr = (ICVAttribute)oLookup.GetElement();
                    attributes.Add(oAttr);
                    weightElements.Add(null);
                }
                else if (f is CVOpIf)
                {
                    // For If, operands 0 and 2 are searched and operand 1 is skipped.
                    this.GetElements(f.GetOperand(0), attributes, weightElements);
                    this.GetElements(f.GetOperand(2), attributes, weightElements);
                }
            }
            catch (Exception ex)
            {
                // On failure the error is shown with the formula text. Pairs added before the
                // failure stay in both lists, so they are partial but still aligned.
                CVError.ShowError(this, SResourceLoader.CreateString("err_GetElements", new string[] { f.FormulaString }), ex);				
            }
        }
        private FactorSummaryTag GetFactorData(string sFactorName, string sFormula, ICVAttribute factorAttribute)
        {
            FactorSummaryTag factortag = null;
            string sPattern = null;

            try
            {
                // The tag starts empty, and the run-after-input-change option is switched on so
                // that GetFactorType can switch it off when it meets an always-executed input.
                factortag = new FactorSummaryTag(sFactorName, "", "", null, null);
                this.chkbxRunAfterInputChange.Checked = true;

                // The first pass treats the factor attribute itself as the node and the root
                // suitability as the current attribute. If that pass leaves no stored info, or the
                // type is still Undefined, the factor's own formula is walked instead.
                this.GetFactorType(this.GetRootSuitability(), factorAttribute, factortag);
                // Do we have saved comment?
                if (!factortag.LoadedStoredInfo || factortag.FormulaType == FactorType.Undefined.ToString())
                {
                    this.GetFactorType(this.Analysis.Layers[this.SuitabilityLayer].Attributes[sFactorName], ((ICVFormulaElement)this.Analysis.Layers[this.SuitabilityLayer].Attributes[sFactorName]).Formula, factortag);
                }

                // Factor types are compared through the radio buttons' Tag text. Only proximity,
                // overlap and from-attribute factors get a where clause. The regex is a
                // case-sensitive search for "Where" anywhere in sFormula, and \S* does not change
                // whether it matches; only on a match is the stored formula tree walked.
                if ((factortag.FormulaType == Convert.ToString(this.rdoFactor_Proximity.Tag)) || (factortag.FormulaType == Convert.ToString(this.rdoFactor_Overlap.Tag)) || (factortag.FormulaType == Convert.ToString(this.rdoFactor_FromAttribute.Tag)))
                {
                    //
                    // Retrieve the Where clause
                    sPattern = @"(?x)Where\S*";
                    if (System.Text.RegularExpressions.Regex.Match(sFormula, sPattern).Success)
                    {
                        factortag.WhereClause = this.GetWhereClause(((ICVFormulaElement)this.Analysis.Layers[this.SuitabilityLayer].Attributes[sFactorName]).Formula, false);
                    }
                }
                return factortag;
            }
            catch (Exception ex)
            {
                CVError.ShowError(this, SResourceLoader.CreateString("err_GetFactorData", new string[]{sFactorName}), ex);
            }
            // Returns null after an error has been shown, so callers get either a filled tag or
            // null.
            return null;
        }

        /// <summary>
        /// Searches depth-first for the first Where node, checking operands from first to last, and
        /// returns the formula text of that node's first operand. bGetClause true means "return
        /// this node's text". A subtree without Where returns "", which moves the loop to the next
        /// operand. Example: in Then(X, Where(C, Y)), operand X yields "", so the result is the
        /// text of C. An error inside a subtree returns null, which also ends the loop.
        /// </summary>
        private string GetWhereClause(ICVFormula f, bool bGetClause)
        {
            try
            {
                string sWhere = null;
                sWhere = "";

                if (!bGetClause)
                {
                    if (f is CVOpWhere)
                    {
                        sWhere = this.GetWhereClause(f.GetOperand(0), true);
                    }
                    else
                    {
                        int i = 0;
                        if (f.Operands.Count > 0)
                        {
                            for (i = 0; i <= f.Operands.Count - 1; i++)
                            {
                                sWhere = this.GetWhereClause(f.GetOperand(i), false);
                                if (sWhere != "")
                                {
                                    break;
                                }
                            }
                        }
                    }
                }
                else
                {
                    sWhere = f.FormulaString;
                }
                return sWhere;
            }
            catch (Exception ex)
            {
                CVError.ShowError(this, SResourceLoader.CreateString("err_GetWhereClause",new string[]{f.FormulaString}), ex);
            }
            return null;
        }

        /// <summary>
        /// Classifies a factor formula by recursion, writing FormulaType, Rule, LocatedRule and the
        /// targets into the tag. Rule doubles as a marker: "CHECK" is set under a subtraction and
        /// "CHECK_THEN" under an If. Later nodes read these markers to choose between the first and
        /// second items of the matching rule combo, so the order of visits matters.
        /// </summary>
        private void GetFactorType(ICVAttribute attr_Current, ICVFormula f, FactorSummaryTag oFactorSummaryTag)
        {
            try
            {
                ICVAttribute oAttr = null;
                ICVLayer oLayer = null;
                oAttr = null;
                if (f is CVOpSubtract)
                {
                    // Operand 1 is visited before operand 0 while the marker is set, so operand 0
                    // sees whatever Rule operand 1 left behind.
                    oFactorSummaryTag.Rule = "CHECK";
                    //Formula = C - A
                    this.GetFactorType(attr_Current, f.GetOperand(1), oFactorSummaryTag);
                    this.GetFactorType(attr_Current, f.GetOperand(0), oFactorSummaryTag);
                }
                else if (f is CVOpLookup)
                {
                    //Get the object that is being looked at 
                    //  (could be another attribute or indicator)
                    ICVLookup oLookup = null;
                    oLookup = CVFormulaHelper.ParseLookup(this.Analysis, f.GetOperand(0).FormulaString, this.SuitabilityLayer);
                    switch (oLookup.Type)
                    {
                        //Indicator Lookup
                        case ecv_LookupType.Indicator:
                            // An indicator lookup records nothing in the tag; it only switches the
                            // run option off when that indicator always executes.
                            if ((this.chkbxRunAfterInputChange.Checked == true) && (((ICVFormulaElement)(ICVIndicator)oLookup.GetElement()).FormulaConditions == ecv_FormulaExecutionCondition.AlwaysExecute))
                            {
                                this.chkbxRunAfterInputChange.Checked = false;
                            }
                            break;
                        //Layer Attribute Lookup
                        case ecv_LookupType.Attribute:
                            oAttr = (ICVAttribute)oLookup.GetElement();
                            // Under CHECK, the looked-up attribute's own formula is classified,
                            // with that attribute as the current one. Only if that finds no rule
                            // does this attribute become the from-attribute target with the second
                            // rule item. Outside CHECK it always becomes the target, with the
                            // first rule item unless the second is already set.
                            if (oFactorSummaryTag.Rule == "CHECK")
                            {
                                this.GetFactorType(oAttr, ((ICVFormulaElement)oAttr).Formula, oFactorSummaryTag);
                                if (oFactorSummaryTag.LocatedRule == false)
                                {
                                    ComboItem oLastAttr = new ComboItem(oAttr, oAttr.Name);
                                    ComboItem oLastLayer = new ComboItem(oAttr.Layer, oAttr.Layer.Name);
                                    oFactorSummaryTag.TargetField = oAttr;
                                    oFactorSummaryTag.TargetLayer = oAttr.Layer;
                                    oFactorSummaryTag.FormulaType = Convert.ToString(this.rdoFactor_FromAttribute.Tag);
                                    oFactorSummaryTag.Rule = Convert.ToString(this.cboFactor_FromFieldRule.Items[1]);
                                    oFactorSummaryTag.LocatedRule = true;
                                }
                            }
                            else
                            {
                                ComboItem oLastAttr = new ComboItem(oAttr, oAttr.Name);
                                ComboItem oLastLayer = new ComboItem(oAttr.Layer, oAttr.Layer.Name);
                                oFactorSummaryTag.TargetField = oAttr;
                                oFactorSummaryTag.TargetLayer = oAttr.Layer;
                                oFactorSummaryTag.FormulaType = Convert.ToString(this.rdoFactor_FromAttribute.Tag);
                                if (oFactorSummaryTag.Rule != Convert.ToString(this.cboFactor_FromFieldRule.Items[1]))
                                {
                                    oFactorSummaryTag.Rule = Convert.ToString(this.cboFactor_FromFieldRule.Items[0]);
                                }
                            }
                            break;
                        //Layer Lookup
                        case ecv_LookupType.Layer:
                            // A layer lookup only sets the target layer; type and rule are left to
                            // the enclosing node.
                            oLayer = oLookup.GetLayer();
                            ComboItem oLastLayer2 = new ComboItem(oLayer, oLayer.Name);
                            oFactorSummaryTag.TargetLayer = oLayer;
                            break;
                    }
                }
                // -- Proximity -- //
                else if (f is CVOpMinDistance)
                {
                    // MinDistance defaults to the second proximity rule. It keeps the first rule
                    // when that is already set, and maps the CHECK marker to the first rule.
                    // Example: Rule "" gives item 1, Rule "CHECK" gives item 0. The operand is
                    // then walked for its layer and attribute.
                    oFactorSummaryTag.FormulaType = Convert.ToString(this.rdoFactor_Proximity.Tag);
                    //
                    //
                    // If double Check, then it is "Closer proximity produces"
                    // If I==Then(D,I) -> 1
                    if ((oFactorSummaryTag.Rule != Convert.ToString(this.cboFactor_ProximityRule.Items[0])) & (oFactorSummaryTag.Rule != "CHECK"))
                    {
                        oFactorSummaryTag.Rule = Convert.ToString(this.cboFactor_ProximityRule.Items[1]);
                    }
                    else
                    {
                        oFactorSummaryTag.Rule = Convert.ToString(this.cboFactor_ProximityRule.Items[0]);
                    }
                    oFactorSummaryTag.LocatedRule = true;
                    this.GetFactorType(attr_Current, f.GetOperand(0), oFactorSummaryTag);
                }
                // -- Overlap -- //
                else if (f is CVOpOverlapArea)
                {
                    // Rule text containing "CHECK", which also covers "CHECK_THEN", is left as it
                    // is for later nodes. Any other rule becomes the first overlap rule unless the
                    // second is already set, and counts as located.
                    oFactorSummaryTag.FormulaType = Convert.ToString(this.rdoFactor_Overlap.Tag);
                    //
                    // If check rule alredy defined, keep it (either type of rule can be defined with check rule)
                    // -- Check the rule first, see if it is type 1 or 2
                    // -- Use the -NEQC rule,  (NOT EQUAL C)
                    // If formula == 0 -> -EQC rule
                    if (!oFactorSummaryTag.Rule.Contains("CHECK"))
                    {
                        if (oFactorSummaryTag.Rule != Convert.ToString(this.cboFactor_OverlapRule.Items[1]))
                        {
                            oFactorSummaryTag.Rule = Convert.ToString(this.cboFactor_OverlapRule.Items[0]);
                        }
                        else
                        {
                            oFactorSummaryTag.Rule = Convert.ToString(this.cboFactor_OverlapRule.Items[1]);
                        }
                        oFactorSummaryTag.LocatedRule = true;
                    }
                    // Now, get attribute and exclusion value
                    this.GetFactorType(attr_Current, f.GetOperand(0), oFactorSummaryTag);
                }
                else if (f is CVOpIsContainedIn)
                {
                    // Containment also marks an overlap factor but leaves the rule unchanged; the
                    // rule can still be fixed by a Then or constant node met later.
                    oFactorSummaryTag.FormulaType = Convert.ToString(this.rdoFactor_Overlap.Tag);
                    // See if surrounded by "Where()", to get where clause
                    // Otherwise, continue to get attribute and exclusion value
                    this.GetFactorType(attr_Current, f.GetOperand(0), oFactorSummaryTag);
                }
                // -- Interior -- //
                else if (f is CVOpThen)
                {
                    //
                    // The third param is when we get to a sub-operand,
                    // right now, only cases with overlap create Then(,) which have sub-operands
                    // Nested if's create then(,if)
                    if (f.GetOperand(0).FormulaString.Trim() == "0")
                    {
                        // We found the exclusion...
                        oFactorSummaryTag.Rule = Convert.ToString(this.cboFactor_OverlapRule.Items[1]);
                        oFactorSummaryTag.LocatedRule = true;
                    }
                    else if (f.GetOperand(0).FormulaString.Trim() == "1")
                    {
                        // We found the exclusion... (rule is different from 0)
                        oFactorSummaryTag.Rule = Convert.ToString(this.cboFactor_OverlapRule.Items[0]);
                        oFactorSummaryTag.LocatedRule = true;
                    }
                }
                else if (f is CVOpIf)
                {
                    //
                    // If rule was already added, keep it
                    if (oFactorSummaryTag.Rule != "CHECK")
                    {
                        oFactorSummaryTag.Rule = "CHECK_THEN";
                        this.GetFactorType(attr_Current, f.GetOperand(0), oFactorSummaryTag);
                        this.GetFactorType(attr_Current, f.GetOperand(1), oFactorSummaryTag);
                    }
                }
                // -- Grid Value -- //
                else if (f is CVOpGridMean)
                {
                    // Grid Value
                    oFactorSummaryTag.FormulaType = Convert.ToString(this.rdoFactor_GridValue.Tag);
                    //
                    if ((oFactorSummaryTag.Rule != Convert.ToString(this.cboFactor_GridValueRule.Items[1])) & (oFactorSummaryTag.Rule != "CHECK"))
                    {
                        oFactorSummaryTag.Rule = Convert.ToString(this.cboFactor_GridValueRule.Items[0]);
                    }
                    else
                    {
                        oFactorSummaryTag.Rule = Convert.ToString(this.cboFactor_GridValueRule.Items[1]);
                    }
                    oFactorSummaryTag.LocatedRule = true;
                    this.GetFactorType(attr_Current, f.GetOperand(0), oFactorSummaryTag);
                }
                else if (f is CVOpParen)
                {
                    // Paren, Divide and Greater nodes are classified by their first operand only.
                    this.GetFactorType(attr_Current, f.GetOperand(0), oFactorSummaryTag);
                }
                else if (f is CVOpDivide)
                {
                    this.GetFactorType(attr_Current, f.GetOperand(0), oFactorSummaryTag);
                }
                else if (f is CVOpGreater)
                {
                    this.GetFactorType(attr_Current, f.GetOperand(0), oFactorSummaryTag);
                }
                else if ((f is CVOpConstant) && (f.ReturnType == ecv_FormulaReturnType.Number))
                {
                    // A numeric constant under an overlap CHECK fixes the second overlap rule;
                    // every other constant is ignored.
                    if ((oFactorSummaryTag.FormulaType == Convert.ToString(this.rdoFactor_Overlap.Tag)) & (oFactorSummaryTag.Rule == "CHECK"))
                    {
                        // Rule is = 1
                        oFactorSummaryTag.Rule = Convert.ToString(this.cboFactor_OverlapRule.Items[1]);
                    }
                }
                //
                if ((this.chkbxRunAfterInputChange.Checked == true) && (((ICVFormulaElement)attr_Current).FormulaConditions == ecv_FormulaExecutionCondition.AlwaysExecute))
                {
                    this.chkbxRunAfterInputChange.Checked = false;
                }
            }
            catch (Exception)
            {
                // No message is shown here. Fields set before the failure stay in the tag, and
                // ValidatedData false tells callers that the tag is incomplete.
                oFactorSummaryTag.ValidatedData = false;
            }
        }

        #endregion
	}
}
