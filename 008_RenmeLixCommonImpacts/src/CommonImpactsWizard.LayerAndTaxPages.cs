using System;
using System.Drawing;
using System.Collections;
using System.ComponentModel;
using System.Windows.Forms;
using ESRI.ArcGIS.Geodatabase;
using ESRI.ArcGIS.Geometry;
using ESRI.ArcGIS.Carto;
using ESRI.ArcGIS.esriSystem;
using ActiproSoftware.Wizard;
using RenmeLix.Utility;
using RenmeLix.Analysis;
using RenmeLix.BasicUI;
using RenmeLix.AnalysisUI;
using System.Diagnostics;


namespace RenmeLix.CommonImpacts
{
    using MessageBoxButtons = RenmeLix.BasicUI.MessageBoxButtons;
    using MessageBoxIcon = RenmeLix.BasicUI.MessageBoxIcon;
	public partial class CommonImpactsWizard : System.Windows.Forms.Form
	{
		#region Wizard Events
		
		// ********* wzdBuildings Events ***********//

		private void wzdBuildings_NextButtonClick(object sender, ActiproSoftware.Wizard.WizardPageCancelEventArgs e)
		{
			// Verifies that the calculations are not invalid due to a missing field 
			bool bDU;
			bool bFA;

			// Verify the building attributes are correctly set (must do this before activating the Taxes page)
			bDU = ValidateBuildingAttributeEntry(cboField_DwellingUnits);
			bFA = ValidateBuildingAttributeEntry(cboField_FloorArea);
			// Both fields invalid: the user may still continue. Every analysis depending on either
			// field then runs without valid input.
			if(!bDU && !bFA)
			{
				if(RenmeLix.BasicUI.MessageBox.Show(this, CIResourceLoader.CreateString("msg_msg_InvalidFields", Environment.NewLine), CIResourceLoader.LoadString("msg_title_InvalidFields"),MessageBoxButtons.YesNo,MessageBoxIcon.Asterisk)!=DialogResult.Yes)
				{
					e.Cancel = true;
					return;
				}
			}
			else if(!bDU && bFA)
			{
				// Each flag is converted with Convert.ToBoolean, so a missing key (null) counts as
				// false. The non-short-circuit `|` evaluates every lookup before the test.
				if(Convert.ToBoolean(_htCommonImpacts[_sSTANDARD_POPTOTAL]) | Convert.ToBoolean(_htCommonImpacts[_sSTANDARD_POPSCHOOLKIDS]) | 
					Convert.ToBoolean(_htCommonImpacts[_sSTANDARD_POPLABORFORCE]) | Convert.ToBoolean(_htCommonImpacts[_sSTANDARD_VEHICLETRIPS]) | 
					Convert.ToBoolean(_htCommonImpacts[_sSTANDARD_POLLUTION_CO]) | Convert.ToBoolean(_htCommonImpacts[_sSTANDARD_POLLUTION_CO2]) |
					Convert.ToBoolean(_htCommonImpacts[_sSTANDARD_POLLUTION_HYDROCARBON]) | Convert.ToBoolean(_htCommonImpacts[_sSTANDARD_POLLUTION_NO]) | 
					Convert.ToBoolean(_htCommonImpacts[_sSTANDARD_RESENERGYUSE]) | Convert.ToBoolean(_htCommonImpacts[_sSTANDARD_RESWATERUSE]) |
					Convert.ToBoolean(_htCommonImpacts[_sSTANDARD_DWELLINGUNITS]) | Convert.ToBoolean(_htCommonImpacts[_sSTANDARD_JOBSHOUSINGRATIO]) |
					Convert.ToBoolean(_htCommonImpacts[_sCUSTOM_POINTSOFINTEREST]))
				{
					if (RenmeLix.BasicUI.MessageBox.Show(this, CIResourceLoader.CreateString("msg_msg_InvalidDU", Environment.NewLine), CIResourceLoader.LoadString("msg_title_InvalidDU"), MessageBoxButtons.YesNo,MessageBoxIcon.Asterisk)==DialogResult.Yes)
					{
						// Accepting the prompt only turns off points of interest. The other
						// dwelling-unit analyses stay selected even though the field is invalid.
						_htCommonImpacts[_sCUSTOM_POINTSOFINTEREST] = false;
						// The page's Enabled state is what the later Next and Back handlers test
						// to skip the points-of-interest step. It has to be set before the
						// navigation check below.
						wzdPointsOfInterest.Enabled=Convert.ToBoolean(_htCommonImpacts[_sCUSTOM_POINTSOFINTEREST]);
					}
					else
					{
						e.Cancel = true;
						return;
					}
				}
			}
			else if (bDU && !bFA)
			{
				if (Convert.ToBoolean(_htCommonImpacts[_sSTANDARD_COMJOBS]) | Convert.ToBoolean(_htCommonImpacts[_sSTANDARD_COMFLOORAREA]) |
					Convert.ToBoolean(_htCommonImpacts[_sSTANDARD_COMENERGYUSE]) | Convert.ToBoolean(_htCommonImpacts[_sSTANDARD_JOBSHOUSINGRATIO]))
				{
					if (RenmeLix.BasicUI.MessageBox.Show(this, CIResourceLoader.CreateString("msg_msg_InvalidFA", Environment.NewLine), CIResourceLoader.LoadString("msg_title_InvalidFA"),MessageBoxButtons.YesNo,MessageBoxIcon.Asterisk)!=DialogResult.Yes)
					{
						e.Cancel = true;
						return;
					}
				}
			}

			// Reset the results page values based on the building atributes and selected analysis options
			if (!bDU)
			{
				// Residential taxes need dwelling units. The box is unchecked as well as disabled,
				// so a previous choice cannot survive after the field becomes invalid.
				chkbxResTaxes.Enabled = false;
				chkbxResTaxes.Checked = false;
			}
			else
			{
				chkbxResTaxes.Enabled = true;
			}
			if (!bFA)
			{
				// Commercial taxes need floor area. They are cleared here for the same reason as
				// the residential box.
				chkbxComTaxes.Enabled = false;
				chkbxComTaxes.Checked = false;
			}
			else
			{
				chkbxComTaxes.Enabled = true;
			}
			
			// Deactivate Step 4: Points of interest if the conditions are triggered
			if(wzdPointsOfInterest.Enabled == false)
			{
				if(wzdSensitiveLands.Enabled == true)
				{
					e.Cancel = true;
					wzdCImpacts.SelectedPage = wzdSensitiveLands;
					return;
				}
				else if(wzdTaxes.Enabled == true)
				{
					e.Cancel = true;
					wzdCImpacts.SelectedPage = wzdTaxes;
					return;
				}
				else
				{
					// The summary is built before jumping straight to the report, because no later
					// page's Next handler will run.
					GenerateOutputSummary();
					e.Cancel = true;
					wzdCImpacts.SelectedPage = wzdReportInfo;
				}
			}
		}

		#endregion Points of Interest Events

		#region Non-wizard Events

		#region Control events and methods related to Buildings Layer
		
		private void MakeLayerDynamic()
		{
		}

		private void dgPointsOfInterest_Click(object sender, System.EventArgs e)
		{
			try
			{
				System.Drawing.Point pt;
				DataGrid.HitTestInfo oHT;
				BindingManagerBase oBMB;
				bool bCheck;

				int i;
				int iIndex = -1;

				pt = dgPointsOfInterest.PointToClient(Control.MousePosition);
				oHT = dgPointsOfInterest.HitTest(pt);
				oBMB = base.BindingContext[dgPointsOfInterest.DataSource, dgPointsOfInterest.DataMember];
		
				// Operator precedence: `|` binds tighter than `&&`, so this reads as `... && (Row
				// < Count && ... && Column == 0) | Column == 1`. Any hit in column 1 passes even
				// when _bIgnoreCheck is set or the hit is outside the cells.
				if(_bIgnoreCheck == false && oHT.Row < oBMB.Count && oHT.Type == DataGrid.HitTestType.Cell && oHT.Column == 0 | oHT.Column == 1)
				{
					// New state is the inverse of the clicked row's "Include" cell. With Ctrl
					// held, that value is applied to every row.
					bCheck = Convert.ToBoolean(!Convert.ToBoolean(dgPointsOfInterest[oHT.Row, 0]));

					// _bIgnoreCheck blocks re-entry while the grid is edited programmatically
					// below. It must be reset on every path, and an exception thrown before the
					// reset leaves it set.
					_bIgnoreCheck = true;
					if((Control.ModifierKeys & Keys.Control) == Keys.Control)
					{
						// Remember the one currently selected row. Its check state is left
						// untouched and it is reselected afterwards, so Select/UnSelect does not
						// lose the user's selection.
						for (i = 0; i <= oBMB.Count -1; i++)
							{
								if(dgPointsOfInterest.IsSelected(i))
								{
									iIndex = i;
									break; // Selected row found
								}
							}
						for (i = 0; i <= oBMB.Count -1; i++)
						{
							if(i != iIndex)
							{
								dgPointsOfInterest.Select(i);
								dgPointsOfInterest[i, 0] = bCheck;
								dgPointsOfInterest.UnSelect(i);
							}
						}
						if(iIndex > -1)
						{
							dgPointsOfInterest.Select(iIndex);
						}
						dgPointsOfInterest.Refresh();
					}
					else if (oHT.Column == 0 | oHT.Column == 1)
					{
						// A negative hit row keeps the previous _iClickRow, set by
						// CurrentCellChanged, so the last clicked row is toggled instead.
						if(oHT.Row > -1)
						{
							_iClickRow = oHT.Row;
						}
						dgPointsOfInterest.Select(_iClickRow);
						dgPointsOfInterest[_iClickRow, 0] = bCheck;
						dgPointsOfInterest.UnSelect(_iClickRow);
					}
					else
					{
						_iClickRow = -1;
					}
					_bIgnoreCheck = false;
				}

			}
			catch(Exception ex)
			{
				CVError.ShowError (this, CIResourceLoader.LoadString("err_dgPointsOfInterest_Click"), ex);			}
		}

		private void dgPointsOfInterest_CurrentCellChanged(object sender, System.EventArgs e)
		{
			_iClickRow = dgPointsOfInterest.CurrentRowIndex;
			_bAfterCurrentCellChanged = true;
		}

		private void dgPointsOfInterest_Leave(object sender, System.EventArgs e)
		{
			dgPointsOfInterest.Refresh();
		}
		
		private void dgPointsOfInterest_MouseMove(object sender, System.Windows.Forms.MouseEventArgs e)
		{
			try
			{
				System.Drawing.Point pt;
				DataGrid.HitTestInfo oHT;
				BindingManagerBase oBMB;
				Hashtable oLayerNames = null;
				string sLayerName = null;
				int iColumn = 1;

				pt = dgPointsOfInterest.PointToClient(Control.MousePosition);
				oHT = dgPointsOfInterest.HitTest(pt);
				oBMB = base.BindingContext[dgPointsOfInterest.DataSource, dgPointsOfInterest.DataMember];

				if(oHT.Row < oBMB.Count && oHT.Type == DataGrid.HitTestType.Cell && oHT.Column == iColumn)
				{
					// Get a reference to the hashtable holding the mapping of layername to point layer 
					// Send the LayerNames data to a different data structure that will hold only 
					// valid layer names. When the backup file is opened, we may encounter some layers 
					// that are not printed so we want to filter them off of the screen.
					oLayerNames = _colPOILayerName.LayerNames;
					sLayerName = Convert.ToString(dgPointsOfInterest[oHT.Row, oHT.Column]);

					// A tooltip is shown only when the cell text differs from what the name table
					// maps it to, including when the name is absent. Names that map to themselves
					// get no tooltip.
					if(sLayerName != Convert.ToString(oLayerNames[sLayerName]))
					{
						tooltipCommonImpactsWizard.SetToolTip(dgPointsOfInterest, sLayerName);
					}
					else // Bad Case
					{
						tooltipCommonImpactsWizard.SetToolTip(dgPointsOfInterest, "");
					}
				}
				else
				{
					tooltipCommonImpactsWizard.SetToolTip (dgPointsOfInterest, "");
				}

			}
			catch(Exception ex)
			{
				CVError.ShowError (this, CIResourceLoader.LoadString("err_dgPointsOfInterest_MouseMove"), ex);
			}
		}
        		private void wzdPointsOfInterest_NextButtonClick(object sender, ActiproSoftware.Wizard.WizardPageCancelEventArgs e)
		{
			
			try
			{
				ArrayList oPOILayerArray = new ArrayList();
				// Verify that at least one Point Layer has been checked in Points of Interest
				bool bPOILayersSelected = false;
				bPOILayersSelected = false;
				foreach(CILayerItem oItem in _colLyrs_POI)
				{
					if(oItem.Checked)
					{
						bPOILayersSelected = true;
						// store layers in an array
						oPOILayerArray.Add(oItem.ItemLayer);
					}
				}
				if(bPOILayersSelected == false)
				{
					if (RenmeLix.BasicUI.MessageBox.Show(this, CIResourceLoader.CreateString("msg_msg_POIError", Environment.NewLine), CIResourceLoader.LoadString("msg_title_POIError"), MessageBoxButtons.YesNo, MessageBoxIcon.Asterisk)!=DialogResult.Yes)
					{
						e.Cancel = true;
						return;
					}
				}
				// At least one POI point layer is checked
				else //Good Case
				{
					// Geometry is validated only when at least one layer is checked. If the user
					// accepts proceeding with none, validation is skipped.
					if(!ValidateGeometry(this.Analysis.Layers[BuildingsLayer], oPOILayerArray))
					{
						e.Cancel = true;
						return;
					}
				}

				// Skip Step 5: Sensitive Lands if the page is disabled
				if(wzdSensitiveLands.Enabled == false)
				{
					if(wzdTaxes.Enabled == true)
					{
						// The Sensitive Lands page is disabled, so its Next handler will not run.
						// This handler must route to Taxes or to the report itself.
						e.Cancel = true;
						wzdCImpacts.SelectedPage = wzdTaxes;
					}
					else
					{
						GenerateOutputSummary();
						e.Cancel = true;
						wzdCImpacts.SelectedPage = wzdReportInfo;
					}
				}
			}
			catch(Exception ex)
			{
				CVError.ShowError (this, CIResourceLoader.LoadString("err_wzdPointsOfInterest_NextButtonClick"), ex);
			}
		}

        /// <summary>
        /// Only applies when the user chose a separate buildings layer. With the existing layer
        /// selected, Toggle_OverlapLayer has already set each item's BuildingsLayer.
        /// </summary>
        private void cboBldgsLayer_SelectedIndexChanged(object sender, System.EventArgs e)
		{
			if (rdoBuildingsLayer.Checked)
			{
				//Set the buildingslayer for the Sensitive Lands instance
				foreach(CILayerItem oItem in _colLyrs_SLand)
				{
					oItem.BuildingsLayer = ((ObjectComboItem)cboBldgsLayer.SelectedItem).Text;
				}

			}
			dgSensitiveLands.Refresh();
		}

		private void dgSensitiveLands_Click(object sender, System.EventArgs e)
		{
			try
			{
				System.Drawing.Point pt;
				DataGrid.HitTestInfo oHT;
				BindingManagerBase oBMB;
				bool bCheck;
				bool bValid;
				string sLayerName = null;
			
				pt = dgSensitiveLands.PointToClient(Control.MousePosition);
				oHT = dgSensitiveLands.HitTest(pt);
				oBMB = base.BindingContext[dgSensitiveLands.DataSource, dgSensitiveLands.DataMember];

				// Change checkbox in "Include" column for clicks in columns 0 and 1
				// Only one row in the datagrid may be checked at a time.
				// If user clicks on a row with invalid geometry, set the _iClickRow to -1 and ignore the click.
				if(_bIgnoreCheck == false && oHT.Row < oBMB.Count && oHT.Type == DataGrid.HitTestType.Cell && oHT.Column == 0 | oHT.Column == 1)
				{
					sLayerName = Convert.ToString(dgSensitiveLands[oHT.Row, 1]);
					bCheck = Convert.ToBoolean(!Convert.ToBoolean(dgSensitiveLands[oHT.Row, 0]));

					_bIgnoreCheck = true;

						bValid = true;

						foreach (CILayerItem oItem in _colLyrs_SLand)
						{
							// Check only the row that was clicked to see if its geometry is invalid.
							// If invalid, don't process the click.
							if(oItem.ItemName == sLayerName && oItem.GeometryIsValid == false)
							{
								bValid = false;
							}
						}

						if(bValid == true)
						{
							// Clears every item before setting the clicked one, so at most one
							// sensitive-lands layer is ever checked.
							foreach(object o in _colLyrs_SLand)
							{
								((CILayerItem)o).Checked = false;
							}
							if(oHT.Row > -1)
							{
								_iClickRow = oHT.Row;
							}
							dgSensitiveLands.Select(_iClickRow);
							dgSensitiveLands[_iClickRow, 0] = bCheck;
							dgSensitiveLands.UnSelect(_iClickRow);
							dgSensitiveLands.Refresh();
						}
						else
						{
							_iClickRow = -1;
						}
					_bIgnoreCheck = false;
				}

				// In the Sensitive Lands Grid
				// Check for invalid buffer if the click hits the bufffer_size cell in any row,
				// turn off the toggle for display the tool tip, and display the error tool tip.
				if(oHT.Row < oBMB.Count && oHT.Type == DataGrid.HitTestType.Cell && oHT.Column == 3 | oHT.Column == 4)
				{
					sLayerName = Convert.ToString(dgSensitiveLands[oHT.Row, 1]);

					// A click on a buffer cell resets the tooltip first. The invalid-buffer tip
					// below then holds until _ToolTipTimer elapses and clears _bDisplayTip.
					_bDisplayTip = true;
					tooltipCommonImpactsWizard.SetToolTip(dgSensitiveLands, "");

					// Now check for invalid buffer, and display the error tool tip.
					foreach (CILayerItem oItem in _colLyrs_SLand)
					{
						if(oItem.ItemName == sLayerName && oItem.BufferIsValid == false)
						{
							tooltipCommonImpactsWizard.SetToolTip (dgSensitiveLands, CIResourceLoader.CreateString("tip_InvalidBuffer", Environment.NewLine));
							_bTipElapsed = false;
							_bDisplayTip = false;
							_iTipRow = oHT.Row;
							// While the timer runs, _bTipElapsed is false, so MouseMove will not
							// replace or clear this tip.
							_ToolTipTimer.Start();
							break;
						}
					}
				}
			}
			catch(Exception ex)
			{
				CVError.ShowError (this, CIResourceLoader.LoadString("err_dgSensitiveLands_Click"), ex);
			}
		}

		private void dgSensitiveLands_CurrentCellChanged(object sender, System.EventArgs e)
		{
			_iClickRow = dgSensitiveLands.CurrentRowIndex;
			_bAfterCurrentCellChanged = true;
		}

		private void dgSensitiveLands_Leave(object sender, System.EventArgs e)
		{
			dgSensitiveLands.Refresh();
			if(_bTipElapsed == true)
			{
				_bDisplayTip = true;
				tooltipCommonImpactsWizard.SetToolTip (dgSensitiveLands, "");
			}
		}

		private void dgSensitiveLands_MouseMove(object sender, System.Windows.Forms.MouseEventArgs e)
		{
			try
			{
				System.Drawing.Point pt;
				DataGrid.HitTestInfo oHT;
				Hashtable oLayerNames = null;
				BindingManagerBase oBMB;
				string sLayerName = null;

				pt = dgSensitiveLands.PointToClient(Control.MousePosition);
				oHT = dgSensitiveLands.HitTest(pt);
				oBMB = base.BindingContext[dgSensitiveLands.DataSource, dgSensitiveLands.DataMember];

				// Check that the row is the layername row
				// Check that the cursor is over the dgSL layername cell
				// Grab the hashtable containing the original layer name
				// When the backup file is opened, we may encounter some layers that are not valid anymore
				// in which case we want to filter them off of the screen if the user mouse's over them.
				if(oHT.Row < oBMB.Count && oHT.Type == DataGrid.HitTestType.Cell && oHT.Column == 1)
				{
					oLayerNames = _colSLandLayerName.LayerNames;
					sLayerName = Convert.ToString(dgSensitiveLands[oHT.Row, oHT.Column]);

					if(sLayerName != Convert.ToString(oLayerNames[sLayerName]))
					{
						tooltipCommonImpactsWizard.SetToolTip(dgSensitiveLands, sLayerName);
					}
					else // Bad Case
					{
						tooltipCommonImpactsWizard.SetToolTip(dgSensitiveLands, "");
					}
				}
				// Check that the cursor is over the dgSL buffer size cell of any row
				// Only display the tooltip if the buffer is invalid
				else if(oHT.Row < oBMB.Count && oHT.Type == DataGrid.HitTestType.Cell && oHT.Column == 3 | oHT.Column == 4)
				{

					// A new invalid-buffer tip is shown only once the previous one's timer has
					// elapsed. It appears when no tip row is pinned (-1) or the pointer is over
					// the pinned row.
					if(_bDisplayTip == true && _bTipElapsed == true)
					{
						// Invalid buffer is not displayed, show the invalid buffer tooltip
						if(_iTipRow == -1 | _iTipRow == oHT.Row)
						{
							sLayerName = Convert.ToString(dgSensitiveLands[oHT.Row, 1]);

							_bDisplayTip = true;

							// Now check for invalid buffer
							foreach (CILayerItem oItem in _colLyrs_SLand)
							{
								if(oItem.ItemName == sLayerName && oItem.BufferIsValid == false)
								{
									tooltipCommonImpactsWizard.SetToolTip(dgSensitiveLands, CIResourceLoader.CreateString("tip_InvalidBuffer", Environment.NewLine));
	
									_bTipElapsed = false;
									_bDisplayTip = false;
									_iTipRow = oHT.Row;
									_ToolTipTimer.Start();
									break;
								}
							}
						}
					}
					else if(_bDisplayTip == false && !(_iTipRow == oHT.Row))
					{
						_bDisplayTip = true;

						if(_bTipElapsed == true)
						{
							tooltipCommonImpactsWizard.SetToolTip (dgSensitiveLands, "");
						}
					}
				}
				else
				{
					if(_bDisplayTip == false)
					{
						_bDisplayTip = true;
						if(_bTipElapsed == true)
						{
							tooltipCommonImpactsWizard.SetToolTip (dgSensitiveLands, "");
						}
					}
				}
			}
			catch(Exception ex)
			{
				CVError.ShowError (this, CIResourceLoader.LoadString("err_dgSensitiveLands_MouseMove"), ex);
			}
		}

		private void Toggle_OverlapLayer(object sender, System.EventArgs e)
		{
			cboBldgsLayer.Enabled=rdoBuildingsLayer.Checked;
			
			if (rdoUseExistingLayer.Checked)
			{
				foreach(object o in _colLyrs_SLand)
				{
					((CILayerItem)o).BuildingsLayer=BuildingsLayer;
				}
			}
			else
			//Set the overlap layer from combobox
			{
				foreach(object o in _colLyrs_SLand)
				{
					((CILayerItem)o).BuildingsLayer = ((ObjectComboItem)cboBldgsLayer.SelectedItem).Text;
				}
			}

			dgSensitiveLands.Refresh();

		}


		#endregion Sensitive Lands Events
		
		#region Timer Events
		/// <summary>
		/// Raised by a System.Timers timer, which may fire off the UI thread unless a
		/// SynchronizingObject is set. It unpins the tip row and allows new tips.
		/// </summary>
		private void _ToolTipTimer_Elapsed(object sender, System.Timers.ElapsedEventArgs e)
		{
			if(_bDisplayTip)
			{
				tooltipCommonImpactsWizard.SetToolTip (dgSensitiveLands, "");
			}
			_iTipRow = -1;
			_bTipElapsed = true;
		}
		#endregion Timer Events

		#region Points of Interest Events

		/// <summary>
		/// Mirrors the forward skip: a disabled points-of-interest page is jumped over back to
		/// Buildings.
		/// </summary>
		private void wzdSensitiveLands_BackButtonClick(object sender, ActiproSoftware.Wizard.WizardPageCancelEventArgs e)
		{
			if(wzdPointsOfInterest.Enabled == false)
			{
				e.Cancel = true;
				wzdCImpacts.SelectedPage = wzdBuildings;
			}
		}

		#endregion Points of Interest Events
		#region Points of Sensitive Lands Events

		private void wzdSensitiveLands_NextButtonClick(object sender, ActiproSoftware.Wizard.WizardPageCancelEventArgs e)
		{

			try
			{
				ArrayList oSLandLayerArray = new ArrayList();
				// Verify that at least one Sensiive Lands Layer has been checked in Sensitive Lands
				bool bSLandLayersSelected = false;
				string sBuildingLayerName = null;


				bSLandLayersSelected = false;
				foreach(CILayerItem oItem in _colLyrs_SLand)
				{
					if(oItem.Checked)
					{
						bSLandLayersSelected = true;
						// store layers in an array
						oSLandLayerArray.Add(oItem.ItemLayer);
					}
				}
				if(bSLandLayersSelected == false)
				{
					if (RenmeLix.BasicUI.MessageBox.Show(this, CIResourceLoader.CreateString("msg_msg_SensitiveLandsError", Environment.NewLine), CIResourceLoader.LoadString("msg_title_SensitiveLandsError"), MessageBoxButtons.YesNo, MessageBoxIcon.Asterisk)!=DialogResult.Yes)
					{
						// Declining cancels and stops here. Accepting falls through to the Taxes skip check
						// without validating geometry.
						e.Cancel = true;
						return;
					}
				}
				// At least one SLand point layer is checked
				else
				{
				// Check to make sure the buildings layer isn't outdated or otherwise invalid
					if(rdoUseExistingLayer.Checked)
					{
						sBuildingLayerName = BuildingsLayer;
					}
					else
					{
						// The buildings layer used for overlap comes from the combo box item's
						// ICVLayer, not its display text. It must match whatever
						// Toggle_OverlapLayer chose.
						sBuildingLayerName = ((ICVLayer)((ObjectComboItem)cboBldgsLayer.SelectedItem).Object).Name;
					}
					if(!ValidateGeometry(this.Analysis.Layers[sBuildingLayerName], oSLandLayerArray))
					{
					e.Cancel = true;
					return;
					}
				}
				// Skip Step 6: Taxes if the page is disabled
				if(wzdTaxes.Enabled == false)
				{
					GenerateOutputSummary();
					e.Cancel = true;
					wzdCImpacts.SelectedPage = wzdReportInfo;
				}
			}
			catch(Exception ex)
			{
				CVError.ShowError (this, CIResourceLoader.LoadString("err_wzdSensitiveLands_NextButtonClick"), ex);
			}
		}

		#endregion Points of Sensitive Lands Events

		#region Taxes Events

		#region Currency Unit events

		private void cboCurrencyUnits_LogValue(object sender, System.EventArgs e)
		{
			// verifies that all of the currency text labels are set with the correct data
			cboCurrencyUnits.Text = cboCurrencyUnits.Text.Trim();
			// An empty or whitespace-only unit falls back to the default, so the labels and
			// floor-area rate never show an empty unit.
			if(cboCurrencyUnits.Text == "")
			{// If currency units is empty then set it to the default.

				cboCurrencyUnits.Text = _sDEFAULTCURRENCYUNITS;
			}
			lblResPropertyValue2.Text = cboCurrencyUnits.Text;
			SetFloorAreaRate();
		}
		#endregion Currency Unit events
		
		#region CheckBox events

		private void chkbxComTaxes_CheckedChanged(object sender, System.EventArgs e)
		{
			// If the building attribute for floor area is set then allow a user to calculate taxes on a floor area basis
			if (ValidateBuildingAttributeEntry(cboField_FloorArea))
			{
				// The floor-area panel follows the checkbox only while the floor-area field is
				// valid.
				pnlComSFootRate.Enabled = chkbxComTaxes.Checked;
				
			}
			else
			{
				pnlComSFootRate.Enabled = false;
			}
		}

		private void chkbxResTaxes_CheckedChanged(object sender, System.EventArgs e)
		{
			// If the building attribute for dwelling units is set then allow a user to calculate taxes on a household basis
			pnlResMillageRate.Enabled = chkbxResTaxes.Checked;


		}
		#endregion CheckBox events

		#region LinkLabel events
		private void lnkMill_LinkClicked(object sender, System.Windows.Forms.LinkLabelLinkClickedEventArgs e)
		{
			OnHelp("FAQs\\What_is_a_mill_.htm");
		}
		#endregion LinkLabel events

		#region comboBox events for taxes

		private void TaxValueComboBox_SelectionChangeCommitted(object sender, System.EventArgs e)
		{
			try
			{
				bool bIsAssumptionIndicatorAttribute = false;
				ComboBox oCombo = null;

				oCombo = (ComboBox)sender;
				int iIndex = oCombo.SelectedIndex;
				switch(iIndex)
				{
					// Index -1 means text was set rather than picked. Bracketed special entries
					// keep their text as the tooltip.
					case -1: // Case is triggered by CIWizard when it selects text in the combo box during it's initialization
						if(oCombo.Text.Trim().StartsWith("[") == true)
						{
							tooltipCommonImpactsWizard.SetToolTip(oCombo, oCombo.Text.Trim());
						}
						else
						{
							tooltipCommonImpactsWizard.SetToolTip(oCombo, "");
						}
						break;
					// Indexes 0–2 are command items, not values. The selection is cleared so the
					// command text never stays as the entry, and the chosen name is put in
					// _sSetText.
					case 0:  // If assumption or indicator just clear it out.  If attribute retains selected item
						oCombo.SelectedIndex = -1;
						SelectAssumption oFormA = new SelectAssumption(_FormsMgr);
						if (oFormA.ShowDialog(_FormsMgr.AppWindow)==DialogResult.OK)
						{
							_sSetText = "[ Assumption:" + oFormA.AssumptionName + " ]";
							bIsAssumptionIndicatorAttribute = true;
						}
						else
						{
							// A cancelled dialog still sets the flag, so the worker runs and the
							// empty _sSetText clears the combo text and tooltip.
							_sSetText = "";
							bIsAssumptionIndicatorAttribute = true;
						}
						break;
					case 1:
						oCombo.SelectedIndex = -1;
						SelectIndicator oFormI = new SelectIndicator(_FormsMgr );
						if (oFormI.ShowDialog(_FormsMgr.AppWindow)==DialogResult.OK)
						{
							_sSetText = "[ Indicator:" + oFormI.IndicatorName + " ]";
							bIsAssumptionIndicatorAttribute = true;
						}
						else
						{
							_sSetText = "";
							bIsAssumptionIndicatorAttribute = true;
						}
						break;
					case 2:
						oCombo.SelectedIndex = -1;
						SelectCalculatedAttribute oFormC = new SelectCalculatedAttribute(_FormsMgr);
						// Attributes can be chosen only from the current buildings layer.
						oFormC.ForceLayer = this.Analysis.Layers[BuildingsLayer];
						_sSetText = "";
						if(oFormC.ShowDialog(_FormsMgr.AppWindow)==DialogResult.OK)
						{
							_sSetText = "[ Attribute:" + oFormC.AttributeLayer + ":" + oFormC.AttributeName + " ]";
						}
						bIsAssumptionIndicatorAttribute = true;
						break;
					default: // Update the tooltip for the taxvalue comboboxes
						tooltipCommonImpactsWizard.SetToolTip (oCombo, Convert.ToString(oCombo.Items[oCombo.SelectedIndex]));
						break;
				}

				if (bIsAssumptionIndicatorAttribute)
				{
					switch(oCombo.Name)
					{
						case("cboResPropertyValue"):
							// Only the residential property value combo is updated through the
							// worker. Other combos get _sSetText but it is never applied to them.
							// RunWorkerAsync throws if the worker is still busy.
							backgroundWorker1.RunWorkerAsync();

							break;
						default:
							break;
					}
				}
			}
			catch (Exception ex)
			{
				CVError.ShowError (this, CIResourceLoader.LoadString("err_TaxValueComboBox_SelectionChangeCommitted"), ex);
			}
		}

		//This is our delegate implementation which updates the user interface from the worker thread
		private void SetText(string text)
		{
			if (this.cboResPropertyValue.InvokeRequired)
			{
				SetTextCallback d=new SetTextCallback(SetText);
				// Marshals to the UI thread. It passes _sSetText rather than the text argument, so
				// the field's value when the call runs is what gets shown.
				this.Invoke(d,new object[]{_sSetText});
				return;
			}

			// on the second call to SetText() we are executing from the main GUI thread so we are not required to
			// marshal the request
			cboResPropertyValue.Text = _sSetText;
		}

		private void backgroundWorker1_RunWorkerCompleted(object sender, System.ComponentModel.RunWorkerCompletedEventArgs e)
		{
			// Runs on the thread that started the worker, the UI thread here, so the combo can be
			// set directly. Each non-empty result is appended to Items, so repeated picks add
			// duplicates.
			cboResPropertyValue.Text = _sSetText;
			if (_sSetText.Trim() != "")
			{
				cboResPropertyValue.Items.Add(_sSetText);
				tooltipCommonImpactsWizard.SetToolTip (cboResPropertyValue, _sSetText);
			}
			// If the text is empty then clear out the tooltips
			else
			{
				tooltipCommonImpactsWizard.SetToolTip (cboResPropertyValue, "");
			}

		}

		private void ValidateTaxValueComboEntry(object sender, System.EventArgs e)
		{
			/////
			// This method is designed to support non-numeric special entries
			// Special formats include
			// 1) Assumption - "[ Assumption:<AssumptionName>]"
			// 2) Indicator - "[ Indicator:<IndicatorName>]"
			// 3) Layer - "[ Attribute:<Layer Name>:<Attribute Name> ]"
			// Error is indicated by bad text or number format.
			string sItemName = null;
			ComboBox oCombo = null;

			oCombo = (ComboBox)sender;
			int iIndex = oCombo.SelectedIndex;
			switch(iIndex)
			{
				case 0:
				case 1:
				case 2:
					// Handled in the above method TaxValueComboBox_SelectionChangeCommitted
					// Clear out the selected index so it doesn't blow away the Assumptions,Indicators, or Attributes
					oCombo.SelectedIndex = -1;
					break;
				default:  // Process numeric values, ignore assumptions, indicators and data layer attributes
					sItemName = oCombo.Text; // Get the item text
					
					// Special entries are recognised by their first 11 characters, with or without
					// a space after "[". Example: "[ Assumption:Rate ]" truncates to "[
					// Assumptio".
					if(sItemName.Length>11)
						sItemName = sItemName.Substring(0,11);
					
					switch(sItemName)
					{
						case("[ Attribute"):
						case("[Attribute:"):
						case("[ Assumptio"):
						case("[Assumption"):
						case("[ Indicator"):
						case("[Indicator:"):
							break;
						default: //Process this item
							VerifyComboNumeric (oCombo);
							if (tooltipCommonImpactsWizard.GetToolTip (oCombo)!="")
								tooltipCommonImpactsWizard.SetToolTip (oCombo, "");
							break;
					}

					break;
			}
		}
		#endregion comboBox events for taxes

		#region Verify Numeric Text Entries for "RATES"
		private void VerifyNumericTextEntries1(object sender, System.EventArgs e)
		{
			/////
			// This method verifies that the textbox holds a number between 0 and 100
			VerifyNumeric((TextBox)sender);
			// Normalises to the range 0–100. Empty becomes "0", a lone "-" becomes 0, negatives
			// are made positive and values over 100 are capped. Example: "-150" becomes "150",
			// then "100".
			if (((TextBox)sender).Text.Trim() != "")
			{
				// If only value in the field is a '-' then make it 0
				if(((TextBox)sender).Text.Trim() == "-")
				{
					((TextBox)sender).Text = "0";
				}
				// Make the text box contain a positive variable if it includes a negative value
				if(Convert.ToDouble(((TextBox)sender).Text) < 0)
				{
					((TextBox)sender).Text = Convert.ToString(Convert.ToDouble(((TextBox)sender).Text) * -1);
				}
				// Set the upper percentage limit as 100 percent
				if (Convert.ToDouble(((TextBox)sender).Text) > 100)
				{
					((TextBox)sender).Text = "100";
				}
			}
			else // Here so that default value will be zero.
			{
				((TextBox)sender).Text = "0";
			}
		}

		private void VerifyNumericTextEntries2(object sender, System.EventArgs e)
		{
			/////
			// This method verifies that the textbox holds a number between 0 and 100
			VerifyNumeric((TextBox)sender);
			if (((TextBox)sender).Text.Trim() != "")
			{
				// Make the text box content pretty
				// Check if a '-' is the only sole entity, make it 0
				if(((TextBox)sender).Text.Trim() == "-")
				{
					((TextBox)sender).Text = "0";
				}
				// Make the text box contain a positive variable if it includes a negative value
				if(Convert.ToDouble(((TextBox)sender).Text) < 0)
				{
					((TextBox)sender).Text = Convert.ToString(Convert.ToDouble(((TextBox)sender).Text) * -1);
				}
				// Set the upper percentage limit as 100 percent
				if (Convert.ToDouble(((TextBox)sender).Text) > 100)
				{
					((TextBox)sender).Text = "100";
					// Unlike VerifyNumericTextEntries1, values within range are rewritten as
					// Convert.ToString of the double. Example: "05.50" becomes "5.5". The capped
					// "100" returns early.
					return;
				}
				// Now that we've validated that we have an appropriate number convert the input to a double
				((TextBox)sender).Text = Convert.ToString(Convert.ToDouble(((TextBox)sender).Text));
			}
			else // Here so that default value will be zero.
			{
				((TextBox)sender).Text = "0";
			}
		}
		#endregion Verify Numeric Routines
		
		#endregion Taxes Events
		
		#region Taxes Wizard Events

		private void wzdTaxes_BackButtonClick(object sender, ActiproSoftware.Wizard.WizardPageCancelEventArgs e)
		{
			// Back from Taxes skips disabled pages in reverse: Points of Interest if enabled,
			// otherwise Buildings.
			if(wzdSensitiveLands.Enabled == false)
			{
                if (wzdPointsOfInterest.Enabled == true)
                {
                    e.Cancel = true;
                    wzdCImpacts.SelectedPage = wzdPointsOfInterest;
                }
                else
                {
                e.Cancel = true;
                wzdCImpacts.SelectedPage = wzdBuildings;
                }
			}
		}

		#endregion Taxes Wizard Events
		#endregion Non-wizard Events
	}

}
