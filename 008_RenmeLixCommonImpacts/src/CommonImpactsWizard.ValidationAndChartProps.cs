/*
 * Decides which common-impact charts and model assumptions are needed, checks the wizard's pages
 * before the run goes on, and holds the per-chart display settings used later. SetRequiredElements
 * reads the selected impacts in _htCommonImpacts and the dwelling-unit and floor-area totals. From
 * these it adds summary rows, marks assumptions in _compConfig as required and fills
 * _htReqIndicators. ValidateUserEntries and the Verify helpers check or clean user input, and on
 * the first problem they show a message and, for page checks, send the wizard back to that page.
 * The static Get* methods answer lookups by property key, and ChartProps carries one chart's
 * resolved names and appearance.
 */
using System;
using System.Drawing;
using System.Windows.Forms;
using System.Collections;
using System.Diagnostics;
using Microsoft.VisualBasic;

using RenmeLix.Utility;
using RenmeLix.Analysis;
using RenmeLix.AnalysisUI;
using RenmeLix.BasicUI;

using ESRI.ArcGIS.Geodatabase;

namespace RenmeLix.CommonImpacts
{
    using MessageBoxButtons = RenmeLix.BasicUI.MessageBoxButtons;
    using MessageBoxIcon = RenmeLix.BasicUI.MessageBoxIcon;
  public partial class CommonImpactsWizard : System.Windows.Forms.Form
  {
    /// <summary>
    /// Rebuilds the required-assumption flags and the required-indicator table from the current
    /// impact selection, and adds a summary row to lstvwChartsOut for each selected impact that can
    /// be computed. Residential impacts need a nonzero dwelling-unit value, commercial impacts a
    /// nonzero floor area, and the jobs-housing ratio needs both.
    /// </summary>
    private void SetRequiredElements()
    {
      try
      {
        // Clearing every flag first means that only assumptions needed by the impacts selected now
        // end up required, and none left over from an earlier pass.
        _compConfig.SetAllAssumptionsRequired(false);

        // Every indicator key is seeded with false, so a lookup of any of these keys gives a
        // boolean rather than the null a Hashtable returns for a missing key. The branches below
        // only overwrite values.
        _htReqIndicators = new Hashtable();
        _htReqIndicators.Add("str_commonimpact_COMENERGYUSAGE", false);
        _htReqIndicators.Add("str_commonimpact_COMMERCIALJOBS", false);
        _htReqIndicators.Add("str_commonimpact_JOBSHOUSINGRATIO", false);
        _htReqIndicators.Add("str_commonimpact_LABORFORCE", false);
        _htReqIndicators.Add("str_commonimpact_POLLUTION_CO", false);
        _htReqIndicators.Add("str_commonimpact_POLLUTION_CO2", false);
        _htReqIndicators.Add("str_commonimpact_POLLUTION_HYDROCARBON", false);
        _htReqIndicators.Add("str_commonimpact_POLLUTION_NO", false);
        _htReqIndicators.Add("str_commonimpact_POPULATION", false);
        _htReqIndicators.Add("str_commonimpact_RESDWELLINGUNITS", false);
        _htReqIndicators.Add("str_commonimpact_RESENERGYUSAGE", false);
        _htReqIndicators.Add("str_commonimpact_RESWATERUSAGE", false);
        _htReqIndicators.Add("str_commonimpact_SCHOOLKIDS", false);
        _htReqIndicators.Add("str_commonimpact_TOTALFLOORAREA", false);
        _htReqIndicators.Add("str_commonimpact_VEHICLETRIPS", false);

        // The value stored for each impact is read as a boolean selection flag. A selected key
        // that matches none of the names below adds no row and sets no flag.
        foreach (string sIndicator in _htCommonImpacts.Keys)
        {
          if (Convert.ToBoolean(_htCommonImpacts[sIndicator]))
          {
            // If _dDwellingUnitsValue is 0, a selected residential impact such as total population
            // is skipped: it adds no row and requires no assumption.
            if (_dDwellingUnitsValue != 0)
            {
              if (sIndicator == _sSTANDARD_DWELLINGUNITS)
              {  // Residential dwelling units
                AddSummaryRow(_sCHART_RESDWELLINGUNITS, lstvwChartsOut);
                _htReqIndicators["str_commonimpact_RESDWELLINGUNITS"] = true;
              }
              else if (sIndicator == _sSTANDARD_POLLUTION_CO)
              { // Vehicle CO emissions
                // The four vehicle-emission branches share the trips-per-day, average-trip and
                // passenger-car MPG assumptions, plus their own pollutant factor. Each also marks
                // VEHICLETRIPS as required, so selecting CO alone leaves POLLUTION_CO and
                // VEHICLETRIPS true.
                AddSummaryRow(_sCHART_POLLUTION_CO, lstvwChartsOut);
                _compConfig.AssumptionProperties["str_assumption_HHVEHICLETRIPSPERDAY"].Required = true;
                _compConfig.AssumptionProperties["str_assumption_AVGVEHICLETRIP"].Required = true;
                _compConfig.AssumptionProperties["str_assumption_PASSENGERCAR_MPG"].Required = true;
                _compConfig.AssumptionProperties["str_assumption_POLLUTION_CO"].Required = true;
                _htReqIndicators["str_commonimpact_POLLUTION_CO"] = true;
                _htReqIndicators["str_commonimpact_VEHICLETRIPS"] = true;
              }
              else if (sIndicator == _sSTANDARD_POLLUTION_CO2)
              { // Vehicle C02 emissions
                AddSummaryRow(_sCHART_POLLUTION_CO2, lstvwChartsOut);
                _compConfig.AssumptionProperties["str_assumption_HHVEHICLETRIPSPERDAY"].Required = true;
                _compConfig.AssumptionProperties["str_assumption_AVGVEHICLETRIP"].Required = true;
                _compConfig.AssumptionProperties["str_assumption_PASSENGERCAR_MPG"].Required = true;
                _compConfig.AssumptionProperties["str_assumption_POLLUTION_CO2"].Required = true;
                _htReqIndicators["str_commonimpact_POLLUTION_CO2"] = true;
                _htReqIndicators["str_commonimpact_VEHICLETRIPS"] = true;
              }
              else if (sIndicator == _sSTANDARD_POLLUTION_HYDROCARBON)
              { // Vehicle HC emissions
                AddSummaryRow(_sCHART_POLLUTION_HYDROCARBON, lstvwChartsOut);
                _compConfig.AssumptionProperties["str_assumption_HHVEHICLETRIPSPERDAY"].Required = true;
                _compConfig.AssumptionProperties["str_assumption_AVGVEHICLETRIP"].Required = true;
                _compConfig.AssumptionProperties["str_assumption_PASSENGERCAR_MPG"].Required = true;
                _compConfig.AssumptionProperties["str_assumption_POLLUTION_HYDROCARBON"].Required = true;
                _htReqIndicators["str_commonimpact_POLLUTION_HYDROCARBON"] = true;
                _htReqIndicators["str_commonimpact_VEHICLETRIPS"] = true;
              }
              else if (sIndicator == _sSTANDARD_POLLUTION_NO)
              { // Vehicle N emissions
                AddSummaryRow(_sCHART_POLLUTION_NO, lstvwChartsOut);
                _compConfig.AssumptionProperties["str_assumption_HHVEHICLETRIPSPERDAY"].Required = true;
                _compConfig.AssumptionProperties["str_assumption_AVGVEHICLETRIP"].Required = true;
                _compConfig.AssumptionProperties["str_assumption_PASSENGERCAR_MPG"].Required = true;
                _compConfig.AssumptionProperties["str_assumption_POLLUTION_NO"].Required = true;
                _htReqIndicators["str_commonimpact_POLLUTION_NO"] = true;
                _htReqIndicators["str_commonimpact_VEHICLETRIPS"] = true;
              }
              else if (sIndicator == _sSTANDARD_POPSCHOOLKIDS)
              { // School kids
                // School kids and labor force are derived from population, so they require
                // persons-per-household and also mark POPULATION as required.
                AddSummaryRow(_sCHART_SCHOOLKIDS, lstvwChartsOut);
                _compConfig.AssumptionProperties["str_assumption_PERSONSPERHOUSEHOLD"].Required = true;
                _compConfig.AssumptionProperties["str_assumption_PERCENTSCHOOLKIDS"].Required = true;
                _htReqIndicators["str_commonimpact_POPULATION"] = true;
                _htReqIndicators["str_commonimpact_SCHOOLKIDS"] = true;
              }
              else if (sIndicator == _sSTANDARD_POPLABORFORCE)
              { // Employed people
                AddSummaryRow(_sCHART_LABORFORCE, lstvwChartsOut);
                _compConfig.AssumptionProperties["str_assumption_PERSONSPERHOUSEHOLD"].Required = true;
                _compConfig.AssumptionProperties["str_assumption_PERCENTEMPLOYED"].Required = true;
                _htReqIndicators["str_commonimpact_POPULATION"] = true;
                _htReqIndicators["str_commonimpact_LABORFORCE"] = true;
              }
              else if (sIndicator == _sSTANDARD_POPTOTAL)
              { // Total Population
                AddSummaryRow(_sCHART_POPULATION, lstvwChartsOut);
                _compConfig.AssumptionProperties["str_assumption_PERSONSPERHOUSEHOLD"].Required = true;
                _htReqIndicators["str_commonimpact_POPULATION"] = true;
              }
              else if (sIndicator == _sSTANDARD_RESENERGYUSE)
              { // Residential Energy use
                AddSummaryRow(_sCHART_RESENERGYUSAGE, lstvwChartsOut);
                _compConfig.AssumptionProperties["str_assumption_HHANNUALENERGYUSAGE"].Required = true;
                _htReqIndicators["str_commonimpact_RESENERGYUSAGE"] = true;
              }
              else if (sIndicator == _sSTANDARD_RESWATERUSE)
              { // Residential water use
                AddSummaryRow(_sCHART_RESWATERUSAGE, lstvwChartsOut);
                _compConfig.AssumptionProperties["str_assumption_HHDAILYWATERUSAGE"].Required = true;
                _htReqIndicators["str_commonimpact_RESWATERUSAGE"] = true;
              }
              else if (sIndicator == _sSTANDARD_VEHICLETRIPS)
              { // Average daily traffic trips
                AddSummaryRow(_sCHART_VEHICLETRIPS, lstvwChartsOut);
                _compConfig.AssumptionProperties["str_assumption_HHVEHICLETRIPSPERDAY"].Required = true;
                _htReqIndicators["str_commonimpact_VEHICLETRIPS"] = true;
              }
            }

            // This check is separate from the residential one above, so a single selected impact
            // is tested against both groups.
            if (_dFloorAreaValue != 0)
            {
              if (sIndicator == _sSTANDARD_COMJOBS)
              { // Commercial jobs
                AddSummaryRow(_sCHART_COMMERCIALJOBS, lstvwChartsOut);
                _compConfig.AssumptionProperties["str_assumption_FLOORAREAPEREMPLOYEE"].Required = true;
                _htReqIndicators["str_commonimpact_COMMERCIALJOBS"] = true;
              }
              else if (sIndicator == _sSTANDARD_COMFLOORAREA)
              { // Total floor area
                // Total floor area comes straight from the floor-area value, so no assumption is
                // marked required.
                AddSummaryRow(_sCHART_TOTALFLOORAREA, lstvwChartsOut);
                _htReqIndicators["str_commonimpact_TOTALFLOORAREA"] = true;
              }
              else if (sIndicator == _sSTANDARD_COMENERGYUSE)
              { // Commercial Energy Use
                AddSummaryRow(_sCHART_COMENERGYUSAGE, lstvwChartsOut);
                _compConfig.AssumptionProperties["str_assumption_COMENERGYUSAGE"].Required = true;
                _htReqIndicators["str_commonimpact_COMENERGYUSAGE"] = true;
              }
            }

            // The jobs-housing ratio combines both sides, so it also marks the dwelling-unit and
            // commercial-jobs indicators and the floor-area-per-employee assumption as required.
            if ((_dDwellingUnitsValue != 0) && (_dFloorAreaValue != 0))
              if (sIndicator == _sSTANDARD_JOBSHOUSINGRATIO)
              { // Jobs-Housing ratio
                AddSummaryRow(_sCHART_JOBSHOUSINGRATIO, lstvwChartsOut);
                _compConfig.AssumptionProperties["str_assumption_FLOORAREAPEREMPLOYEE"].Required = true;
                _htReqIndicators["str_commonimpact_JOBSHOUSINGRATIO"] = true;
                _htReqIndicators["str_commonimpact_RESDWELLINGUNITS"] = true;
                _htReqIndicators["str_commonimpact_COMMERCIALJOBS"] = true;
              }
          }
        }
      }
      catch (Exception exc)
      {
        // An exception stops the loop, so the flags and rows set before the failure stay as they
        // are.
        CVError.ShowError(this, CIResourceLoader.LoadString("err_SetRequiredElements"), exc);
      }
    }

    /// <summary>
    /// Sets _HelpTopic to a relative help path for the wizard page now shown. The four report pages
    /// share one topic. If the page matches none of these, _HelpTopic keeps its previous value.
    /// </summary>
    private void SetHelp()
    {
      if (wzdCImpacts.SelectedPage == wzdIndexPage)
        _HelpTopic = "Common_Impacts\\Working_with_the_Common_Impacts_Wizard.htm";
      else if (wzdCImpacts.SelectedPage == wzdBuildings)
        _HelpTopic = "Common_Impacts\\Specifying_a_buildings_layer_in_the_Common_Impacts_Wizard.htm";
      else if (wzdCImpacts.SelectedPage == wzdPointsOfInterest)
        _HelpTopic = "Common_Impacts\\Measuring_distance_to_places_of_interest_impacts.htm";
      else if (wzdCImpacts.SelectedPage == wzdSensitiveLands)
        _HelpTopic = "Common_Impacts\\Measuring_impacts_to_sensitive_lands.htm";
      else if (wzdCImpacts.SelectedPage == wzdTaxes)
        _HelpTopic = "Common_Impacts\\Measuring_tax_revenue_impacts.htm";
      else if (wzdCImpacts.SelectedPage == wzdReportInfo)
        _HelpTopic = "Common_Impacts\\Reviewing_and_modifying_the_Common_Impacts_report.htm";
      else if (wzdCImpacts.SelectedPage == wzdReportDesc)
        _HelpTopic = "Common_Impacts\\Reviewing_and_modifying_the_Common_Impacts_report.htm";
      else if (wzdCImpacts.SelectedPage == wzdReportListAlerts)
        _HelpTopic = "Common_Impacts\\Reviewing_and_modifying_the_Common_Impacts_report.htm";
      else if (wzdCImpacts.SelectedPage == wzdReportFormat)
        _HelpTopic = "Common_Impacts\\Reviewing_and_modifying_the_Common_Impacts_report.htm";
      else if (wzdCImpacts.SelectedPage == wzdSummary)
        _HelpTopic = "Common_Impacts\\common_impacts_wizard_results.htm";
    }
  
    /// <summary>
    /// An empty layer name means the stored key gets no layer prefix.
    /// </summary>
    private void StoreAlert(string sElemName, ecv_ComponentType ElemType)
    {
      this.StoreAlert(sElemName, ElemType, "");
    }

    /// <summary>
    /// Finds the first alert in Analysis.Alerts whose link type and linked element name match, and
    /// stores it in _htCIAlerts. The match always uses the bare element name. Only the storage key
    /// gets the layer prefix: for a Layer alert with layer "Buildings" and element "Height", the
    /// key is "Buildings:Height". If nothing matches, nothing is stored, and an existing key is
    /// overwritten.
    /// </summary>
    private void StoreAlert(string sElemName, ecv_ComponentType ElemType, string sLayerName)
    {
      try
      {
        foreach(ICVAlert alert in this.Analysis.Alerts)
          if (alert.LinkType == ElemType && alert.LinkElement.Name == sElemName)
          {
            if ((ElemType == ecv_ComponentType.Layer) && (sLayerName != ""))
              sElemName = sLayerName + ":" + sElemName;
            _htCIAlerts[sElemName] = alert;
            break;
          }
      }
      catch(Exception exc)
      {
        CVError.ShowError(this, CIResourceLoader.CreateString("err_StoreAlert", new string[]{sElemName}), exc);
      }
    }

    private bool ValidateBuildingAttributeEntry(System.Windows.Forms.ComboBox theCombo)
    {
      bool bCheck = false;

      bCheck = false;
      if (theCombo.Text.Trim() != "")
      {
        // Blankness is tested on the trimmed text, but the attribute lookup and the number parse
        // use the text as typed.
        if (this.Analysis.Layers[this.BuildingsLayer].Attributes.Contains(theCombo.Text))
          bCheck = true;
        else if (theCombo.Text != _sNONE)
        {
          if (Convert.ToDouble(theCombo.Text) > 0)
            bCheck = true;
        }
      }
      return bCheck;
    }

    /// <summary>
    /// Returns the formula with a filter clause appended when the layer has the time-scope field.
    /// With layer "Buildings" it appends ", Where( [ Attribute:Buildings:TS_BUILT ] = 1 )".
    /// Otherwise the formula comes back unchanged, and after an error it returns null once the
    /// error has been shown.
    /// </summary>
    private string ValidateTimeScope(string sFormulaString, string sLayerName)
    {
      string sFormula = null;

      try
      {
        sFormula = sFormulaString;
        if (this.Analysis.Layers[sLayerName].Attributes.Contains(_sFIELDNAME_TIMESCOPEBUILT))
        {
          sFormula += ", Where( [ Attribute:" + sLayerName + ":TS_BUILT ] = 1 )";
        }
        return sFormula;
      }
      catch (Exception exc)
      {
        CVError.ShowError(this, CIResourceLoader.LoadString("err_ValidateTimeScope"), exc);
      }

      return null;
    }

    /// <summary>
    /// Checks the sensitive-lands, points-of-interest and tax pages in that order, and each only
    /// when its custom impact is selected. The first failure shows a message, switches the wizard
    /// to that page and returns false. An exception is reported and also yields false.
    /// </summary>
    private bool ValidateUserEntries()
    {
      try
      {
        bool bFound = false;
        bool bValidTax = false;

        //  Check Sensitive lands page data
        bFound = false;
        // At least one sensitive-lands layer item must be checked. Stopping at the first checked
        // item is enough.
        if (Convert.ToBoolean(_htCommonImpacts[_sCUSTOM_SENSITIVELANDS]))
        {
          foreach (CILayerItem OneItem in _colLyrs_SLand)
          {
            if (OneItem.Checked)
            {
              bFound = true;
              break;
            }
          }
          if (!bFound)
          {
            RenmeLix.BasicUI.MessageBox.Show(this, CIResourceLoader.CreateString("msg_msg_SensitiveLandsError", new string[]{Environment.NewLine}),
                                  CIResourceLoader.LoadString("msg_title_SensitiveLandsError"), MessageBoxButtons.OK, MessageBoxIcon.Asterisk,
                                  MessageBoxDefaultButton.Button1, null, 0, true);

            wzdCImpacts.SelectedPage = wzdSensitiveLands;
            return false;
          }
        }

        //  Check Points of Interest page data
        bFound = false;
        if (Convert.ToBoolean(_htCommonImpacts[_sCUSTOM_POINTSOFINTEREST]))
        {
          foreach (CILayerItem OneItem in _colLyrs_POI)
          {
            if (OneItem.Checked)
            {
              bFound = true;
              break;
            }
          }
          if (!bFound)
          {
            RenmeLix.BasicUI.MessageBox.Show(this, CIResourceLoader.CreateString("msg_msg_POIError", new string[]{Environment.NewLine}),
                                  CIResourceLoader.LoadString("msg_title_POIError"), MessageBoxButtons.OK, MessageBoxIcon.Asterisk,
                                  MessageBoxDefaultButton.Button1, null, 0, true);

            wzdCImpacts.SelectedPage = wzdPointsOfInterest;
            return false;
          }
        }

        //  Check Taxes page data
        bValidTax = true;
        if (Convert.ToBoolean(_htCommonImpacts[_sCUSTOM_TAXREVENUE]))
        {
          // A blank residential millage rate becomes "0" and is then cleaned by VerifyNumeric.
          // These edits stay in the controls even if validation fails below. The residential
          // property-value combo must not be blank.
          if (chkbxResTaxes.Checked)
          {
            if (txtbxResMillageRate.Text.Trim() == "")
              txtbxResMillageRate.Text = "0";
            VerifyNumeric(txtbxResMillageRate);

            if (cboResPropertyValue.Text.Trim() == "")
              bValidTax = false;
          }
          if (chkbxComTaxes.Checked)
          {
            // A blank commercial rate also becomes "0", but it is not passed through
            // VerifyNumeric.
            if (txtbxComSFootRate.Text.Trim() == "")
              txtbxComSFootRate.Text = "0";
          }

          // Having neither tax type checked is reported first, before the missing property-value
          // message.
          if (!(chkbxResTaxes.Checked) && !(chkbxComTaxes.Checked))
          {
            RenmeLix.BasicUI.MessageBox.Show(this, CIResourceLoader.CreateString("msg_msg_NoTaxes", new string[]{Environment.NewLine}),
                                  CIResourceLoader.LoadString("msg_title_NoTaxes"), MessageBoxButtons.OK, MessageBoxIcon.Exclamation,
                                  MessageBoxDefaultButton.Button1, null, 0, true);

            wzdCImpacts.SelectedPage = wzdTaxes;
            return false;
          }

          if (bValidTax == false)
          {
            RenmeLix.BasicUI.MessageBox.Show(this, CIResourceLoader.CreateString("msg_msg_TaxesError", new string[]{Environment.NewLine}),
                                  CIResourceLoader.LoadString("msg_title_TaxesError"), MessageBoxButtons.OK, MessageBoxIcon.Exclamation,
                                  MessageBoxDefaultButton.Button1, null, 0, true);

            wzdCImpacts.SelectedPage = wzdTaxes;
            return false;
          }
        }

        return true;
      }
      catch (Exception exc)
      {
        CVError.ShowError(this, CIResourceLoader.LoadString("err_ValidateUserEntries"), exc);
      }

      return false;
    }

    /// <summary>
    /// Handles edits in a building-attribute combo. An attribute name becomes the tooltip, _sNONE
    /// clears it, and any other text is forced numeric. The caret is saved before the text is
    /// replaced and then restored, clamped to the new length. A caret at 5 in text cleaned down to
    /// 3 characters moves to 3.
    /// </summary>
    private void VerifyBuildingComboEdit(System.Windows.Forms.ComboBox theCombo)
    {
      int origSelStart = 0;

      if (this.Analysis.Layers[this.BuildingsLayer].Attributes.Contains(theCombo.Text))
        this.tooltipCommonImpactsWizard.SetToolTip(theCombo, theCombo.Text);
      else if (theCombo.Text == _sNONE)
        this.tooltipCommonImpactsWizard.SetToolTip(theCombo, "");
      else
      {
        this.tooltipCommonImpactsWizard.SetToolTip(theCombo, "");

        origSelStart = theCombo.SelectionStart;

        theCombo.Text = StringMod.ForceNumeric(theCombo.Text, true);
        
        if (theCombo.Text.Length < origSelStart)
          theCombo.SelectionStart = theCombo.Text.Length;
        else if (origSelStart >= 0)
          theCombo.SelectionStart = origSelStart;
      }
    }

    private void VerifyChartGenerated(bool bChartGenerated, string sIndicatorLookup)
    {
      this.VerifyChartGenerated(bChartGenerated, sIndicatorLookup, "");
    }

    /// <summary>
    /// Does nothing when the chart was generated. Otherwise it resolves the indicator's display
    /// name from resources, formatted with sItemName when one is given, and shows the no-chart
    /// message with that name.
    /// </summary>
    private void VerifyChartGenerated(bool bChartGenerated, string sIndicatorLookup, string sItemName)
    {
      if (!bChartGenerated)
      {
        string sIndicator = null;

        if (sItemName == "")
          sIndicator = CIResourceLoader.LoadString(sIndicatorLookup);
        else
          sIndicator = CIResourceLoader.CreateString(sIndicatorLookup, new string[]{sItemName});

        RenmeLix.BasicUI.MessageBox.Show(this, CIResourceLoader.CreateString("msg_msg_NoChart", new string[]{Environment.NewLine, sIndicator}),
                                    CIResourceLoader.LoadString("msg_title_NoChart"), MessageBoxButtons.OK, MessageBoxIcon.Asterisk,
                                    MessageBoxDefaultButton.Button1, null, 0, true);
      }
    }

    private void VerifyFormula(string sFormulaString, string sComponentName, ecv_ComponentType Type)
    {
      this.VerifyFormula(sFormulaString, sComponentName, Type, null);
    }

    /// <summary>
    /// Parses the formula with the analysis formula engine and verifies it into an error collector.
    /// For attribute formulas it first binds HostLayer to the "__layer" local variable. Any errors
    /// and warnings are gathered into one text under headings and thrown, so parse failures and
    /// verify findings reach the same error dialog.
    /// </summary>
    private void VerifyFormula(string sFormulaString, string sComponentName, ecv_ComponentType Type, ICVLayer HostLayer)
    {
      int iCtr = 1;
      int iErrorCtr = 0;
      string sErrFormula = "";
      string sComponentType = null;
      ICVFormulaErrorCollector ErrCollector = null;
      ICVFormula oFormula = null;

      try
      {
        ICVFormulaParser oParser = this._Analysis.FormulaEngine.CreateFormulaParser();
        ErrCollector = this._Analysis.FormulaEngine.CreateErrorCollector();
        oFormula = oParser.Parse(sFormulaString);

        if (Type == ecv_ComponentType.Attribute)
          oFormula.SetLocalVariable("__layer", HostLayer);

        oFormula.Verify(ErrCollector);

        // The total count decides whether a blank line follows a section. With one error and one
        // warning the total is 2, and since the counter is 1 and 1 < 2, each section gets a
        // trailing blank line.
        iErrorCtr = ErrCollector.Errors.Count + ErrCollector.Warnings.Count;

        if (ErrCollector.Errors.Count > 0)
        {
          sErrFormula = "Triggered Error(s):" + Environment.NewLine;

          foreach (CVFormulaVerifyException FormErr in ErrCollector.Errors)
          {
            sErrFormula += "(" + Convert.ToString(iCtr) + ") " + FormErr.Message + Environment.NewLine;
          }
          if (iCtr < iErrorCtr)
            sErrFormula += Environment.NewLine;
          iCtr += 1;
        }

        iCtr = 1;
        if (ErrCollector.Warnings.Count > 0)
        {
          sErrFormula += "Triggered Warning(s):" + Environment.NewLine;

          foreach (CVFormulaVerifyException FormErr in ErrCollector.Warnings)
          {
            sErrFormula += "(" + Convert.ToString(iCtr) + ") " + FormErr.Message + Environment.NewLine;
          }
          if (iCtr < iErrorCtr)
            sErrFormula += Environment.NewLine;
          iCtr += 1;
        }

        // Throwing here routes the collected messages through the catch below, so they are
        // reported the same way as an exception from the parser.
        if (sErrFormula != "")
        {
          sErrFormula = Environment.NewLine + sErrFormula;
          throw new Exception(sErrFormula);
        }
      }
      catch (Exception exc)
      {
        // Only Indicator and Layer types get a type label. For any other type the label passed to
        // the message stays null.
        if (Type == ecv_ComponentType.Indicator)
          sComponentType = "indicator";
        else if (Type == ecv_ComponentType.Layer)
          sComponentType = HostLayer.Name + " layer attribute";

        CVError.ShowError(this,
                          CIResourceLoader.CreateString("err_VerifyFormula", new string[]{sComponentType, sComponentName}),
                          exc);
      }
    }

    private void VerifyComboNumeric(System.Windows.Forms.ComboBox ctl)
    {
      this.VerifyComboNumeric(ctl, true);
    }

    /// <summary>
    /// Leaves the combo alone when it shows one of the assumption, indicator or attribute
    /// placeholder items. Any other text is forced numeric and the caret is restored, clamped to
    /// the new length.
    /// </summary>
    private void VerifyComboNumeric(System.Windows.Forms.ComboBox ctl, bool bIgnoreEmpty)
    {
      ArrayList oValueArray = new ArrayList();
      int origSelStart = 0;

      origSelStart = ctl.SelectionStart;

      if ((ctl.Text != CIResourceLoader.LoadString("str_p4_cboItemAssumption")) && 
        (ctl.Text != CIResourceLoader.LoadString("str_p4_cboItemIndicator")) &&
        (ctl.Text != CIResourceLoader.LoadString("str_p4_cboItemAttribute")))
      {
        ctl.Text = StringMod.ForceNumeric(ctl.Text, bIgnoreEmpty);

        if (ctl.Text.Length < origSelStart)
          ctl.SelectionStart = ctl.Text.Length;
        else if (origSelStart >= 0)
          ctl.SelectionStart = origSelStart;
      }
    }

    private void VerifyNumeric(System.Windows.Forms.TextBox ctl)
    {
      this.VerifyNumeric(ctl, true);
    }

    /// <summary>
    /// For a multiline box, each line split from the text is cleaned on its own and the box is
    /// rebuilt with a newline after every value, so the result ends with a newline. A single-line
    /// box is cleaned as a whole. The caret is then restored, clamped to the new length.
    /// </summary>
    private void VerifyNumeric(System.Windows.Forms.TextBox ctl, bool bIgnoreEmpty)
    {
      try
      {
        ArrayList oValueArray = new ArrayList();
        string sValue = null;
        int origSelStart = 0;

        origSelStart = ctl.SelectionStart;

        if (ctl.Multiline) 
        {
          foreach(string sOneValue in GUIHelper.SplitString(ctl.Text, true))
          {
            sValue = StringMod.ForceNumeric(sOneValue, bIgnoreEmpty);
            oValueArray.Add(sValue);
          }

          ctl.Text = "";
          foreach(string sOneValue in oValueArray)
          {
            ctl.Text += sOneValue + Environment.NewLine;
          }
        }
        else
          ctl.Text = StringMod.ForceNumeric(ctl.Text, bIgnoreEmpty);

        if (ctl.Text.Length < origSelStart)
          ctl.SelectionStart = ctl.Text.Length;
        else if (origSelStart >= 0)
          ctl.SelectionStart = origSelStart;
      }
      catch (Exception exc)
      {
        CVError.ShowError(this, CIResourceLoader.CreateString("err_VerifyNumeric", new string[]{ctl.Name}), exc);
      }
    }

    private static string[] _poiUnitsOptions = new string[] { "feet", "kilometers", "meters", "miles", "yards"};
    private static string[] _currencyUnitsOptions = new string[] { "dollars", "euros", "francs", "marks", "pesos", "pounds"};
    private static string[] _faUnitsOptions = new string[] { "square feet", "square meters"};
    /// <summary>
    /// These units are looked up in CVUnits.Instance when the class's static fields are
    /// initialized, so the array holds unit objects rather than names.
    /// </summary>
    private static ICVUnit[] _sensLandsUnitsOptions = new ICVUnit[] { CVUnits.Instance["feet"], CVUnits.Instance["meters"], CVUnits.Instance["miles"], CVUnits.Instance["kilometers"]};

    /// <summary>
    /// Returns a copy of the option list for a property key, so callers cannot change the shared
    /// static arrays. CurrencyUnits, SensitiveLandsProximity and unknown keys return null.
    /// </summary>
    public static object[] GetAllowableValues(string key)
    {
      switch (key)
      {
        case "POIUnits":
          return (object[])_poiUnitsOptions.Clone();
        case "CurrencyUnits":
          return null;
        case "FloorAreaUnits":
          return (object[])_faUnitsOptions.Clone();
        case "SensitiveLandsUnits":
          return (object[])_sensLandsUnitsOptions.Clone();
        case "SensitiveLandsProximity":
          return null;
      } 
      return null; 
    }

    /// <summary>
    /// Unit keys report string. The proximity key reports the runtime type of
    /// CILayerItem.DefaultBuffer, and unknown keys return null.
    /// </summary>
    public static Type GetAllowableType(string key)
    {
      switch (key)
      {
        case "POIUnits":
        case "CurrencyUnits":
        case "FloorAreaUnits":
        case "SensitiveLandsUnits":
          return typeof(string);
        case "SensitiveLandsProximity":
          return CILayerItem.DefaultBuffer.GetType();
      }
      return null;
    }

    /// <summary>
    /// Returns the localized label for a known key. An unknown key comes back unchanged as its own
    /// label.
    /// </summary>
    public static string GetPropertyLabel(string key)
    { 
      string sLabel = key;
      switch (key)
      {
        case "POIUnits":
          sLabel = CIResourceLoader.LoadString("str_propLbl_POIUnits");
          break;
        case "CurrencyUnits":
          sLabel = CIResourceLoader.LoadString("str_propLbl_CurrencyUnits");
          break;
        case "FloorAreaUnits":
          sLabel = CIResourceLoader.LoadString("str_propLbl_CommFAUnits");
          break;
        case "SensitiveLandsUnits":
          sLabel = CIResourceLoader.LoadString("str_propLbl_SensProxUnits");
          break;
        case "SensitiveLandsProximity":
          sLabel = CIResourceLoader.LoadString("str_propLbl_SensProxDist");
          break;
      }
      return sLabel; 
    }

    /// <summary>
    /// Gives each property's default as a string. The proximity default is the system buffer
    /// converted with ToString, and an unknown key gives an empty string.
    /// </summary>
    public static string GetDefaultValue(string key)
    {
      switch (key)
      {
        case "POIUnits":
          return _sDEFAULTUNITS;
        case "CurrencyUnits":
          return _sDEFAULTCURRENCYUNITS;
        case "FloorAreaUnits":
          return _sFLOORAREAUNITS_FEET;
        case "SensitiveLandsUnits":
          return CILayerItem.SystemUnits;
        case "SensitiveLandsProximity":
          return CILayerItem.SystemBuffer.ToString();
        default:
          return "";
      }
    }

    private delegate void SetTextCallback(string text);

    /// <summary>
    /// Opens the configuration dialog on _compConfig together with the current temporary flag. On
    /// OK it records the change and takes back the flag, and when the flag is true it replaces
    /// _compConfig with the dialog's clone. On cancel nothing changes. Errors are shown with their
    /// stack trace.
    /// </summary>
    private void btnModifyDefaults_Click(object sender, System.EventArgs e)
    {
      try
      {
        CICompConfiguration  theForm = new CICompConfiguration(_compConfig);

        theForm.TemporaryConfiguration = _tempConfig;
        if (theForm.ShowDialog() == DialogResult.OK)
        {
          _modifiedConfig = true;
          _tempConfig = theForm.TemporaryConfiguration;
          if (_tempConfig == true)
            _compConfig = theForm.ConfigurationClone;
        }
      }
      catch (Exception exc)
      {
        RenmeLix.BasicUI.MessageBox.Show(this, CIResourceLoader.LoadString("err_ComponentConfig"),
                                    "Componenet Configuration Error", MessageBoxButtons.OK,
                                    MessageBoxIcon.Error, MessageBoxDefaultButton.Button1,
                                    exc.StackTrace);
      }
    }
  }

  /// <summary>
  /// Four integer edges in the order left, top, right, bottom, the same layout as a Win32 RECT. The
  /// constructor takes them in that order.
  /// </summary>
  public struct tagRECT
  {
    public int left;
    public int top;
    public int right;
    public int bottom;

    public tagRECT(int l, int t, int r, int b)
    {
      left = l;
      right = r;
      top = t;
      bottom = b;
    }
  }

  // ChartProps class -- maintain tempory data about individual charts
  //
  internal class ChartProps
  {
    /// <summary>
    /// Whether this chart is included in the output. The constructor sets it to false, so a chart
    /// is off until Draw is set.
    /// </summary>
    private bool   _bDrawChart;
    private bool   _bSolidColor;
    private bool   _bItemCaptured;
    /// <summary>
    /// Starts at -1, together with solid colour set to true.
    /// </summary>
    private int    _iHatchStyle;
    private string _sChartName;
    private string _sIndicatorName;
    private string _sXLabel;
    private Color  _ItemColor;
    private string _sChartLookup;
    private string _sIndicatorLookup;

    public ChartProps(string sChartLookup, string sIndicatorLookup) : this(sChartLookup, sIndicatorLookup, "")
    {
    }

    /// <summary>
    /// Stores both lookup keys and resolves the display names once, formatting them with sTarget
    /// when it is not empty. The names cannot change afterwards. Appearance starts as solid blue
    /// with hatch -1, an empty axis label and drawing off.
    /// </summary>
    public ChartProps(string sChartLookup, string sIndicatorLookup, string sTarget)
    {
      _sChartLookup = sChartLookup;
      _sIndicatorLookup = sIndicatorLookup;

      if (sTarget == "")
      {
        _sChartName = CIResourceLoader.LoadString(this.ChartLookupName);
        _sIndicatorName = CIResourceLoader.LoadString(this.IndicatorLookupName);
      }
      else
      {
        _sChartName = CIResourceLoader.CreateString(this.ChartLookupName, new string[]{sTarget});
        _sIndicatorName = CIResourceLoader.CreateString(this.IndicatorLookupName, new string[]{sTarget});
      }

      _ItemColor = Color.Blue;
      _bSolidColor = true;
      _iHatchStyle = -1;
      _sXLabel = "";
      this.Draw = false;
    }

    public string ChartName
    {
      get {return _sChartName;}
    }

    public bool Draw
    {
      get	{return _bDrawChart;}
      set	{_bDrawChart = value;}
    }

    public string IndicatorName
    {
      get {return _sIndicatorName;}
    }

    public string ChartLookupName
    {
      get {return _sChartLookup;}
    }

    public string IndicatorLookupName
    {
      get {return _sIndicatorLookup;}
    }

    public Color ItemColor
    {
      get		{return _ItemColor;	}
      set		{_ItemColor = value;}
    }

    public string ItemLabel	
    {	
      get	{return _sXLabel;	 }
      set	{_sXLabel = value;}
    }

    public int ItemHatchStyle
    {
      get {return _iHatchStyle;	}
      set {_iHatchStyle = value;}
    }

    public bool ItemSolidColor
    {
      get	{return _bSolidColor;}
      set	{_bSolidColor = value;}
    }

    // Set by ReviewCICharts when the item settings above were taken from the chart's item.
    public bool ItemCaptured
    {
      get	{return _bItemCaptured;}
      set	{_bItemCaptured = value;}
    }
  } // end ChartProps
} // end namespace RenmeLix.CommonImpacts
