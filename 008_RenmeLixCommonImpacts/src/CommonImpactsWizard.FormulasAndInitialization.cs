/*
 * Builds the text of analysis formulas for the common-impacts wizard, then creates the assumptions
 * and charts that the chosen impacts need. The floor-area helpers turn the tool's floor-area
 * setting into either an attribute reference or a constant. GetFormulaString joins those pieces
 * with the chosen layer item, its where clause, the time-scope field and a unit conversion into
 * one expression for each impact key. InitializeAssumptions and InitializeCharts read the wizard's
 * tables and controls to decide what to create. Every method catches its own exceptions, shows an
 * error and carries on, and the formula builders return null when that happens.
 */
using System;
using System.Collections;
using System.ComponentModel;
using System.Windows.Forms;


using ESRI.ArcGIS.ADF;
using ESRI.ArcGIS.Geodatabase;
using ESRI.ArcGIS.Geometry;
using ESRI.ArcGIS.esriSystem;

namespace RenmeLix.CommonImpacts
{
	public partial class CommonImpactsWizard : System.Windows.Forms.Form
	{
		#region Formula-building methods
		/// <summary>
		/// Returns the per-building floor-area term: an attribute reference when the tool holds a
		/// negative floor-area value, otherwise that value as text.
		/// </summary>
		private string GetFAAttrFormulaElem()
		{
			try
			{
				string sElem = null;

				// A negative FloorAreaValue means floor area comes from an attribute; zero or more
				// is a per-building constant. For example, 2500 yields "2500", formatted with the
				// current culture.
				if (_CommonImpactsTool.FloorAreaValue < 0.0) // code for generating formula element using attribute
					sElem = "[ Attribute:" +
						this.BuildingsLayer + ":" + 
						((RenmeLix.Analysis.ICVAnalysisComponent)this._CommonImpactsTool.FloorArea).Name + " ]";
				else // code for generating formula element using constant value
					sElem = this._CommonImpactsTool.FloorAreaValue.ToString();

				return sElem;
			}
			catch(Exception err)
			{
				// The error is shown here and null is returned, so callers that concatenate the
				// result get empty text rather than an exception.
				RenmeLix.BasicUI.CVError.ShowError(this,
					CIResourceLoader.LoadString("err_GetFAAttrFormulaElem"),
					err);
			}
			return null;
		}

        /// <summary>
        /// Builds the layer-wide total, unlike GetFAAttrFormulaElem, which gives a per-building
        /// term. With an attribute it sums that attribute; with a constant it counts the buildings
        /// and multiplies. For a constant of 1200 on layer "Bldgs" it gives "Count( [ Layer:Bldgs
        /// ]" plus any time-scope text, then " ) * 1200".
        /// </summary>
        private string GetFAIndcFormulaElem()
		{
			try
			{
				string sElem = null;

				if (_CommonImpactsTool.FloorAreaValue < 0.0) // code for generating formula element using attribute
				{
					sElem = "[ Attribute:" +
						this.BuildingsLayer + ":" + 
						((RenmeLix.Analysis.ICVAnalysisComponent)this._CommonImpactsTool.FloorArea).Name + " ]";

					// Check for Time Scope
					sElem = ValidateTimeScope(sElem, this.BuildingsLayer);

					// add sum statement
					sElem = "Sum( " + sElem + " )";
				} 
				else // code for generating formula element using constant value
				{
					// The Count call is left open so that the text ValidateTimeScope returns lands
					// inside the parentheses; the next statements close it.
					sElem = "Count( [ Layer:" +
						this.BuildingsLayer + " ]";

					// Check for Time Scope
					sElem = ValidateTimeScope(sElem, this.BuildingsLayer);
					sElem = sElem + " ) * " + this._CommonImpactsTool.FloorAreaValue.ToString();
				}
				return sElem;
			}
			catch(Exception err)
			{
				RenmeLix.BasicUI.CVError.ShowError(this,
					CIResourceLoader.LoadString("err_GetFAIndcFormulaElem"),
					err);
			}
			return null;
		}

		/// <summary>
		/// Convenience overload that never adds the building-use guard.
		/// </summary>
		private string GetFormulaString(string sAttributeLookup, CILayerItem currItem, string sElemConversion, string sLookupAttribute)
		{
			return GetFormulaString(sAttributeLookup, currItem, sElemConversion, sLookupAttribute, false);
		}
		
		private string GetFormulaString(string sAttributeLookup, CILayerItem currItem, string sElemConversion)
		{
			// Callers without a lookup attribute get "0"; only the IMPACTSLAND branch reads it.
			string sLookupAttribute = "0";
			return GetFormulaString(sAttributeLookup, currItem, sElemConversion, sLookupAttribute, false);
		}

		/// <summary>
		/// This method does the layering impact needs assessment calculations for
		/// each of the checked items.
		/// </summary>
		private string GetFormulaString(string sAttributeLookup, CILayerItem currItem, string sElemConversion, string sLookupAttribute, bool bCheckBuildingUse )
		{
			try
			{
				string sElem = null;
				string sFAFormulaElem = null;
				string sDUFormulaElem = null;

				// Both building terms are computed up front for every key, because IMPACTSLAND,
				// PROXPOI, the tax branches and the final building-use guard all embed them.
				sDUFormulaElem = this.GetDUAttrFormulaElem();
				
				sFAFormulaElem = this.GetFAAttrFormulaElem();

				// Branches are chosen by exact match on the resource key; a key matching none
				// leaves sElem null.
				if (sAttributeLookup == "str_attribute_AREASLAND")
				{
					sElem = "OverlapArea( [ Layer:" + currItem.ItemName + " ]";

					// A non-blank where clause is used as is, ANDed with the time-scope field
					// equal to 1 when the layer has that field. Only a blank clause falls back to
					// ValidateTimeScope.
					if (currItem.ItemWhereClause.Trim() != "")
					{
						if (this.Analysis.Layers[currItem.ItemName].Attributes.Contains(_sFIELDNAME_TIMESCOPEBUILT))
							sElem += ", Where( ( " + currItem.ItemWhereClause + " ) And ( [ Attribute:" + currItem.ItemName + ":" + _sFIELDNAME_TIMESCOPEBUILT + " ] = 1 ) ) )";
						else
							sElem += ", Where( " + currItem.ItemWhereClause + " ) )";
					}
					else
					{
						sElem = ValidateTimeScope(sElem, currItem.ItemName) + " )";
					}

					// This branch always replaces the caller's conversion with a conversion from
					// the layer's area units to acres.
					sElemConversion = " * [ Conversion: " + RenmeLix.Analysis.CVFormulaHelper.GetAreaUnits(currItem.ItemLayer) + " to acres ]";
					sElem = "( " + sElem + sElemConversion + " )";
				}
				else if (sAttributeLookup == "str_attribute_IMPACTSLAND")
				{
					// Yields the lookup attribute only for buildings with at least 0.5 dwelling
					// units or positive floor area, and, when the buildings layer has the
					// time-scope field, only when it is 1; other buildings yield 0. Without the
					// field the text reads "If ( ( ( DU >= 0.5 ) Or ( FA > 0 ) ) ),Then ( [
					// Attribute:X ] ), Else ( 0 ) )".
					sElem = "If ( " + 
						"( ( ( " + sDUFormulaElem + " >= 0.5 ) Or ( " + sFAFormulaElem + " > 0 ) )";						

					// We should be looking at the Buildings layer
					if (this.Analysis.Layers[BuildingsLayer].Attributes.Contains(_sFIELDNAME_TIMESCOPEBUILT))
						sElem += " And ( [ Attribute:" + _sFIELDNAME_TIMESCOPEBUILT + " ] = 1 ) )";
					else
						sElem += " )";

					sElem += ",";
					sElem += "Then ( [ Attribute:" + sLookupAttribute + " ] ), Else ( 0 ) )";
				}
				else if (sAttributeLookup == "str_attribute_OVERLAPAREA" || 
					     sAttributeLookup == "str_attribute_LENGTHDEV" ||
					     sAttributeLookup == "str_attribute_LENGTHSLAND")
				{
					// Same OverlapArea construction as the AREASLAND branch, shared by three keys.
					sElem = "OverlapArea( [ Layer:" + currItem.ItemName + " ]";
					if (currItem.ItemWhereClause.Trim() != "")
					{
						if (this.Analysis.Layers[currItem.ItemName].Attributes.Contains(_sFIELDNAME_TIMESCOPEBUILT))
							sElem = sElem + ", Where( ( " + currItem.ItemWhereClause + " ) And ( [ Attribute:" + currItem.ItemName + ":" + _sFIELDNAME_TIMESCOPEBUILT + " ] = 1 ) ) )";
						else
							sElem = sElem + ", Where( " + currItem.ItemWhereClause + " ) )";
					}
					else
					{
						sElem = ValidateTimeScope(sElem, currItem.ItemName) + " )";
					}

					// Only OVERLAPAREA forces an acre conversion; the two length keys keep
					// whatever conversion the caller passed.
					if (sAttributeLookup == "str_attribute_OVERLAPAREA")
						sElemConversion = " * [ Conversion: " + RenmeLix.Analysis.CVFormulaHelper.GetAreaUnits(currItem.ItemLayer) + " to acres ]";

					// The term is wrapped only when a conversion is present. A null conversion
					// still passes this test and concatenates as empty text.
					if (sElemConversion != "")
						sElem = "( " + sElem + sElemConversion + " )";
				}
				else if (sAttributeLookup == "str_attribute_OVERLAPSITES")
				{
					// Counts features of the item layer whose minimum distance to the impact
					// layer's shapes, after conversion, is within the buffer. With no where clause
					// and no time-scope field the result is "Count( [ Layer:S ], Where( (
					// MinDistance( [ Attribute:I:Shape ] )conv <= 500 ) ) )".
					sElem = "Count( [ Layer:" + currItem.ItemName + " ], ";
					sElem = sElem + "Where( ( MinDistance( [ Attribute:" + currItem.ImpactLayerName + ":Shape ] )" + sElemConversion + " <= " + currItem.Buffer.ToString() + " )";

					if (currItem.ItemWhereClause.Trim() != "")
					{
						if (this.Analysis.Layers[currItem.ItemName].Attributes.Contains(_sFIELDNAME_TIMESCOPEBUILT))
							sElem = sElem + " And ( " + currItem.ItemWhereClause + " ) And ( [ Attribute:" + currItem.ItemName + ":" + _sFIELDNAME_TIMESCOPEBUILT + " ] = 1 ) ) )";
						else
							sElem = sElem + " And ( " + currItem.ItemWhereClause + " ) ) )";
					}
					else
					{
						// This branch checks for the time-scope field itself instead of calling
						// ValidateTimeScope, so the filter lands inside the Where.
						if (this.Analysis.Layers[currItem.ItemName].Attributes.Contains(_sFIELDNAME_TIMESCOPEBUILT))
							sElem = sElem + " And ( [ Attribute:" + currItem.ItemName + ":" + _sFIELDNAME_TIMESCOPEBUILT + " ] = 1 ) ) )";
						else
							sElem = sElem + " ) )";
					}
				}
				else if (sAttributeLookup == "str_attribute_BUILDINGIMPACTS")
				{
					// Yields 1 when the nearest qualifying feature of the item layer is within the
					// buffer after conversion, otherwise 0.
					sElem = "If( ( ( MinDistance( [ Layer:" + currItem.ItemName + " ]";

					if (currItem.ItemWhereClause.Trim() != "")
					{
						if (this.Analysis.Layers[currItem.ItemName].Attributes.Contains(_sFIELDNAME_TIMESCOPEBUILT))
							sElem = sElem + ", Where( ( " + currItem.ItemWhereClause + " ) And ( [ Attribute:" + currItem.ItemName + ":" + _sFIELDNAME_TIMESCOPEBUILT + " ] = 1 ) ) ) )";
						else
							sElem = sElem + ", Where( " + currItem.ItemWhereClause + " ) ) )";
					}
					else
					{
						sElem = ValidateTimeScope(sElem, currItem.ItemName) + " ) )";
					}

					// The conversion multiplies the distance before it is compared, so the buffer
					// must be in the converted units.
					sElem = sElem + sElemConversion + " <= " + currItem.Buffer.ToString() + " ), Then( 1 ), Else( 0 ) )";					
				}
				else if (sAttributeLookup == "str_attribute_PROXPOI")
				{
					// Distance to the nearest qualifying point of interest.
					sElem = "MinDistance( [ Layer:" + currItem.ItemName + " ]";

					if (currItem.ItemWhereClause.Trim() != "")
					{
						sElem += ", Where( ";

						if (this.Analysis.Layers[currItem.ItemName].Attributes.Contains(_sFIELDNAME_TIMESCOPEBUILT))
							sElem = sElem + "( " + currItem.ItemWhereClause + " ) And ( [ Attribute:" + currItem.ItemName + ":" + _sFIELDNAME_TIMESCOPEBUILT + " ] = 1 ) ) )";
						else
							sElem = sElem + currItem.ItemWhereClause + " ) )";
					}
					else
					{
						sElem = ValidateTimeScope(sElem, currItem.ItemName) + " )";
					}
					
					// Weighting the converted distance by the dwelling-unit term ties the
					// proximity value to the number of households.
					sElem = "( " + sElem + sElemConversion + " ) * " + sDUFormulaElem;
				}
				else if (sAttributeLookup == "str_attribute_COMFATAX")
				{
					// Commercial tax is the assumed usage rate times the per-building floor area.
					sElem = "[ Assumption:" + CIResourceLoader.LoadString("str_assumption_TAXES_COMUSAGERATE") + " ]" +
						" * " + sFAFormulaElem;
				}
				else if (sAttributeLookup == "str_attribute_TOTALRESTAX")
				{
					string rtMillageRate    = null;
					string rtResValue  = null;
					string strResValue = null;

					rtMillageRate = "[ Assumption:" + CIResourceLoader.LoadString("str_assumption_TAXES_RESMILLAGERATE") + " ]";

					// Verify if the user wants to indicator/expression or attribute
					// OR just leave the default Assumption compliant with the Requirement Text
					strResValue = this.cboResPropertyValue.Text;
					
					// Only the first 11 characters are compared, which is the length of every
					// accepted prefix. Text shorter than 11 characters can never match and falls
					// to the default assumption.
					if (strResValue.Length > 11)
						strResValue = strResValue.Substring(0, 11) ;

					// Accepts a typed or chosen attribute, assumption or indicator reference, with
					// or without a space after the bracket. For example, "[ Attribute:Bldgs:Value
					// ]" is used verbatim.
					if (strResValue == "[ Attribute" || strResValue == "[Attribute:" || 
						strResValue == "[ Assumptio" || strResValue == "[Assumption" ||
						strResValue == "[ Indicator" || strResValue == "[Indicator:")
						rtResValue = this.cboResPropertyValue.Text.Trim();
					else
						rtResValue = "[ Assumption:" + CIResourceLoader.LoadString("str_assumption_TAXES_RESPROPVALUE") + " ]";

					// A millage rate is tax per 1,000 of property value, hence the division by
					// 1000.
					sElem = "( " + rtMillageRate + " * " + rtResValue + " * " + sDUFormulaElem + " ) / 1000";
				}

				// The optional guard zeroes the whole element for buildings that have neither
				// dwelling units (at least 0.5) nor floor area.
				if (bCheckBuildingUse)
				{
					sElem = "If ( ( ( " + sDUFormulaElem + " >= 0.5 ) Or ( " + sFAFormulaElem + " > 0 ) ), Then ( " + sElem + " ), Else ( 0 ) )";
				}

				return sElem;
			}
			catch(Exception err)
			{
				// The message names the item whose formula failed, and null is returned to the
				// caller.
				RenmeLix.BasicUI.CVError.ShowError(this,
					CIResourceLoader.CreateString("err_GetFormulaString", new string[] { currItem.ItemName }),
					err);
			}
			return null;
		}
		#endregion
		

		/// <summary>
		/// Makes sure the common-impacts category exists, then generates each required assumption
		/// from the component configuration.
		/// </summary>
		private void InitializeAssumptions()
		{
			try
			{				
				bool bAssumptionIsDiscrete = false;
				RenmeLix.Analysis.ecv_RangeType minimumRange = RenmeLix.Analysis.ecv_RangeType.Continuous;
				
                string strCategory = null;
				string strDescription = null;
				string strAssumptionName = null;
				string description = "";

				strCategory = CIResourceLoader.LoadString("str_CommonImpactsCategory");
				// The name returned by NewCategory is used from here on, in place of the resource
				// string.
				if (!this.Analysis.Categories.Contains(strCategory))
					strCategory = this.Analysis.Categories.NewCategory(strCategory);

				strDescription = CIResourceLoader.LoadString("str_assumption_Description");
				minimumRange = RenmeLix.Analysis.ecv_RangeType.Continuous;
				bAssumptionIsDiscrete = false;

				// Only required properties are generated. Every assumption is created as
				// continuous and not discrete.
				foreach (CIAssumptionProperty prop in _compConfig.AssumptionProperties)
				{
					if (prop.Required == true)
					{
						strAssumptionName = prop.Name;
                        description = prop.Description;
                        // A missing description gives an empty one rather than the resource
                        // default loaded above.
                        if (!string.IsNullOrEmpty(description))
                        {
                          strDescription = description;
                        }
                        else
                        {
                          strDescription = "";
                        }
						
						// Assumptions that already exist are kept unless the configuration was
						// modified, in which case each required one is generated again.
						if (!this.Analysis.Assumptions.Contains(strAssumptionName) || _modifiedConfig)
							GenerateAssumption(prop.Key, prop.Parameters, minimumRange, bAssumptionIsDiscrete, strCategory, strDescription);
					}
				}
				
				// The progress bar and wait cursor are shown again after generation; the error
				// path also restores the wait cursor.
				RenmeLix.BasicUI.ProgressBar.ShowIfOpen();
				RenmeLix.BasicUI.WaitCursor.Show();
			}
			catch(Exception err)
			{
				RenmeLix.BasicUI.CVError.ShowError(this,
					CIResourceLoader.LoadString("err_InitializeAssumptions"),
					err);
				RenmeLix.BasicUI.WaitCursor.Show();
			}
		}

		/// <summary>
		/// Generates one chart for each enabled impact, then the sensitive-lands,
		/// points-of-interest and tax charts that the wizard's selections call for.
		/// </summary>
		private void InitializeCharts()
		{
			try
			{
				bool bChartGenerated = false;
				string commonImpactName = null;

				ArrayList workingReqIndicators = new ArrayList();
				// Maps each localized name back to its key. Two keys with the same localized text
				// make Add throw, which ends all chart generation in the catch block.
				Hashtable translateReqIndicators = new Hashtable();
				
				string localizedName = null;
				foreach (string commonimpactKey in _htReqIndicators.Keys)
				{
					commonImpactName = commonimpactKey;
					localizedName = CIResourceLoader.LoadString(commonimpactKey);
					workingReqIndicators.Add(localizedName);
					translateReqIndicators.Add(localizedName, commonimpactKey);
				}
				// Sorting by localized name sets the order in which the charts are created.
				workingReqIndicators.Sort(new StringComparer());

				foreach (string item in workingReqIndicators)
				{
					localizedName = item;
					commonImpactName = Convert.ToString(translateReqIndicators[item]);
					// Keys whose value in the table is false are skipped. Each enabled key maps to
					// its own chart constant and is also passed as the chart's name key.
					if (Convert.ToBoolean(_htReqIndicators[commonImpactName]) == true)
					{
						if (commonImpactName == "str_commonimpact_COMENERGYUSAGE")
							bChartGenerated = GenerateChart(_sCHART_COMENERGYUSAGE, "str_commonimpact_COMENERGYUSAGE");
						else if (commonImpactName == "str_commonimpact_TOTALFLOORAREA")
							bChartGenerated = GenerateChart(_sCHART_TOTALFLOORAREA, "str_commonimpact_TOTALFLOORAREA");
						else if (commonImpactName == "str_commonimpact_COMMERCIALJOBS")
							bChartGenerated = GenerateChart(_sCHART_COMMERCIALJOBS, "str_commonimpact_COMMERCIALJOBS");
						else if (commonImpactName == "str_commonimpact_JOBSHOUSINGRATIO")
							bChartGenerated = GenerateChart(_sCHART_JOBSHOUSINGRATIO, "str_commonimpact_JOBSHOUSINGRATIO");
						else if (commonImpactName == "str_commonimpact_POLLUTION_CO")
							bChartGenerated = GenerateChart(_sCHART_POLLUTION_CO, "str_commonimpact_POLLUTION_CO");
						else if (commonImpactName == "str_commonimpact_POLLUTION_CO2")
							bChartGenerated = GenerateChart(_sCHART_POLLUTION_CO2, "str_commonimpact_POLLUTION_CO2");
						else if (commonImpactName == "str_commonimpact_POLLUTION_HYDROCARBON")
							bChartGenerated = GenerateChart(_sCHART_POLLUTION_HYDROCARBON, "str_commonimpact_POLLUTION_HYDROCARBON");
						else if (commonImpactName == "str_commonimpact_POLLUTION_NO")
							bChartGenerated = GenerateChart(_sCHART_POLLUTION_NO, "str_commonimpact_POLLUTION_NO");
						else if (commonImpactName == "str_commonimpact_LABORFORCE")
							bChartGenerated = GenerateChart(_sCHART_LABORFORCE, "str_commonimpact_LABORFORCE");
						else if (commonImpactName == "str_commonimpact_SCHOOLKIDS")
							bChartGenerated = GenerateChart(_sCHART_SCHOOLKIDS, "str_commonimpact_SCHOOLKIDS");
						else if (commonImpactName == "str_commonimpact_POPULATION")
							bChartGenerated = GenerateChart(_sCHART_POPULATION, "str_commonimpact_POPULATION");
						else if (commonImpactName == "str_commonimpact_RESENERGYUSAGE")
							bChartGenerated = GenerateChart(_sCHART_RESENERGYUSAGE, "str_commonimpact_RESENERGYUSAGE");
						else if (commonImpactName == "str_commonimpact_RESWATERUSAGE")
							bChartGenerated = GenerateChart(_sCHART_RESWATERUSAGE, "str_commonimpact_RESWATERUSAGE");
						else if (commonImpactName == "str_commonimpact_VEHICLETRIPS")
							bChartGenerated = GenerateChart(_sCHART_VEHICLETRIPS, "str_commonimpact_VEHICLETRIPS");
						else if (commonImpactName == "str_commonimpact_RESDWELLINGUNITS")
							bChartGenerated = GenerateChart(_sCHART_RESDWELLINGUNITS, "str_commonimpact_RESDWELLINGUNITS");

						// The result of the branch above is checked under the impact's key.
						VerifyChartGenerated(bChartGenerated, commonImpactName);
					}
				}				
				
				// The buildings layer comes from the analysis when an existing layer is used,
				// otherwise from the object behind the selected combo item.
				if (Convert.ToBoolean(_htCommonImpacts[_sCUSTOM_SENSITIVELANDS]) == true)
				{
					RenmeLix.Analysis.ICVLayer cbLayer = null;
					if (this.rdoUseExistingLayer.Checked)
						cbLayer = (RenmeLix.Analysis.ICVLayer)this.Analysis.Layers[this.BuildingsLayer];
					else 
						cbLayer = (RenmeLix.Analysis.ICVLayer)(((ObjectComboItem)this.cboBldgsLayer.SelectedItem).Object);

					// The buildings geometry decides the charts. Point gives building proximity.
					// Polyline gives sites and development proximity, depending on the selected
					// land types. Polygon gives sites, reaches and areas. Any other geometry adds
					// nothing.
					switch (cbLayer.GeometryType)
					{
						case RenmeLix.Analysis.ecv_GeometryType.Point:
							bChartGenerated = GenerateChart(_sCHART_SLAND_BLDGPROX, "str_commonimpact_SLAND_BLDGPROX");
							VerifyChartGenerated(bChartGenerated, "str_commonimpact_SLAND_BLDGPROX");
							break;
						case RenmeLix.Analysis.ecv_GeometryType.Polyline:
							if (Convert.ToBoolean(_htSLandTypes[_sPOINT]) == true)
							{
								bChartGenerated = GenerateChart(_sCHART_SLAND_SITES, "str_commonimpact_SLAND_SITES");
								VerifyChartGenerated(bChartGenerated, "str_commonimpact_SLAND_SITES");
							}
							if (Convert.ToBoolean(_htSLandTypes[_sPOLY]) == true)
							{
								bChartGenerated = GenerateChart(_sCHART_SLAND_DEVPROX, "str_commonimpact_SLAND_DEVPROX");
								VerifyChartGenerated(bChartGenerated, "str_commonimpact_SLAND_DEVPROX");
							}
							break;
						case RenmeLix.Analysis.ecv_GeometryType.Polygon:
							if (Convert.ToBoolean(_htSLandTypes[_sPOINT]) == true)
							{
								bChartGenerated = GenerateChart(_sCHART_SLAND_SITES, "str_commonimpact_SLAND_SITES");
								VerifyChartGenerated(bChartGenerated, "str_commonimpact_SLAND_SITES");
							}

							if (Convert.ToBoolean(_htSLandTypes[_sLINE]) == true)
							{
								bChartGenerated = GenerateChart(_sCHART_SLAND_REACHES, "str_commonimpact_SLAND_REACHES");
								VerifyChartGenerated(bChartGenerated, "str_commonimpact_SLAND_REACHES");
							}

							if (Convert.ToBoolean(_htSLandTypes[_sPOLY]) == true)
							{
								bChartGenerated = GenerateChart(_sCHART_SLAND_AREAS, "str_commonimpact_SLAND_AREAS");
								VerifyChartGenerated(bChartGenerated, "str_commonimpact_SLAND_AREAS");
							}
							break;
					}
				}
				
				// One average-proximity chart is created for each checked point-of-interest layer,
				// named after that layer.
				if (Convert.ToBoolean(_htCommonImpacts[_sCUSTOM_POINTSOFINTEREST]) == true)
				{
					foreach (CILayerItem item in _colLyrs_POI)
					{
						if (item.Checked == true)
						{
							bChartGenerated = GenerateChart(_sCHART_PROXPOIAVG, "str_commonimpact_PROXPOIAVG", item.ItemName);
                            VerifyChartGenerated(bChartGenerated, "str_commonimpact_PROXPOIAVG", item.ItemName);
						}
					}
				}

				if (Convert.ToBoolean(_htCommonImpacts[_sCUSTOM_TAXREVENUE]) == true)
				{
					// Each tax chart needs both its checkbox and a nonzero matching building
					// value: dwelling units for residential, floor area for commercial.
					if ( (this.chkbxResTaxes.Checked == true) & (this._dDwellingUnitsValue != 0) )
					{
						bChartGenerated = GenerateChart(_sCHART_TOTALRESTAX, "str_commonimpact_TOTALRESTAX");
						VerifyChartGenerated(bChartGenerated, "str_commonimpact_TOTALRESTAX");
					}

					if ( (this.chkbxComTaxes.Checked == true) && (this._dFloorAreaValue != 0) )
					{
						bChartGenerated = GenerateChart(_sCHART_TOTALCOMTAX, "str_commonimpact_TOTALCOMTAX");
						VerifyChartGenerated(bChartGenerated, "str_commonimpact_TOTALCOMTAX");
					}
				}
				
				// The progress bar and wait cursor are shown again once all charts are done, and
				// the wait cursor is also shown after an error.
				RenmeLix.BasicUI.ProgressBar.ShowIfOpen();
				RenmeLix.BasicUI.WaitCursor.Show();
			}
			catch(Exception err)
			{
				RenmeLix.BasicUI.CVError.ShowError(this,
					CIResourceLoader.LoadString("err_InitializeCharts"),
					err);
				RenmeLix.BasicUI.WaitCursor.Show();
			}
		}
	}
}
