/*
 * Builds the formula text and analysis components that the allocation wizard writes into the
 * analysis, and removes them again. CreateIndicatorFormulaString turns either the saved
 * `_allocator5Settings` (for an existing, unmodified allocation) or the current form controls into
 * one `Allocate5(...)` formula whose argument list depends on the table, land-use-specific and
 * subregion choices. CreateSummaryIndicators and CreateClassificationIndicators reuse or create
 * indicators by name and give them formulas. CreateRandomnessAssumption finds or creates the
 * assumption that the formula references by name. DeleteAllocator5Components collects attributes,
 * indicators, assumptions and a category, and deletes them only after the user confirms. All of
 * these share the wizard's fields and controls, chiefly `cmbAllocationLayers.Text`,
 * `allocationExists` and `_allocator5Settings`.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Diagnostics;
using System.Windows.Forms;
using RenmeLix.Analysis;
using RenmeLix.Utility;
using ESRI.ArcGIS.Geodatabase;
using ProgressBar = RenmeLix.BasicUI.ProgressBar;

namespace RenmeLix.Allocator5
{
    public partial class Allocator5Wizard : Form
    {
        /// <summary>
        /// Creates the formula-String for the Allocator 5 Indicator based on the settings
        /// currently selected in the Allocator 5 dialog.
        /// </summary>
        /// <returns>A string representing the full formula of the Allocator 5 indicator.</returns>
        private string CreateIndicatorFormulaString()
        {
            // Every piece starts empty or false, so a branch below that does not set a value
            // leaves an empty name in the formula rather than failing.
            string capacityTableName = string.Empty;
            string desirabilityTableName = string.Empty;
            string landUseTableName = string.Empty;
            string growthTableName = string.Empty;
            string aggregationTableName = string.Empty;
            string growthAmountField = string.Empty;
            string subregionField = string.Empty;
            string candidateLayerName = string.Empty;
            string candidateLandUseField = string.Empty;
            string capacityField = string.Empty;
            string desirabilityField = string.Empty;
            string landUseField = string.Empty;
            bool aggregateLUs = false;
            bool allocatorAssignsLUs = false;
            bool virtualParcelsLandUsesCompete = false;
            // aNumber holds the cycle count, which is written near the end of the formula after
            // the assumption reference. It starts at 1 but is always overwritten below.
            int aNumber = 1;
            Dictionary<string, string> capacityShortCodesByLandUse = new Dictionary<string, string>();
            Dictionary<string, string> desirabilityShortCodesByLandUse = new Dictionary<string, string>();
            Dictionary<string, string> growthShortCodesByLandUse = new Dictionary<string, string>();

            // An existing allocation keeps its saved cycle count; a new one asks GetCycles.
            if (allocationExists)
            {
                aNumber = _allocator5Settings.Cycles;
            }
            else
            {
                aNumber = GetCycles();
            }

            // The formula opens with a comment line that starts with an apostrophe, followed by
            // two line breaks. Then comes the opening of the Allocate5 call and its layer
            // reference, which are closed by the "]," below.
            string indicatorFormula = "' This formula was automatically created by the Allocator 5 Wizard, and should only be changed by using that wizard.  Editing this formula yourself is not recommended." + Environment.NewLine + Environment.NewLine;
            indicatorFormula += "Allocate5([Layer:" + cmbAllocationLayers.Text;
            // With ActiveScenarioOnly, the layer reference gains the active map name. For example,
            // layer Parcels and map S1 give "[Layer:Parcels:S1],".
            if (_allocator5Settings.ActiveScenarioOnly)
            {
                indicatorFormula += ":" + _analysis.ActiveMapName;
            }
            indicatorFormula += "],";

            // A saved allocation that was not changed in the wizard is rebuilt from the stored
            // settings, with field names passed through GetAliasName. A new or modified allocation
            // takes its names straight from the combo boxes and check boxes instead.
            if (allocationExists && !existingAllocationModified)
            {
                // Need to find the specific aliases for the table and attribute names.
                if (_allocator5Settings.TableCollection.ContainsKey("Capacity"))
                {
                    // Each TableCollection key is optional; a missing key leaves that table name
                    // empty.
                    capacityTableName = _allocator5Settings.TableCollection["Capacity"].Name;
                }
                if (_allocator5Settings.TableCollection.ContainsKey("Desirability"))
                {
                    desirabilityTableName = _allocator5Settings.TableCollection["Desirability"].Name;
                }
                if (_allocator5Settings.TableCollection.ContainsKey("LandUse"))
                {
                    landUseTableName = _allocator5Settings.TableCollection["LandUse"].Name;
                }
                if (_allocator5Settings.TableCollection.ContainsKey("Growth"))
                {
                    growthTableName = _allocator5Settings.TableCollection["Growth"].Name;
                }
                else
                {
                    // Without a "Growth" entry in the collection, the growth table name falls back
                    // to the GrowthTable setting.
                    growthTableName = _allocator5Settings.GrowthTable;
                }
                if (_allocator5Settings.TableCollection.ContainsKey("Aggregation"))
                {
                    aggregationTableName = _allocator5Settings.TableCollection["Aggregation"].Name;
                }

                // Growth-table and candidate-layer fields are resolved with their table name as
                // the second argument. The one-argument form is used for the other attributes.
                growthAmountField = GetAliasName(_allocator5Settings.GrowthTableGrowthAttribute, growthTableName);
                subregionField = GetAliasName(_allocator5Settings.GrowthTableSubregionAttribute, growthTableName);
                candidateLayerName = _allocator5Settings.AssignLUsTable;
                candidateLandUseField = GetAliasName(_allocator5Settings.AssignLUsAttribute, candidateLayerName);
                aggregateLUs = _allocator5Settings.AggregateLUs;
                allocatorAssignsLUs = _allocator5Settings.AllocatorAssignsLUs;
                virtualParcelsLandUsesCompete = _allocator5Settings.VirtualParcelsLandUsesCompete;
                // Single capacity and desirability fields are read only when tables are not used.
                // They come from the entry keyed by the empty string in CapacityAttributes and
                // DesirabilityAttributes.
                if (!_allocator5Settings.UseTables)
                {
                    if (_allocator5Settings.LandUseSpecific)
                    {
                        // Land-use-specific without subregions and without allocator-assigned land
                        // uses needs the land use field plus single capacity and desirability
                        // fields. With subregions (but still not allocator-assigned), only the
                        // land use field is needed. When the allocator assigns land uses, none of
                        // the three is set here.
                        if (!(_allocator5Settings.UseSubregions) && !(_allocator5Settings.AllocatorAssignsLUs))
                        {
                            landUseField = GetAliasName(_allocator5Settings.AllocationLayerLandUseAttribute);
                            capacityField = GetAliasName(_allocator5Settings.CapacityAttributes[string.Empty]);
                            desirabilityField = GetAliasName(_allocator5Settings.DesirabilityAttributes[string.Empty]);
                        }
                        else if (!(_allocator5Settings.AllocatorAssignsLUs))
                        {
                            landUseField = GetAliasName(_allocator5Settings.AllocationLayerLandUseAttribute);
                        }
                    }
                    else
                    {
                        capacityField = GetAliasName(_allocator5Settings.CapacityAttributes[string.Empty]);
                        desirabilityField = GetAliasName(_allocator5Settings.DesirabilityAttributes[string.Empty]);
                    }
                }
                // The per-land-use maps are rebuilt with each attribute name replaced by its
                // alias, keyed by land use. Growth aliases are resolved against the growth table.
                capacityShortCodesByLandUse = new Dictionary<string, string>();
                foreach (KeyValuePair<string, string> kvp in _allocator5Settings.CapacityAttributes)
                {
                    capacityShortCodesByLandUse[kvp.Key] = GetAliasName(kvp.Value);
                }
                desirabilityShortCodesByLandUse = new Dictionary<string, string>();
                foreach (KeyValuePair<string, string> kvp in _allocator5Settings.DesirabilityAttributes)
                {
                    desirabilityShortCodesByLandUse[kvp.Key] = GetAliasName(kvp.Value);
                }
                growthShortCodesByLandUse = new Dictionary<string, string>();
                foreach (KeyValuePair<string, string> kvp in _allocator5Settings.GrowthAttributesByLandUse)
                {
                    growthShortCodesByLandUse[kvp.Key] = GetAliasName(kvp.Value, growthTableName);
                }
            }
            else
            {
                // In table mode the table names come from the table combo boxes, except the growth
                // table name, which is still taken from the settings collection when present.
                if (_allocator5Settings.UseTables)
                {
                    capacityTableName = cmbCapacityTable.Text;
                    desirabilityTableName = cmbDesirabilityTable.Text;
                    landUseTableName = cmbLandUseTable.Text;
                    if (_allocator5Settings.TableCollection.ContainsKey("Growth"))
                    {
                        growthTableName = _allocator5Settings.TableCollection["Growth"].Name;
                    }
                    aggregationTableName = cmbAggregationTable.Text;
                }
                else if (_allocator5Settings.LandUseSpecific && _allocator5Settings.UseSubregions)
                {
                    // The two subregion combinations read their growth table and subregion field
                    // from different sets of combo boxes. Only the not-land-use-specific set also
                    // supplies a single growth amount field.
                    growthTableName = cmbGrowthTableLuSubs.Text;
                    subregionField = cmbSubregionAttributeLuSubs.Text;
                }
                else if (!(_allocator5Settings.LandUseSpecific) && _allocator5Settings.UseSubregions)
                {
                    growthTableName = cmbSubregionGrowthTable.Text;
                    growthAmountField = cmbGrowthTableGrowthAttribute.Text;
                    subregionField = cmbGrowthTableSubregionAttribute.Text;
                }
                // These names are read from the controls whatever the mode; the branches below
                // decide which of them reach the formula.
                candidateLayerName = cmbContainingTable.Text;
                candidateLandUseField = cmbAssignedLandUsesAttribute.Text;
                capacityField = cmbCapacityAttribute.Text;
                desirabilityField = cmbDesirabilityAttribute.Text;
                landUseField = cmbLandUseAttribute.Text;
                aggregateLUs = _allocator5Settings.AggregateLUs;
                // Land uses are allocator-assigned when the radio button is checked. Virtual
                // parcels compete only when both check boxes are checked.
                allocatorAssignsLUs = rdAllocatorAssignsLandUses.Checked;
                virtualParcelsLandUsesCompete = chkLargeFeatsCompete.Checked && chkVirtualParcels.Checked;
                // These locals now refer to the wizard's own per-land-use dictionaries, not
                // copies; nothing below modifies them.
                capacityShortCodesByLandUse = capacityAttributesByLandUse;
                desirabilityShortCodesByLandUse = desirabilityAttributesByLandUse;
                growthShortCodesByLandUse = growthAttributesByLandUse;
            }

            // The four sub-call strings start as open calls and are closed with ")" in the
            // non-table branches. In table mode they are never added to the formula.
            string landUseFormulaStart = "Allocate5LandUse(";
            string capacityFormulaStart = "Allocate5Capacity(";
            string desirabilityFormulaStart = "Allocate5Desirability(";
            string growthFormulaStart = "Allocate5Growth(";
            // This list fixes the order, Residential then Commercial, in which aggregate growth
            // amounts are appended further down.
            List<string> aggregateTypes = new List<string>();
            aggregateTypes.Add("Residential");
            aggregateTypes.Add("Commercial");

            // If using attribute tables, then:
            if (rdUseTables.Checked)
            {
                // Add the name of the capacity attribute table to the indicator formula.
                indicatorFormula += "[ Attribute:" + capacityTableName + ":CapAttribute_Alctr],";

                // Add the name of the desirability attribute table to the indicator formula.
                indicatorFormula += "[ Attribute:" + desirabilityTableName + ":DesAttribute_Alctr],";

                // From here the shape of the formula is chosen by the radio buttons rather than by
                // the settings flags read above. Land-use-specific table mode passes two columns
                // of the land use table; otherwise the growth table's GrowthAmount_Alctr column is
                // passed.
                if (rdLuSpecific.Checked)
                {
                    // Add the name of the land use table to the indicator formula.
                    indicatorFormula += "[ Attribute:" + landUseTableName + ":Include_Alctr],";

                    // Add the name of the land use attribute table to the indicator formula.
                    indicatorFormula += "[ Attribute:" + landUseTableName + ":LUAttr_Alctr],";
                }
                else
                {
                    // Add the name of the growth amount to the indicator formula.
                    indicatorFormula += "[ Attribute:" + growthTableName + ":GrowthAmount_Alctr],";
                }

                // Land-use-specific with subregions: aggregated mode passes fixed Commercial and
                // Residential growth columns and the aggregation table's TargetType_Alctr.
                // Otherwise it passes growth columns, then the allocation layer's subregion
                // attribute.
                if (rdLuSpecific.Checked && rdUseSubregions.Checked)
                {
                    if (aggregateLUs)
                    {
                        indicatorFormula += "[ Attribute:" + growthTableName + ":Commercial],";
                        indicatorFormula += "[ Attribute:" + growthTableName + ":Residential],";
                        indicatorFormula += "[ Attribute:" + aggregationTableName + ":TargetType_Alctr],";
                    }
                    else
                    {
                        IFields fields = null;
                        // The growth table is looked up among the loaded allocation tables and
                        // cast with "as", so a value that is not an ITable becomes null before its
                        // Fields are read.
                        ITable table = allocationTables[growthTableName] as ITable;
                        fields = table.Fields;

                        // Every growth table column except OBJECTID and Subregion_Alctr is passed,
                        // in table order. For example, columns OBJECTID, Subregion_Alctr, RES, COM
                        // give two references, RES then COM.
                        for (int i = 0; i < fields.FieldCount; i++)
                        {
                            if ((fields.get_Field(i).Name != "OBJECTID") && (fields.get_Field(i).Name != "Subregion_Alctr"))
                            {
                                indicatorFormula += "[ Attribute:" + growthTableName + ":" + fields.get_Field(i).Name + "],";
                            }
                        }
                    }

                    // Add the name of the subregion attribute to the indicator formula.
                    indicatorFormula += "[ Attribute:" + cmbAllocationLayers.Text + ":" + cmbSubregionAttribute.Text + "],";
                }
                else if (rdLuSpecific.Checked && rdNoSubregions.Checked)
                {
                    // Without subregions, GrowthAmount_Alctr is always passed; aggregated mode
                    // adds TargetType_Alctr from both the growth and the aggregation table.
                    if (aggregateLUs)
                    {
                        indicatorFormula += "[ Attribute:" + growthTableName + ":GrowthAmount_Alctr],";
                        indicatorFormula += "[ Attribute:" + growthTableName + ":TargetType_Alctr],";
                        indicatorFormula += "[ Attribute:" + aggregationTableName + ":TargetType_Alctr],";
                    }
                    else
                    {
                        indicatorFormula += "[ Attribute:" + growthTableName + ":GrowthAmount_Alctr],";
                    }
                }
                else if (rdNotLuSpecific.Checked && rdUseSubregions.Checked)
                {
                    // Add the name of the subregion attribute to the indicator formula.
                    indicatorFormula += "[ Attribute:" + cmbAllocationLayers.Text + ":" + cmbSubregionAttribute.Text + "],";
                }
            }
            else
            {
                // Non-table mode, land-use-specific with subregions: the subregion attribute goes
                // into the main formula, and the land use call starts with either a selection code
                // or the layer's land use attribute.
                if (rdLuSpecific.Checked && rdUseSubregions.Checked)
                {
                    indicatorFormula += "[ Attribute:" + cmbAllocationLayers.Text + ":" + cmbSubregionAttribute.Text + "],";

                    // landUseFormulaStart is formed one way if the candidate land uses are assigned by RenmeLix
                    if (allocatorAssignsLUs)
                    {
                        // the value of the allocation selection attribute reflects whether parcels/virtual parcels can compete for the same candidate land use 
                        // for aggregate types also 
                        if (chkVirtualParcels.Checked)
                        {
                            // Selection code: 3 when virtual parcels are used and compete, 2 when
                            // they are used without competing, 1 when virtual parcels are not
                            // used.
                            if (virtualParcelsLandUsesCompete)
                            {
                                landUseFormulaStart += "3, ";
                            }
                            else
                            {
                                landUseFormulaStart += "2, ";
                            }
                        }
                        else
                        {
                            landUseFormulaStart += "1, ";
                        }
                    }
                    else
                    {
                        // When land uses are not allocator-assigned, the land use call starts with
                        // the allocation layer's land use attribute instead of a code.
                        landUseFormulaStart += "[ Attribute:" + cmbAllocationLayers.Text + ":" + landUseField + "], ";
                    }

                    // The growth call's first argument is the growth table's subregion field; one
                    // slot per land use follows.
                    growthFormulaStart += "[ Attribute:" + growthTableName + ":" + subregionField + "], ";

                    // for each of the land uses that are in the include list ...
                    foreach (string landUse in _allocator5Settings.IncludedLandUses)
                    {
                        // add the landused to the landUseFormulaStart
                        landUseFormulaStart += "\"" + landUse + "\", ";

                        // Each included land use adds its name and short code as quoted strings,
                        // e.g. "Retail", "R", . LandUseShortCodes is indexed directly, so it must
                        // hold every included land use.
                        landUseFormulaStart += "\"" + _allocator5Settings.LandUseShortCodes[landUse] + "\", ";

                        // add the attribute short code to the capacityFormulaStart
                        if (capacityShortCodesByLandUse.ContainsKey(landUse))
                        {
                            // Capacity and desirability get one attribute reference per land use.
                            // A land use missing from the map gets the empty slot " ,", so every
                            // land use still occupies one slot in order.
                            capacityFormulaStart += "[ Attribute:" + cmbAllocationLayers.Text + ":" + capacityShortCodesByLandUse[landUse] + "],";
                        }
                        else
                        {
                            capacityFormulaStart += " ,";
                        }

                        if (desirabilityShortCodesByLandUse.ContainsKey(landUse))
                        {
                            desirabilityFormulaStart += "[ Attribute:" + cmbAllocationLayers.Text + ":" + desirabilityShortCodesByLandUse[landUse] + "],";
                        }
                        else
                        {
                            desirabilityFormulaStart += " ,";
                        }
                        if (growthShortCodesByLandUse.ContainsKey(landUse))
                        {
                            // Growth slots end in ", " (two characters), while capacity and
                            // desirability slots end in "," (one character). This is why the
                            // trimming below removes different lengths.
                            growthFormulaStart += "[ Attribute:" + growthTableName + ":" + growthShortCodesByLandUse[landUse] + "], ";
                        }
                        else
                        {
                            growthFormulaStart += " , ";
                        }
                    }

                    // if there are any aggregate land uses
                    growthFormulaStart += aggregateLUs.ToString() + ", ";

                    //remove last comma plus space from capacityFormulaStart and add the closing parenthesis
                    capacityFormulaStart = capacityFormulaStart.Substring(0, capacityFormulaStart.Length - 1) + ")";
                    // Trimming drops the last comma and closes the call. For example,
                    // "Allocate5Capacity([ Attribute:L:C1]," becomes "Allocate5Capacity([
                    // Attribute:L:C1])". With no included land uses, the character removed is the
                    // opening parenthesis itself.
                    desirabilityFormulaStart = desirabilityFormulaStart.Substring(0, desirabilityFormulaStart.Length - 1) + ")";
                    // Before trimming, the growth call ends with aggregateLUs written by
                    // bool.ToString as True or False followed by ", ", so the two-character trim
                    // leaves "...True)".
                    growthFormulaStart = growthFormulaStart.Substring(0, growthFormulaStart.Length - 2) + ")";
                    landUseFormulaStart = landUseFormulaStart.Substring(0, landUseFormulaStart.Length - 2) + ")";
                }
                else if (rdNotLuSpecific.Checked && rdUseSubregions.Checked)
                {
                    // Add the name of the subregion attribute to the indicator formula.
                    indicatorFormula += "[ Attribute:" + cmbAllocationLayers.Text + ":" + cmbSubregionAttribute.Text + "],";

                    // Add the name of the capacity attribute to the capacityFormulaStart
                    capacityFormulaStart += "[ Attribute:" + cmbAllocationLayers.Text + ":" + capacityField + "])";

                    // Add the name of the desirability attribute to the desirabilityFormulaStart
                    desirabilityFormulaStart += "[ Attribute:" + cmbAllocationLayers.Text + ":" + desirabilityField + "])";

                    // Add the name of the growth attribute to the growthFormulaStart
                    growthFormulaStart += "[ Attribute:" + growthTableName + ":" + subregionField + "], ";
                    // Not land-use-specific with subregions: each call gets a single attribute and
                    // is closed at once. The growth call takes the subregion field and then the
                    // growth amount field, both from the growth table.
                    growthFormulaStart += "[ Attribute:" + growthTableName + ":" + growthAmountField + "])";

                    // The land use call then reads Allocate5LandUse(0).
                    landUseFormulaStart += "0)";
                }
                else if (rdLuSpecific.Checked && rdNoSubregions.Checked)
                {
                    // The literal false takes the place that the subregion attribute fills in the
                    // subregion combinations.
                    indicatorFormula += "false,";

                    // landUseFormulaStart is formed one way if the candidate land uses are assigned by RenmeLix
                    if (allocatorAssignsLUs)
                    {
                        // the value of the allocation selection attribute reflects whether 
                        // parcels/virtual parcels can compete for the same candidate land use for aggregate types also 
                        if (chkVirtualParcels.Checked)
                        {
                            // Same selection code scheme as in the subregion branch: 3, 2 or 1.
                            if (virtualParcelsLandUsesCompete)
                            {
                                landUseFormulaStart += "3, ";
                            }
                            else
                            {
                                landUseFormulaStart += "2, ";
                            }
                        }
                        else
                        {
                            landUseFormulaStart += "1, ";
                        }

                        // for each of the land uses that are in the include list ...
                        foreach (string landUse in _allocator5Settings.IncludedLandUses)
                        {
                            // add the landused to the landUseFormulaStart
                            landUseFormulaStart += "\"" + landUse + "\", ";

                            // Name and short code pairs are written exactly as in the subregion
                            // branch; LandUseShortCodes must contain each included land use.
                            landUseFormulaStart += "\"" + _allocator5Settings.LandUseShortCodes[landUse] + "\", ";

                            // add the attribute short code to the capacityFormulaStart
                            if (capacityShortCodesByLandUse.ContainsKey(landUse))
                            {
                                capacityFormulaStart += "[ Attribute:" + cmbAllocationLayers.Text + ":" + capacityShortCodesByLandUse[landUse] + "],";
                            }
                            else
                            {
                                capacityFormulaStart += " ,";
                            }

                            if (desirabilityShortCodesByLandUse.ContainsKey(landUse))
                            {
                                desirabilityFormulaStart += "[ Attribute:" + cmbAllocationLayers.Text + ":" + desirabilityShortCodesByLandUse[landUse] + "],";
                            }
                            else
                            {
                                desirabilityFormulaStart += " ,";
                            }

                            // Each growth slot, in priority order: with aggregation, the first
                            // letter of the land use's target type, quoted (Residential gives
                            // "R"); otherwise the growth component, then the growth amount, else a
                            // single space. An empty target type makes Substring throw.
                            if (_allocator5Settings.AggregateLUs)
                            {
                                growthFormulaStart += "\"" + _allocator5Settings.TargetTypesByLandUse[landUse].Substring(0, 1) + "\"";
                            }
                            else if (_allocator5Settings.GrowthComponentsByLandUse.ContainsKey(landUse))
                            {
                                growthFormulaStart += _allocator5Settings.GrowthComponentsByLandUse[landUse];
                            }
                            else if (_allocator5Settings.GrowthAmountsByLandUse.ContainsKey(landUse))
                            {
                                growthFormulaStart += _allocator5Settings.GrowthAmountsByLandUse[landUse];
                            }
                            else
                            {
                                growthFormulaStart += " ";
                            }

                            // Every slot, including the blank one, is followed by ", ", which the
                            // final two-character trim relies on.
                            growthFormulaStart += ", ";
                        }

                        //remove last comma plus space from capacityFormulaStart and add the closing parenthesis
                        capacityFormulaStart = capacityFormulaStart.Substring(0, capacityFormulaStart.Length - 1) + ")";
                        // Capacity and desirability are closed right after the loop; the growth
                        // call stays open so the aggregate amounts can follow.
                        desirabilityFormulaStart = desirabilityFormulaStart.Substring(0, desirabilityFormulaStart.Length - 1) + ")";

                        // if there are any aggregate land uses
                        if (_allocator5Settings.AggregateLUs)
                        {
                            // Aggregate amounts are appended Residential first, then Commercial;
                            // AggregateGrowthAmounts must hold both keys. For example, with land
                            // uses targeted Residential and Commercial and amounts 500 and 200,
                            // the call becomes Allocate5Growth("R", "C", 500, 200).
                            foreach (string type in aggregateTypes)
                            {
                                growthFormulaStart += _allocator5Settings.AggregateGrowthAmounts[type];
                                growthFormulaStart += ", ";
                            }
                        }

                        //remove last comma plus space from growthFormulaStart and add the closing parenthesis
                        growthFormulaStart = growthFormulaStart.Substring(0, growthFormulaStart.Length - 2) + ")";
                        // The land use call loses its trailing ", " and is closed, e.g.
                        // Allocate5LandUse(2, "Retail", "R").
                        landUseFormulaStart = landUseFormulaStart.Substring(0, landUseFormulaStart.Length - 2) + ")";
                    }
                    else
                    {
                        // Add the name of the capacity attribute to the capacityFormulaStart
                        capacityFormulaStart += "[ Attribute:" + cmbAllocationLayers.Text + ":" + capacityField + "])";

                        // Add the name of the desirability attribute to the desirabilityFormulaStart
                        desirabilityFormulaStart += "[ Attribute:" + cmbAllocationLayers.Text + ":" + desirabilityField + "])";

                        // Add the name of the land use attribute to the landUseFormulaStart
                        landUseFormulaStart += "[ Attribute:" + cmbAllocationLayers.Text + ":" + landUseField + "], ";

                        // for each of the land uses that are in the include list ...
                        foreach (string landUse in _allocator5Settings.IncludedLandUses)
                        {
                            // add the landused to the landUseFormulaStart
                            landUseFormulaStart += "\"" + landUse + "\", ";
                            // Name and short code pairs as above. In this branch capacity and
                            // desirability are already closed single attributes, so only the land
                            // use and growth calls vary per land use.
                            landUseFormulaStart += "\"" + _allocator5Settings.LandUseShortCodes[landUse] + "\", ";

                            // The growth slot is chosen with the same priority as in the
                            // allocator-assigned branch: first letter of the target type, then
                            // component, then amount, then a blank.
                            if (_allocator5Settings.AggregateLUs)
                            {
                                growthFormulaStart += "\"" + _allocator5Settings.TargetTypesByLandUse[landUse].Substring(0, 1) + "\"";
                            }
                            else if (_allocator5Settings.GrowthComponentsByLandUse.ContainsKey(landUse))
                            {
                                growthFormulaStart += _allocator5Settings.GrowthComponentsByLandUse[landUse];
                            }
                            else if (_allocator5Settings.GrowthAmountsByLandUse.ContainsKey(landUse))
                            {
                                growthFormulaStart += _allocator5Settings.GrowthAmountsByLandUse[landUse];
                            }
                            else
                            {
                                growthFormulaStart += " ";
                            }

                            growthFormulaStart += ", ";
                        }

                        // if there are any aggregate land uses
                        if (_allocator5Settings.AggregateLUs)
                        {
                            foreach (string type in aggregateTypes)
                            {
                                growthFormulaStart += _allocator5Settings.AggregateGrowthAmounts[type];
                                growthFormulaStart += ", ";
                            }
                        }

                        //remove last comma plus space from growthFormulaStart and add the closing parenthesis
                        growthFormulaStart = growthFormulaStart.Substring(0, growthFormulaStart.Length - 2) + ")";
                        // Both open calls are closed by removing their trailing ", ".
                        landUseFormulaStart = landUseFormulaStart.Substring(0, landUseFormulaStart.Length - 2) + ")";
                    }
                }
                else // not land use specific or subregion specific (such as time horizon)
                {
                    // Don't need to make sure subregion specific LU are allocated first
                    // nor do we need to account for land use aggregation groups
                    // nor watch whether the candidate lus are assigned by RenmeLix or by the xtab (because candidate lus are assigned by RenmeLix)
                    indicatorFormula += "false,";

                    // This else is reached whenever none of the three combinations above matches,
                    // so rdLuSpecific can still be checked. In that case one more attribute goes
                    // into the main formula: the candidate field of the containing table when the
                    // allocator assigns land uses, otherwise the layer's land use field.
                    if (rdLuSpecific.Checked)
                    {
                        if (allocatorAssignsLUs)
                        {
                            indicatorFormula += "[ Attribute:" + cmbContainingTable.Text + ":" + candidateLandUseField + "],";
                        }
                        else
                        {
                            indicatorFormula += "[ Attribute:" + cmbAllocationLayers.Text + ":" + landUseField + "],";
                        }
                    }

                    // Add the name of the capacity attribute to the capacityFormulaStart
                    capacityFormulaStart += "[ Attribute:" + cmbAllocationLayers.Text + ":" + capacityField + "])";

                    // Add the name of the desirability attribute to the desirabilityFormulaStart
                    desirabilityFormulaStart += "[ Attribute:" + cmbAllocationLayers.Text + ":" + desirabilityField + "])";

                    // We don't need the candidate land use names either
                    // dealing with each land and the aggregation groups has already been done
                    if (_allocator5Settings.GrowthComponentsByLandUse.ContainsKey("Not Land Use Specific"))
                    {
                        // The growth argument is looked up under the key "Not Land Use Specific",
                        // first among components, then among amounts; otherwise the scalar
                        // GrowthAmount setting is used.
                        growthFormulaStart += _allocator5Settings.GrowthComponentsByLandUse["Not Land Use Specific"];
                    }
                    else if (_allocator5Settings.GrowthAmountsByLandUse.ContainsKey("Not Land Use Specific"))
                    {
                        growthFormulaStart += _allocator5Settings.GrowthAmountsByLandUse["Not Land Use Specific"];
                    }
                    else
                    {
                        growthFormulaStart += _allocator5Settings.GrowthAmount;
                    }

                    // for CVA function
                    growthFormulaStart += ")";

                    // As in the other non-land-use branch, the land use call is
                    // Allocate5LandUse(0).
                    landUseFormulaStart += "0)";
                }

                // Add the functions formed above to the indicatorFormula
                string spacer = ", " + Environment.NewLine;
                // The four calls are joined by a comma and line break. The trailing spacer leaves
                // a comma after the growth call, ahead of the assumption reference.
                indicatorFormula += Environment.NewLine + landUseFormulaStart + spacer + capacityFormulaStart + spacer + desirabilityFormulaStart + spacer + growthFormulaStart + spacer;

                // The assumption is referenced by the name GetAssumptionName builds from the
                // allocation layer, the same helper CreateRandomnessAssumption starts from.
                indicatorFormula += " [ Assumption : " + Allocator5Elements.GetAssumptionName(cmbAllocationLayers.Text) + " ], ";
                indicatorFormula += aNumber.ToString() + ", ";

                // Update method mapping: noUpdate is 0, updateRandomizedScore is 1,
                // updateDesirabilityScore is 2. Any other text keeps the initial 0. For example, 3
                // cycles with updateRandomizedScore give "3, 1, " before IncrementGrowth.
                int updateMethodAsInt = 0;
                switch (_allocator5Settings.UpdateMethod)
                {
                    case "noUpdate":
                        updateMethodAsInt = 0;
                        break;
                    case "updateRandomizedScore":
                        updateMethodAsInt = 1;
                        break;
                    case "updateDesirabilityScore":
                        updateMethodAsInt = 2;
                        break;
                    default:
                        break;
                }

                indicatorFormula += updateMethodAsInt.ToString() + ", ";
                indicatorFormula += _allocator5Settings.IncrementGrowth.ToString();
            }

            // Closes the outer Allocate5 call in both modes. In table mode nothing follows the
            // last attribute reference and its comma, so the formula ends with "], )".
            indicatorFormula += " )";

            return indicatorFormula;
        }

        /// <summary>
        /// Creates the indicators for tracking the amounts allocated for each land use.
        /// </summary>
        /// <returns></returns>
        private List<ICVIndicator> CreateSummaryIndicators()
        {
            ICVIndicator currentIndicator = null;

            List<ICVIndicator> indicators = new List<ICVIndicator>();
            AnalysisWorkspace workspace = new AnalysisWorkspace(_analysis);

            string indicatorName;
            string formulaString;
            // Maps indicator name to formula text; the land-use-specific radio button decides
            // which set is returned.
            Dictionary<string, string> indSettings = GetSummaryIndicatorSettings(rdLuSpecific.Checked);

            // if the necessary indicators already exists ...
            try
            {
                foreach (KeyValuePair<string, string> indSetting in indSettings)
                {
                    indicatorName = indSetting.Key;
                    // Indicators already present are reused with their existing settings. New ones
                    // are created in the layer's category with Automatic, Forced and
                    // FormulaChanged execution conditions and zero decimals.
                    if (_analysis.Indicators.Contains(_analysis.Indicators[indicatorName]))
                    {
                        currentIndicator = _analysis.Indicators[indicatorName];
                    }
                    else
                    //  ... create them if the don't exist
                    {
                        currentIndicator = _analysis.Indicators.NewIndicator(indicatorName, Allocator5Elements.GetCategoryName(cmbAllocationLayers.Text));
                        currentIndicator.FormulaConditions = ecv_FormulaExecutionCondition.Automatic |
                                                  ecv_FormulaExecutionCondition.Forced |
                                                  ecv_FormulaExecutionCondition.FormulaChanged;
                        currentIndicator.Decimals = 0;
                    }

                    Debug.WriteLine("Creating Allocator 5 indicator: " + currentIndicator.Name);

                    formulaString = indSetting.Value;

                    // The formula is set only when its text differs, so an indicator whose formula
                    // already matches is left untouched.
                    if (currentIndicator.FormulaString != formulaString)
                    {
                        currentIndicator.SetFormulaString(formulaString, false);
                        var s = currentIndicator.Formula;
                    }
                    indicators.Add(currentIndicator);
                }
            }
            catch (Exception except)
            {
                // Any failure is rethrown as Allocator5Exception at Debug level. The message is
                // built from currentIndicator, which is null if the first lookup failed and
                // otherwise still holds the previously processed indicator.
                string exceptionMessage = CreateIndicatorException.CreateIndicatorMessage(currentIndicator);
                throw new Allocator5Exception(exceptionMessage, except, ecv_ErrorLevel.Debug)
                {
                    DisplayMessage = exceptionMessage
                };
            }
            // Indicators are returned in the order the settings dictionary enumerates them.
            return indicators;
        }

        /// <summary>
        /// Creates the indicators for tracking aggregated amounts by classification attriburtes (categories).
        /// Uses an Indicator Pattern to do so.
        /// </summary>
        /// <returns></returns>
        private List<ICVIndicator> CreateClassificationIndicators()
        {
            List<ICVIndicator> indicators = new List<ICVIndicator>();
            ICVIndicator newIndicator = null;

            try  // to create the classification indicators.
            {
                ICVIndicator totalAllocatedIndicator = _analysis.Indicators["Total Amount Allocated_" + allocationLayerName];

                // Maps indicator name to a text fragment that is appended right after the
                // attribute reference inside the Sum.
                Dictionary<string, string> arguments = GetClassificationIndicatorSettings();

                foreach (KeyValuePair<string, string> argument in arguments)
                {
                    string name = argument.Key;
                    // Indicators are reused or created as for the summary indicators, but new ones
                    // get only zero decimals and no execution conditions.
                    if (_analysis.Indicators.Contains(_analysis.Indicators[name]))
                    {
                        newIndicator = _analysis.Indicators[name];
                    }
                    else
                    {
                        newIndicator = _analysis.Indicators.NewIndicator(name, Allocator5Elements.GetCategoryName(cmbAllocationLayers.Text));
                        newIndicator.Decimals = 0;
                    }

                    Debug.WriteLine("Creating Allocator 5 indicator: " + newIndicator.Name);

                    string arg = argument.Value;
                    // With layer Parcels and fragment F, the result is "Sum ( [
                    // Attribute:Parcels:AlctdGrowth_Total ]F )".
                    string formulaString = "Sum ( [ Attribute:" + cmbAllocationLayers.Text + ":AlctdGrowth_Total ]" + arg + " )";

                    // Unlike the summary indicators, the formula is set every time, without
                    // comparing to the current text.
                    newIndicator.SetFormulaString(formulaString, false);
                    var s = newIndicator.Formula;
                    indicators.Add(newIndicator);
                }
                return indicators;
            }
            catch (Exception e)
            {
                // Wrapped like the summary indicators. newIndicator is null when the failure
                // happens before the first indicator is assigned.
                string exceptionMessage = CreateIndicatorException.CreateIndicatorMessage(newIndicator);
                throw new Allocator5Exception(exceptionMessage, e, ecv_ErrorLevel.Debug)
                {
                    DisplayMessage = exceptionMessage
                };
            }
        }

        /// <summary>
        /// Create an assumption that defines the randomness of the allocation outcome.
        /// </summary>
        /// <returns>A continuous assumption from 0 to 10</returns>
        private ICVAssumption CreateRandomnessAssumption()
        {
            // The value stays 0 if an existing allocation has no matching assumption.
            int assumptionValue = 0;
            ICVAssumption assumption = null;
            ICVScenario scenario;

            string assumptionName = Allocator5Elements.GetAssumptionName(cmbAllocationLayers.Text);

            // An unchanged saved allocation keeps the assumption's current value for the active
            // map's scenario, converted to an integer. A new or changed one reads a trackbar.
            if (allocationExists && !(randomnessValueModified))
            {
                if (this.Analysis.Assumptions.Contains(assumptionName))
                {
                    assumptionValue = Convert.ToInt32(((ICVElement)(this.Analysis.Assumptions[assumptionName])).GetValue(this.Analysis.Scenarios[this.Analysis.ActiveMapName]).AsNumber());
                }
            }
            else
            {
                // The trackbar on the land-use and subregion page is used when land-use-specific
                // with subregions or allocator-assigned land uses; every other case uses
                // trkRandomness.
                if (rdLuSpecific.Checked)
                {
                    if (rdUseSubregions.Checked || rdAllocatorAssignsLandUses.Checked)
                    {
                        assumptionValue = trkRandomnessLuSubs.Value;
                    }
                    else
                    {
                        assumptionValue = trkRandomness.Value;
                    }
                }
                else
                {
                    assumptionValue = trkRandomness.Value;
                }
            }

            // The name is cleaned before the lookup and creation below, while the saved-value
            // lookup above used the name before cleaning.
            assumptionName = _analysis.GetCleanName(assumptionName);
            if (this.Analysis.Assumptions.Contains(assumptionName))
            {
                assumption = this.Analysis.Assumptions[assumptionName];

                // determine whether to update base scenario as well
                if (rdActiveScenario.Checked && _analysis.ActiveMapIsScenario)
                {
                    scenario = this.Analysis.Scenarios[this.Analysis.ActiveMapName];
                    assumption.GetValue(scenario).SetValue(assumptionValue);
                    _analysis.RaiseElementValueChanged(assumption, scenario);
                }
                else  //update all scenarios (as well as the base values)
                {
                    foreach (ICVScenario scen in this.Analysis.Scenarios)
                    {
                        assumption.GetValue(scen).SetValue(assumptionValue);
                        _analysis.RaiseElementValueChanged(assumption, scen);
                    }
                }
            }
            else
            {
                // A new assumption gets a continuous range from 0 to 10 in steps of 1, with both
                // ends included, the chosen value as default, and zero decimals.
                assumption = this.Analysis.Assumptions.NewAssumption(assumptionName, ecv_RangeType.Continuous, false, Allocator5Elements.GetCategoryName(cmbAllocationLayers.Text));
                assumption.Description = "This assumption was created by the Allocator 5 Wizard.  It cannot be modified outside of the wizard.";
                ICVContinuousRange newRange = assumption.Range as ICVContinuousRange;
                newRange.Minimum = 0;
                newRange.Maximum = 10;
                newRange.Increment = 1;
                newRange.MinInRange = true;
                newRange.MaxInRange = true;
                newRange.Default = assumptionValue;
                assumption.Decimals = 0;
                // The minimum label is set only when the chosen value is above 0.
                if (assumptionValue > 0)
                {
                    assumption.MinLabel = "0";
                }
                assumption.MaxLabel = "10";
                assumption.DefaultLabel = assumptionValue.ToString();
                assumption.Range = (ICVRange)newRange;
                // The range is assigned back before the change event is raised and before
                // SetValuesToDefault applies the chosen default.
                this.Analysis.RaiseComponentChanged(new ComponentEventArgs(assumption));
                assumption.SetValuesToDefault();
            }
            return assumption;
        }

        /// <summary>
        /// Clears all class-level collections.
        /// </summary>
        private void ClearCollections()
        {
            // Each cached collection is cleared and then set to null. A second call finds nulls
            // and does nothing, and any later use of these fields needs them rebuilt first.
            if (allMapLayers != null)
            {
                allMapLayers.Clear();
                allMapLayers = null;
            }
            if (allocationTables != null)
            {
                allocationTables.Clear();
                allocationTables = null;
            }
            if (allocationAttributes != null)
            {
                allocationAttributes.Clear();
                allocationAttributes = null;
            }
            if (landUseFields != null)
            {
                landUseFields.Clear();
                landUseFields = null;
            }
            if (capacityFields != null)
            {
                capacityFields.Clear();
                capacityFields = null;
            }
            if (desirabilityFields != null)
            {
                desirabilityFields.Clear();
                desirabilityFields = null;
            }
            if (growthFields != null)
            {
                growthFields.Clear();
                growthFields = null;
            }
            if (candidateFields != null)
            {
                candidateFields.Clear();
                candidateFields = null;
            }
            if (aggregationFields != null)
            {
                aggregationFields.Clear();
                aggregationFields = null;
            }
            if (staticTargetTypeComboboxValues != null)
            {
                staticTargetTypeComboboxValues.Clear();
                staticTargetTypeComboboxValues = null;
            }
        }

        /// <summary>
        /// Collects allocator components and deletes them only when the user answers Yes in the
        /// DeleteComponents dialog. With deleteAll it takes the whole category or every listed
        /// component; otherwise only listed components that the current settings no longer need.
        /// Returns true when deletion ran or there was nothing to delete, false when the user
        /// declined.
        /// </summary>
        private bool DeleteAllocator5Components(bool deleteAll)
        {
            bool deletedOK = false;
            ArrayList arrComponents = new ArrayList();
            ICVAttribute allocationAttrib;

            // First, get all the attributes, indicators, and assumptions that need to be deleted.
            ICVCategory allocatorCategory;

            // The layer comes from the allocation combo box and serves both the attribute lookups
            // and the attribute deletion.
            ICVLayer layer = _analysis.Layers[cmbAllocationLayers.Text];

            if (deleteAll == true)
            {
                // The category is looked up by the name built from the layer. If that fails, it
                // uses the category of the first listed attribute whose category starts with
                // "allocator 5_", compared in lower case.
                string categoryName = Allocator5Elements.GetCategoryName(cmbAllocationLayers.Text);
                allocatorCategory = _analysis.Categories[categoryName];
                if (allocatorCategory == null && _existingCompNames.ContainsKey(ecv_ComponentType.Attribute) && _existingCompNames[ecv_ComponentType.Attribute].Count > 0)
                {
                    foreach (string attributeName in _existingCompNames[ecv_ComponentType.Attribute])
                    {
                        allocationAttrib = layer.Attributes[attributeName];
                        if (allocationAttrib != null && allocationAttrib.Category.ToLower().StartsWith("Allocator 5_".ToLower()))
                        {
                            allocatorCategory = _analysis.Categories[allocationAttrib.Category];
                            break;
                        }
                    }
                }
                // The category's attributes on this layer, its indicators and its assumptions are
                // collected first. The category itself is added last, so the deletion loop removes
                // it after its members.
                if (allocatorCategory != null)
                {
                    arrComponents.AddRange(allocatorCategory.GetAttributes(layer));

                    arrComponents.AddRange(allocatorCategory.GetIndicators());

                    arrComponents.AddRange(allocatorCategory.GetAssumptions());

                    // delete category too
                    arrComponents.Add(allocatorCategory);
                }
                else
                {
                    // Without a category, each component named in _existingCompNames is collected
                    // by type; names that no longer resolve are skipped.
                    if (_existingCompNames.ContainsKey(ecv_ComponentType.Attribute) && _existingCompNames[ecv_ComponentType.Attribute].Count > 0)
                    {
                        foreach (string attributeName in _existingCompNames[ecv_ComponentType.Attribute])
                        {
                            allocationAttrib = layer.Attributes[attributeName];
                            if (allocationAttrib != null)
                            {
                                arrComponents.Add(allocationAttrib);
                            }
                        }
                    }

                    if (_existingCompNames.ContainsKey(ecv_ComponentType.Indicator) && _existingCompNames[ecv_ComponentType.Indicator].Count > 0)
                    {
                        foreach (string indicatorName in _existingCompNames[ecv_ComponentType.Indicator])
                        {
                            ICVIndicator indicator = _analysis.Indicators[indicatorName];
                            if (indicator != null)
                            {
                                arrComponents.Add(indicator);
                            }
                        }
                    }
                    if (_existingCompNames.ContainsKey(ecv_ComponentType.Assumption) && _existingCompNames[ecv_ComponentType.Assumption].Count > 0)
                    {
                        foreach (string assumptionName in _existingCompNames[ecv_ComponentType.Assumption])
                        {
                            ICVAssumption assumption = _analysis.Assumptions[assumptionName];
                            if (assumption != null)
                            {
                                arrComponents.Add(assumption);
                            }
                        }
                    }
                }
            }
            else
            {
                if (_existingCompNames.ContainsKey(ecv_ComponentType.Attribute))
                {
                    List<string> attributes = _existingCompNames[ecv_ComponentType.Attribute];
                    if (attributes.Count > 0)
                    {
                        // Attributes still named by GetAllocatorAttributeNames are kept; every
                        // other listed attribute found on the layer is collected.
                        List<string> toKeep = GetAllocatorAttributeNames();
                        foreach (string attributeName in attributes)
                        {
                            if (!toKeep.Contains(attributeName))
                            {
                                allocationAttrib = layer.Attributes[attributeName];
                                if (allocationAttrib != null)
                                {
                                    arrComponents.Add(allocationAttrib);
                                }
                            }
                        }
                    }
                }

                if (_existingCompNames.ContainsKey(ecv_ComponentType.Indicator))
                {
                    List<string> indicators = _existingCompNames[ecv_ComponentType.Indicator];
                    if (indicators.Count > 0)
                    {
                        // Uses the saved LandUseSpecific flag. Any listed indicator whose name is
                        // absent from the returned map is collected.
                        Dictionary<string, string> allocatorIndicators = GetSummaryIndicatorSettings(_allocator5Settings.LandUseSpecific);
                        foreach (string indicatorName in indicators)
                        {
                            if (!allocatorIndicators.ContainsKey(indicatorName))
                            {
                                ICVIndicator indicator = _analysis.Indicators[indicatorName];
                                if (indicator != null)
                                {
                                    arrComponents.Add(indicator);
                                }
                            }
                        }
                    }
                }

                if (_existingCompNames.ContainsKey(ecv_ComponentType.Assumption))
                {
                    List<string> assumptions = _existingCompNames[ecv_ComponentType.Assumption];
                    if (assumptions.Count > 0)
                    {
                        // Only the first listed assumption is checked. It is collected when its
                        // name differs, ignoring case, from the name GetAssumptionName builds for
                        // the current layer.
                        string toKeep = Allocator5Elements.GetAssumptionName(cmbAllocationLayers.Text);
                        if (string.Compare(assumptions[0], toKeep, true) != 0)
                        {
                            ICVAssumption assumption = _analysis.Assumptions[assumptions[0]];
                            if (assumption != null)
                            {
                                arrComponents.Add(assumption);
                            }
                        }
                    }
                }
            }

            if (arrComponents.Count > 0)
            {
                // The dialog shows each component as "Name (Type)".
                List<string> componentNames = new List<string>();
                foreach (ICVAnalysisComponent component in arrComponents)
                {
                    componentNames.Add(component.Name + " (" + component.ComponentType + ")");
                }
                DeleteComponents deleteComponents = new DeleteComponents();
                deleteComponents.Components = componentNames;
                // Any answer other than Yes leaves deletedOK false and deletes nothing.
                DialogResult res = deleteComponents.ShowDialog(this);
                if (res == DialogResult.Yes)
                {
                    // The progress bar runs from 0 to the component count and advances once per
                    // component. Deletion is dispatched by component type, and a component of any
                    // other type is skipped but still counted.
                    ProgressBar.ShowProgressBar("Allocator 5", "Deleting allocation components...", 0, arrComponents.Count, false, false, (int)this.Handle);
                    foreach (ICVAnalysisComponent compo in arrComponents)
                    {
                        if (compo.ComponentType == ecv_ComponentType.Attribute)
                        {
                            layer.Attributes.DeleteAttribute(compo);
                        }
                        else if (compo.ComponentType == ecv_ComponentType.Indicator)
                        {
                            _analysis.Indicators.Remove(compo);
                        }
                        else if (compo.ComponentType == ecv_ComponentType.Assumption)
                        {
                            _analysis.Assumptions.Remove(compo);
                        }
                        else if (compo.ComponentType == ecv_ComponentType.Category)
                        {
                            _analysis.Categories.Remove(compo);
                        }
                        ProgressBar.Instance.Increment();
                    }
                    ProgressBar.Instance.Close();
                    deletedOK = true;
                }
            }
            else
            {
                // Having nothing to delete counts as success.
                deletedOK = true;

            }

            // Finally, clear the last allocation id.
            if (deletedOK && deleteAll)
            {
                // The last allocation id is cleared only after a full deletion succeeded.
                _settingsCollection.ClearLastAllocationId();
            }
            return deletedOK;
        }

        /// <summary>
        /// Finds the number of unqiue values in a column within the map layer.
        /// </summary>
        /// <returns></returns>
        private int GetUniqueValueCount()
        {
            // Sets the useSubregions field as a side effect before querying the subregion field
            // chosen in the combo box.
            useSubregions = true;
            string fieldName = cmbSubregionAttribute.Text;
            // The count is the number of rows in the table that GetUniqueValues returns for that
            // field.
            return GetUniqueValues(fieldName, "feature layer", null, true).Rows.Count;
        }
    }
}
