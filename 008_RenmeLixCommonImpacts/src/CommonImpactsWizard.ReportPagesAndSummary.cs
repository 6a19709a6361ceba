/*
 * Builds the last pages of the common impacts wizard: it checks the tax inputs, lists the
 * assumptions and charts the run will produce, and routes Back and Next around pages that are
 * switched off. GenerateOutputSummary runs when the user leaves the taxes page. It appends rows to
 * the two summary list views, and AddSummaryRow also flags each listed chart's ChartProps for
 * drawing. Going Back from the report page clears those lists, so the next pass starts empty.
 * ApplySavedSettings, SetStartingLayers and SetStartingFields fill the controls from the saved
 * tool state and the analysis layers.
 */
using System;
using System.Collections;
using System.Diagnostics;
using System.IO;
using System.Windows.Forms;
using ActiproSoftware.Wizard;
using ESRI.ArcGIS.Geodatabase;
using ESRI.ArcGIS.Geometry;
using ESRI.ArcGIS.Carto;
using ESRI.ArcGIS.ADF;
using RenmeLix.Analysis;
using RenmeLix.AnalysisUI;
using RenmeLix.AnalysisUI.Impacts;

using RenmeLix.BasicUI;
using RenmeLix.Utility;

namespace RenmeLix.CommonImpacts
{
    using MessageBoxButtons = RenmeLix.BasicUI.MessageBoxButtons;
    using MessageBoxIcon = RenmeLix.BasicUI.MessageBoxIcon;
	public partial class CommonImpactsWizard : System.Windows.Forms.Form
	{
		#region Event Handlers - Wizard Navigation
		/// <summary>
		/// Checks the tax page only when the tax revenue impact is on, then builds the output
		/// summary. Either confirmation box can cancel the move. If neither tax box is ticked,
		/// b_isError stays true, so at most one of the two questions is asked.
		/// </summary>
		private void wzdTaxes_NextButtonClick(object sender, ActiproSoftware.Wizard.WizardPageCancelEventArgs e)
		{
			try 
			{
				// Stays true unless the residential tax is ticked and its property value is blank;
				// false triggers the second confirmation below.
				bool b_isError = true; 

				if (Convert.ToBoolean(_htCommonImpacts[_sCUSTOM_TAXREVENUE]))
				{
					if (chkbxResTaxes.Checked) 
					{
						// A blank millage rate becomes "0" before the numeric check, so an empty
						// box passes as a zero rate.
						if (this.txtbxResMillageRate.Text.Trim() == "")
							this.txtbxResMillageRate.Text = "0";
						this.VerifyNumeric(this.txtbxResMillageRate);
						if (this.cboResPropertyValue.Text.Trim() == "")
							b_isError = false;
					}
					
					if (chkbxComTaxes.Checked)
						if (txtbxComSFootRate.Text.Trim() == "")
							txtbxComSFootRate.Text = "0";

					// Both tax types unticked means no tax output at all; the user must answer Yes
					// to continue with nothing.
					if ( (!chkbxResTaxes.Checked) & (!chkbxComTaxes.Checked) )
						if (RenmeLix.BasicUI.MessageBox.Show(this, CIResourceLoader.CreateString("msg_msg_NoTaxes",System.Environment.NewLine), CIResourceLoader.LoadString("msg_title_TaxesError"), MessageBoxButtons.YesNo, MessageBoxIcon.Asterisk,MessageBoxDefaultButton.Button1) != DialogResult.Yes) 
							e.Cancel = true;
					if (!b_isError)
						if (RenmeLix.BasicUI.MessageBox.Show(this, CIResourceLoader.CreateString("msg_msg_TaxesError",System.Environment.NewLine), CIResourceLoader.LoadString("msg_title_TaxesError"), MessageBoxButtons.YesNo, MessageBoxIcon.Asterisk,MessageBoxDefaultButton.Button1) != DialogResult.Yes) 
							e.Cancel = true;
				}
				// Not when the user cancelled: the summary lists are cleared only by going back
				// from the report page, so a refused Next would list each row twice.
				if (!e.Cancel)
					this.GenerateOutputSummary();
			}
			catch (Exception ex) 
			{	
				CVError.ShowError(this, CIResourceLoader.LoadString("err_wzdTaxes_NextButtonClick"), ex);
			}
		}

		/// <summary>
		/// GenerateOutputSummary only appends rows, so the assumption and chart lists are emptied
		/// here before the user can reach the taxes page's Next again.
		/// </summary>
		private void wzdReportInfo_BackButtonClick(object sender, ActiproSoftware.Wizard.WizardPageCancelEventArgs e)
		{
			foreach (ListViewItem item in this.lstvwAssumptionsOut.Items)
				this.lstvwAssumptionsOut.Items.Remove(item);
			foreach (ListViewItem item in this.lstvwChartsOut.Items)
				this.lstvwChartsOut.Items.Remove(item);
			

			//-- If Taxes page hidden, back to the last enabled page before it
			if (!this.wzdTaxes.Enabled)
			{
				if (wzdSensitiveLands.Enabled)
				{
					e.Cancel = true;
					this.wzdCImpacts.SelectedPage = this.wzdSensitiveLands;
					return;
				}
				if (wzdPointsOfInterest.Enabled)
				{
					e.Cancel = true;
					this.wzdCImpacts.SelectedPage = this.wzdPointsOfInterest;
					return;
				}
				e.Cancel = true;
				this.wzdCImpacts.SelectedPage = this.wzdBuildings;
			}

		}

		/// <summary>
		/// Choosing not to modify the report skips the report format pages and goes straight to the
		/// summary; wzdSummary_BackButtonClick makes the same jump in reverse.
		/// </summary>
		private void wzdReportInfo_NextButtonClick(object sender, ActiproSoftware.Wizard.WizardPageCancelEventArgs e)
		{
			if (this.rdoModifyReport_No.Checked)
			{
				e.Cancel = true;
				this.wzdCImpacts.SelectedPage = this.wzdSummary;
			}
		}
		#endregion

		#region Event Handlers - Other

		/// <summary>
		/// Builds a preview report in a scratch folder under the application data folder and opens
		/// the file it returns.
		/// </summary>
		private void btnPreview_Click(object sender, System.EventArgs e)
		{
			try 
			{
				CommonImpactsReport r = new CommonImpactsReport(this.Analysis, _CommonImpactsTool);

				string reportFile = null;
				string tempReportFolder = null;
				
				tempReportFolder = Path.Combine(CVInfo.ApplicationDataFolder, "~TempReport");
				// Removes the previous preview folder and everything in it first; any failure to
				// delete is swallowed so the preview still goes ahead.
				try 
				{
					if (Directory.Exists(tempReportFolder))
						Directory.Delete(tempReportFolder, true);
				} 
				catch
				{
				}
			
				// Runs before MakeCIReport so the wizard's current choices are saved to the tool
				// before the report is built from it.
				this.SaveAnalysisSettings();
				reportFile = r.MakeCIReport(true, tempReportFolder);
				// An empty return means no file was produced, so nothing is opened; otherwise
				// Process.Start hands the path to the program that opens that file type.
				if (reportFile != "")
					Process.Start(reportFile);
			}
			catch (Exception ex) 
			{
				CVError.ShowError(this, CIResourceLoader.LoadString("err_btnPreview_Click"), ex);
			}
		}

		
		private void txtReportName_TextChanged(object sender, System.EventArgs e)
		{
			// The description is rebuilt from wzdReportFormat.ReportName, not from the sender's
			// text.
			this.wzdReportInfo.PageDescription = CIResourceLoader.CreateString("title_p5_Description",this.wzdReportFormat.ReportName);
		}
		
		private void wzdSummary_BackButtonClick(object sender, ActiproSoftware.Wizard.WizardPageCancelEventArgs e)
		{
			if (this.rdoModifyReport_No.Checked)
			{
				e.Cancel = true;
				this.wzdCImpacts.SelectedPage = this.wzdReportInfo;
			}
		}
		#endregion

		#region SubRoutines
		/// <summary>
		/// Adds a row whose label comes straight from the resource key, with no name inserted.
		/// </summary>
		private void AddSummaryRow(string sLookupName, ListView theListView)
		{
			this.AddSummaryRow(sLookupName, theListView, "");
		}
		/// <summary>
		/// With a sub-name, the resource string is formatted with it; without one, it is loaded as
		/// is. The full label goes in the item's Tag. The visible text drops any "CI Assumption - "
		/// prefix, and that shorter text is the key tried in _htCharts.
		/// </summary>
		private void AddSummaryRow(string sLookupName, ListView theListView, string sSubName)
		{
			try 
			{
				ListViewItem itm = new ListViewItem();
				string sLabel = null;

				if (sSubName == "")
					sLabel = CIResourceLoader.LoadString(sLookupName);
				else
				{
					sLabel = CIResourceLoader.CreateString(sLookupName,sSubName);
					// The point-of-interest chart's row carries the name the analysis gives that
					// chart, its title cut to 50 characters (004 CVChart.Title), so the saved chart
					// names, the report and the Draw mark below find it.
					if (sLabel.Length > 50) sLabel = sLabel.Substring(0, 50);
				}
				// Adds the empty second column. SubItems[0] is the item's own text, which is set
				// below once the prefix is removed.
				itm.SubItems.Add("");
				theListView.Items.AddRange(new ListViewItem[] {itm});
				itm.Tag = sLabel;
				sLabel = sLabel.Replace("CI Assumption - ", "");
				itm.SubItems[0].Text = sLabel;
						
				// Only rows added to the chart list mark a chart to be drawn; an assumption row
				// whose label matches a chart key leaves it alone.
				if ( (this._htCharts.ContainsKey(sLabel)) & (theListView.Name == this.lstvwChartsOut.Name) )
					((ChartProps)this._htCharts[sLabel]).Draw = true;				
			}
			catch (Exception ex) 
			{	
				CVError.ShowError(this, CIResourceLoader.LoadString("err_AddSummaryRow"), ex);
			}
		}

		/// <summary>
		/// Copies the tool's saved choices back into every page's controls. Layer-based settings
		/// are restored only for layers that are still in the layer collections. Any failure stops
		/// the rest of the restore and shows one error.
		/// </summary>
		private void ApplySavedSettings()
		{
			try 
			{
				if (_CommonImpactsTool.CommonImpactsIndex.Count > 0)
				{
					// The saved impact table replaces the wizard's own, so later checks of
					// _htCommonImpacts read the saved flags.
					_htCommonImpacts = _CommonImpactsTool.CommonImpactsIndex;
					foreach (ListViewItem item in this.lstvwStandardImpacts.Items)
					{
						string sKey = item.Text;
						// The "Auto Emissions" row has no entry of its own and takes its checked
						// state from the CO pollution entry.
						if (sKey == "Auto Emissions")
							item.Checked = Convert.ToBoolean(_htCommonImpacts[_sSTANDARD_POLLUTION_CO]);
						else
							item.Checked = Convert.ToBoolean(_htCommonImpacts[item.Text]);
					}
					foreach (ListViewItem item in this.lstvwCustomImpacts.Items)
						item.Checked = Convert.ToBoolean(_htCommonImpacts[item.Text]);
				}

				switch(_CommonImpactsTool.BuildingSelection)
				{
					case _sBUILDING_EXISTING:			
						rdoUseExistingLayer.Checked = true;
						break;
					case _sBUILDING_CUSTOM:
						rdoBuildingsLayer.Checked = true;
						// The saved building area layer is shown only if it is still one of the
						// combo's items; otherwise the combo keeps its current choice.
						if (ContainsComboItem(_CommonImpactsTool.BuildingAreaLayer.Name, cboBldgsLayer))
							cboBldgsLayer.Text = _CommonImpactsTool.BuildingAreaLayer.Name;
						break;
				}
				this.cboBldgsLayer.Enabled = this.rdoBuildingsLayer.Checked;
				
				// Saved sensitive lands are keyed by layer name; each holds a where clause, a
				// buffer distance and buffer units in parallel tables, all read with the same key.
				if (_CommonImpactsTool.SensitiveLands.Count > 0)
				{
					foreach (string sKey in _CommonImpactsTool.SensitiveLands.Keys)
					{
						if (_colLyrs_SLand.ContainsItem(sKey))
						{
							CILayerItem clayerItem = _colLyrs_SLand.GetItem(sKey);
							
							clayerItem.Checked = true;
							clayerItem.ItemWhereClause = Convert.ToString(_CommonImpactsTool.SensitiveLands[sKey]);
							clayerItem.Buffer = Convert.ToDouble(_CommonImpactsTool.SLandBuffers[sKey]);
							clayerItem.Units = CVUnits.Instance[Convert.ToString(_CommonImpactsTool.SLandBufferUnits[sKey])];
						}
					}
				}
				// Rebinding and refreshing the grid makes the restored ticks and values visible.
				this.dgSensitiveLands.SetDataBinding(_colLyrs_SLand, "");
				this.dgSensitiveLands.Refresh();
				
				this.cboPOI_Units.Text = _CommonImpactsTool.POIUnits;
				if (_CommonImpactsTool.PointsOfInterest.Count > 0)
				{
					foreach (string sKey in _CommonImpactsTool.PointsOfInterest.Keys)
					{
						if (_colLyrs_POI.ContainsItem(sKey))
						{
							CILayerItem clayerItem = _colLyrs_POI.GetItem(sKey);
							
							clayerItem.Checked = true;
							clayerItem.ItemWhereClause = Convert.ToString(_CommonImpactsTool.PointsOfInterest[sKey]);
						}
					}
				}
				this.dgPointsOfInterest.SetDataBinding(_colLyrs_POI, "");
				this.dgPointsOfInterest.Refresh();
				
				this.cboCurrencyUnits.Text = _CommonImpactsTool.CurrencyUnits;
				this.txtbxResMillageRate.Text = Convert.ToString(_CommonImpactsTool.ResPropertyRate);
				// The saved property value is added as a combo item before it is shown, so a value
				// that is not among the combo's items can still be displayed.
				if ( _CommonImpactsTool.ResPropertyValue.Trim() != "")
				{
					cboResPropertyValue.Items.Add(_CommonImpactsTool.ResPropertyValue);
					cboResPropertyValue.Text = _CommonImpactsTool.ResPropertyValue;
				}
				this.txtbxComSFootRate.Text = Convert.ToString(_CommonImpactsTool.ComUsageRate);
				this.chkbxComTaxes.Checked = _CommonImpactsTool.RunCommercialTaxes;
				this.chkbxResTaxes.Checked = _CommonImpactsTool.RunResidentialTaxes;

				// Runs after the currency units are restored so the rate label shows the saved
				// currency.
				this.SetFloorAreaRate();

				this.wzdReportDesc.IncludeAnalysisDescription = _CommonImpactsTool.Report_IncludeAnalysisDesc;
				this.wzdReportDesc.IncludeScenarioDescriptions = _CommonImpactsTool.Report_IncludeScenarioDesc;
				this.wzdReportListAlerts.IncludeAlerts = _CommonImpactsTool.Report_IncludeAlerts;
				this.wzdReportListAlerts.IncludeAllAlerts = _CommonImpactsTool.Report_IncludeAllAlerts;
				
				// Only pass in ReportName if there is currently a report in CV that uses that name.
				if(_CommonImpactsTool.Report_ReportName != "" && Analysis.Reports.Contains(_CommonImpactsTool.Report_ReportName)) 
					this.wzdReportFormat.ReportName = _CommonImpactsTool.Report_ReportName;
				
				if(_CommonImpactsTool.Report_ReportSummary != "")
					this.wzdReportFormat.ReportSummary = _CommonImpactsTool.Report_ReportSummary;
				
				this.wzdReportFormat.IncludeTOC = _CommonImpactsTool.Report_IncludeTOC;
				this.wzdReportFormat.IncludeGlossaryLinks = _CommonImpactsTool.Report_IncludeGlossaryLinks;
				this.wzdReportFormat.IncludeTimeStamp = _CommonImpactsTool.Report_IncludeDateTime;
				if(_CommonImpactsTool.Report_PathToGraphic != "")
					this.wzdReportFormat.TitleImagePath = _CommonImpactsTool.Report_PathToGraphic;
				
				this.wzdReportInfo.PageDescription = CIResourceLoader.CreateString("title_p5_Description",this.wzdReportFormat.ReportName);
				
				
				this.rdoModifyReport_Yes.Checked = _CommonImpactsTool.Report_Modify;
				
				chkbxOpenAssumptions.Checked = _CommonImpactsTool.OpenAssumptions;
				chkbxOpenCharts.Checked = _CommonImpactsTool.OpenCharts;
				chkbxRetainChartSettings.Checked = _CommonImpactsTool.RetainChartSettings;
				chkbxOpenReport.Checked = _CommonImpactsTool.OpenReport;
			}
			catch (Exception ex) 
			{	
				CVError.ShowError(this, CIResourceLoader.LoadString("err_ApplySavedSettings"), ex);
			}
		}
		/// <summary>
		/// Fixes the floor area units when the chosen field's units name a known area unit, and
		/// leaves the units combo open otherwise.
		/// </summary>
		private void AssignFloorAreaUnits()
		{
			try 
			{
				bool bEnabled = false;
				// Index 0 is always the "none" entry that SetStartingFields adds first, so only a
				// real field selection reaches the unit check. For example, a field with units "
				// sq feet " trims and upper-cases to "SQ FEET", so the units become feet and the
				// combo is locked.
				if (cboField_FloorArea.SelectedIndex > 0)
				{
					switch (((ICVAttribute)((ObjectComboItem)this.cboField_FloorArea.SelectedItem).Object).Units.Trim().ToUpper())
					{
						case "FEET":
						case "FOOT":
						case "SQ FEET":
						case "SQ FOOT":
						case "SQUARE FEET":
						case "SQUARE FOOT":
						case "FEET SQUARED":
						case "FOOT SQUARED":
						case "FEET SQUARE":
							cboFloorAreaUnits.Text = _sFLOORAREAUNITS_FEET; bEnabled = false; break;
						case "METER":
						case "METERS":
						case "SQ METERS":
						case "SQ METER":
						case "SQUARE METERS":
						case "SQUARE METER":
						case "METERS SQUARED":
						case "METER SQUARED":
						case "METERS SQUARE":
							cboFloorAreaUnits.Text = _sFLOORAREAUNITS_METERS; bEnabled = false; break;
						default:
							bEnabled = true; break;
					}
				}
				else
				{
					// A typed value rather than a field, such as "2500", has no units of its own,
					// so the user must choose them.
					if (cboField_FloorArea.Text != _sNONE)
						bEnabled = true;
				}
				cboFloorAreaUnits.Enabled = bEnabled;
				// The tooltip explains why the units combo is locked and is cleared when it is
				// open.
				if (cboFloorAreaUnits.Enabled)
					this.tooltipCommonImpactsWizard.SetToolTip(this.lblFloorAreaUnits,"");
				else
					this.tooltipCommonImpactsWizard.SetToolTip(this.lblFloorAreaUnits, CIResourceLoader.LoadString("str_p1_UnitsFixed"));
			}
			catch (Exception ex) 
			{	
				CVError.ShowError(this, CIResourceLoader.LoadString("err_AssignFloorAreaUnits"), ex);
			}
		}
		/// <summary>
		/// Turns the current wizard choices into the summary rows and the per-geometry layer tables
		/// used later. Rows are appended without clearing, so callers rely on the list being
		/// emptied on the way back.
		/// </summary>
		private void GenerateOutputSummary()
		{
			try 
			{
				ICVLayer lyrAnalysis = null;

				SetAnalysisBuildingVars();
				SetRequiredElements();

				#region ... Add Required Assumptions ...

				// Each required assumption in the configuration is always listed, whatever impacts
				// were chosen.
				foreach (CIAssumptionProperty oAssum in _compConfig.AssumptionProperties)
				{
					if (oAssum.Required)
						AddSummaryRow(oAssum.Key,lstvwAssumptionsOut);
				}
				#endregion

				#region ... Add PointOfInterest Charts ...
				// Rebuilt on every call, so layers unticked since the last pass drop out.
				// Hashtable.Add throws on a repeated key, so each ticked item name must be unique.
				_htLyrs_POI =  new Hashtable();
				if (Convert.ToBoolean(_htCommonImpacts[_sCUSTOM_POINTSOFINTEREST]))
				{
					foreach (CILayerItem oItem in _colLyrs_POI)
					{
						if (oItem.Checked)
						{
							_htLyrs_POI.Add(oItem.ItemName, oItem);
							// One row for the one point-of-interest chart, whatever the number of
							// layers ticked; its label is the chart's name (AddSummaryRow).
							if (_htLyrs_POI.Count == 1) this.AddSummaryRow(_sCHART_PROXPOIAVG, lstvwChartsOut,oItem.ItemName);
							// Any ticked point-of-interest layer marks the residential dwelling
							// units indicator as required.
							_htReqIndicators["str_commonimpact_RESDWELLINGUNITS"] = true;
						}
					}
				}
				#endregion
					
				#region ... Add SensitiveLand Charts ...
				if (Convert.ToBoolean(_htCommonImpacts[_sCUSTOM_SENSITIVELANDS]))
				{
					_htLyrs_SLand = new Hashtable();
					_htSLand_Point = new Hashtable();
					_htSLand_Line = new Hashtable();
					_htSLand_Poly = new Hashtable();
					// All three geometry flags are reset to false before the ticked layers set
					// them, so flags from an earlier pass cannot add charts.
					if (!_htSLandTypes.ContainsKey(_sPOINT))
						_htSLandTypes.Add(_sPOINT, false);
					else
						_htSLandTypes[_sPOINT] = false;
					if (!_htSLandTypes.ContainsKey(_sLINE))
						_htSLandTypes.Add(_sLINE, false);
					else
						_htSLandTypes[_sLINE] = false;
					if (!_htSLandTypes.ContainsKey(_sPOLY))
						_htSLandTypes.Add(_sPOLY, false);
					else
						_htSLandTypes[_sPOLY] = false;
					// Ticked layers of any other geometry type are left out of every table.
					foreach (CILayerItem oItem in _colLyrs_SLand)
					{
						if (oItem.Checked)
						{
							switch (oItem.ItemLayer.GeometryType)
							{
								case ecv_GeometryType.Point: 
									_htSLandTypes[_sPOINT] = true;
									_htSLand_Point.Add(oItem.ItemName, oItem);
									_htLyrs_SLand.Add(oItem.ItemName, oItem);
									break;
								case ecv_GeometryType.Polyline: 
									_htSLandTypes[_sLINE] = true;
									_htSLand_Line.Add(oItem.ItemName, oItem);
									_htLyrs_SLand.Add(oItem.ItemName, oItem);
									break;
								case ecv_GeometryType.Polygon: 
									_htSLandTypes[_sPOLY] = true;
									_htSLand_Poly.Add(oItem.ItemName, oItem);
									_htLyrs_SLand.Add(oItem.ItemName, oItem);
									break;
							}
						}
					}
					// The building geometry decides which sensitive land charts apply; it comes
					// from the analysis buildings layer or from the layer picked in cboBldgsLayer.
					if (rdoUseExistingLayer.Checked)
						lyrAnalysis = Analysis.Layers[BuildingsLayer];
					else 
						lyrAnalysis = (ICVLayer)((ObjectComboItem)cboBldgsLayer.SelectedItem).Object;				
					// Point buildings get the one proximity chart, whatever lands are ticked. Line
					// buildings ignore line lands. For example, polygon buildings with one point
					// layer and one polygon layer ticked add the sites and areas charts but not
					// reaches.
					switch (lyrAnalysis.GeometryType)
					{
						case ecv_GeometryType.Point: 
							AddSummaryRow(_sCHART_SLAND_BLDGPROX,lstvwChartsOut);
							break;
						case ecv_GeometryType.Polyline: 
							if (Convert.ToBoolean(_htSLandTypes[_sPOINT]))
								AddSummaryRow(_sCHART_SLAND_SITES,lstvwChartsOut); 
							if (Convert.ToBoolean(_htSLandTypes[_sPOLY]))
								AddSummaryRow(_sCHART_SLAND_DEVPROX,lstvwChartsOut);
							break;
						case ecv_GeometryType.Polygon: 
							if (Convert.ToBoolean(_htSLandTypes[_sPOINT]))
								AddSummaryRow(_sCHART_SLAND_SITES,lstvwChartsOut); 
							if (Convert.ToBoolean(_htSLandTypes[_sLINE]))
								AddSummaryRow(_sCHART_SLAND_REACHES, lstvwChartsOut); 
							if (Convert.ToBoolean(_htSLandTypes[_sPOLY]))
								AddSummaryRow(_sCHART_SLAND_AREAS, lstvwChartsOut); 
							break;
					}
				}
				#endregion

				#region ... Add Taxes Charts and Associated Assumtions ...

				if (Convert.ToBoolean(_htCommonImpacts[_sCUSTOM_TAXREVENUE]))
				{
					if (chkbxResTaxes.Checked) 
					{
						AddSummaryRow("str_assumption_TAXES_RESMILLAGERATE", lstvwAssumptionsOut);
						// A property value that refers to an attribute, assumption or indicator
						// starts with one of these 11-character prefixes and gets no assumption
						// row. For example, "[Attribute: Value]" cuts to "[Attribute:" and
						// matches, while "150000" does not match and is listed.
						string sTemp = this.cboResPropertyValue.Text;
						if (sTemp.Length > 11)
							sTemp = sTemp.Substring(0,11);
						if ( (sTemp != "[ Attribute") & 
							(sTemp != "[Attribute:") & 
							(sTemp != "[ Assumptio") & 
							(sTemp != "[Assumption") &
							(sTemp != "[ Indicator") &
							(sTemp != "[Indicator:") )
							AddSummaryRow("str_assumption_TAXES_RESPROPVALUE", lstvwAssumptionsOut);
						AddSummaryRow(_sCHART_TOTALRESTAX,lstvwChartsOut);					
					}
					if (chkbxComTaxes.Checked) 
					{
						AddSummaryRow("str_assumption_TAXES_COMUSAGERATE",lstvwAssumptionsOut);
						AddSummaryRow(_sCHART_TOTALCOMTAX,lstvwChartsOut);
					}
				}
				#endregion
			
			}
			catch (Exception ex) 
			{	
				CVError.ShowError(this, CIResourceLoader.LoadString("err_GenerateOutputSummary"), ex);
			}
		}

		/// <summary>
		/// Builds the rate label as currency over area unit; with "$" and feet it reads "$ / sq
		/// foot". Any other units text leaves sFAUnits null, which concatenates as empty and gives
		/// "$ / ".
		/// </summary>
		private void SetFloorAreaRate()
		{
			string sFAUnits = null;
			switch (cboFloorAreaUnits.Text)
			{
				case _sFLOORAREAUNITS_FEET:	  sFAUnits = "sq foot"; break;
				case _sFLOORAREAUNITS_METERS: sFAUnits = "sq meter"; break;
			}
			lblComSFootRate2.Text = cboCurrencyUnits.Text + " / " + sFAUnits;			
		}

		/// <summary>
		/// Fills both field combos with the buildings layer's numeric fields and picks a starting
		/// entry for each. The order of choice is the saved field, then a saved fixed value, then a
		/// field with the default name, then a fallback number. Nothing is filled beyond the "none"
		/// entry when the layer has no numeric fields.
		/// </summary>
		private void SetStartingFields()
		{
			try 
			{
				ArrayList alFields = new ArrayList();
				bool bFound_DwellingUnits = false;
				bool bFound_FloorArea = false;
				ICollection cocoNumericFields = null;
				int i = 0;

				bFound_DwellingUnits = false;
				bFound_FloorArea = false;
				foreach(ICVAttribute field in Analysis.Layers[BuildingsLayer].Attributes)
					alFields.Add(field);
				cocoNumericFields = GetNumericFields(alFields);
				cboField_DwellingUnits.Items.Clear();
				cboField_DwellingUnits.Items.Add(_sNONE);
				cboField_FloorArea.Items.Clear();
				cboField_FloorArea.Items.Add(_sNONE);
				if (cocoNumericFields.Count > 0)
				{
					ListComponents(cocoNumericFields, cboField_DwellingUnits, false);
					ListComponents(cocoNumericFields, cboField_FloorArea, false);
					foreach (ICVAttribute fieldCVAttribute in cocoNumericFields)
					{
						// Saved fields are looked for only before the form has finished loading;
						// after that, a change of layer falls through to the saved value or the
						// default names.
						if ( (!_bHasLoaded) & (_CommonImpactsTool.DwellingUnits != null) )
							if (fieldCVAttribute.Name == _CommonImpactsTool.DwellingUnits.Name)
								bFound_DwellingUnits = true;
						if ( (!_bHasLoaded) & (_CommonImpactsTool.FloorArea != null) )
							if (fieldCVAttribute.Name == _CommonImpactsTool.FloorArea.Name)
								bFound_FloorArea = true;
					}

					if (bFound_DwellingUnits)
					{
						for (i = 0; i <= this.cboField_DwellingUnits.Items.Count-1; i++)
						{
							if (this.cboField_DwellingUnits.Items[i] is ObjectComboItem)
							{
								if ( ((ObjectComboItem)this.cboField_DwellingUnits.Items[i]).Text == _CommonImpactsTool.DwellingUnits.Name )
									this.cboField_DwellingUnits.SelectedIndex = i;
							}
						}
					}
					else
					{
						// A value above -1 is a saved fixed number and is shown as typed text
						// instead of a field.
						if (_CommonImpactsTool.DwellingUnitsValue > -1)
							this.cboField_DwellingUnits.Text = Convert.ToString(_CommonImpactsTool.DwellingUnitsValue);
						else 
						{
							foreach (ICVAttribute field in cocoNumericFields)
							{
								if (field.Name == _sFIELDNAME_DWELLINGUNITS)
								{
									bFound_DwellingUnits = true;
									break;
								}
							}
							if (bFound_DwellingUnits)
							{
								for (i = 0; i <= this.cboField_DwellingUnits.Items.Count-1; i++)
								{
									if (this.cboField_DwellingUnits.Items[i] is ObjectComboItem)
									{
										if ( ((ObjectComboItem)this.cboField_DwellingUnits.Items[i]).Text == _sFIELDNAME_DWELLINGUNITS )
											this.cboField_DwellingUnits.SelectedIndex = i;
									}
								}
							}
							else
							{
								// With no matching field, the selection is cleared and a fixed
								// default of 1 dwelling unit per building is typed in.
								cboField_DwellingUnits.SelectedIndex = -1;
								cboField_DwellingUnits.Text = "1";
							}
						}
					}

					if (bFound_FloorArea)
					{
						for (i = 0; i <= this.cboField_FloorArea.Items.Count-1; i++)
						{
							if (this.cboField_FloorArea.Items[i] is ObjectComboItem)
							{
								if ( ((ObjectComboItem)this.cboField_FloorArea.Items[i]).Text == _CommonImpactsTool.FloorArea.Name )
									this.cboField_FloorArea.SelectedIndex = i;
							}
						}
					}
					else
					{
						if (_CommonImpactsTool.FloorAreaValue > -1)
							cboField_FloorArea.Text = Convert.ToString(_CommonImpactsTool.FloorAreaValue);
						else 
						{
							foreach (ICVAttribute field in cocoNumericFields)
							{
								if (field.Name == "Floor Area")
								{
									bFound_FloorArea = true;
									break;
								}
							}
							if (bFound_FloorArea)
							{
								for (i = 0; i <= this.cboField_FloorArea.Items.Count-1; i++)
								{
									if (this.cboField_FloorArea.Items[i] is ObjectComboItem)
									{
										if ( ((ObjectComboItem)this.cboField_FloorArea.Items[i]).Text == "Floor Area" )
											this.cboField_FloorArea.SelectedIndex = i;
									}
								}
							}
							else
							{
								// Floor area falls back to a fixed 0 in the same way.
								cboField_FloorArea.SelectedIndex = -1;
								cboField_FloorArea.Text = "0";
							}
						}
					}
					
					// Runs after the floor area entry is chosen so the unit lock matches that
					// entry.
					AssignFloorAreaUnits();
					
					// Remember the default Dwelling Units and Floor Area values for this layer.

					_sDefault_DwellingUnits = "1";
					_sDefault_FloorArea = "0";
					foreach (ICVAttribute field in cocoNumericFields)
					{
						if (field.Name == _sFIELDNAME_DWELLINGUNITS)
							_sDefault_DwellingUnits = _sFIELDNAME_DWELLINGUNITS;
						if (field.Name == "Floor Area")
							_sDefault_FloorArea = "Floor Area";
					}
				}
			}
			catch (Exception ex) 
			{	
				CVError.ShowError(this, CIResourceLoader.LoadString("err_SetStartingFields"), ex);
			}
		}

		/// <summary>
		/// Lists the usable layers for both building combos and the point-of-interest and sensitive
		/// land grids, choosing a starting layer for each combo. Closes the wizard when the
		/// analysis has no point, line or polygon dynamic layers.
		/// </summary>
		private void SetStartingLayers()
		{
			try 
			{
				ArrayList alLayers = new ArrayList();
				bool bFound = false;
				bool blnFound;

				// Only valid dynamic layers of point, polygon or polyline geometry can be picked
				// as the buildings layer or building area layer.
				foreach(ICVLayer layerCVLayer in Analysis.Layers.DynamicLayers) 
					if (layerCVLayer.IsValid)
					{
						switch (layerCVLayer.GeometryType)
						{
							case ecv_GeometryType.Point:
								alLayers.Add(layerCVLayer);
								break;
							case ecv_GeometryType.Polygon:
								alLayers.Add(layerCVLayer);
								break;
							case ecv_GeometryType.Polyline:
								alLayers.Add(layerCVLayer);
								break;
						}
					}
				// With no usable layer the wizard cannot run, so the user is told and the form
				// closes.
				if (alLayers.Count <= 0)
				{
					RenmeLix.BasicUI.MessageBox.Show(this, CIResourceLoader.CreateString("msg_msg_NoDynamicLayers",System.Environment.NewLine), CIResourceLoader.LoadString("msg_title_NoDynamicLayers"), MessageBoxButtons.OK, MessageBoxIcon.Asterisk,MessageBoxDefaultButton.Button1);
					this.Close();
					return;
				}

				//cboBuildingsLayer
				ListComponents(alLayers, this.cboBuildingsLayer, true);
				// The saved layer is used only if the analysis still contains it. Otherwise a
				// layer named "Buildings" is chosen, or else the first item, and BuildingsLayer
				// follows the combo's text.
				blnFound = false;
                if ((_CommonImpactsTool.CommonImpactsLayer != null) && (Analysis.Layers.Contains(_CommonImpactsTool.CommonImpactsLayer)))
				{
					blnFound = true;
					this.BuildingsLayer = _CommonImpactsTool.CommonImpactsLayer.Name;
					this.cboBuildingsLayer.Text = this.BuildingsLayer;
				}
				if (!blnFound)
				{
					if (this.cboBuildingsLayer.Items.Count > 0)
					{
						bFound = false;
						foreach (ICVLayer lyrCVLayer in alLayers)
						{
							if (lyrCVLayer.Name == "Buildings")
							{
								bFound = true;
								break;
							}
						}
						if (bFound)
							this.cboBuildingsLayer.Text = "Buildings";
						else
							this.cboBuildingsLayer.SelectedIndex = 0;
						this.BuildingsLayer = this.cboBuildingsLayer.Text;
					}
					else
						this.BuildingsLayer = "";
				}


				// Every valid point, line or polygon layer, dynamic or not, goes into both grids.
				// Each grid gets its own CILayerItem, so ticking a layer in one grid does not tick
				// it in the other.
				foreach(ICVLayer layerCVLayer in Analysis.Layers)
				{
					if (layerCVLayer.IsValid)
					{
						switch(layerCVLayer.GeometryType)
						{
							case ecv_GeometryType.Point:
							case ecv_GeometryType.Polygon:
							case ecv_GeometryType.Polyline:
								_colLyrs_POI.Add(new CILayerItem(layerCVLayer.Name, layerCVLayer, BuildingsLayer, _Parser, _Errors));
								_colLyrs_SLand.Add(new CILayerItem(layerCVLayer.Name, layerCVLayer, BuildingsLayer, _Parser, _Errors));
								break;
						}
					}
				}
				// The loop only takes the first item to get the ItemName property descriptor for
				// its type, then sorts the whole collection by name and stops.
				if (_colLyrs_POI.Count > 1)
				{
					foreach (CILayerItem item in _colLyrs_POI)
					{
						System.ComponentModel.PropertyDescriptor oPropDesc = System.ComponentModel.TypeDescriptor.GetProperties(item.GetType()).Find("ItemName",false);
						_colLyrs_POI.ApplySort(oPropDesc,System.ComponentModel.ListSortDirection.Ascending);
						break;
					}
				}
				if (_colLyrs_SLand.Count > 1)
				{
					foreach (CILayerItem item in _colLyrs_SLand)
					{
						System.ComponentModel.PropertyDescriptor oPropDesc = System.ComponentModel.TypeDescriptor.GetProperties(item.GetType()).Find("ItemName",false);
						_colLyrs_SLand.ApplySort(oPropDesc,System.ComponentModel.ListSortDirection.Ascending);
						break;
					}
				}

				ListComponents(alLayers, this.cboBldgsLayer, true);
				blnFound = false;

                // The building area combo repeats the buildings choice with the tool's saved
                // building area layer, matched by name: the saved layer, then "Buildings", then
                // the first item.
                if ((_CommonImpactsTool.BuildingAreaLayer != null) && (Analysis.Layers.Contains(_CommonImpactsTool.BuildingAreaLayer.Name)))
                {
                    blnFound = true;
                    this.cboBldgsLayer.Text = this._CommonImpactsTool.BuildingAreaLayer.Name;
                }


				if ( (!blnFound) & (this.cboBldgsLayer.Items.Count > 0) )
				{
					bFound = false;
					foreach (ICVLayer lyrCVLayer in alLayers)
					{
						if (lyrCVLayer.Name == "Buildings")
						{
							bFound = true;
							break;
						}
					}
					if (bFound)
						this.cboBldgsLayer.Text = "Buildings";
					else
						this.cboBldgsLayer.SelectedIndex = 0;
				}
			}
			catch (Exception ex) 
			{	
				CVError.ShowError(this, CIResourceLoader.LoadString("err_SetStartingLayer"), ex);
			}
		}
		#endregion
	}
	
}
